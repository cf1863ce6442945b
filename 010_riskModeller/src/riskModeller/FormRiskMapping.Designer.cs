using System;
using System.Windows.Forms;
using AeroWizard;

namespace riskModeller
{
    // The designer part of FormRiskMapping, moved here from FormRiskMapping.8.cs (the newer rewrite,
    // out of the build): its controls and handlers are those of the older parts that are built.
    public partial class FormRiskMapping
    {
        #region Designer

        private void InitializeComponent()
        {
            DataGridViewCellStyle dataGridViewCellStyle1 = new DataGridViewCellStyle();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormRiskMapping));
            wizardControl1 = new WizardControl();
            wizardPage1 = new WizardPage();
            buttonLoadSavedJson = new Button();
            checkBoxDebugRetainOverlays = new CheckBox();
            groupBoxResultsLocation = new GroupBox();
            radioButtonResultsNewOverlay = new RadioButton();
            radioButtonResultsNewColumn = new RadioButton();
            groupBoxResultsColumn = new GroupBox();
            labelResultsColumnWarning = new Label();
            textBoxResultsColumn = new TextBox();
            groupBoxSpatialReference = new GroupBox();
            label1GeographyUnitComment = new Label();
            comboBoxGeographyUnitIdentifier = new ComboBox();
            labelGeographyUnitIdentifier = new Label();
            comboBoxSpatialReferenceOverlay = new ComboBox();
            wizardPageLifeRisk = new WizardPage();
            groupBoxLifeRiskCalculation = new GroupBox();
            radioButtonLifeRiskCalculationStandardDeviation = new RadioButton();
            comboBoxLifeRiskCalculationAttribute = new ComboBox();
            comboBoxLifeRiskCalculationArea = new ComboBox();
            radioButtonLifeRiskCalculationAttribute = new RadioButton();
            radioButtonLifeRiskCalculationArea = new RadioButton();
            radioButtonLifeRiskCalculationSum = new RadioButton();
            groupBoxLifeRiskData = new GroupBox();
            textBoxLifeRiskRescues = new TextBox();
            textBoxLifeRiskCasualties = new TextBox();
            textBoxLifeRiskFatalities = new TextBox();
            checkBoxLifeRiskRescues = new CheckBox();
            checkBoxLifeRiskCasualties = new CheckBox();
            checkBoxLifeRiskFatalities = new CheckBox();
            labelLifeRiskRescues = new Label();
            labelLifeRiskCasualties = new Label();
            labelLifeRiskFatalities = new Label();
            labelLifeRiskOverlay = new Label();
            comboBoxLifeRiskRescues = new ComboBox();
            comboBoxLifeRiskCasualties = new ComboBox();
            comboBoxLifeRiskFatalities = new ComboBox();
            comboBoxLifeRiskOverlay = new ComboBox();
            wizardPageTheme = new WizardPage();
            buttonSaveQuery = new Button();
            groupBoxTheme = new GroupBox();
            buttonThemeOptions = new Button();
            checkBoxIgnoreZeroValues = new CheckBox();
            comboBoxDivisions = new ComboBox();
            dataGridViewTheme = new DataGridView();
            ColumnBand = new DataGridViewTextBoxColumn();
            ColumnMin = new DataGridViewTextBoxColumn();
            ColumnMax = new DataGridViewTextBoxColumn();
            ColumnPercent = new DataGridViewTextBoxColumn();
            ColumnCount = new DataGridViewTextBoxColumn();
            comboBoxThemes = new ComboBox();
            wizardPageAttributeRisk = new WizardPage();
            groupBox1 = new GroupBox();
            label10 = new Label();
            comboBoxAttributeRiskAttribute3 = new ComboBox();
            label9 = new Label();
            comboBoxAttributeRiskAttribute2 = new ComboBox();
            dataGridViewAttributeRisk = new DataGridView();
            AttributeValue = new DataGridViewComboBoxColumn();
            AttributeValue2 = new DataGridViewComboBoxColumn();
            AttributeValue3 = new DataGridViewComboBoxColumn();
            RelativeValue = new DataGridViewTextBoxColumn();
            checkBoxAttributeRiskRelativeValues = new CheckBox();
            label3 = new Label();
            comboBoxAttributeRiskAttribute = new ComboBox();
            label2 = new Label();
            comboBoxAttributeRiskOverlay = new ComboBox();
            wizardPageAttributeRiskPlus = new WizardPage();
            groupBox4 = new GroupBox();
            dataGridViewItemDataTests = new DataGridView();
            dataGridViewTextBoxColumn1 = new DataGridViewTextBoxColumn();
            groupBox3 = new GroupBox();
            dataGridViewOverlays = new DataGridView();
            Overlay = new DataGridViewComboBoxColumn();
            Alias = new DataGridViewTextBoxColumn();
            Attribute = new DataGridViewComboBoxColumn();
            checkBoxAttributeRiskPlusRelativeValues = new CheckBox();
            wizardPageQuantityRisk = new WizardPage();
            groupBoxQuantityRisk = new GroupBox();
            label6 = new Label();
            comboBoxQuantityRiskOverlay = new ComboBox();
            groupBoxQuantityRiskCalculation = new GroupBox();
            comboBoxQuantityRiskAttribute = new ComboBox();
            comboBoxQuantityRiskArea = new ComboBox();
            radioButtonQuantityRiskAttribute = new RadioButton();
            radioButtonQuantityRiskArea = new RadioButton();
            radioButtonQuantityRiskCount = new RadioButton();
            wizardPageLinkRelatedRisk = new WizardPage();
            groupBox2 = new GroupBox();
            labelLinkRelatedSubClass = new Label();
            labelLinkRelatedClass = new Label();
            comboBoxDensityReportSubclass = new ComboBox();
            comboBoxDensityReportClass = new ComboBox();
            comboBoxDensityReportUnit = new ComboBox();
            checkBoxLinkRelatedDensityReport = new CheckBox();
            label1 = new Label();
            textBoxLinkRelatedSnapDistance = new TextBox();
            label4 = new Label();
            comboBoxLinkRelatedRiskOverlay = new ComboBox();
            wizardPageRouteCost = new WizardPage();
            groupBox5 = new GroupBox();
            label13 = new Label();
            comboBoxJourneyPenaltyStart = new ComboBox();
            groupBoxCsvExport = new GroupBox();
            textBoxRouteCostCsvFile = new TextBox();
            buttonRoutecostBrowseCsv = new Button();
            checkBoxRoutecostCsvExport = new CheckBox();
            groupBoxRouteFromData = new GroupBox();
            label5 = new Label();
            comboBoxRouteCostFromPointId = new ComboBox();
            label11 = new Label();
            label7 = new Label();
            comboBoxRouteCostFromPointsOverlay = new ComboBox();
            groupBoxRoadNetwork = new GroupBox();
            comboBoxRoutingExpressionSelection = new ComboBox();
            labelSnapRadius = new Label();
            textBoxRouteCostSnapDistance = new TextBox();
            label8 = new Label();
            textBoxRoutingExpression = new TextBox();
            ((System.ComponentModel.ISupportInitialize)wizardControl1).BeginInit();
            wizardPage1.SuspendLayout();
            groupBoxResultsLocation.SuspendLayout();
            groupBoxResultsColumn.SuspendLayout();
            groupBoxSpatialReference.SuspendLayout();
            wizardPageLifeRisk.SuspendLayout();
            groupBoxLifeRiskCalculation.SuspendLayout();
            groupBoxLifeRiskData.SuspendLayout();
            wizardPageTheme.SuspendLayout();
            groupBoxTheme.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)dataGridViewTheme).BeginInit();
            wizardPageAttributeRisk.SuspendLayout();
            groupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)dataGridViewAttributeRisk).BeginInit();
            wizardPageAttributeRiskPlus.SuspendLayout();
            groupBox4.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)dataGridViewItemDataTests).BeginInit();
            groupBox3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)dataGridViewOverlays).BeginInit();
            wizardPageQuantityRisk.SuspendLayout();
            groupBoxQuantityRisk.SuspendLayout();
            groupBoxQuantityRiskCalculation.SuspendLayout();
            wizardPageLinkRelatedRisk.SuspendLayout();
            groupBox2.SuspendLayout();
            wizardPageRouteCost.SuspendLayout();
            groupBox5.SuspendLayout();
            groupBoxCsvExport.SuspendLayout();
            groupBoxRouteFromData.SuspendLayout();
            groupBoxRoadNetwork.SuspendLayout();
            this.SuspendLayout();
            // 
            // wizardControl1
            // 
            wizardControl1.Location = new System.Drawing.Point(0, 0);
            wizardControl1.Name = "wizardControl1";
            wizardControl1.Pages.Add(wizardPage1);
            wizardControl1.Pages.Add(wizardPageLifeRisk);
            wizardControl1.Pages.Add(wizardPageAttributeRisk);
            wizardControl1.Pages.Add(wizardPageAttributeRiskPlus);
            wizardControl1.Pages.Add(wizardPageQuantityRisk);
            wizardControl1.Pages.Add(wizardPageLinkRelatedRisk);
            wizardControl1.Pages.Add(wizardPageRouteCost);
            wizardControl1.Pages.Add(wizardPageTheme);
            wizardControl1.Size = new System.Drawing.Size(380, 507);
            wizardControl1.SuppressParentFormCaptionSync = false;
            wizardControl1.TabIndex = 0;
            wizardControl1.Cancelling += new System.ComponentModel.CancelEventHandler(wizardControl1_Cancelling);
            wizardControl1.Finished += new EventHandler(wizardControl1_Finished);
            // 
            // wizardPage1
            // 
            wizardPage1.AllowBack = false;
            wizardPage1.Controls.Add(buttonLoadSavedJson);
            wizardPage1.Controls.Add(checkBoxDebugRetainOverlays);
            wizardPage1.Controls.Add(groupBoxResultsLocation);
            wizardPage1.Controls.Add(groupBoxResultsColumn);
            wizardPage1.Controls.Add(groupBoxSpatialReference);
            wizardPage1.Name = "wizardPage1";
            wizardPage1.Size = new System.Drawing.Size(333, 413);
            wizardPage1.TabIndex = 0;
            wizardPage1.Text = "Page Title";
            wizardPage1.Commit += new EventHandler<WizardPageConfirmEventArgs>(wizardPage1_Commit);
            wizardPage1.Initialize += new EventHandler<WizardPageInitEventArgs>(wizardPage1_Initialize);
            // 
            // buttonLoadSavedJson
            // 
            buttonLoadSavedJson.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            buttonLoadSavedJson.Location = new System.Drawing.Point(214, 386);
            buttonLoadSavedJson.Name = "buttonLoadSavedJson";
            buttonLoadSavedJson.Size = new System.Drawing.Size(108, 26);
            buttonLoadSavedJson.TabIndex = 1;
            buttonLoadSavedJson.Text = "Load Risk Model";
            buttonLoadSavedJson.UseVisualStyleBackColor = true;
            buttonLoadSavedJson.Click += new EventHandler(buttonLoadSavedJson_Click);
            // 
            // checkBoxDebugRetainOverlays
            // 
            checkBoxDebugRetainOverlays.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            checkBoxDebugRetainOverlays.AutoSize = true;
            checkBoxDebugRetainOverlays.ForeColor = System.Drawing.Color.Blue;
            checkBoxDebugRetainOverlays.Location = new System.Drawing.Point(4, 382);
            checkBoxDebugRetainOverlays.Name = "checkBoxDebugRetainOverlays";
            checkBoxDebugRetainOverlays.Size = new System.Drawing.Size(163, 19);
            checkBoxDebugRetainOverlays.TabIndex = 1;
            checkBoxDebugRetainOverlays.Text = "Retain temporary overlays";
            checkBoxDebugRetainOverlays.UseVisualStyleBackColor = true;
            checkBoxDebugRetainOverlays.Visible = false;
            checkBoxDebugRetainOverlays.CheckedChanged += new EventHandler(checkBoxDebugRetainOverlays_CheckedChanged);
            // 
            // groupBoxResultsLocation
            // 
            groupBoxResultsLocation.Controls.Add(radioButtonResultsNewOverlay);
            groupBoxResultsLocation.Controls.Add(radioButtonResultsNewColumn);
            groupBoxResultsLocation.Location = new System.Drawing.Point(0, 192);
            groupBoxResultsLocation.Name = "groupBoxResultsLocation";
            groupBoxResultsLocation.Size = new System.Drawing.Size(322, 79);
            groupBoxResultsLocation.TabIndex = 2;
            groupBoxResultsLocation.TabStop = false;
            groupBoxResultsLocation.Text = "Create results as";
            // 
            // radioButtonResultsNewOverlay
            // 
            radioButtonResultsNewOverlay.AutoSize = true;
            radioButtonResultsNewOverlay.Location = new System.Drawing.Point(6, 49);
            radioButtonResultsNewOverlay.Name = "radioButtonResultsNewOverlay";
            radioButtonResultsNewOverlay.Size = new System.Drawing.Size(271, 19);
            radioButtonResultsNewOverlay.TabIndex = 1;
            radioButtonResultsNewOverlay.TabStop = true;
            radioButtonResultsNewOverlay.Text = "New internal overlay (copy of selected overlay)";
            radioButtonResultsNewOverlay.UseVisualStyleBackColor = true;
            radioButtonResultsNewOverlay.CheckedChanged += new EventHandler(radioButtonResultsNewOverlay_CheckedChanged);
            // 
            // radioButtonResultsNewColumn
            // 
            radioButtonResultsNewColumn.AutoSize = true;
            radioButtonResultsNewColumn.Location = new System.Drawing.Point(6, 23);
            radioButtonResultsNewColumn.Name = "radioButtonResultsNewColumn";
            radioButtonResultsNewColumn.Size = new System.Drawing.Size(275, 19);
            radioButtonResultsNewColumn.TabIndex = 0;
            radioButtonResultsNewColumn.TabStop = true;
            radioButtonResultsNewColumn.Text = "Schema column and theme on selected overlay";
            radioButtonResultsNewColumn.UseVisualStyleBackColor = true;
            radioButtonResultsNewColumn.CheckedChanged += new EventHandler(radioButtonResultsNewColumn_CheckedChanged);
            // 
            // groupBoxResultsColumn
            // 
            groupBoxResultsColumn.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            groupBoxResultsColumn.Controls.Add(labelResultsColumnWarning);
            groupBoxResultsColumn.Controls.Add(textBoxResultsColumn);
            groupBoxResultsColumn.Location = new System.Drawing.Point(0, 94);
            groupBoxResultsColumn.Name = "groupBoxResultsColumn";
            groupBoxResultsColumn.Size = new System.Drawing.Size(322, 88);
            groupBoxResultsColumn.TabIndex = 1;
            groupBoxResultsColumn.TabStop = false;
            groupBoxResultsColumn.Text = "Results Column";
            // 
            // labelResultsColumnWarning
            // 
            labelResultsColumnWarning.AutoSize = true;
            labelResultsColumnWarning.ForeColor = System.Drawing.Color.Red;
            labelResultsColumnWarning.Location = new System.Drawing.Point(7, 52);
            labelResultsColumnWarning.Name = "labelResultsColumnWarning";
            labelResultsColumnWarning.Size = new System.Drawing.Size(200, 15);
            labelResultsColumnWarning.TabIndex = 1;
            labelResultsColumnWarning.Text = "(existing column will be overwritten)";
            labelResultsColumnWarning.Visible = false;
            // 
            // textBoxResultsColumn
            // 
            textBoxResultsColumn.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            textBoxResultsColumn.Location = new System.Drawing.Point(6, 22);
            textBoxResultsColumn.Name = "textBoxResultsColumn";
            textBoxResultsColumn.Size = new System.Drawing.Size(310, 23);
            textBoxResultsColumn.TabIndex = 0;
            textBoxResultsColumn.TextChanged += new EventHandler(textBoxResultsColumn_TextChanged);
            textBoxResultsColumn.Leave += new EventHandler(textBoxResultsColumn_Leave);
            // 
            // groupBoxSpatialReference
            // 
            groupBoxSpatialReference.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            groupBoxSpatialReference.Controls.Add(label1GeographyUnitComment);
            groupBoxSpatialReference.Controls.Add(comboBoxGeographyUnitIdentifier);
            groupBoxSpatialReference.Controls.Add(labelGeographyUnitIdentifier);
            groupBoxSpatialReference.Controls.Add(comboBoxSpatialReferenceOverlay);
            groupBoxSpatialReference.Location = new System.Drawing.Point(0, 0);
            groupBoxSpatialReference.Name = "groupBoxSpatialReference";
            groupBoxSpatialReference.Size = new System.Drawing.Size(322, 88);
            groupBoxSpatialReference.TabIndex = 0;
            groupBoxSpatialReference.TabStop = false;
            groupBoxSpatialReference.Text = "Spatial Reference";
            // 
            // label1GeographyUnitComment
            // 
            label1GeographyUnitComment.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            label1GeographyUnitComment.AutoSize = true;
            label1GeographyUnitComment.Location = new System.Drawing.Point(191, 57);
            label1GeographyUnitComment.Name = "label1GeographyUnitComment";
            label1GeographyUnitComment.Size = new System.Drawing.Size(91, 15);
            label1GeographyUnitComment.TabIndex = 8;
            label1GeographyUnitComment.Text = "(for CSV export)";
            label1GeographyUnitComment.Visible = false;
            // 
            // comboBoxGeographyUnitIdentifier
            // 
            comboBoxGeographyUnitIdentifier.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            comboBoxGeographyUnitIdentifier.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxGeographyUnitIdentifier.FormattingEnabled = true;
            comboBoxGeographyUnitIdentifier.Location = new System.Drawing.Point(67, 54);
            comboBoxGeographyUnitIdentifier.Name = "comboBoxGeographyUnitIdentifier";
            comboBoxGeographyUnitIdentifier.Size = new System.Drawing.Size(118, 23);
            comboBoxGeographyUnitIdentifier.TabIndex = 2;
            comboBoxGeographyUnitIdentifier.Visible = false;
            comboBoxGeographyUnitIdentifier.SelectedIndexChanged += new EventHandler(comboBoxGeographyUnitIdentifier_SelectedIndexChanged);
            // 
            // labelGeographyUnitIdentifier
            // 
            labelGeographyUnitIdentifier.AutoSize = true;
            labelGeographyUnitIdentifier.Location = new System.Drawing.Point(7, 57);
            labelGeographyUnitIdentifier.Name = "labelGeographyUnitIdentifier";
            labelGeographyUnitIdentifier.Size = new System.Drawing.Size(54, 15);
            labelGeographyUnitIdentifier.TabIndex = 1;
            labelGeographyUnitIdentifier.Text = "Identifier";
            labelGeographyUnitIdentifier.Visible = false;
            // 
            // comboBoxSpatialReferenceOverlay
            // 
            comboBoxSpatialReferenceOverlay.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            comboBoxSpatialReferenceOverlay.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxSpatialReferenceOverlay.FormattingEnabled = true;
            comboBoxSpatialReferenceOverlay.Location = new System.Drawing.Point(6, 22);
            comboBoxSpatialReferenceOverlay.Name = "comboBoxSpatialReferenceOverlay";
            comboBoxSpatialReferenceOverlay.Size = new System.Drawing.Size(310, 23);
            comboBoxSpatialReferenceOverlay.TabIndex = 0;
            comboBoxSpatialReferenceOverlay.SelectedIndexChanged += new EventHandler(comboBoxSpatialReferenceOverlay_SelectedIndexChanged);
            // 
            // wizardPageLifeRisk
            // 
            wizardPageLifeRisk.Controls.Add(groupBoxLifeRiskCalculation);
            wizardPageLifeRisk.Controls.Add(groupBoxLifeRiskData);
            wizardPageLifeRisk.Name = "wizardPageLifeRisk";
            wizardPageLifeRisk.NextPage = wizardPageTheme;
            wizardPageLifeRisk.Size = new System.Drawing.Size(333, 413);
            wizardPageLifeRisk.TabIndex = 1;
            wizardPageLifeRisk.Text = "Page Title";
            wizardPageLifeRisk.Commit += new EventHandler<WizardPageConfirmEventArgs>(wizardPageLifeRisk_Commit);
            wizardPageLifeRisk.Initialize += new EventHandler<WizardPageInitEventArgs>(wizardPageLifeRisk_Initialize);
            // 
            // groupBoxLifeRiskCalculation
            // 
            groupBoxLifeRiskCalculation.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            groupBoxLifeRiskCalculation.Controls.Add(radioButtonLifeRiskCalculationStandardDeviation);
            groupBoxLifeRiskCalculation.Controls.Add(comboBoxLifeRiskCalculationAttribute);
            groupBoxLifeRiskCalculation.Controls.Add(comboBoxLifeRiskCalculationArea);
            groupBoxLifeRiskCalculation.Controls.Add(radioButtonLifeRiskCalculationAttribute);
            groupBoxLifeRiskCalculation.Controls.Add(radioButtonLifeRiskCalculationArea);
            groupBoxLifeRiskCalculation.Controls.Add(radioButtonLifeRiskCalculationSum);
            groupBoxLifeRiskCalculation.Location = new System.Drawing.Point(0, 147);
            groupBoxLifeRiskCalculation.Name = "groupBoxLifeRiskCalculation";
            groupBoxLifeRiskCalculation.Size = new System.Drawing.Size(322, 146);
            groupBoxLifeRiskCalculation.TabIndex = 2;
            groupBoxLifeRiskCalculation.TabStop = false;
            groupBoxLifeRiskCalculation.Text = "Calculate per geography unit";
            // 
            // radioButtonLifeRiskCalculationStandardDeviation
            // 
            radioButtonLifeRiskCalculationStandardDeviation.AutoSize = true;
            radioButtonLifeRiskCalculationStandardDeviation.Location = new System.Drawing.Point(10, 121);
            radioButtonLifeRiskCalculationStandardDeviation.Name = "radioButtonLifeRiskCalculationStandardDeviation";
            radioButtonLifeRiskCalculationStandardDeviation.Size = new System.Drawing.Size(124, 19);
            radioButtonLifeRiskCalculationStandardDeviation.TabIndex = 5;
            radioButtonLifeRiskCalculationStandardDeviation.TabStop = true;
            radioButtonLifeRiskCalculationStandardDeviation.Text = "Standard deviation";
            radioButtonLifeRiskCalculationStandardDeviation.UseVisualStyleBackColor = true;
            radioButtonLifeRiskCalculationStandardDeviation.CheckedChanged += new EventHandler(radioButtonLifeRiskCalculationStandardDeviation_CheckedChanged);
            // 
            // comboBoxLifeRiskCalculationAttribute
            // 
            comboBoxLifeRiskCalculationAttribute.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            comboBoxLifeRiskCalculationAttribute.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxLifeRiskCalculationAttribute.Enabled = false;
            comboBoxLifeRiskCalculationAttribute.FormattingEnabled = true;
            comboBoxLifeRiskCalculationAttribute.Location = new System.Drawing.Point(143, 79);
            comboBoxLifeRiskCalculationAttribute.Name = "comboBoxLifeRiskCalculationAttribute";
            comboBoxLifeRiskCalculationAttribute.Size = new System.Drawing.Size(121, 23);
            comboBoxLifeRiskCalculationAttribute.TabIndex = 4;
            comboBoxLifeRiskCalculationAttribute.SelectedIndexChanged += new EventHandler(comboBoxLifeRiskCalculationAttribute_SelectedIndexChanged);
            // 
            // comboBoxLifeRiskCalculationArea
            // 
            comboBoxLifeRiskCalculationArea.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            comboBoxLifeRiskCalculationArea.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxLifeRiskCalculationArea.Enabled = false;
            comboBoxLifeRiskCalculationArea.FormattingEnabled = true;
            comboBoxLifeRiskCalculationArea.Items.AddRange(new object[] { "Mile", "KM" });
            comboBoxLifeRiskCalculationArea.Location = new System.Drawing.Point(143, 49);
            comboBoxLifeRiskCalculationArea.Name = "comboBoxLifeRiskCalculationArea";
            comboBoxLifeRiskCalculationArea.Size = new System.Drawing.Size(121, 23);
            comboBoxLifeRiskCalculationArea.TabIndex = 3;
            comboBoxLifeRiskCalculationArea.SelectedIndexChanged += new EventHandler(comboBoxLifeRiskCalculationArea_SelectedIndexChanged);
            // 
            // radioButtonLifeRiskCalculationAttribute
            // 
            radioButtonLifeRiskCalculationAttribute.AutoSize = true;
            radioButtonLifeRiskCalculationAttribute.Location = new System.Drawing.Point(10, 81);
            radioButtonLifeRiskCalculationAttribute.Name = "radioButtonLifeRiskCalculationAttribute";
            radioButtonLifeRiskCalculationAttribute.Size = new System.Drawing.Size(114, 19);
            radioButtonLifeRiskCalculationAttribute.TabIndex = 2;
            radioButtonLifeRiskCalculationAttribute.TabStop = true;
            radioButtonLifeRiskCalculationAttribute.Text = "By attribute - per";
            radioButtonLifeRiskCalculationAttribute.UseVisualStyleBackColor = true;
            radioButtonLifeRiskCalculationAttribute.CheckedChanged += new EventHandler(radioButtonLifeRiskCalculationAttribute_CheckedChanged);
            // 
            // radioButtonLifeRiskCalculationArea
            // 
            radioButtonLifeRiskCalculationArea.AutoSize = true;
            radioButtonLifeRiskCalculationArea.Location = new System.Drawing.Point(10, 50);
            radioButtonLifeRiskCalculationArea.Name = "radioButtonLifeRiskCalculationArea";
            radioButtonLifeRiskCalculationArea.Size = new System.Drawing.Size(129, 19);
            radioButtonLifeRiskCalculationArea.TabIndex = 1;
            radioButtonLifeRiskCalculationArea.TabStop = true;
            radioButtonLifeRiskCalculationArea.Text = "By area - per square";
            radioButtonLifeRiskCalculationArea.UseVisualStyleBackColor = true;
            radioButtonLifeRiskCalculationArea.CheckedChanged += new EventHandler(radioButtonLifeRiskCalculationArea_CheckedChanged);
            // 
            // radioButtonLifeRiskCalculationSum
            // 
            radioButtonLifeRiskCalculationSum.AutoSize = true;
            radioButtonLifeRiskCalculationSum.Location = new System.Drawing.Point(10, 22);
            radioButtonLifeRiskCalculationSum.Name = "radioButtonLifeRiskCalculationSum";
            radioButtonLifeRiskCalculationSum.Size = new System.Drawing.Size(49, 19);
            radioButtonLifeRiskCalculationSum.TabIndex = 0;
            radioButtonLifeRiskCalculationSum.TabStop = true;
            radioButtonLifeRiskCalculationSum.Text = "Sum";
            radioButtonLifeRiskCalculationSum.UseVisualStyleBackColor = true;
            radioButtonLifeRiskCalculationSum.CheckedChanged += new EventHandler(radioButtonLifeRiskCalculationSum_CheckedChanged);
            // 
            // groupBoxLifeRiskData
            // 
            groupBoxLifeRiskData.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            groupBoxLifeRiskData.Controls.Add(textBoxLifeRiskRescues);
            groupBoxLifeRiskData.Controls.Add(textBoxLifeRiskCasualties);
            groupBoxLifeRiskData.Controls.Add(textBoxLifeRiskFatalities);
            groupBoxLifeRiskData.Controls.Add(checkBoxLifeRiskRescues);
            groupBoxLifeRiskData.Controls.Add(checkBoxLifeRiskCasualties);
            groupBoxLifeRiskData.Controls.Add(checkBoxLifeRiskFatalities);
            groupBoxLifeRiskData.Controls.Add(labelLifeRiskRescues);
            groupBoxLifeRiskData.Controls.Add(labelLifeRiskCasualties);
            groupBoxLifeRiskData.Controls.Add(labelLifeRiskFatalities);
            groupBoxLifeRiskData.Controls.Add(labelLifeRiskOverlay);
            groupBoxLifeRiskData.Controls.Add(comboBoxLifeRiskRescues);
            groupBoxLifeRiskData.Controls.Add(comboBoxLifeRiskCasualties);
            groupBoxLifeRiskData.Controls.Add(comboBoxLifeRiskFatalities);
            groupBoxLifeRiskData.Controls.Add(comboBoxLifeRiskOverlay);
            groupBoxLifeRiskData.Location = new System.Drawing.Point(0, 0);
            groupBoxLifeRiskData.Name = "groupBoxLifeRiskData";
            groupBoxLifeRiskData.Size = new System.Drawing.Size(322, 140);
            groupBoxLifeRiskData.TabIndex = 1;
            groupBoxLifeRiskData.TabStop = false;
            groupBoxLifeRiskData.Text = "Incident Data";
            // 
            // textBoxLifeRiskRescues
            // 
            textBoxLifeRiskRescues.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            textBoxLifeRiskRescues.Enabled = false;
            textBoxLifeRiskRescues.Location = new System.Drawing.Point(280, 109);
            textBoxLifeRiskRescues.Name = "textBoxLifeRiskRescues";
            textBoxLifeRiskRescues.Size = new System.Drawing.Size(33, 23);
            textBoxLifeRiskRescues.TabIndex = 12;
            textBoxLifeRiskRescues.Text = "1.0";
            // 
            // textBoxLifeRiskCasualties
            // 
            textBoxLifeRiskCasualties.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            textBoxLifeRiskCasualties.Enabled = false;
            textBoxLifeRiskCasualties.Location = new System.Drawing.Point(280, 80);
            textBoxLifeRiskCasualties.Name = "textBoxLifeRiskCasualties";
            textBoxLifeRiskCasualties.Size = new System.Drawing.Size(33, 23);
            textBoxLifeRiskCasualties.TabIndex = 11;
            textBoxLifeRiskCasualties.Text = "1.0";
            // 
            // textBoxLifeRiskFatalities
            // 
            textBoxLifeRiskFatalities.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            textBoxLifeRiskFatalities.Enabled = false;
            textBoxLifeRiskFatalities.Location = new System.Drawing.Point(280, 51);
            textBoxLifeRiskFatalities.Name = "textBoxLifeRiskFatalities";
            textBoxLifeRiskFatalities.Size = new System.Drawing.Size(33, 23);
            textBoxLifeRiskFatalities.TabIndex = 1;
            textBoxLifeRiskFatalities.Text = "100";
            // 
            // checkBoxLifeRiskRescues
            // 
            checkBoxLifeRiskRescues.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            checkBoxLifeRiskRescues.AutoSize = true;
            checkBoxLifeRiskRescues.Location = new System.Drawing.Point(200, 111);
            checkBoxLifeRiskRescues.Name = "checkBoxLifeRiskRescues";
            checkBoxLifeRiskRescues.Size = new System.Drawing.Size(78, 19);
            checkBoxLifeRiskRescues.TabIndex = 10;
            checkBoxLifeRiskRescues.Text = "weight by";
            checkBoxLifeRiskRescues.UseVisualStyleBackColor = true;
            checkBoxLifeRiskRescues.CheckedChanged += new EventHandler(checkBoxLifeRiskRescues_CheckedChanged);
            // 
            // checkBoxLifeRiskCasualties
            // 
            checkBoxLifeRiskCasualties.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            checkBoxLifeRiskCasualties.AutoSize = true;
            checkBoxLifeRiskCasualties.Location = new System.Drawing.Point(200, 82);
            checkBoxLifeRiskCasualties.Name = "checkBoxLifeRiskCasualties";
            checkBoxLifeRiskCasualties.Size = new System.Drawing.Size(78, 19);
            checkBoxLifeRiskCasualties.TabIndex = 9;
            checkBoxLifeRiskCasualties.Text = "weight by";
            checkBoxLifeRiskCasualties.UseVisualStyleBackColor = true;
            checkBoxLifeRiskCasualties.CheckedChanged += new EventHandler(checkBoxLifeRiskCasualties_CheckedChanged);
            // 
            // checkBoxLifeRiskFatalities
            // 
            checkBoxLifeRiskFatalities.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            checkBoxLifeRiskFatalities.AutoSize = true;
            checkBoxLifeRiskFatalities.Location = new System.Drawing.Point(200, 53);
            checkBoxLifeRiskFatalities.Name = "checkBoxLifeRiskFatalities";
            checkBoxLifeRiskFatalities.Size = new System.Drawing.Size(78, 19);
            checkBoxLifeRiskFatalities.TabIndex = 8;
            checkBoxLifeRiskFatalities.Text = "weight by";
            checkBoxLifeRiskFatalities.UseVisualStyleBackColor = true;
            checkBoxLifeRiskFatalities.CheckedChanged += new EventHandler(checkBoxLifeRiskFatalities_CheckedChanged);
            // 
            // labelLifeRiskRescues
            // 
            labelLifeRiskRescues.AutoSize = true;
            labelLifeRiskRescues.Location = new System.Drawing.Point(7, 112);
            labelLifeRiskRescues.Name = "labelLifeRiskRescues";
            labelLifeRiskRescues.Size = new System.Drawing.Size(49, 15);
            labelLifeRiskRescues.TabIndex = 7;
            labelLifeRiskRescues.Text = "Rescues";
            // 
            // labelLifeRiskCasualties
            // 
            labelLifeRiskCasualties.AutoSize = true;
            labelLifeRiskCasualties.Location = new System.Drawing.Point(7, 83);
            labelLifeRiskCasualties.Name = "labelLifeRiskCasualties";
            labelLifeRiskCasualties.Size = new System.Drawing.Size(60, 15);
            labelLifeRiskCasualties.TabIndex = 6;
            labelLifeRiskCasualties.Text = "Casualties";
            // 
            // labelLifeRiskFatalities
            // 
            labelLifeRiskFatalities.AutoSize = true;
            labelLifeRiskFatalities.Location = new System.Drawing.Point(7, 54);
            labelLifeRiskFatalities.Name = "labelLifeRiskFatalities";
            labelLifeRiskFatalities.Size = new System.Drawing.Size(53, 15);
            labelLifeRiskFatalities.TabIndex = 5;
            labelLifeRiskFatalities.Text = "Fatalities";
            // 
            // labelLifeRiskOverlay
            // 
            labelLifeRiskOverlay.AutoSize = true;
            labelLifeRiskOverlay.Location = new System.Drawing.Point(7, 26);
            labelLifeRiskOverlay.Name = "labelLifeRiskOverlay";
            labelLifeRiskOverlay.Size = new System.Drawing.Size(47, 15);
            labelLifeRiskOverlay.TabIndex = 4;
            labelLifeRiskOverlay.Text = "Overlay";
            // 
            // comboBoxLifeRiskRescues
            // 
            comboBoxLifeRiskRescues.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            comboBoxLifeRiskRescues.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxLifeRiskRescues.FormattingEnabled = true;
            comboBoxLifeRiskRescues.Location = new System.Drawing.Point(76, 109);
            comboBoxLifeRiskRescues.Name = "comboBoxLifeRiskRescues";
            comboBoxLifeRiskRescues.Size = new System.Drawing.Size(118, 23);
            comboBoxLifeRiskRescues.TabIndex = 3;
            // 
            // comboBoxLifeRiskCasualties
            // 
            comboBoxLifeRiskCasualties.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            comboBoxLifeRiskCasualties.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxLifeRiskCasualties.FormattingEnabled = true;
            comboBoxLifeRiskCasualties.Location = new System.Drawing.Point(76, 80);
            comboBoxLifeRiskCasualties.Name = "comboBoxLifeRiskCasualties";
            comboBoxLifeRiskCasualties.Size = new System.Drawing.Size(118, 23);
            comboBoxLifeRiskCasualties.TabIndex = 2;
            // 
            // comboBoxLifeRiskFatalities
            // 
            comboBoxLifeRiskFatalities.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            comboBoxLifeRiskFatalities.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxLifeRiskFatalities.FormattingEnabled = true;
            comboBoxLifeRiskFatalities.Location = new System.Drawing.Point(76, 51);
            comboBoxLifeRiskFatalities.Name = "comboBoxLifeRiskFatalities";
            comboBoxLifeRiskFatalities.Size = new System.Drawing.Size(118, 23);
            comboBoxLifeRiskFatalities.TabIndex = 1;
            // 
            // comboBoxLifeRiskOverlay
            // 
            comboBoxLifeRiskOverlay.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            comboBoxLifeRiskOverlay.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxLifeRiskOverlay.FormattingEnabled = true;
            comboBoxLifeRiskOverlay.Location = new System.Drawing.Point(76, 22);
            comboBoxLifeRiskOverlay.Name = "comboBoxLifeRiskOverlay";
            comboBoxLifeRiskOverlay.Size = new System.Drawing.Size(237, 23);
            comboBoxLifeRiskOverlay.TabIndex = 0;
            comboBoxLifeRiskOverlay.SelectedIndexChanged += new EventHandler(comboBoxLifeRiskOverlay_SelectedIndexChanged);
            // 
            // wizardPageTheme
            // 
            wizardPageTheme.Controls.Add(buttonSaveQuery);
            wizardPageTheme.Controls.Add(groupBoxTheme);
            wizardPageTheme.Name = "wizardPageTheme";
            wizardPageTheme.Size = new System.Drawing.Size(333, 413);
            wizardPageTheme.TabIndex = 6;
            wizardPageTheme.Text = "Page Title";
            wizardPageTheme.Commit += new EventHandler<WizardPageConfirmEventArgs>(wizardPageTheme_Commit);
            wizardPageTheme.Initialize += new EventHandler<WizardPageInitEventArgs>(wizardPageTheme_Initialize);
            // 
            // buttonSaveQuery
            // 
            buttonSaveQuery.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            buttonSaveQuery.Enabled = false;
            buttonSaveQuery.Location = new System.Drawing.Point(220, 372);
            buttonSaveQuery.Name = "buttonSaveQuery";
            buttonSaveQuery.Size = new System.Drawing.Size(102, 26);
            buttonSaveQuery.TabIndex = 3;
            buttonSaveQuery.Text = "Save Risk Model";
            buttonSaveQuery.UseVisualStyleBackColor = true;
            buttonSaveQuery.Click += new EventHandler(buttonSaveQuery_Click);
            // 
            // groupBoxTheme
            // 
            groupBoxTheme.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            groupBoxTheme.Controls.Add(buttonThemeOptions);
            groupBoxTheme.Controls.Add(checkBoxIgnoreZeroValues);
            groupBoxTheme.Controls.Add(comboBoxDivisions);
            groupBoxTheme.Controls.Add(dataGridViewTheme);
            groupBoxTheme.Controls.Add(comboBoxThemes);
            groupBoxTheme.Location = new System.Drawing.Point(0, 0);
            groupBoxTheme.Name = "groupBoxTheme";
            groupBoxTheme.Size = new System.Drawing.Size(322, 355);
            groupBoxTheme.TabIndex = 2;
            groupBoxTheme.TabStop = false;
            groupBoxTheme.Text = "Theme";
            // 
            // buttonThemeOptions
            // 
            buttonThemeOptions.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            buttonThemeOptions.Location = new System.Drawing.Point(6, 323);
            buttonThemeOptions.Name = "buttonThemeOptions";
            buttonThemeOptions.Size = new System.Drawing.Size(64, 26);
            buttonThemeOptions.TabIndex = 4;
            buttonThemeOptions.Text = "Options";
            buttonThemeOptions.UseVisualStyleBackColor = true;
            buttonThemeOptions.Click += new EventHandler(buttonThemeOptions_Click);
            // 
            // checkBoxIgnoreZeroValues
            // 
            checkBoxIgnoreZeroValues.AutoSize = true;
            checkBoxIgnoreZeroValues.Location = new System.Drawing.Point(6, 297);
            checkBoxIgnoreZeroValues.Name = "checkBoxIgnoreZeroValues";
            checkBoxIgnoreZeroValues.Size = new System.Drawing.Size(121, 19);
            checkBoxIgnoreZeroValues.TabIndex = 3;
            checkBoxIgnoreZeroValues.Text = "Ignore zero values";
            checkBoxIgnoreZeroValues.UseVisualStyleBackColor = true;
            checkBoxIgnoreZeroValues.CheckedChanged += new EventHandler(checkBoxIgnoreZeroValues_CheckedChanged);
            // 
            // comboBoxDivisions
            // 
            comboBoxDivisions.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            comboBoxDivisions.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxDivisions.FormattingEnabled = true;
            comboBoxDivisions.Items.AddRange(new object[] { "Equal Range", "Equal Count", "Percentiles" });
            comboBoxDivisions.Location = new System.Drawing.Point(6, 53);
            comboBoxDivisions.Name = "comboBoxDivisions";
            comboBoxDivisions.Size = new System.Drawing.Size(310, 23);
            comboBoxDivisions.TabIndex = 5;
            comboBoxDivisions.SelectedIndexChanged += new EventHandler(comboBoxDivisions_SelectedIndexChanged);
            // 
            // dataGridViewTheme
            // 
            dataGridViewTheme.AllowUserToAddRows = false;
            dataGridViewTheme.AllowUserToDeleteRows = false;
            dataGridViewTheme.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            dataGridViewTheme.BackgroundColor = System.Drawing.SystemColors.Window;
            dataGridViewTheme.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            dataGridViewTheme.Columns.AddRange(new DataGridViewColumn[] { ColumnBand, ColumnMin, ColumnMax, ColumnPercent, ColumnCount });
            dataGridViewTheme.Location = new System.Drawing.Point(6, 85);
            dataGridViewTheme.Name = "dataGridViewTheme";
            dataGridViewTheme.RowHeadersVisible = false;
            dataGridViewTheme.Size = new System.Drawing.Size(310, 206);
            dataGridViewTheme.TabIndex = 2;
            dataGridViewTheme.CellValueChanged += new DataGridViewCellEventHandler(dataGridViewTheme_CellValueChanged);
            // 
            // ColumnBand
            // 
            ColumnBand.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
            ColumnBand.HeaderText = "Band";
            ColumnBand.Name = "ColumnBand";
            ColumnBand.ReadOnly = true;
            ColumnBand.SortMode = DataGridViewColumnSortMode.NotSortable;
            ColumnBand.Width = 40;
            // 
            // ColumnMin
            // 
            ColumnMin.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
            ColumnMin.HeaderText = ">=Min";
            ColumnMin.Name = "ColumnMin";
            ColumnMin.SortMode = DataGridViewColumnSortMode.NotSortable;
            ColumnMin.Width = 50;
            // 
            // ColumnMax
            // 
            ColumnMax.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
            ColumnMax.HeaderText = "<Max";
            ColumnMax.Name = "ColumnMax";
            ColumnMax.ReadOnly = true;
            ColumnMax.SortMode = DataGridViewColumnSortMode.NotSortable;
            ColumnMax.Width = 44;
            // 
            // ColumnPercent
            // 
            ColumnPercent.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
            ColumnPercent.HeaderText = "%";
            ColumnPercent.Name = "ColumnPercent";
            ColumnPercent.ReadOnly = true;
            ColumnPercent.SortMode = DataGridViewColumnSortMode.NotSortable;
            ColumnPercent.Width = 23;
            // 
            // ColumnCount
            // 
            ColumnCount.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
            ColumnCount.HeaderText = "#";
            ColumnCount.Name = "ColumnCount";
            ColumnCount.ReadOnly = true;
            ColumnCount.SortMode = DataGridViewColumnSortMode.NotSortable;
            ColumnCount.Width = 20;
            // 
            // comboBoxThemes
            // 
            comboBoxThemes.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            comboBoxThemes.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxThemes.FormattingEnabled = true;
            comboBoxThemes.Location = new System.Drawing.Point(6, 22);
            comboBoxThemes.Name = "comboBoxThemes";
            comboBoxThemes.Size = new System.Drawing.Size(310, 23);
            comboBoxThemes.TabIndex = 0;
            comboBoxThemes.SelectedIndexChanged += new EventHandler(comboBoxThemes_SelectedIndexChanged);
            // 
            // wizardPageAttributeRisk
            // 
            wizardPageAttributeRisk.Controls.Add(groupBox1);
            wizardPageAttributeRisk.Name = "wizardPageAttributeRisk";
            wizardPageAttributeRisk.NextPage = wizardPageTheme;
            wizardPageAttributeRisk.Size = new System.Drawing.Size(333, 413);
            wizardPageAttributeRisk.TabIndex = 2;
            wizardPageAttributeRisk.Text = "Page Title";
            wizardPageAttributeRisk.Commit += new EventHandler<WizardPageConfirmEventArgs>(wizardPageAttributeRisk_Commit);
            wizardPageAttributeRisk.Initialize += new EventHandler<WizardPageInitEventArgs>(wizardPageAttributeRisk_Initialize);
            // 
            // groupBox1
            // 
            groupBox1.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            groupBox1.Controls.Add(label10);
            groupBox1.Controls.Add(comboBoxAttributeRiskAttribute3);
            groupBox1.Controls.Add(label9);
            groupBox1.Controls.Add(comboBoxAttributeRiskAttribute2);
            groupBox1.Controls.Add(dataGridViewAttributeRisk);
            groupBox1.Controls.Add(checkBoxAttributeRiskRelativeValues);
            groupBox1.Controls.Add(label3);
            groupBox1.Controls.Add(comboBoxAttributeRiskAttribute);
            groupBox1.Controls.Add(label2);
            groupBox1.Controls.Add(comboBoxAttributeRiskOverlay);
            groupBox1.Location = new System.Drawing.Point(0, 0);
            groupBox1.Name = "groupBox1";
            groupBox1.Size = new System.Drawing.Size(322, 410);
            groupBox1.TabIndex = 5;
            groupBox1.TabStop = false;
            groupBox1.Text = "Attributed Data";
            // 
            // label10
            // 
            label10.AutoSize = true;
            label10.Location = new System.Drawing.Point(7, 112);
            label10.Name = "label10";
            label10.Size = new System.Drawing.Size(63, 15);
            label10.TabIndex = 13;
            label10.Text = "Attribute 3";
            // 
            // comboBoxAttributeRiskAttribute3
            // 
            comboBoxAttributeRiskAttribute3.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            comboBoxAttributeRiskAttribute3.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxAttributeRiskAttribute3.Enabled = false;
            comboBoxAttributeRiskAttribute3.FormattingEnabled = true;
            comboBoxAttributeRiskAttribute3.Location = new System.Drawing.Point(76, 109);
            comboBoxAttributeRiskAttribute3.Name = "comboBoxAttributeRiskAttribute3";
            comboBoxAttributeRiskAttribute3.Size = new System.Drawing.Size(237, 23);
            comboBoxAttributeRiskAttribute3.TabIndex = 12;
            comboBoxAttributeRiskAttribute3.SelectedIndexChanged += new EventHandler(comboBoxAttributeRiskAttribute3_SelectedIndexChanged);
            // 
            // label9
            // 
            label9.AutoSize = true;
            label9.Location = new System.Drawing.Point(7, 83);
            label9.Name = "label9";
            label9.Size = new System.Drawing.Size(63, 15);
            label9.TabIndex = 11;
            label9.Text = "Attribute 2";
            // 
            // comboBoxAttributeRiskAttribute2
            // 
            comboBoxAttributeRiskAttribute2.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            comboBoxAttributeRiskAttribute2.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxAttributeRiskAttribute2.Enabled = false;
            comboBoxAttributeRiskAttribute2.FormattingEnabled = true;
            comboBoxAttributeRiskAttribute2.Location = new System.Drawing.Point(76, 80);
            comboBoxAttributeRiskAttribute2.Name = "comboBoxAttributeRiskAttribute2";
            comboBoxAttributeRiskAttribute2.Size = new System.Drawing.Size(237, 23);
            comboBoxAttributeRiskAttribute2.TabIndex = 10;
            comboBoxAttributeRiskAttribute2.SelectedIndexChanged += new EventHandler(comboBoxAttributeRiskAttribute2_SelectedIndexChanged);
            // 
            // dataGridViewAttributeRisk
            // 
            dataGridViewAttributeRisk.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            dataGridViewAttributeRisk.BackgroundColor = System.Drawing.SystemColors.Window;
            dataGridViewAttributeRisk.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            dataGridViewAttributeRisk.Columns.AddRange(new DataGridViewColumn[] { AttributeValue, AttributeValue2, AttributeValue3, RelativeValue });
            dataGridViewAttributeRisk.Enabled = false;
            dataGridViewAttributeRisk.Location = new System.Drawing.Point(10, 164);
            dataGridViewAttributeRisk.Name = "dataGridViewAttributeRisk";
            dataGridViewAttributeRisk.Size = new System.Drawing.Size(303, 240);
            dataGridViewAttributeRisk.TabIndex = 9;
            dataGridViewAttributeRisk.CellValidating += new DataGridViewCellValidatingEventHandler(dataGridViewAttributeRisk_CellValidating);
            dataGridViewAttributeRisk.DataError += new DataGridViewDataErrorEventHandler(dataGridViewAttributeRisk_DataError);
            dataGridViewAttributeRisk.EditingControlShowing += new DataGridViewEditingControlShowingEventHandler(dataGridViewAttributeRisk_EditingControlShowing);
            // 
            // AttributeValue
            // 
            AttributeValue.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            AttributeValue.HeaderText = "Value";
            AttributeValue.Name = "AttributeValue";
            AttributeValue.Sorted = true;
            // 
            // AttributeValue2
            // 
            AttributeValue2.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            AttributeValue2.HeaderText = "Value2";
            AttributeValue2.Name = "AttributeValue2";
            AttributeValue2.Sorted = true;
            AttributeValue2.Visible = false;
            // 
            // AttributeValue3
            // 
            AttributeValue3.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            AttributeValue3.HeaderText = "Value3";
            AttributeValue3.Name = "AttributeValue3";
            AttributeValue3.Sorted = true;
            AttributeValue3.Visible = false;
            // 
            // RelativeValue
            // 
            RelativeValue.HeaderText = "≡  (value)";
            RelativeValue.Name = "RelativeValue";
            RelativeValue.Width = 80;
            // 
            // checkBoxAttributeRiskRelativeValues
            // 
            checkBoxAttributeRiskRelativeValues.AutoSize = true;
            checkBoxAttributeRiskRelativeValues.Checked = true;
            checkBoxAttributeRiskRelativeValues.CheckState = CheckState.Checked;
            checkBoxAttributeRiskRelativeValues.Enabled = false;
            checkBoxAttributeRiskRelativeValues.Location = new System.Drawing.Point(76, 139);
            checkBoxAttributeRiskRelativeValues.Name = "checkBoxAttributeRiskRelativeValues";
            checkBoxAttributeRiskRelativeValues.Size = new System.Drawing.Size(186, 19);
            checkBoxAttributeRiskRelativeValues.TabIndex = 8;
            checkBoxAttributeRiskRelativeValues.Text = "Apply relative values (weights)";
            checkBoxAttributeRiskRelativeValues.UseVisualStyleBackColor = true;
            checkBoxAttributeRiskRelativeValues.CheckedChanged += new EventHandler(checkBoxAttributeRiskRelativeValues_CheckedChanged);
            // 
            // label3
            // 
            label3.AutoSize = true;
            label3.Location = new System.Drawing.Point(7, 54);
            label3.Name = "label3";
            label3.Size = new System.Drawing.Size(54, 15);
            label3.TabIndex = 7;
            label3.Text = "Attribute";
            // 
            // comboBoxAttributeRiskAttribute
            // 
            comboBoxAttributeRiskAttribute.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            comboBoxAttributeRiskAttribute.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxAttributeRiskAttribute.Enabled = false;
            comboBoxAttributeRiskAttribute.FormattingEnabled = true;
            comboBoxAttributeRiskAttribute.Location = new System.Drawing.Point(76, 51);
            comboBoxAttributeRiskAttribute.Name = "comboBoxAttributeRiskAttribute";
            comboBoxAttributeRiskAttribute.Size = new System.Drawing.Size(237, 23);
            comboBoxAttributeRiskAttribute.TabIndex = 6;
            comboBoxAttributeRiskAttribute.SelectedIndexChanged += new EventHandler(comboBoxAttributeRiskAttribute_SelectedIndexChanged);
            // 
            // label2
            // 
            label2.AutoSize = true;
            label2.Location = new System.Drawing.Point(7, 26);
            label2.Name = "label2";
            label2.Size = new System.Drawing.Size(47, 15);
            label2.TabIndex = 4;
            label2.Text = "Overlay";
            // 
            // comboBoxAttributeRiskOverlay
            // 
            comboBoxAttributeRiskOverlay.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            comboBoxAttributeRiskOverlay.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxAttributeRiskOverlay.FormattingEnabled = true;
            comboBoxAttributeRiskOverlay.Location = new System.Drawing.Point(76, 22);
            comboBoxAttributeRiskOverlay.Name = "comboBoxAttributeRiskOverlay";
            comboBoxAttributeRiskOverlay.Size = new System.Drawing.Size(237, 23);
            comboBoxAttributeRiskOverlay.TabIndex = 0;
            comboBoxAttributeRiskOverlay.SelectedIndexChanged += new EventHandler(comboBoxAttributeRiskOverlay_SelectedIndexChanged);
            // 
            // wizardPageAttributeRiskPlus
            // 
            wizardPageAttributeRiskPlus.Controls.Add(groupBox4);
            wizardPageAttributeRiskPlus.Controls.Add(groupBox3);
            wizardPageAttributeRiskPlus.Name = "wizardPageAttributeRiskPlus";
            wizardPageAttributeRiskPlus.NextPage = wizardPageTheme;
            wizardPageAttributeRiskPlus.Size = new System.Drawing.Size(333, 413);
            wizardPageAttributeRiskPlus.TabIndex = 7;
            wizardPageAttributeRiskPlus.Text = "Page Title";
            wizardPageAttributeRiskPlus.Commit += new EventHandler<WizardPageConfirmEventArgs>(wizardPageAttributeRiskPlus_Commit);
            wizardPageAttributeRiskPlus.Initialize += new EventHandler<WizardPageInitEventArgs>(wizardPageAttributeRiskPlus_Initialize);
            // 
            // groupBox4
            // 
            groupBox4.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            groupBox4.Controls.Add(dataGridViewItemDataTests);
            groupBox4.Location = new System.Drawing.Point(5, 213);
            groupBox4.Name = "groupBox4";
            groupBox4.Size = new System.Drawing.Size(322, 197);
            groupBox4.TabIndex = 1;
            groupBox4.TabStop = false;
            groupBox4.Text = "Items' Data Tests";
            // 
            // dataGridViewItemDataTests
            // 
            dataGridViewItemDataTests.BackgroundColor = System.Drawing.SystemColors.Window;
            dataGridViewItemDataTests.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            dataGridViewItemDataTests.Columns.AddRange(new DataGridViewColumn[] { dataGridViewTextBoxColumn1 });
            dataGridViewItemDataTests.Dock = DockStyle.Fill;
            dataGridViewItemDataTests.Location = new System.Drawing.Point(3, 19);
            dataGridViewItemDataTests.MultiSelect = false;
            dataGridViewItemDataTests.Name = "dataGridViewItemDataTests";
            dataGridViewItemDataTests.Size = new System.Drawing.Size(316, 175);
            dataGridViewItemDataTests.TabIndex = 9;
            dataGridViewItemDataTests.CellValidating += new DataGridViewCellValidatingEventHandler(dataGridViewItemDataTests_CellValidating);
            dataGridViewItemDataTests.EditingControlShowing += new DataGridViewEditingControlShowingEventHandler(dataGridViewItemDataTests_EditingControlShowing);
            // 
            // dataGridViewTextBoxColumn1
            // 
            dataGridViewTextBoxColumn1.HeaderText = "≡  (value)";
            dataGridViewTextBoxColumn1.Name = "dataGridViewTextBoxColumn1";
            dataGridViewTextBoxColumn1.Width = 80;
            // 
            // groupBox3
            // 
            groupBox3.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            groupBox3.Controls.Add(dataGridViewOverlays);
            groupBox3.Controls.Add(checkBoxAttributeRiskPlusRelativeValues);
            groupBox3.Location = new System.Drawing.Point(5, 2);
            groupBox3.Name = "groupBox3";
            groupBox3.Size = new System.Drawing.Size(322, 205);
            groupBox3.TabIndex = 6;
            groupBox3.TabStop = false;
            groupBox3.Text = "Overlays and Attributes";
            // 
            // dataGridViewOverlays
            // 
            dataGridViewOverlays.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            dataGridViewOverlays.BackgroundColor = System.Drawing.SystemColors.Window;
            dataGridViewOverlays.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            dataGridViewOverlays.Columns.AddRange(new DataGridViewColumn[] { Overlay, Alias, Attribute });
            dataGridViewOverlays.Location = new System.Drawing.Point(3, 22);
            dataGridViewOverlays.MultiSelect = false;
            dataGridViewOverlays.Name = "dataGridViewOverlays";
            dataGridViewOverlays.Size = new System.Drawing.Size(316, 153);
            dataGridViewOverlays.TabIndex = 13;
            dataGridViewOverlays.CellValueChanged += new DataGridViewCellEventHandler(dataGridViewOverlays_CellValueChanged);
            dataGridViewOverlays.DataError += new DataGridViewDataErrorEventHandler(dataGridViewOverlays_DataError);
            dataGridViewOverlays.RowsAdded += new DataGridViewRowsAddedEventHandler(dataGridViewOverlays_RowsAdded);
            dataGridViewOverlays.RowsRemoved += new DataGridViewRowsRemovedEventHandler(dataGridViewOverlays_RowsRemoved);
            // 
            // Overlay
            // 
            Overlay.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            Overlay.HeaderText = "Overlay";
            Overlay.Name = "Overlay";
            // 
            // Alias
            // 
            dataGridViewCellStyle1.Alignment = DataGridViewContentAlignment.MiddleCenter;
            Alias.DefaultCellStyle = dataGridViewCellStyle1;
            Alias.HeaderText = "as";
            Alias.Name = "Alias";
            Alias.ReadOnly = true;
            Alias.Visible = false;
            Alias.Width = 28;
            // 
            // Attribute
            // 
            Attribute.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            Attribute.HeaderText = "Attribute";
            Attribute.Name = "Attribute";
            // 
            // checkBoxAttributeRiskPlusRelativeValues
            // 
            checkBoxAttributeRiskPlusRelativeValues.AutoSize = true;
            checkBoxAttributeRiskPlusRelativeValues.Checked = true;
            checkBoxAttributeRiskPlusRelativeValues.CheckState = CheckState.Checked;
            checkBoxAttributeRiskPlusRelativeValues.Location = new System.Drawing.Point(76, 181);
            checkBoxAttributeRiskPlusRelativeValues.Name = "checkBoxAttributeRiskPlusRelativeValues";
            checkBoxAttributeRiskPlusRelativeValues.Size = new System.Drawing.Size(186, 19);
            checkBoxAttributeRiskPlusRelativeValues.TabIndex = 8;
            checkBoxAttributeRiskPlusRelativeValues.Text = "Apply relative values (weights)";
            checkBoxAttributeRiskPlusRelativeValues.UseVisualStyleBackColor = true;
            checkBoxAttributeRiskPlusRelativeValues.CheckedChanged += new EventHandler(checkBoxAttributeRiskPlusRelativeValues_CheckedChanged);
            // 
            // wizardPageQuantityRisk
            // 
            wizardPageQuantityRisk.Controls.Add(groupBoxQuantityRisk);
            wizardPageQuantityRisk.Controls.Add(groupBoxQuantityRiskCalculation);
            wizardPageQuantityRisk.Name = "wizardPageQuantityRisk";
            wizardPageQuantityRisk.NextPage = wizardPageTheme;
            wizardPageQuantityRisk.Size = new System.Drawing.Size(333, 413);
            wizardPageQuantityRisk.TabIndex = 3;
            wizardPageQuantityRisk.Text = "Page Title";
            wizardPageQuantityRisk.Commit += new EventHandler<WizardPageConfirmEventArgs>(wizardPageQuantityRisk_Commit);
            wizardPageQuantityRisk.Initialize += new EventHandler<WizardPageInitEventArgs>(wizardPageQuantityRisk_Initialize);
            // 
            // groupBoxQuantityRisk
            // 
            groupBoxQuantityRisk.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            groupBoxQuantityRisk.Controls.Add(label6);
            groupBoxQuantityRisk.Controls.Add(comboBoxQuantityRiskOverlay);
            groupBoxQuantityRisk.Location = new System.Drawing.Point(0, 0);
            groupBoxQuantityRisk.Name = "groupBoxQuantityRisk";
            groupBoxQuantityRisk.Size = new System.Drawing.Size(322, 57);
            groupBoxQuantityRisk.TabIndex = 4;
            groupBoxQuantityRisk.TabStop = false;
            groupBoxQuantityRisk.Text = "Data to quantify";
            // 
            // label6
            // 
            label6.AutoSize = true;
            label6.Location = new System.Drawing.Point(7, 26);
            label6.Name = "label6";
            label6.Size = new System.Drawing.Size(47, 15);
            label6.TabIndex = 4;
            label6.Text = "Overlay";
            // 
            // comboBoxQuantityRiskOverlay
            // 
            comboBoxQuantityRiskOverlay.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            comboBoxQuantityRiskOverlay.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxQuantityRiskOverlay.FormattingEnabled = true;
            comboBoxQuantityRiskOverlay.Location = new System.Drawing.Point(76, 22);
            comboBoxQuantityRiskOverlay.Name = "comboBoxQuantityRiskOverlay";
            comboBoxQuantityRiskOverlay.Size = new System.Drawing.Size(237, 23);
            comboBoxQuantityRiskOverlay.TabIndex = 0;
            comboBoxQuantityRiskOverlay.SelectedIndexChanged += new EventHandler(comboBoxQuantityRiskOverlay_SelectedIndexChanged);
            // 
            // groupBoxQuantityRiskCalculation
            // 
            groupBoxQuantityRiskCalculation.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            groupBoxQuantityRiskCalculation.Controls.Add(comboBoxQuantityRiskAttribute);
            groupBoxQuantityRiskCalculation.Controls.Add(comboBoxQuantityRiskArea);
            groupBoxQuantityRiskCalculation.Controls.Add(radioButtonQuantityRiskAttribute);
            groupBoxQuantityRiskCalculation.Controls.Add(radioButtonQuantityRiskArea);
            groupBoxQuantityRiskCalculation.Controls.Add(radioButtonQuantityRiskCount);
            groupBoxQuantityRiskCalculation.Location = new System.Drawing.Point(0, 61);
            groupBoxQuantityRiskCalculation.Name = "groupBoxQuantityRiskCalculation";
            groupBoxQuantityRiskCalculation.Size = new System.Drawing.Size(322, 111);
            groupBoxQuantityRiskCalculation.TabIndex = 3;
            groupBoxQuantityRiskCalculation.TabStop = false;
            groupBoxQuantityRiskCalculation.Text = "Calculate per geography unit";
            // 
            // comboBoxQuantityRiskAttribute
            // 
            comboBoxQuantityRiskAttribute.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            comboBoxQuantityRiskAttribute.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxQuantityRiskAttribute.Enabled = false;
            comboBoxQuantityRiskAttribute.FormattingEnabled = true;
            comboBoxQuantityRiskAttribute.Location = new System.Drawing.Point(143, 79);
            comboBoxQuantityRiskAttribute.Name = "comboBoxQuantityRiskAttribute";
            comboBoxQuantityRiskAttribute.Size = new System.Drawing.Size(121, 23);
            comboBoxQuantityRiskAttribute.TabIndex = 4;
            comboBoxQuantityRiskAttribute.SelectedIndexChanged += new EventHandler(comboBoxQuantityRiskAttribute_SelectedIndexChanged);
            // 
            // comboBoxQuantityRiskArea
            // 
            comboBoxQuantityRiskArea.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            comboBoxQuantityRiskArea.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxQuantityRiskArea.Enabled = false;
            comboBoxQuantityRiskArea.FormattingEnabled = true;
            comboBoxQuantityRiskArea.Items.AddRange(new object[] { "Mile", "KM" });
            comboBoxQuantityRiskArea.Location = new System.Drawing.Point(143, 49);
            comboBoxQuantityRiskArea.Name = "comboBoxQuantityRiskArea";
            comboBoxQuantityRiskArea.Size = new System.Drawing.Size(121, 23);
            comboBoxQuantityRiskArea.TabIndex = 3;
            comboBoxQuantityRiskArea.SelectedIndexChanged += new EventHandler(comboBoxQuantityRiskArea_SelectedIndexChanged);
            // 
            // radioButtonQuantityRiskAttribute
            // 
            radioButtonQuantityRiskAttribute.AutoSize = true;
            radioButtonQuantityRiskAttribute.Location = new System.Drawing.Point(10, 81);
            radioButtonQuantityRiskAttribute.Name = "radioButtonQuantityRiskAttribute";
            radioButtonQuantityRiskAttribute.Size = new System.Drawing.Size(114, 19);
            radioButtonQuantityRiskAttribute.TabIndex = 2;
            radioButtonQuantityRiskAttribute.TabStop = true;
            radioButtonQuantityRiskAttribute.Text = "By attribute - per";
            radioButtonQuantityRiskAttribute.UseVisualStyleBackColor = true;
            radioButtonQuantityRiskAttribute.CheckedChanged += new EventHandler(radioButtonQuantityRiskAttribute_CheckedChanged);
            // 
            // radioButtonQuantityRiskArea
            // 
            radioButtonQuantityRiskArea.AutoSize = true;
            radioButtonQuantityRiskArea.Location = new System.Drawing.Point(10, 50);
            radioButtonQuantityRiskArea.Name = "radioButtonQuantityRiskArea";
            radioButtonQuantityRiskArea.Size = new System.Drawing.Size(129, 19);
            radioButtonQuantityRiskArea.TabIndex = 1;
            radioButtonQuantityRiskArea.TabStop = true;
            radioButtonQuantityRiskArea.Text = "By area - per square";
            radioButtonQuantityRiskArea.UseVisualStyleBackColor = true;
            radioButtonQuantityRiskArea.CheckedChanged += new EventHandler(radioButtonQuantityRiskArea_CheckedChanged);
            // 
            // radioButtonQuantityRiskCount
            // 
            radioButtonQuantityRiskCount.AutoSize = true;
            radioButtonQuantityRiskCount.Location = new System.Drawing.Point(10, 22);
            radioButtonQuantityRiskCount.Name = "radioButtonQuantityRiskCount";
            radioButtonQuantityRiskCount.Size = new System.Drawing.Size(58, 19);
            radioButtonQuantityRiskCount.TabIndex = 0;
            radioButtonQuantityRiskCount.TabStop = true;
            radioButtonQuantityRiskCount.Text = "Count";
            radioButtonQuantityRiskCount.UseVisualStyleBackColor = true;
            radioButtonQuantityRiskCount.CheckedChanged += new EventHandler(radioButtonQuantityRiskCount_CheckedChanged);
            // 
            // wizardPageLinkRelatedRisk
            // 
            wizardPageLinkRelatedRisk.Controls.Add(groupBox2);
            wizardPageLinkRelatedRisk.Name = "wizardPageLinkRelatedRisk";
            wizardPageLinkRelatedRisk.NextPage = wizardPageTheme;
            wizardPageLinkRelatedRisk.Size = new System.Drawing.Size(333, 413);
            wizardPageLinkRelatedRisk.TabIndex = 4;
            wizardPageLinkRelatedRisk.Text = "Page Title";
            wizardPageLinkRelatedRisk.Commit += new EventHandler<WizardPageConfirmEventArgs>(wizardPageLinkRelatedRisk_Commit);
            wizardPageLinkRelatedRisk.Initialize += new EventHandler<WizardPageInitEventArgs>(wizardPageLinkRelatedRisk_Initialize);
            // 
            // groupBox2
            // 
            groupBox2.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            groupBox2.Controls.Add(labelLinkRelatedSubClass);
            groupBox2.Controls.Add(labelLinkRelatedClass);
            groupBox2.Controls.Add(comboBoxDensityReportSubclass);
            groupBox2.Controls.Add(comboBoxDensityReportClass);
            groupBox2.Controls.Add(comboBoxDensityReportUnit);
            groupBox2.Controls.Add(checkBoxLinkRelatedDensityReport);
            groupBox2.Controls.Add(label1);
            groupBox2.Controls.Add(textBoxLinkRelatedSnapDistance);
            groupBox2.Controls.Add(label4);
            groupBox2.Controls.Add(comboBoxLinkRelatedRiskOverlay);
            groupBox2.Location = new System.Drawing.Point(0, 0);
            groupBox2.Name = "groupBox2";
            groupBox2.Size = new System.Drawing.Size(322, 205);
            groupBox2.TabIndex = 2;
            groupBox2.TabStop = false;
            groupBox2.Text = "Data to snap to network";
            // 
            // labelLinkRelatedSubClass
            // 
            labelLinkRelatedSubClass.AutoSize = true;
            labelLinkRelatedSubClass.Enabled = false;
            labelLinkRelatedSubClass.Location = new System.Drawing.Point(50, 161);
            labelLinkRelatedSubClass.Name = "labelLinkRelatedSubClass";
            labelLinkRelatedSubClass.Size = new System.Drawing.Size(52, 15);
            labelLinkRelatedSubClass.TabIndex = 12;
            labelLinkRelatedSubClass.Text = "Subclass";
            // 
            // labelLinkRelatedClass
            // 
            labelLinkRelatedClass.AutoSize = true;
            labelLinkRelatedClass.Enabled = false;
            labelLinkRelatedClass.Location = new System.Drawing.Point(50, 132);
            labelLinkRelatedClass.Name = "labelLinkRelatedClass";
            labelLinkRelatedClass.Size = new System.Drawing.Size(34, 15);
            labelLinkRelatedClass.TabIndex = 11;
            labelLinkRelatedClass.Text = "Class";
            // 
            // comboBoxDensityReportSubclass
            // 
            comboBoxDensityReportSubclass.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            comboBoxDensityReportSubclass.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxDensityReportSubclass.Enabled = false;
            comboBoxDensityReportSubclass.FormattingEnabled = true;
            comboBoxDensityReportSubclass.Location = new System.Drawing.Point(130, 158);
            comboBoxDensityReportSubclass.Name = "comboBoxDensityReportSubclass";
            comboBoxDensityReportSubclass.Size = new System.Drawing.Size(121, 23);
            comboBoxDensityReportSubclass.TabIndex = 10;
            comboBoxDensityReportSubclass.SelectedIndexChanged += new EventHandler(comboBoxDensityReportSubclass_SelectedIndexChanged);
            // 
            // comboBoxDensityReportClass
            // 
            comboBoxDensityReportClass.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            comboBoxDensityReportClass.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxDensityReportClass.Enabled = false;
            comboBoxDensityReportClass.FormattingEnabled = true;
            comboBoxDensityReportClass.Location = new System.Drawing.Point(130, 129);
            comboBoxDensityReportClass.Name = "comboBoxDensityReportClass";
            comboBoxDensityReportClass.Size = new System.Drawing.Size(121, 23);
            comboBoxDensityReportClass.TabIndex = 9;
            comboBoxDensityReportClass.SelectedIndexChanged += new EventHandler(comboBoxDensityReportClass_SelectedIndexChanged);
            // 
            // comboBoxDensityReportUnit
            // 
            comboBoxDensityReportUnit.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxDensityReportUnit.Enabled = false;
            comboBoxDensityReportUnit.FormattingEnabled = true;
            comboBoxDensityReportUnit.Items.AddRange(new object[] { "Mile", "KM" });
            comboBoxDensityReportUnit.Location = new System.Drawing.Point(173, 100);
            comboBoxDensityReportUnit.Name = "comboBoxDensityReportUnit";
            comboBoxDensityReportUnit.Size = new System.Drawing.Size(78, 23);
            comboBoxDensityReportUnit.TabIndex = 8;
            // 
            // checkBoxLinkRelatedDensityReport
            // 
            checkBoxLinkRelatedDensityReport.AutoSize = true;
            checkBoxLinkRelatedDensityReport.Location = new System.Drawing.Point(10, 100);
            checkBoxLinkRelatedDensityReport.Name = "checkBoxLinkRelatedDensityReport";
            checkBoxLinkRelatedDensityReport.Size = new System.Drawing.Size(136, 19);
            checkBoxLinkRelatedDensityReport.TabIndex = 7;
            checkBoxLinkRelatedDensityReport.Text = "Create density report";
            checkBoxLinkRelatedDensityReport.UseVisualStyleBackColor = true;
            checkBoxLinkRelatedDensityReport.CheckedChanged += new EventHandler(checkBoxLinkRelatedDensityReport_CheckedChanged);
            // 
            // label1
            // 
            label1.AutoSize = true;
            label1.Location = new System.Drawing.Point(7, 59);
            label1.Name = "label1";
            label1.Size = new System.Drawing.Size(159, 15);
            label1.TabIndex = 6;
            label1.Text = "Maximum snap distance (m)";
            // 
            // textBoxLinkRelatedSnapDistance
            // 
            textBoxLinkRelatedSnapDistance.Location = new System.Drawing.Point(173, 56);
            textBoxLinkRelatedSnapDistance.Name = "textBoxLinkRelatedSnapDistance";
            textBoxLinkRelatedSnapDistance.Size = new System.Drawing.Size(78, 23);
            textBoxLinkRelatedSnapDistance.TabIndex = 5;
            textBoxLinkRelatedSnapDistance.TextChanged += new EventHandler(textBoxLinkRelatedSnapDistance_TextChanged);
            // 
            // label4
            // 
            label4.AutoSize = true;
            label4.Location = new System.Drawing.Point(7, 26);
            label4.Name = "label4";
            label4.Size = new System.Drawing.Size(47, 15);
            label4.TabIndex = 4;
            label4.Text = "Overlay";
            // 
            // comboBoxLinkRelatedRiskOverlay
            // 
            comboBoxLinkRelatedRiskOverlay.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            comboBoxLinkRelatedRiskOverlay.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxLinkRelatedRiskOverlay.FormattingEnabled = true;
            comboBoxLinkRelatedRiskOverlay.Location = new System.Drawing.Point(76, 22);
            comboBoxLinkRelatedRiskOverlay.Name = "comboBoxLinkRelatedRiskOverlay";
            comboBoxLinkRelatedRiskOverlay.Size = new System.Drawing.Size(237, 23);
            comboBoxLinkRelatedRiskOverlay.TabIndex = 0;
            comboBoxLinkRelatedRiskOverlay.SelectedIndexChanged += new EventHandler(comboBoxLinkRelatedRiskOverlay_SelectedIndexChanged);
            // 
            // wizardPageRouteCost
            // 
            wizardPageRouteCost.Controls.Add(groupBox5);
            wizardPageRouteCost.Controls.Add(groupBoxCsvExport);
            wizardPageRouteCost.Controls.Add(groupBoxRouteFromData);
            wizardPageRouteCost.Controls.Add(groupBoxRoadNetwork);
            wizardPageRouteCost.Name = "wizardPageRouteCost";
            wizardPageRouteCost.Size = new System.Drawing.Size(333, 413);
            wizardPageRouteCost.TabIndex = 5;
            wizardPageRouteCost.Text = "Page Title";
            wizardPageRouteCost.Commit += new EventHandler<WizardPageConfirmEventArgs>(wizardPageRouteCost_Commit);
            wizardPageRouteCost.Initialize += new EventHandler<WizardPageInitEventArgs>(wizardPageRouteCost_Initialize);
            // 
            // groupBox5
            // 
            groupBox5.Controls.Add(label13);
            groupBox5.Controls.Add(comboBoxJourneyPenaltyStart);
            groupBox5.Location = new System.Drawing.Point(0, 94);
            groupBox5.Name = "groupBox5";
            groupBox5.Size = new System.Drawing.Size(322, 83);
            groupBox5.TabIndex = 7;
            groupBox5.TabStop = false;
            groupBox5.Text = "Journey Delay";
            // 
            // label13
            // 
            label13.AutoSize = true;
            label13.Location = new System.Drawing.Point(7, 26);
            label13.Name = "label13";
            label13.Size = new System.Drawing.Size(49, 15);
            label13.TabIndex = 2;
            label13.Text = "Turnout";
            // 
            // comboBoxJourneyPenaltyStart
            // 
            comboBoxJourneyPenaltyStart.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            comboBoxJourneyPenaltyStart.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxJourneyPenaltyStart.FormattingEnabled = true;
            comboBoxJourneyPenaltyStart.Location = new System.Drawing.Point(76, 23);
            comboBoxJourneyPenaltyStart.Name = "comboBoxJourneyPenaltyStart";
            comboBoxJourneyPenaltyStart.Size = new System.Drawing.Size(118, 23);
            comboBoxJourneyPenaltyStart.TabIndex = 0;
            // 
            // groupBoxCsvExport
            // 
            groupBoxCsvExport.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            groupBoxCsvExport.Controls.Add(textBoxRouteCostCsvFile);
            groupBoxCsvExport.Controls.Add(buttonRoutecostBrowseCsv);
            groupBoxCsvExport.Controls.Add(checkBoxRoutecostCsvExport);
            groupBoxCsvExport.Enabled = false;
            groupBoxCsvExport.Location = new System.Drawing.Point(0, 340);
            groupBoxCsvExport.Name = "groupBoxCsvExport";
            groupBoxCsvExport.Size = new System.Drawing.Size(322, 73);
            groupBoxCsvExport.TabIndex = 1;
            groupBoxCsvExport.TabStop = false;
            groupBoxCsvExport.Text = "CSV Export";
            // 
            // textBoxRouteCostCsvFile
            // 
            textBoxRouteCostCsvFile.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            textBoxRouteCostCsvFile.Enabled = false;
            textBoxRouteCostCsvFile.Location = new System.Drawing.Point(31, 42);
            textBoxRouteCostCsvFile.Name = "textBoxRouteCostCsvFile";
            textBoxRouteCostCsvFile.Size = new System.Drawing.Size(245, 23);
            textBoxRouteCostCsvFile.TabIndex = 2;
            textBoxRouteCostCsvFile.TabStop = false;
            // 
            // buttonRoutecostBrowseCsv
            // 
            buttonRoutecostBrowseCsv.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            buttonRoutecostBrowseCsv.Enabled = false;
            buttonRoutecostBrowseCsv.Location = new System.Drawing.Point(282, 41);
            buttonRoutecostBrowseCsv.Name = "buttonRoutecostBrowseCsv";
            buttonRoutecostBrowseCsv.Size = new System.Drawing.Size(31, 23);
            buttonRoutecostBrowseCsv.TabIndex = 10;
            buttonRoutecostBrowseCsv.Text = "...";
            buttonRoutecostBrowseCsv.UseVisualStyleBackColor = true;
            buttonRoutecostBrowseCsv.Click += new EventHandler(buttonRoutecostBrowseCsv_Click);
            // 
            // checkBoxRoutecostCsvExport
            // 
            checkBoxRoutecostCsvExport.AutoSize = true;
            checkBoxRoutecostCsvExport.Location = new System.Drawing.Point(10, 21);
            checkBoxRoutecostCsvExport.Name = "checkBoxRoutecostCsvExport";
            checkBoxRoutecostCsvExport.Size = new System.Drawing.Size(268, 19);
            checkBoxRoutecostCsvExport.TabIndex = 9;
            checkBoxRoutecostCsvExport.Text = "Export all calculated route costs and distances";
            checkBoxRoutecostCsvExport.UseVisualStyleBackColor = true;
            checkBoxRoutecostCsvExport.CheckedChanged += new EventHandler(checkBoxRoutecostCsvExport_CheckedChanged);
            // 
            // groupBoxRouteFromData
            // 
            groupBoxRouteFromData.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            groupBoxRouteFromData.Controls.Add(label5);
            groupBoxRouteFromData.Controls.Add(comboBoxRouteCostFromPointId);
            groupBoxRouteFromData.Controls.Add(label11);
            groupBoxRouteFromData.Controls.Add(label7);
            groupBoxRouteFromData.Controls.Add(comboBoxRouteCostFromPointsOverlay);
            groupBoxRouteFromData.Location = new System.Drawing.Point(0, 0);
            groupBoxRouteFromData.Name = "groupBoxRouteFromData";
            groupBoxRouteFromData.Size = new System.Drawing.Size(322, 88);
            groupBoxRouteFromData.TabIndex = 6;
            groupBoxRouteFromData.TabStop = false;
            groupBoxRouteFromData.Text = "Features To Route From";
            // 
            // label5
            // 
            label5.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            label5.AutoSize = true;
            label5.Location = new System.Drawing.Point(200, 57);
            label5.Name = "label5";
            label5.Size = new System.Drawing.Size(91, 15);
            label5.TabIndex = 7;
            label5.Text = "(for CSV export)";
            // 
            // comboBoxRouteCostFromPointId
            // 
            comboBoxRouteCostFromPointId.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            comboBoxRouteCostFromPointId.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxRouteCostFromPointId.FormattingEnabled = true;
            comboBoxRouteCostFromPointId.Location = new System.Drawing.Point(76, 54);
            comboBoxRouteCostFromPointId.Name = "comboBoxRouteCostFromPointId";
            comboBoxRouteCostFromPointId.Size = new System.Drawing.Size(118, 23);
            comboBoxRouteCostFromPointId.TabIndex = 1;
            comboBoxRouteCostFromPointId.SelectedIndexChanged += new EventHandler(comboBoxRouteCostFromPointId_SelectedIndexChanged);
            // 
            // label11
            // 
            label11.AutoSize = true;
            label11.Location = new System.Drawing.Point(7, 57);
            label11.Name = "label11";
            label11.Size = new System.Drawing.Size(54, 15);
            label11.TabIndex = 5;
            label11.Text = "Identifier";
            // 
            // label7
            // 
            label7.AutoSize = true;
            label7.Location = new System.Drawing.Point(7, 26);
            label7.Name = "label7";
            label7.Size = new System.Drawing.Size(47, 15);
            label7.TabIndex = 4;
            label7.Text = "Overlay";
            // 
            // comboBoxRouteCostFromPointsOverlay
            // 
            comboBoxRouteCostFromPointsOverlay.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            comboBoxRouteCostFromPointsOverlay.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxRouteCostFromPointsOverlay.FormattingEnabled = true;
            comboBoxRouteCostFromPointsOverlay.Location = new System.Drawing.Point(76, 22);
            comboBoxRouteCostFromPointsOverlay.Name = "comboBoxRouteCostFromPointsOverlay";
            comboBoxRouteCostFromPointsOverlay.Size = new System.Drawing.Size(237, 23);
            comboBoxRouteCostFromPointsOverlay.TabIndex = 0;
            comboBoxRouteCostFromPointsOverlay.SelectedIndexChanged += new EventHandler(comboBoxRouteCostFromPointsOverlay_SelectedIndexChanged);
            // 
            // groupBoxRoadNetwork
            // 
            groupBoxRoadNetwork.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            groupBoxRoadNetwork.Controls.Add(comboBoxRoutingExpressionSelection);
            groupBoxRoadNetwork.Controls.Add(labelSnapRadius);
            groupBoxRoadNetwork.Controls.Add(textBoxRouteCostSnapDistance);
            groupBoxRoadNetwork.Controls.Add(label8);
            groupBoxRoadNetwork.Controls.Add(textBoxRoutingExpression);
            groupBoxRoadNetwork.Location = new System.Drawing.Point(0, 183);
            groupBoxRoadNetwork.Name = "groupBoxRoadNetwork";
            groupBoxRoadNetwork.Size = new System.Drawing.Size(322, 151);
            groupBoxRoadNetwork.TabIndex = 5;
            groupBoxRoadNetwork.TabStop = false;
            groupBoxRoadNetwork.Text = "Road Network";
            // 
            // comboBoxRoutingExpressionSelection
            // 
            comboBoxRoutingExpressionSelection.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            comboBoxRoutingExpressionSelection.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxRoutingExpressionSelection.FormattingEnabled = true;
            comboBoxRoutingExpressionSelection.Location = new System.Drawing.Point(76, 47);
            comboBoxRoutingExpressionSelection.Name = "comboBoxRoutingExpressionSelection";
            comboBoxRoutingExpressionSelection.Size = new System.Drawing.Size(237, 23);
            comboBoxRoutingExpressionSelection.TabIndex = 9;
            comboBoxRoutingExpressionSelection.SelectedIndexChanged += new EventHandler(comboBoxRoutingExpressionSelection_SelectedIndexChanged);
            // 
            // labelSnapRadius
            // 
            labelSnapRadius.AutoSize = true;
            labelSnapRadius.Location = new System.Drawing.Point(7, 20);
            labelSnapRadius.Name = "labelSnapRadius";
            labelSnapRadius.Size = new System.Drawing.Size(159, 15);
            labelSnapRadius.TabIndex = 8;
            labelSnapRadius.Text = "Maximum snap distance (m)";
            // 
            // textBoxRouteCostSnapDistance
            // 
            textBoxRouteCostSnapDistance.Location = new System.Drawing.Point(173, 17);
            textBoxRouteCostSnapDistance.Name = "textBoxRouteCostSnapDistance";
            textBoxRouteCostSnapDistance.Size = new System.Drawing.Size(49, 23);
            textBoxRouteCostSnapDistance.TabIndex = 7;
            textBoxRouteCostSnapDistance.TextChanged += new EventHandler(textBoxRouteCostSnapDistance_TextChanged);
            // 
            // label8
            // 
            label8.AutoSize = true;
            label8.Location = new System.Drawing.Point(7, 47);
            label8.Name = "label8";
            label8.Size = new System.Drawing.Size(63, 30);
            label8.TabIndex = 5;
            label8.Text = "Routing\r\nExpression";
            // 
            // textBoxRoutingExpression
            // 
            textBoxRoutingExpression.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            textBoxRoutingExpression.Enabled = false;
            textBoxRoutingExpression.Location = new System.Drawing.Point(76, 76);
            textBoxRoutingExpression.Multiline = true;
            textBoxRoutingExpression.Name = "textBoxRoutingExpression";
            textBoxRoutingExpression.ReadOnly = true;
            textBoxRoutingExpression.ScrollBars = ScrollBars.Vertical;
            textBoxRoutingExpression.Size = new System.Drawing.Size(237, 68);
            textBoxRoutingExpression.TabIndex = 8;
            textBoxRoutingExpression.TextChanged += new EventHandler(textBoxRoutingExpression_TextChanged);
            // 
            // FormRiskMapping
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(380, 507);
            this.Controls.Add(wizardControl1);
            this.Icon = (System.Drawing.Icon)resources.GetObject("$this.Icon");
            this.Name = "FormRiskMapping";
            this.Text = "Risk Mapping";
            this.FormClosing += new FormClosingEventHandler(FormRiskMapping_FormClosing);
            this.Load += new EventHandler(FormRiskMapping_Load);
            ((System.ComponentModel.ISupportInitialize)wizardControl1).EndInit();
            wizardPage1.ResumeLayout(false);
            wizardPage1.PerformLayout();
            groupBoxResultsLocation.ResumeLayout(false);
            groupBoxResultsLocation.PerformLayout();
            groupBoxResultsColumn.ResumeLayout(false);
            groupBoxResultsColumn.PerformLayout();
            groupBoxSpatialReference.ResumeLayout(false);
            groupBoxSpatialReference.PerformLayout();
            wizardPageLifeRisk.ResumeLayout(false);
            groupBoxLifeRiskCalculation.ResumeLayout(false);
            groupBoxLifeRiskCalculation.PerformLayout();
            groupBoxLifeRiskData.ResumeLayout(false);
            groupBoxLifeRiskData.PerformLayout();
            wizardPageTheme.ResumeLayout(false);
            groupBoxTheme.ResumeLayout(false);
            groupBoxTheme.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)dataGridViewTheme).EndInit();
            wizardPageAttributeRisk.ResumeLayout(false);
            groupBox1.ResumeLayout(false);
            groupBox1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)dataGridViewAttributeRisk).EndInit();
            wizardPageAttributeRiskPlus.ResumeLayout(false);
            groupBox4.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)dataGridViewItemDataTests).EndInit();
            groupBox3.ResumeLayout(false);
            groupBox3.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)dataGridViewOverlays).EndInit();
            wizardPageQuantityRisk.ResumeLayout(false);
            groupBoxQuantityRisk.ResumeLayout(false);
            groupBoxQuantityRisk.PerformLayout();
            groupBoxQuantityRiskCalculation.ResumeLayout(false);
            groupBoxQuantityRiskCalculation.PerformLayout();
            wizardPageLinkRelatedRisk.ResumeLayout(false);
            groupBox2.ResumeLayout(false);
            groupBox2.PerformLayout();
            wizardPageRouteCost.ResumeLayout(false);
            groupBox5.ResumeLayout(false);
            groupBox5.PerformLayout();
            groupBoxCsvExport.ResumeLayout(false);
            groupBoxCsvExport.PerformLayout();
            groupBoxRouteFromData.ResumeLayout(false);
            groupBoxRouteFromData.PerformLayout();
            groupBoxRoadNetwork.ResumeLayout(false);
            groupBoxRoadNetwork.PerformLayout();
            this.ResumeLayout(false);
        }

        #endregion Designer
    }
}

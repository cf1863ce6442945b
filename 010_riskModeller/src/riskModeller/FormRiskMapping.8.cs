using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using AeroWizard;
using Talbenor.SIS.GisLink.Library;
using CUI = Talbenor.SIS.GisLink.Library.CommonUtils;
using SU = Talbenor.SIS.GisLink.Library.ScriptUtils;
using Talbenor.SIS.GisLink.Routing;

namespace riskModeller
{
    public partial class FormRiskMapping : Form
    {
        public FormRiskMapping()
        {
            InitializeComponent();
            riskControls = new RiskControls();
        }

        QueryData queryData = new QueryData();
        RiskControls riskControls;
        FormAdvancedRiskMapping formAdvancedRiskMapping = null;
        FormOptions formOptions = null;
        FormWidgetControllerQuery formWidgetControllerQuery = null;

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

        #region Form Events

        /// <summary>
        /// Called to initialise the form the first time it is shown
        /// </summary>
        private void FormRiskMapping_Load(object sender, EventArgs e)
        {
            // Set form dimensions - wide to accomodate widgets embedded in ExpandedName columns 
            // risk model uses them for join to analysis tables where tables are linked only from geogrpaphy unit
            this.Width = 520;
            // Fixed dimensions are set on load, overriding the designer size of the form.
            this.Height = 500;

            // read from config files
            riskControls.ReadConfigFiles();

            // check form controls and buttons which interface with ListBoxes on active user form, if exists
            if (CheckFormWidgetController())
                this.groupBoxResultsLocation.Enabled = false;
            else // otherwise, ...
                // ...disable controls that require active user form - the form widget control list
                this.groupBoxResultsLocation.Enabled = riskControls.HasWidgetControler;

            // initialise form controls
            wizardControl1.Save();
            wizardPage1.CaptionVisible = false;
        }

        /// <summary>
        /// Any open advanced form is closed and the map and overlay lists are refreshed so
        /// temporary overlays created by the wizard stop showing in the lists.
        /// </summary>
        private void FormRiskMapping_FormClosing(object sender, FormClosingEventArgs e)
        {
            // clear temporary stuff
            if (formAdvancedRiskMapping != null)
            {
                formAdvancedRiskMapping.Close();
                formAdvancedRiskMapping = null;
            }
            // The map is notified before the overlay list is repopulated so the list reads the
            // updated layer order.
            Globals.NotifyMap(NotifyMapChange.LayersGroupAndOrder);
            riskControls.NotifyOverlayList(NOTIFYOVERLAYLIST.REPOPULATE);
        }

        #region wizard control events

        /// <summary>
        /// The form is hidden before the model runs so it does not cover the map while results are
        /// produced, and closed once execution returns.
        /// </summary>
        private void wizardControl1_Finished(object sender, EventArgs e)
        {
            this.Hide();
            Execute();
            this.Close();
        }

        /// <summary>
        /// Closing the wizard still leaves an assigned theme in place: an unapplied theme is
        /// applied, but an invalid one only shows a warning and is left unapplied.
        /// </summary>
        private void wizardControl1_Cancelling(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (queryData.themeHasBeenAssigned)
            {
                if (!queryData.themingController.isValid)
                {
                    MessageBox.Show("The current Textual theme is invalid. Please make corrections.");
                    // The return does not set e.Cancel, so the wizard still closes after the
                    // warning.
                    return;
                }
                if (!queryData.themingController.IsApplied)
                    queryData.themingController.ApplyTheme();
            }
        }

        private void wizardPage1_Initialize(object sender, WizardPageInitEventArgs e)
        {
            if (queryData != null)
            {
                #region set up route cost overlay
                riskControls.UpdateRouteBaseOverlayList();
                // An unsaved overlay name is treated as "take the first list entry"; this needs
                // the list to hold at least one item.
                if (queryData.routeCostFromPointsOverlay.Name == String.Empty)
                    comboBoxRouteCostFromPointsOverlay.SelectedIndex = 0;
                else
                {
                    comboBoxRouteCostFromPointsOverlay.SelectedItem = queryData.routeCostFromPointsOverlay.Name;
                    // The warning text is replaced with the overlay's defined status when there is
                    // one, otherwise the warning is hidden.
                    if (queryData.projectOverlayAsDefinedAttributeStatusString != string.Empty)
                        labelResultsColumnWarning.Text = "(overlay is a " + queryData.projectOverlayAsDefinedAttributeStatusString + ")";
                    else
                        labelResultsColumnWarning.Visible = false;
                }
                #endregion

                #region set up risk overlay widgets
                riskControls.UpdateRiskOverlayList();
                if (queryData.riskOverlay.Name == String.Empty)
                    comboBoxSpatialReferenceOverlay.SelectedIndex = 0;
                else
                {
                    comboBoxSpatialReferenceOverlay.SelectedItem = queryData.riskOverlay.Name;
                    if (queryData.projectOverlayAsDefinedAttributeStatusString != string.Empty)
                        labelResultsColumnWarning.Text = "(overlay is a " + queryData.projectOverlayAsDefinedAttributeStatusString + ")";
                    else
                        labelResultsColumnWarning.Visible = false;
                }
                #endregion

                // Reloading the page shows the column name held in the query, for example after a
                // saved model is loaded.
                textBoxResultsColumn.Text = queryData.riskOverlayColumnName;
            }
        }

        private void wizardPage1_Commit(object sender, WizardPageConfirmEventArgs e)
        {
            string resultsColumnName = textBoxResultsColumn.Text;
            // An empty results column name keeps the user on this page.
            if (resultsColumnName == string.Empty)
            {
                MessageBox.Show("No results column has been specified.");
                e.Cancel = true;
                return;
            }

            //// check results column name,
            //// if ok and is a field that can be used for symbolisation, 
            //// test if the values are strings or numbers
            resultsColumnName = resultsColumnName.Replace("\t", "");
            // Names longer than SU.MAX_COLUMN_LENGTH are cut rather than rejected, so a long name
            // such as a 40-character entry is kept as its first SU.MAX_COLUMN_LENGTH characters
            // and the user is told afterwards.
            if (resultsColumnName.Length > SU.MAX_COLUMN_LENGTH) // prevent Save failure
            {
                resultsColumnName = resultsColumnName.Substring(0, SU.MAX_COLUMN_LENGTH);
                MessageBox.Show("The results column name has been cut to fit the maximum of 31 characters.");
            }

            // The trimmed name is written back to the text box so that returning to this page
            // shows the value actually stored in the query.
            textBoxResultsColumn.Text = resultsColumnName; // record change

            queryData.riskOverlayColumnName = resultsColumnName;
        }

        private void wizardPageLifeRisk_Initialize(object sender, WizardPageInitEventArgs e)
        {
            if (queryData != null)
            {
                queryData.projectModelType = RiskMappingEnumerations.EnumModelType.LIFE_RISK;
                riskControls.UpdateRouteBaseOverlayList();
                riskControls.UpdateRiskOverlayList();
                // The overlay is set before the incident lists so that those lists are filled from
                // the overlay's attributes.
                TryUpdateWithDefaultOverlayData(ref comboBoxLifeRiskOverlay, ref queryData.lifeRiskOverlay, true); // first so overlay properties applied

                // life risk configuration
                SetControlWithStringList(ref comboBoxLifeRiskFatalities, queryData.lifeRiskData.fatalities);
                SetControlWithStringList(ref comboBoxLifeRiskCasualties, queryData.lifeRiskData.casualties);
                SetControlWithStringList(ref comboBoxLifeRiskRescues, queryData.lifeRiskData.rescues);

                checkBoxLifeRiskFatalities.Checked = (queryData.lifeRiskData.fatalityWatchOption == RiskMappingEnumerations.EnumLifeRiskWatchingOption.WATCH_ATTRIBUTE);
                checkBoxLifeRiskCasualties.Checked = (queryData.lifeRiskData.casualtyWatchOption == RiskMappingEnumerations.EnumLifeRiskWatchingOption.WATCH_ATTRIBUTE);
                checkBoxLifeRiskRescues.Checked = (queryData.lifeRiskData.rescueWatchOption == RiskMappingEnumerations.EnumLifeRiskWatchingOption.WATCH_ATTRIBUTE);

                // Per Unit
                if (queryData.lifeRiskGeographyCalculation.isArea)
                {
                    radioButtonLifeRiskCalculationArea.Checked = true;
                    comboBoxLifeRiskCalculationArea.SelectedItem = queryData.lifeRiskGeographyCalculation.areaUnit;
                }
                else if (queryData.lifeRiskGeographyCalculation.isAttributeValue)
                {
                    radioButtonLifeRiskCalculationAttribute.Checked = true;
                    comboBoxLifeRiskCalculationAttribute.SelectedItem = queryData.lifeRiskGeographyCalculation.attribute;
                }
                else if (queryData.lifeRiskGeographyCalculation.isStandardDeviation) // *** not saved in life model, can only be selected by other query
                    radioButtonLifeRiskCalculationStandardDeviation.Checked = true;
                else if (queryData.lifeRiskGeographyCalculation.isSum) // *** not saved in life model, can only be selected by other query
                    radioButtonLifeRiskCalculationSum.Checked = true;
            }
        }

        /// <summary>
        /// processes the various components of the costed risk model to be saved
        /// </summary>
        private void wizardPageLifeRisk_Commit(object sender, WizardPageConfirmEventArgs e)
        {
            // risk overlay
            int index = comboBoxLifeRiskOverlay.SelectedIndex;
            // SelectedIndex is used directly as an index, so the overlay list must hold a
            // selection or this throws.
            queryData.lifeRiskOverlay.Name = comboBoxLifeRiskOverlay.Items[index].ToString();
            getSelectedOverlayWithName(ref queryData.lifeRiskOverlay); // update to include attributes
            // Without a valid map number the page is cancelled, but the remaining fields are still
            // copied into the query.
            if (queryData.lifeRiskOverlay.MapNo < 0)
            {
                MessageBox.Show("No risk overlay has been specified, cannot proceed to the next page.");
                e.Cancel = true;
            }

            // Incident Data
            queryData.lifeRiskData.fatalities = getStringListFromControl(comboBoxLifeRiskFatalities);
            queryData.lifeRiskData.casualties = getStringListFromControl(comboBoxLifeRiskCasualties);
            queryData.lifeRiskData.rescues = getStringListFromControl(comboBoxLifeRiskRescues);
            queryData.lifeRiskData.fatalityweighting = Convert.ToDouble(textBoxLifeRiskFatalities.Text);
            queryData.lifeRiskData.casualtyWeighting = Convert.ToDouble(textBoxLifeRiskCasualties.Text);
            queryData.lifeRiskData.rescueWeighting = Convert.ToDouble(textBoxLifeRiskRescues.Text);
            queryData.lifeRiskData.fatalityWatchOption = (checkBoxLifeRiskFatalities.Checked) ? RiskMappingEnumerations.EnumLifeRiskWatchingOption.WATCH_ATTRIBUTE : RiskMappingEnumerations.EnumLifeRiskWatchingOption.WATCH_NOTHING;
            queryData.lifeRiskData.casualtyWatchOption = (checkBoxLifeRiskCasualties.Checked) ? RiskMappingEnumerations.EnumLifeRiskWatchingOption.WATCH_ATTRIBUTE : RiskMappingEnumerations.EnumLifeRiskWatchingOption.WATCH_NOTHING;
            queryData.lifeRiskData.rescueWatchOption = (checkBoxLifeRiskRescues.Checked) ? RiskMappingEnumerations.EnumLifeRiskWatchingOption.WATCH_ATTRIBUTE : RiskMappingEnumerations.EnumLifeRiskWatchingOption.WATCH_NOTHING;

            // Per Unit
            if (radioButtonLifeRiskCalculationArea.Checked)
            {
                queryData.lifeRiskGeographyCalculation.isArea = true;
                queryData.lifeRiskGeographyCalculation.areaUnit = comboBoxLifeRiskCalculationArea.SelectedItem.ToString();
            }
            else
                queryData.lifeRiskGeographyCalculation.isArea = false;

            if (radioButtonLifeRiskCalculationAttribute.Checked)
            {
                queryData.lifeRiskGeographyCalculation.isAttributeValue = true;
                index = comboBoxLifeRiskCalculationAttribute.SelectedIndex;
                string attrName = comboBoxLifeRiskCalculationAttribute.Items[index].ToString();
                // The attribute name is the shortened display name from the combo box.
                queryData.lifeRiskGeographyCalculation.attribute = attrName; // this will contain shortened name
                // The field type is read from the risk overlay, not from the life risk overlay
                // chosen on this page.
                queryData.lifeRiskGeographyCalculation.dt = queryData.riskOverlay.GetDataSourceFieldType(attrName);
            }
            else
                queryData.lifeRiskGeographyCalculation.isAttributeValue = false;

            // Standard deviation and sum are only ever set true here; clearing them depends on the
            // radio button handlers.
            if (radioButtonLifeRiskCalculationStandardDeviation.Checked) // this option is one of 2 overlay checks (others are data tests) and its not saved
                queryData.lifeRiskGeographyCalculation.isStandardDeviation = true;

            if (radioButtonLifeRiskCalculationSum.Checked) // this option is one of 2 overlay checks (others are data tests) and its not saved
                queryData.lifeRiskGeographyCalculation.isSum = true;
        }

        private void wizardPageTheme_Initialize(object sender, WizardPageInitEventArgs e)
        {
            if (queryData != null)
            {
                // set up controls which will be needed to process risk data into a theme
                // counters
                queryData.themingController.SetRiskController(ref dataGridViewTheme);
                queryData.themingController.divisionsCombo = comboBoxDivisions;
                queryData.themingController.checkBoxIgnoreZeroes = checkBoxIgnoreZeroValues;
                // bands
                queryData.themingController.Riskdata = queryData.riskOverlayColumnValues;

                // populate comboboxes
                riskControls.PopulateThemeList();
                // popuate divisions combobox
                ThemingEnumerations.EnumCreateFromDataDivision[] values = (ThemingEnumerations.EnumCreateFromDataDivision[])Enum.GetValues(typeof(ThemingEnumerations.EnumCreateFromDataDivision));
                // The division list is rebuilt from the enumeration, replacing the three entries
                // added in the designer.
                comboBoxDivisions.Items.Clear();
                foreach (ThemingEnumerations.EnumCreateFromDataDivision ea in values)
                    comboBoxDivisions.Items.Add(ea);

                // set controls to query settings
                if (!TrySetComboBoxSelectedItem<string>(ref comboBoxThemes, queryData.themingController.Name))
                    comboBoxThemes.SelectedIndex = 0;
                comboBoxDivisions.SelectedItem = queryData.themingController.selectedDivision;
                checkBoxIgnoreZeroValues.Checked = queryData.themingController.checkBoxIgnoreZeroes.Checked;
                labelInvalidRange.Visible = false;
            }
        }

        private void wizardPageTheme_Commit(object sender, WizardPageConfirmEventArgs e)
        {
            // Saving is enabled once the theme page has been committed at least once.
            DisplayEnabled(buttonSaveQuery, true); // to prematurely allow queries to be saved
            ThemingController tc = queryData.themingController;
            tc.isValid = true;
            // Each band must have its max above its min; a band with min 10 and max 10 makes the
            // whole theme invalid.
            for (int i = 0; i < tc.vals.Length; i++)
            {
                if (tc.vals[i][1] <= tc.vals[i][0])
                    tc.isValid = false;
            }
            // When hand-edited bands are invalid and a division method is set, the theme is
            // rebuilt automatically and the division controls are enabled again.
            if (!tc.isValid && tc.IsApplied)
            {
                if (tc.selectedDivision != ThemingEnumerations.EnumCreateFromDataDivision.NONE)
                {
                    tc.ApplyTheme();
                    DisplayEnabled(comboBoxDivisions, true);
                    DisplayEnabled(checkBoxIgnoreZeroValues, true);
                }
                MessageBox.Show("Current custom bands are invalid. Divisions have been reverted to automatic.");
            }
            // A valid theme with a division method is applied only if it is not already applied,
            // so it is not applied twice.
            if (tc.isValid && tc.thematicMapsTheme != null && tc.selectedDivision != ThemingEnumerations.EnumCreateFromDataDivision.NONE &&
                   !tc.IsApplied)
            {
                tc.ApplyTheme();
            }
            // Division NONE removes a theme that is currently applied.
            if (tc.selectedDivision == ThemingEnumerations.EnumCreateFromDataDivision.NONE && tc.thematicMapsTheme != null && tc.IsApplied)
                tc.ClearTheme();
            // change setting to be undesirable state
            checkBoxIgnoreZeroValues.Checked = tc.checkBoxIgnoreZeroes.Checked = false;
            // Marking the query as defined happens only here, so a model counts as complete once
            // the theme page has been passed.
            queryData.Defined = true;
            e.Cancel = false;
        }

        #endregion wizard control events
        #endregion Form Events

        #region button events

        private void checkBoxDebugRetainOverlays_CheckedChanged(object sender, EventArgs e)
        {
            queryData.debugRetainOverlays = checkBoxDebugRetainOverlays.Checked;
        }

        #region overlay, colour and data tab controls

        private void radioButtonResultsNewOverlay_CheckedChanged(object sender, EventArgs e)
        {
            queryData.addReportOverlays = radioButtonResultsNewOverlay.Checked;
            checkBoxDebugRetainOverlays.Enabled = radioButtonResultsNewOverlay.Checked;
        }

        private void radioButtonResultsNewColumn_CheckedChanged(object sender, EventArgs e)
        {
            // The results column box can be edited only in the new-column mode.
            groupBoxResultsColumn.Enabled = radioButtonResultsNewColumn.Checked;
            // Both radio handlers write the same flag, so the last CheckedChanged event decides
            // its value when the selection switches.
            queryData.addReportOverlays = radioButtonResultsNewColumn.Checked;
        }
        #endregion overlay, colour and data tab controls

        #region score/attribute button events

        #region Attribute Risk
        private void checkBoxAttributeRiskRelativeValues_CheckedChanged(object sender, EventArgs e)
        {
            // One checked state both turns weighting on in the query and shows or hides the weight
            // column.
            queryData.attributeRisk.useImportnace = dataGridViewAttributeRisk.Columns["RelativeValue"].Visible =
                checkBoxAttributeRiskRelativeValues.Checked;
        }
        #endregion Attribute Risk

        #region Attribute Risk Plus

        private void checkBoxAttributeRiskPlusRelativeValues_CheckedChanged(object sender, EventArgs e)
        {
            queryData.attributeRiskPlus.useImportance = checkBoxAttributeRiskPlusRelativeValues.Checked;
        }
        #endregion Attribute Risk Plus

        #endregion score/attribute button events

        #region quantity risk button events

        private void radioButtonQuantityRiskCount_CheckedChanged(object sender, EventArgs e)
        {
            if (radioButtonQuantityRiskCount.Checked)
                queryData.quantityRisk.isCount = true;
            else
                queryData.quantityRisk.isCount = false;
        }

        private void radioButtonQuantityRiskArea_CheckedChanged(object sender, EventArgs e)
        {
            if (radioButtonQuantityRiskArea.Checked)
            {
                comboBoxQuantityRiskArea.Enabled = true;
                // Map units of km select "KM"; any other unit selects "Mile".
                comboBoxQuantityRiskArea.SelectedItem = (queryData.mapUnits == Const.MU.km.ToString()) ? "KM" : "Mile";
                queryData.quantityRisk.isArea = true;
                queryData.quantityRisk.areaUnit = comboBoxQuantityRiskArea.SelectedItem.ToString();
            }
            else
            {
                comboBoxQuantityRiskArea.Enabled = false;
                queryData.quantityRisk.isArea = false;
            }
        }

        private void radioButtonQuantityRiskAttribute_CheckedChanged(object sender, EventArgs e)
        {
            queryData.quantityRisk.isAttributeValue = radioButtonQuantityRiskAttribute.Checked;
            comboBoxQuantityRiskAttribute.Enabled = radioButtonQuantityRiskAttribute.Checked;
        }

        private void comboBoxQuantityRiskAttribute_SelectedIndexChanged(object sender, EventArgs e)
        {
            int index = comboBoxQuantityRiskAttribute.SelectedIndex;
            // SelectedIndex is used without checking for -1, so this handler assumes a selection
            // exists whenever it fires.
            string attrName = comboBoxQuantityRiskAttribute.Items[index].ToString();
            queryData.quantityRisk.attribute = attrName;
            queryData.quantityRisk.dt = queryData.riskOverlay.GetDataSourceFieldType(attrName);
        }

        #endregion quantity risk button events

        #region link related risk button events

        private void checkBoxLinkRelatedDensityReport_CheckedChanged(object sender, EventArgs e)
        {
            queryData.linkRelatedRisk.hasLinkRelatedDensityReport = checkBoxLinkRelatedDensityReport.Checked;
            labelLinkRelatedSubClass.Enabled = checkBoxLinkRelatedDensityReport.Checked;
            labelLinkRelatedClass.Enabled = checkBoxLinkRelatedDensityReport.Checked;
            comboBoxDensityReportClass.Enabled = checkBoxLinkRelatedDensityReport.Checked;
            comboBoxDensityReportSubclass.Enabled = checkBoxLinkRelatedDensityReport.Checked;
            comboBoxDensityReportClass.Enabled = checkBoxLinkRelatedDensityReport.Checked;
            comboBoxDensityReportSubclass.Enabled = checkBoxLinkRelatedDensityReport.Checked;
            comboBoxDensityReportUnit.Enabled = checkBoxLinkRelatedDensityReport.Checked;
        }

        private void textBoxLinkRelatedSnapDistance_TextChanged(object sender, EventArgs e)
        {
            // Text that does not parse leaves the last good snap distance in place, so partial
            // input such as "-" does not reset it.
            if (float.TryParse(textBoxLinkRelatedSnapDistance.Text, out float snapDistance))
                queryData.linkRelatedRisk.costgrid_snap_distance = snapDistance;
        }

        #endregion link related risk button events

        #region route Cost button events

        private void buttonRoutecostBrowseCsv_Click(object sender, EventArgs e)
        {
            // The save dialog opens in the active project folder, falling back to the data files
            // folder when that folder does not exist.
            string dir = Talbenor.Com.Main.Dlls.DLLGetMakePathName(queryData.driverInfo.driverId, Const.PTH__ACTIVE_PROJECT);
            if (!Directory.Exists(dir))
                dir = Talbenor.Com.Main.Dlls.DLLGetMakePathName(queryData.driverInfo.driverId, Const.PTH__DATA_FILES);
            SaveFileDialog saveFileDialog1 = new SaveFileDialog()
            {
                InitialDirectory = dir,
                FileName = "my_risk_report.csv",
                Filter = "Comma Separated Values (csv)|*.csv|All Files|*.*"
            };
            if (saveFileDialog1.ShowDialog() == DialogResult.OK)
                textBoxRouteCostCsvFile.Text = saveFileDialog1.FileName;
        }

        private void checkBoxRoutecostCsvExport_CheckedChanged(object sender, EventArgs e)
        {
            queryData.routeCost.hasCreateCsv = checkBoxRoutecostCsvExport.Checked;
            // group controls
            groupBoxCsvExport.Enabled = checkBoxRoutecostCsvExport.Checked;
            // individual controls - default visibility or setting from load query
            if (textBoxRouteCostCsvFile.Text == "")
                textBoxRouteCostCsvFile.Enabled = checkBoxRoutecostCsvExport.Checked;
            // Turning export off clears the chosen file so a stale path is not saved with the
            // model.
            if (checkBoxRoutecostCsvExport.Checked == false)
            { // reset group controls
                buttonRoutecostBrowseCsv.Enabled = false;
                textBoxRouteCostCsvFile.Text = "";
            }
        }

        private void comboBoxRouteCostFromPointsOverlay_SelectedIndexChanged(object sender, EventArgs e)
        {
            int index = comboBoxRouteCostFromPointsOverlay.SelectedIndex;
            queryData.routeCostFromPointsOverlay.Name = comboBoxRouteCostFromPointsOverlay.Items[index].ToString();
            // The overlay is reloaded with its attributes before the identifier list is rebuilt
            // from it.
            getSelectedOverlayWithName(ref queryData.routeCostFromPointsOverlay); // update to include attributes
            riskControls.UpdateRouteFromOverlayPoints();
        }

        private void comboBoxRouteCostFromPointId_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The identifier list can be empty for overlays without suitable attributes; nothing
            // is recorded then.
            if (comboBoxRouteCostFromPointId.Items.Count > 0)
            {
                int index = comboBoxRouteCostFromPointId.SelectedIndex;
                queryData.routeCost.fromPointIdentifier = comboBoxRouteCostFromPointId.Items[index].ToString();
            }
        }

        private void textBoxRouteCostSnapDistance_TextChanged(object sender, EventArgs e)
        {
            // Only parseable values update the network snap distance; other text is ignored.
            if (float.TryParse(textBoxRouteCostSnapDistance.Text, out float snapDistance))
                queryData.routeCost.network_snap_distance = snapDistance;
        }

        #endregion route Cost button events

        #region save query button

        private void buttonSaveQuery_Click(object sender, EventArgs e)
        {
            // save as a query
            riskControls.SaveModelFile();
            // Saving closes the wizard without running the model.
            this.Close();
        }

        #endregion save query button
        #endregion button events

        #region Execute command functions

        private void Execute()
        {
            // check form widget controller, if form present
            if (queryData.hasWidgetControler)
            {
                string msgOut = "";
                if (DoesMapHaveLayer() == false || queryData.lastLayerIdOut < 0)
                    msgOut = "ERROR: No layer selected for the analysis of result / representation overlay output!";
                else if (queryData.modifyExistingOpenMap == true)
                    msgOut = "WARNING: Modifying existing map directly - could affect present user interface layers shown in listBoxes.";
                // The message is shown and the map refreshed only when no widget controller form
                // is currently open.
                if (!CheckFormWidgetController())
                {
                    if (msgOut.Length > 0) Talbenor.Com.Main.Dlls.DLLErrorOutput(msgOut, true);
                    Globals.NotifyMap(NotifyMapChange.LayersGroupAndOrder);
                }
            }
            // exectue model
            queryData.riskQuery.Execute(queryData);
        }

        private bool DoesMapHaveLayer()
        {
            // The output layer is looked up first by map number and then by layer id, so a layer
            // that moved in the map is still found.
            IGLOverlay gso = queryData.theMapAPI.GetOverlay(queryData.lastLayerMapNoOut);
            if (gso != null && gso.LayerId >= 0) return true;
            int i = queryData.theMapAPI.FindLayerIndexWithId(queryData.lastLayerIdOut);
            return i >= 0;
        }

        #endregion Execute command functions

        #region Life Risk Events

        #region Score Overlay

        private void comboBoxLifeRiskOverlay_SelectedIndexChanged(object sender, EventArgs e)
        {
            int index = comboBoxLifeRiskOverlay.SelectedIndex;
            queryData.lifeRiskOverlay.Name = comboBoxLifeRiskOverlay.Items[index].ToString();
            getSelectedOverlayWithName(ref queryData.lifeRiskOverlay); // update to include attributes
            // Changing the overlay rebuilds the attribute lists that depend on it.
            riskControls.UpdateRiskOverlayAttributeLists();
        }

        #endregion Score Overlay

        #region Incident Tab

        private void checkBoxLifeRiskFatalities_CheckedChanged(object sender, EventArgs e)
        {
            labelLifeRiskFatalities.Enabled = checkBoxLifeRiskFatalities.Checked;
            comboBoxLifeRiskFatalities.Enabled = checkBoxLifeRiskFatalities.Checked;
            textBoxLifeRiskFatalities.Enabled = checkBoxLifeRiskFatalities.Checked;
            queryData.lifeRiskData.fatalityWatchOption = checkBoxLifeRiskFatalities.Checked ?
                RiskMappingEnumerations.EnumLifeRiskWatchingOption.WATCH_ATTRIBUTE : RiskMappingEnumerations.EnumLifeRiskWatchingOption.WATCH_NOTHING;

        }

        private void checkBoxLifeRiskCasualties_CheckedChanged(object sender, EventArgs e)
        {
            labelLifeRiskCasualties.Enabled = checkBoxLifeRiskCasualties.Checked;
            comboBoxLifeRiskCasualties.Enabled = checkBoxLifeRiskCasualties.Checked;
            textBoxLifeRiskCasualties.Enabled = checkBoxLifeRiskCasualties.Checked;
            queryData.lifeRiskData.casualtyWatchOption = checkBoxLifeRiskCasualties.Checked ?
                RiskMappingEnumerations.EnumLifeRiskWatchingOption.WATCH_ATTRIBUTE : RiskMappingEnumerations.EnumLifeRiskWatchingOption.WATCH_NOTHING;

        }

        private void checkBoxLifeRiskRescues_CheckedChanged(object sender, EventArgs e)
        {
            labelLifeRiskRescues.Enabled = checkBoxLifeRiskRescues.Checked;
            comboBoxLifeRiskRescues.Enabled = checkBoxLifeRiskRescues.Checked;
            textBoxLifeRiskRescues.Enabled = checkBoxLifeRiskRescues.Checked;
            queryData.lifeRiskData.rescueWatchOption = checkBoxLifeRiskRescues.Checked ?
                RiskMappingEnumerations.EnumLifeRiskWatchingOption.WATCH_ATTRIBUTE : RiskMappingEnumerations.EnumLifeRiskWatchingOption.WATCH_NOTHING;

        }

        #endregion Incident Tab

        #region PerUnit Tab

        private void radioButtonLifeRiskCalculationSum_CheckedChanged(object sender, EventArgs e)
        {
            queryData.lifeRiskGeographyCalculation.isSum = radioButtonLifeRiskCalculationSum.Checked;
        }
        private void radioButtonLifeRiskCalculationArea_CheckedChanged(object sender, EventArgs e)
        {
            if (radioButtonLifeRiskCalculationArea.Checked)
            {
                queryData.lifeRiskGeographyCalculation.isArea = true;
                comboBoxLifeRiskCalculationArea.Enabled = true;
            }
            else
            {
                queryData.lifeRiskGeographyCalculation.isArea = false;
                comboBoxLifeRiskCalculationArea.Enabled = false;
            }
            // The area unit is recorded even when area mode is switched off, and is null if
            // nothing is selected.
            queryData.lifeRiskGeographyCalculation.areaUnit = comboBoxLifeRiskCalculationArea.SelectedItem as string;
        }

        private void radioButtonLifeRiskCalculationAttribute_CheckedChanged(object sender, EventArgs e)
        {
            if (radioButtonLifeRiskCalculationAttribute.Checked)
            {
                queryData.lifeRiskGeographyCalculation.isAttributeValue = true;
                comboBoxLifeRiskCalculationAttribute.Enabled = true;
            }
            else
            {
                queryData.lifeRiskGeographyCalculation.isAttributeValue = false;
                comboBoxLifeRiskCalculationAttribute.Enabled = false;
            }
            // The attribute and its type are refreshed on every toggle; with nothing selected the
            // attribute becomes null.
            string attrName = comboBoxLifeRiskCalculationAttribute.SelectedItem as string;
            queryData.lifeRiskGeographyCalculation.attribute = attrName;
            queryData.lifeRiskGeographyCalculation.dt = queryData.riskOverlay.GetDataSourceFieldType(attrName);
        }

        private void radioButtonLifeRiskCalculationStandardDeviation_CheckedChanged(object sender, EventArgs e)
        {

            queryData.lifeRiskGeographyCalculation.isStandardDeviation = radioButtonLifeRiskCalculationStandardDeviation.Checked;
        }

        private void comboBoxLifeRiskCalculationArea_SelectedIndexChanged(object sender, EventArgs e)
        {
            queryData.lifeRiskGeographyCalculation.areaUnit = comboBoxLifeRiskCalculationArea.SelectedItem as string;
        }

        private void comboBoxLifeRiskCalculationAttribute_SelectedIndexChanged(object sender, EventArgs e)
        {
            string attrName = comboBoxLifeRiskCalculationAttribute.SelectedItem as string;
            queryData.lifeRiskGeographyCalculation.attribute = attrName;
            queryData.lifeRiskGeographyCalculation.dt = queryData.riskOverlay.GetDataSourceFieldType(attrName);
        }

        #endregion PerUnit Tab
        #endregion Life Risk Events

        #region Attribute Risk Events

        /// <summary>
        /// When the page is showing the 1st time, save initial controls' values to the query.
        /// Download the attributes of the overlay selected from the combobox list of overlays to the query
        /// Initialise the attribute combobox list for attribtue1 and set its persumed value from the query to this state
        /// </summary>
        private void wizardPageAttributeRisk_Initialize(object sender, WizardPageInitEventArgs e)
        {
            if (queryData != null)
            {
                queryData.projectModelType = RiskMappingEnumerations.EnumModelType.ATTRIBUTE_RISK;
                riskControls.UpdateRouteBaseOverlayList();
                riskControls.UpdateRiskOverlayList();

                // The overlay is set up with false, so a failed lookup does not stop the rest of
                // the page from loading.
                TryUpdateWithDefaultOverlayData(ref comboBoxAttributeRiskOverlay, ref queryData.attributeRisk.attribute1Overlay, false);

                // risk configuration
                SetControlWithStringList(ref comboBoxAttributeRiskAttribute, queryData.attributeRisk.attribute1Attributes);
                SetControlWithStringList(ref comboBoxAttributeRiskAttribute2, queryData.attributeRisk.attribute2Attributes);
                SetControlWithStringList(ref comboBoxAttributeRiskAttribute3, queryData.attributeRisk.attribute3Attributes);

                dataGridViewAttributeRisk.Rows.Clear();
                // Rows are restored from the saved value pairs, so grid order follows the
                // dictionary's enumeration order.
                foreach (KeyValuePair<string, double> attributeValueKeyPair in queryData.attributeRisk.attributeValues.Values)
                {
                    int rowIndex = dataGridViewAttributeRisk.Rows.Add();
                    dataGridViewAttributeRisk.Rows[rowIndex].Cells["AttributeValue"].Value = attributeValueKeyPair.Key;
                    dataGridViewAttributeRisk.Rows[rowIndex].Cells["RelativeValue"].Value = attributeValueKeyPair.Value;
                }
                // Setting the check box also shows or hides the weight column through its change
                // handler.
                checkBoxAttributeRiskRelativeValues.Checked = queryData.attributeRisk.useImportnace;
            }
        }

        /// <summary>
        /// Process the table of attributed values and their weights and pass to the query object which contains the values for each attribute and their weights
        /// Update the query objects overlay with details for the attribtues pass to it from the combobox
        /// Checks the user has entered valid data to proceed, if not then cancels page change
        /// </summary>
        private void wizardPageAttributeRisk_Commit(object sender, WizardPageConfirmEventArgs e)
        {

            #region risk overlay
            int index = comboBoxAttributeRiskOverlay.SelectedIndex;
            queryData.attributeRisk.attribute1Overlay.Name = comboBoxAttributeRiskOverlay.Items[index].ToString();
            getSelectedOverlayWithName(ref queryData.attributeRisk.attribute1Overlay); // update to include attributes
            // Without a valid overlay the page is cancelled before the attribute tables are read.
            if (queryData.attributeRisk.attribute1Overlay.MapNo < 0)
            {
                MessageBox.Show("No risk overlay has been specified, cannot proceed to the next page.");
                e.Cancel = true;
                return;
            }
            #endregion risk overlay

            #region attribute1 data
            // get attribute type (int, real or string)
            if (comboBoxAttributeRiskAttribute.Items.Count > 0)
            {
                index = comboBoxAttributeRiskAttribute.SelectedIndex;
                queryData.attributeRisk.attribute1 = comboBoxAttributeRiskAttribute.Items[index].ToString();
            }
            SCHEMAITEM si = queryData.attributeRisk.attribute1Overlay.GetSchemaItem(queryData.attributeRisk.attribute1);
            queryData.attributeRisk.dt1 = queryData.attributeRisk.attribute1Overlay.GetDataSourceFieldType(si);
            // The weighting flag is read again here so it matches the check box state the grid was
            // validated against.
            queryData.attributeRisk.useImportnace = checkBoxAttributeRiskRelativeValues.Checked;

            queryData.attributeRisk.overlayName = queryData.attributeRisk.attribute1Overlay.Name;

            CheckBox[] cbs = { checkBoxAttributeRiskRelativeValues };
            bool failed = ProcessAttributeValuesTableToQuery(ref queryData.attributeRisk.attributeValues, ref dataGridViewAttributeRisk, dataGridViewAttributeRisk.Columns["AttributeValue"], dataGridViewAttributeRisk.Columns["RelativeValue"], ref cbs);
            if (failed)
            {
                e.Cancel = true;
                return;
            }
            #endregion attribute1 data
        }

        /// <summary>
        /// Creates a new list of attribute values and weightings based on the chosen attribute
        /// </summary>
        private void comboBoxAttributeRiskAttribute_SelectedIndexChanged(object sender, EventArgs e)
        {
            string attrName = comboBoxAttributeRiskAttribute.SelectedItem as string;
            queryData.attributeRisk.attribute1 = attrName;

            // Choosing an attribute replaces the grid's value list and the stored value pairs with
            // the values found for that attribute.
            getSelectedAttributeValues(
                overlayName: comboBoxAttributeRiskOverlay.SelectedItem as string,
                    attributeName: attrName,
                    dataGridTable: ref dataGridViewAttributeRisk,
                    valuesColumn: AttributeValue,
                    relativeValuesColumn: RelativeValue,
                    attributeValuesKeyPairs: ref queryData.attributeRisk.attributeValues);
        }

        private void comboBoxAttributeRiskAttribute2_SelectedIndexChanged(object sender, EventArgs e)
        {
            string attrName = comboBoxAttributeRiskAttribute2.SelectedItem as string;
            queryData.attributeRisk.attribute2 = attrName;

            getSelectedAttributeValues(
                overlayName: comboBoxAttributeRiskOverlay.SelectedItem as string,
                    attributeName: attrName,
                    dataGridTable: ref dataGridViewAttributeRisk,
                    valuesColumn: AttributeValue2,
                    relativeValuesColumn: RelativeValue,
                    attributeValuesKeyPairs: ref queryData.attributeRisk.attribute2Values);
        }

        private void comboBoxAttributeRiskAttribute3_SelectedIndexChanged(object sender, EventArgs e)
        {
            string attrName = comboBoxAttributeRiskAttribute3.SelectedItem as string;
            queryData.attributeRisk.attribute3 = attrName;

            getSelectedAttributeValues(
                overlayName: comboBoxAttributeRiskOverlay.SelectedItem as string,
                    attributeName: attrName,
                    dataGridTable: ref dataGridViewAttributeRisk,
                    valuesColumn: AttributeValue3,
                    relativeValuesColumn: RelativeValue,
                    attributeValuesKeyPairs: ref queryData.attributeRisk.attribute3Values);
        }

        #region DataGridView events

        #region ValidatingEvent

        private void dataGridViewAttributeRisk_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            //Cell validating must be executed after EditorShowing, because we are using get/set Primitive to check different value type

            if (dataGridViewAttributeRisk.Columns[e.ColumnIndex].Name == "RelativeValue")
            {
                // GetPrimitiveType works on the cell's stored value, so this depends on
                // EditingControlShowing having already limited what can be entered.
                Type type = dataGridViewAttributeRisk[e.ColumnIndex, e.RowIndex].Value.GetPrimitiveType();
                if (!type.IsNumericType())
                {
                    e.Cancel = true;
                    MessageBox.Show($"Value must be a number.");
                }
            }
        }

        private void dataGridViewItemDataTests_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            //Cell validating must be executed after EditorShowing, because we are using get/set Primitive to check different value type

            if (dataGridViewItemDataTests.Columns[e.ColumnIndex].Name.Contains("RelativeValue"))
            {
                Type type = dataGridViewItemDataTests[e.ColumnIndex, e.RowIndex].Value.GetPrimitiveType();
                if (!type.IsNumericType())
                {
                    e.Cancel = true;
                    MessageBox.Show($"Value must be a number.");
                }
            }
        }

        #endregion ValidatingEvent

        #region EditingShowingEvent

        /// <summary>
        /// Restrict edit control only accept input that conforms to the Attribute type.
        ///     NumericType.Double: only accept number or '.'
        ///     NumericType.Integer: only accept number
        ///     String: no restriction
        /// </summary>
        /// <param name="sender"> The sender. </param>
        /// <param name="e"> The <see cref="DataGridViewEditingControlShowingEventArgs"/> instance containing the event data. </param>
        private void dataGridViewAttributeRisk_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            //Restriction must put at EditingControlShowing event, 
            //because editing control might be disposed if we put it at CellValidating event

            if (dataGridViewAttributeRisk.CurrentCell?.ErrorText == "Invalid Value" && dataGridViewAttributeRisk.CurrentCell.Tag != null)
            {
                if (e.Control is DataGridViewComboBoxEditingControl editControl)
                {
                    ValidatedItem tag = (ValidatedItem)dataGridViewAttributeRisk.CurrentCell.Tag;
                    editControl.SelectedItem = tag.ActualValue;
                    editControl.Text = tag.ActualValue;
                }

                dataGridViewAttributeRisk.CurrentCell.ErrorText = string.Empty;
                dataGridViewAttributeRisk.CurrentCell.Tag = null;
            }
            else
            {
                // Otherwise the editor is limited to input that fits the type of attribute 1 on
                // the chosen overlay.
                SCHEMAITEM schemaItem = queryData.attributeRisk.attribute1Overlay.GetSchemaItem(queryData.attributeRisk.attribute1);
                NumberEditingControl.RestrictUnrelatedEditControl(queryData, ref e, schemaItem);
            }
        }

        private void dataGridViewItemDataTests_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            //Restriction must put at EditingControlShowing event, 
            //because editing control might be disposed if we put it at CellValidating event

            if (dataGridViewItemDataTests.CurrentCell.ErrorText == "Invalid Value" && dataGridViewItemDataTests.CurrentCell.Tag != null)
            {
                if (e.Control is DataGridViewComboBoxEditingControl editControl)
                {
                    ValidatedItem tag = (ValidatedItem)dataGridViewItemDataTests.CurrentCell.Tag;
                    editControl.SelectedItem = tag.ActualValue;
                    editControl.Text = tag.ActualValue;
                }

                dataGridViewItemDataTests.CurrentCell.ErrorText = string.Empty;
                dataGridViewItemDataTests.CurrentCell.Tag = null;
            }
            else
            {
                var rowIndex = dataGridViewItemDataTests.CurrentCell.RowIndex;
                var cells = dataGridViewItemDataTests.CurrentRow.Cells;
                // A data test row without a matching overlay row, or whose overlay cell is still
                // empty, gets no input restriction.
                if (dataGridViewOverlays.RowCount <= rowIndex || dataGridViewOverlays.Rows[rowIndex].Cells[0].Value == null)
                    return;
                var overlayCell = cells["Overlay"];
                IGLOverlay overlay = this.queryData.GetOverlayByName(overlayCell.FormattedValue.ToString());

                // The cell is found by the name of the form's active control, so the editing
                // control's name must match a column name in the row.
                var cell = cells[e.Control.FindForm().ActiveControl.Name];
                if (overlay != null)
                {
                    var ig = (ExpandedNames)((cell).Tag);
                    // For linked schema items only digits, control keys and a single decimal point
                    // are allowed; "12.5" can be typed but a second "." is refused.
                    if (ig.SchemaItem.IsLinked)
                    {
                        //restrict it to to numeric type only for now, this isn't elegant but it gets the job done
                        e.Control.KeyPress += (keySender, ee) =>
                        {
                            if (Char.IsControl(ee.KeyChar))
                                ee.Handled = false;
                            else if (Char.IsDigit(ee.KeyChar))
                                ee.Handled = false;
                            else if (ee.KeyChar == '.' && !((DataGridViewTextBoxEditingControl)e.Control).Text.Contains("."))
                                ee.Handled = false;
                            else
                                ee.Handled = true;
                        };
                    }
                }
            }
        }

        #endregion EditingShowingEvent

        #region DataErrorEvent

        //Too many Context causing DataError.
        //Suppress DataError, since we are handling CellValidating using dataGridViewCommon.CurrentCell.ErrorText
        private void dataGridViewAttributeRisk_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            // Grid data errors are swallowed; bad values are reported through the cell's ErrorText
            // and the validating handler instead of an exception dialog.
            e.ThrowException = false;
        }

        #endregion DataErrorEvent

        #region OpenQueryFile

        /// <returns> number of rows containing the overlay attributes. </returns>
        private int SetAttributeRiskTable(IEnumerable<AttributeValuesData> AttributeData, DataGridViewComboBoxColumn attributeColumn)
        {
            foreach (AttributeValuesData item in AttributeData)
            {
                // Rows are cloned from the row template so every new row gets the grid's current
                // column cell types.
                DataGridViewRow newRow = (DataGridViewRow)dataGridViewAttributeRisk.RowTemplate.Clone();
                // Values are filled in only when the column has items to choose from; otherwise an
                // empty row is still added.
                if (attributeColumn.Items.Count > 0)
                {
                    newRow.Cells[attributeColumn.Index].Value = item.value;
                    newRow.Cells[RelativeValue.Index].Value = item.relativeValue;
                }
                dataGridViewAttributeRisk.Rows.Add(newRow);
            }
            dataGridViewAttributeRisk.AutoResizeColumns();
            // The count returned includes any rows already in the grid before this call, not only
            // the ones added here.
            return dataGridViewAttributeRisk.Rows.Count;
        }

        #endregion OpenQueryFile

        #endregion DataGridView events

        #endregion Attribute Risk Events

        #region Attribute Risk + Events

        /// <summary>
        /// When the page is showing the 1st time, save initial controls' values to the query.
        /// Download the overlays
        /// </summary>
        private void wizardPageAttributeRiskPlus_Initialize(object sender, WizardPageInitEventArgs e)
        {
            if (queryData != null)
            {
                queryData.projectModelType = RiskMappingEnumerations.EnumModelType.ATTRIBUTE_RISK_PLUS;
                riskControls.UpdateRouteBaseOverlayList(); // for route cost
                riskControls.UpdateRiskOverlayList(); // for total calc risk

                // data to add to all datagridviews
                IGLOverlay[] overlays = new IGLOverlay[queryData.attributeRiskPlus.items.Count];
                string[] overlayNames = new string[queryData.attributeRiskPlus.items.Count];
                // Area unit index 0 is used for map units ending in "km" or "metres" and index 1
                // for everything else, matching the KM/Mile order used for the area combo boxes.
                int areaUnit = (queryData.mapUnits.EndsWith("km") || queryData.mapUnits.EndsWith("metres")) ? 0 : 1;

                // restore persistent data
                dataGridViewOverlays.Rows.Clear(); // wipe

                #region Basic Overlay Attributes Tab
                foreach (KeyValuePair<int, AttributeRiskPlus.Item> kvp in queryData.attributeRiskPlus.items)
                {
                    int index = kvp.Key;
                    AttributeRiskPlus.Item item = kvp.Value;

                    // add persistent data                
                    int rowIndex = dataGridViewOverlays.Rows.Add();

                    // fill controls
                    IGLOverlay icro = queryData.GetOverlayByName(item.name);
                    overlays[index] = icro;
                    overlayNames[index] = item.name;

                    // only allow one attribute per overlay
                    LinkData ld = new LinkData(icro, item.attribute);
                    LinkController lc = new LinkController(ld, item.values);

                    DataGridViewComboBoxCell dgvcbc = (DataGridViewComboBoxCell)dataGridViewOverlays.Rows[rowIndex].Cells[0];
                    dgvcbc.Items.Clear();
                    dgvcbc.ValueType = typeof(string);
                    dgvcbc.Value = icro.Name;
                    // When the overlay name is not accepted by the cell, the first item is chosen
                    // if there is one and initialisation of the page is cancelled, leaving the
                    // remaining items unloaded.
                    if (dgvcbc.Value == null)
                    {
                        if (dgvcbc.Items.Count > 0) dgvcbc.Value = dgvcbc.Items[0];
                        e.Cancel = true;
                        return;
                    }

                    // attribute
                    DataGridViewComboBoxCell dgvcbcAttrib = (DataGridViewComboBoxCell)dataGridViewOverlays.Rows[rowIndex].Cells[2];
                    dgvcbcAttrib.Items.Clear();
                    dgvcbcAttrib.ValueType = typeof(string);
                    dgvcbcAttrib.Value = item.attribute;
                    // The same fallback and cancellation applies when the saved attribute cannot
                    // be shown in the attribute cell.
                    if (dgvcbcAttrib.Value == null)
                    {
                        if (dgvcbcAttrib.Items.Count > 0) dgvcbcAttrib.Value = dgvcbcAttrib.Items[0];
                        e.Cancel = true;
                        return;
                    }
                    // The attribute cell's Tag holds the linked attribute list for later lookup by
                    // the data test grid.
                    dgvcbcAttrib.Tag = lc.attributes; // temp storage

                    // data test controls
                    string[] dataTestNames = riskControls.GetOverlayCheckNames(queryData, kvp.Key, overlays[kvp.Key], overlayNames[kvp.Key], areaUnit);

                    // may be null value e.g. if settings from different queries are saved
                    DataGridViewTextBoxColumn uic = (DataGridViewTextBoxColumn)dataGridViewItemDataTests.Columns[0];
                    // A missing, empty or null first name shows a placeholder header, which
                    // happens when settings were saved from a different model type.
                    uic.HeaderText = (dataTestNames == null || dataTestNames.Length <= 0 || dataTestNames[0] == null) ?
                        "No Data Test defined" : dataTestNames[0];
                    // There is a single data test column, so each item in the loop overwrites its
                    // header and tag and the last item wins.
                    uic.Tag = item.dataTest;
                    uic.Width = 80;
                }
                #endregion Basic Overlay Attributes Tab
            }
        }

        #region data grid changed events

        private void dataGridViewOverlays_RowsAdded(object sender, DataGridViewRowsAddedEventArgs e)
        {
            updateDataGridView();
        }

        private void dataGridViewOverlays_RowsRemoved(object sender, DataGridViewRowsRemovedEventArgs e)
        {
            updateDataGridView();
        }

        private void dataGridViewOverlays_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            updateDataGridView();
        }

        private void dataGridViewOverlays_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            // ignore, usually because overlay combobox excuted first and no attributes for linked table
            return;
        }

        #endregion data grid changed events

        #region items data test events

        #region ValidatingEvent

        private bool IsValueNumber(object cellValue)
        {
            Type type = cellValue.GetPrimitiveType();
            return type.IsNumericType();
        }

        #endregion ValidatingEvent
        #endregion items data test events
        #endregion Attribute Risk + Events

        #region Quantity Risk Events

        /// <summary>
        /// When the page is showing the 1st time, save initial controls' values to the query.
        /// Download the overlays
        /// </summary>
        private void wizardPageQuantityRisk_Initialize(object sender, WizardPageInitEventArgs e)
        {
            if (queryData != null)
            {
                queryData.projectModelType = RiskMappingEnumerations.EnumModelType.QUANTITY_RISK;
                // risk config
                riskControls.UpdateRouteBaseOverlayList();
                riskControls.UpdateRiskOverlayList();
                // set default control values
                if (TryUpdateWithDefaultOverlayData(ref comboBoxQuantityRiskOverlay, ref queryData.quantityRisk.overlay, false)) // must be first
                {
                    // by area
                    radioButtonQuantityRiskCount.Checked = queryData.quantityRisk.isCount;
                    radioButtonQuantityRiskArea.Checked = queryData.quantityRisk.isArea;
                    comboBoxQuantityRiskArea.SelectedItem = queryData.quantityRisk.areaUnit;
                    // by attribute
                    radioButtonQuantityRiskAttribute.Checked = queryData.quantityRisk.isAttributeValue;
                    comboBoxQuantityRiskAttribute.SelectedItem = queryData.quantityRisk.attribute;

                    // The field type is looked up only for a non-empty attribute name.
                    if (queryData.quantityRisk.attribute != null && queryData.quantityRisk.attribute != "")
                        queryData.quantityRisk.dt = queryData.quantityRisk.overlay.GetDataSourceFieldType(queryData.quantityRisk.attribute);
                }
            }
        }

        #endregion Quantity Risk Events

        #region Link Related Risk Events

        /// <summary>
        /// When the page is showing the 1st time, save initial controls' values to the query.
        /// Download the overlays
        /// </summary>
        private void wizardPageLinkRelatedRisk_Initialize(object sender, WizardPageInitEventArgs e)
        {
            if (queryData != null)
            {
                queryData.projectModelType = RiskMappingEnumerations.EnumModelType.LINK_RELATED_RISK;

                // snap overlay list (add to attribute holder)
                riskControls.UpdateRouteBaseOverlayList();
                riskControls.UpdateRiskOverlayList();

                // set default control values
                if (TryUpdateWithDefaultOverlayData(ref comboBoxLinkRelatedRiskOverlay, ref queryData.linkRelatedRisk.overlay, true))
                {
                    textBoxLinkRelatedSnapDistance.Text = queryData.linkRelatedRisk.costgrid_snap_distance.ToString();
                    checkBoxLinkRelatedDensityReport.Checked = queryData.linkRelatedRisk.hasLinkRelatedDensityReport;
                    // The report unit follows the map units every time the page opens, replacing
                    // any saved unit.
                    comboBoxDensityReportUnit.SelectedItem = (queryData.mapUnits == Const.MU.km.ToString()) ? "KM" : "Mile";
                    int index = comboBoxDensityReportUnit.SelectedIndex;
                    queryData.linkRelatedRisk.densityReportAreaUnit = comboBoxDensityReportUnit.Items[index].ToString();
                    comboBoxDensityReportClass.SelectedItem = queryData.linkRelatedRisk.densityReportClassTitle;
                    comboBoxDensityReportSubclass.SelectedItem = queryData.linkRelatedRisk.densityReportSubClassTitle;
                }
            }
        }

        #endregion Link Related Risk Events

        #region Theme Events

        #region control events

        private void comboBoxThemes_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Picking a theme rebuilds it from the named scheme.
            queryData.themingController.CreateTheme(comboBoxThemes.SelectedItem as string);
        }

        private void checkBoxIgnoreZeroValues_CheckedChanged(object sender, EventArgs e)
        {
            queryData.themingController.checkBoxIgnoreZeroes.Checked = checkBoxIgnoreZeroValues.Checked;
        }

        #endregion control events

        #region quantile section

        private void comboBoxDivisions_SelectedIndexChanged(object sender, EventArgs e)
        {
            // A new division method rebuilds the current scheme so the bands are recalculated.
            queryData.themingController.CreateTheme(queryData.themingController.schemeName);
        }

        #region range event handlers

        private void dataGridViewTheme_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            queryData.themingController.OnRangeValueChanged(e);
        }

        #endregion range event handlers
        #endregion quantile section

        #endregion Theme Events

        #region Event/Control Tools

        private bool tryUpdateQueryWithAttributeData(ref IGLOverlay overlay, ref string attributeName, string overlayName, string attributeNameInput, bool useDefaultOnFailure)
        {
            // The overlay keeps its name even when the lookup fails, so the last selection is not
            // lost.
            overlay.Name = overlayName;
            // An empty attribute input keeps the attribute already stored.
            attributeName = (attributeNameInput != "") ? attributeNameInput : attributeName; // null
            getSelectedOverlayWithName(ref overlay); // update to include attributes

            // default values for controls, when error is thrown so values when last committed are retained
            if (useDefaultOnFailure && (overlay.MapNo < 0 || attributeName == null || attributeName == ""))
                return false;
            return true;
        }

        private void updateDataGridView()
        {
            // Rows are added only from code, which keeps grid rows aligned by index with the
            // stored items.
            dataGridViewOverlays.AllowUserToAddRows = false;
            dataGridViewOverlays.ReadOnly = false;
            foreach (DataGridViewColumn column in dataGridViewOverlays.Columns)
            {
                // This test always holds for a column taken from the grid's own collection, so
                // every column is made unsortable; sorting would break the row-to-item index
                // pairing.
                if (column.DataGridView.Columns.Contains(column.Name))
                {
                    column.SortMode = DataGridViewColumnSortMode.NotSortable;
                }
            }
            dataGridViewItemDataTests.AllowUserToAddRows = false;
            dataGridViewItemDataTests.ReadOnly = false;
            // Every row add, remove or cell change repopulates the data test values, so this runs
            // often during grid setup.
            getDataTestValues(); // reset and populate data test values and attributes
        }

        #endregion Event/Control Tools

        #region Route Cost Events and Functions

        /// <summary>
        /// When the page is showing the 1st time, save initial controls' values to the query.
        /// Download the overlays
        /// </summary>
        private void wizardPageRouteCost_Initialize(object sender, WizardPageInitEventArgs e)
        {
            if (queryData != null)
            {

                #region set up from data status
                riskControls.UpdateRouteBaseOverlayList();
                if (queryData.routeCostFromPointsOverlay.Name == String.Empty)
                    comboBoxRouteCostFromPointsOverlay.SelectedIndex = 0;
                else
                    comboBoxRouteCostFromPointsOverlay.SelectedItem = queryData.routeCostFromPointsOverlay.Name;

                // The identifier list depends on the start overlay chosen just above.
                riskControls.UpdateRouteFromOverlayPoints();
                comboBoxRouteCostFromPointId.SelectedItem = queryData.routeCost.fromPointIdentifier;
                groupBoxCsvExport.Enabled = queryData.routeCost.hasCreateCsv;
                checkBoxRoutecostCsvExport.Checked = queryData.routeCost.hasCreateCsv;
                textBoxRouteCostCsvFile.Text = queryData.routeCost.csvFile;
                #endregion

                #region set up routing constructor

                riskControls.UpdateRoadOverlayList((int)RoutingCost.Enum.LAYERTYPE.PROJECT);

                riskControls.PopulateRoutingWebservices();

                // Without a saved expression the routing controls get their defaults; otherwise
                // the saved expression is checked against the network lookup before it is shown.
                if (queryData.routeCost.db2 == null || queryData.routeCost.db2.routingExpression == "")
                    riskControls.InitialiseRoutingExpressionControls();
                else
                {
                    queryData.routeCost.db2.ValidExpression(queryData.routeCost.network.LookUp);
                    textBoxRoutingExpression.Text = queryData.routeCost.db2.routingExpression;
                    CostFunction cf = queryData.routeCost.db2;
                    // A saved expression whose name is not in the list is shown as "User defined".
                    comboBoxRoutingExpressionSelection.SelectedItem = (comboBoxRoutingExpressionSelection.Items.Contains(cf.name)) ? cf.name : "User defined";
                }

                comboBoxRouteCostFromPointId.SelectedItem = queryData.routeCost.fromPointIdentifier;
                groupBoxCsvExport.Enabled = queryData.routeCost.hasCreateCsv;
                checkBoxRoutecostCsvExport.Checked = queryData.routeCost.hasCreateCsv;
                textBoxRouteCostCsvFile.Text = queryData.routeCost.csvFile;
                labelSnapRadius.Enabled = true;
                textBoxRouteCostSnapDistance.Text = queryData.routeCost.network_snap_distance.ToString();
                // The snap radius label is enabled only when a road overlay with a valid layer id
                // exists.
                labelSnapRadius.Enabled = (queryData.roadOverlay != null && queryData.roadOverlay.LayerId >= 0);
                #endregion

                // The combo box is matched by the string form of the saved start penalty.
                comboBoxJourneyPenaltyStart.SelectedItem = queryData.routeCost.journeyPenaltyStart.ToString();
            }
        }

        #region combobox events

        private void comboBoxRoutingExpressionSelection_SelectedIndexChanged(object sender, EventArgs e)
        {
            int index = comboBoxRoutingExpressionSelection.SelectedIndex;
            string item = comboBoxRoutingExpressionSelection.Items[index].ToString();
            CostFunction costFunction = null;
            // Names not in the predefined list are treated as web services and must pass
            // validation before use.
            if (riskControls.dictPredefinedRoutingExpressions.ContainsKey(item))
                costFunction = riskControls.dictPredefinedRoutingExpressions[item];
            else
            { // let queryData know we are using a webservice
                queryData.routeCost.validator.Service = item;
                // The validation handler is added on each selection of a service, so it can be
                // attached more than once.
                queryData.routeCost.validator.StartValidationResult += Validator_StartValidationResult;
                queryData.routeCost.validator.Validate(queryData.routeCost.db2.routingExpression);
                // A failed service check puts the combo box back on the current cost function's
                // name, and the change handler runs again for that selection.
                if (queryData.routeCost.hasValidWebServiceExpression == false)
                { // revert
                    comboBoxRoutingExpressionSelection.SelectedItem = queryData.routeCost.db2.name;
                    MessageBox.Show("ERROR: Could not use webservice " + item + ". See output for more information.");
                    return;
                }
                costFunction = queryData.routeCost.db2;
            }
            textBoxRoutingExpression.Text = costFunction.routingExpression;
        }

        #endregion combobox events

        /// <summary>
        /// sets overlay in theme journey penalty combobox
        /// </summary>
        private void wizardPageRouteCost_Commit(object sender, WizardPageConfirmEventArgs e)
        {

            #region overlay for journey penalty
            // get selection
            comboBoxJourneyPenaltyStart.SelectedItem = queryData.routeCost.journeyPenaltyStart;
            #endregion
        }

        #endregion Route Cost Events and Functions

        #region Common check, update, get and initialisation

        /// <summary>
        /// loads the query file and updates form, updates form in accordance to query settings that cannot be determined otherwise (e.g. as not changeable afterwards)
        /// </summary>
        private void buttonLoadSavedJson_Click(object sender, EventArgs e)
        {
            riskControls.LoadModelFile();
            // Loading a model may change the first page, so its caption is hidden again.
            wizardControl1.WizardPages[0].CaptionVisible = false;
        }

        #endregion Common check, update, get and initialisation

        #region Attribute risk + Common Functionality
        /// <summary>
        /// working recursively, the function fills values and labels of dgvPlm to contain:
        /// 1. any lists of values for attribute(s) in overlay(s) chosen (e.g. chosen from a list of all overlaynames)
        /// 2. also assigns to the cost and Tag properties the type of item the user is allowed to enter as a data test, 
        ///    with restrictions from the nature of the overlay and attribute
        /// </summary>
        private void getDataTestValues() // may be needed to populate more than once if overlay list is changed and a new attribute is chosen from a combobox
        {
            for (int i = 0; i < dataGridViewOverlays.Rows.Count; i++)
            {
                DataGridViewRow dgvr1 = dataGridViewOverlays.Rows[i];

                DataGridViewComboBoxCell dgvcbc1 = dgvr1.Cells["Attribute"] as DataGridViewComboBoxCell;
                DataGridViewComboBoxCell dgvcbc0 = dgvr1.Cells["Overlay"] as DataGridViewComboBoxCell;
                // Grid rows beyond the number of stored items have no model data and are left as
                // they are.
                if (i >= queryData.attributeRiskPlus.items.Count)
                    continue;
                AttributeRiskPlus.Item item = queryData.attributeRiskPlus.items[i];
                // Only numerical and string items are refreshed; items of other data types keep
                // their current cell values.
                if (item != null && (item.dt == SU.DATATYPES.NUMERICAL || item.dt == SU.DATATYPES.STRING))
                {
                    dgvcbc1.Value = item.attribute;
                    // A row whose saved attribute cannot be shown is removed; the index is stepped
                    // back so the row that moves into this position is not skipped.
                    if (dgvcbc1.Value == null)
                    {
                        dataGridViewOverlays.Rows.RemoveAt(i);
                        i--;
                        continue;
                    }
                    dgvcbc0.Tag = null;

                    // update overlay in control date
                    item.name = dgvcbc0.Value as string;
                }
            }
        }
        #endregion Attribute risk + Common Functionality

        #region score type page - attribute comboboxes

        private void comboBoxQuantityRiskOverlay_SelectedIndexChanged(object sender, EventArgs e)
        {
            tryUpdateQueryWithAttributeData(ref queryData.quantityRisk.overlay, ref queryData.quantityRisk.attribute, comboBoxQuantityRiskOverlay.SelectedItem as string, comboBoxQuantityRiskAttribute.SelectedItem as string, true);
            riskControls.UpdateAttributeRiskQuantityRiskOverlayAttributeList();
        }

        #endregion score type page - attribute comboboxes

        #region Selection Utilities

        private bool TrySetComboBoxSelectedItem<T>(ref ComboBox comboBox, T selectedItem)
        {
            if (comboBox.Items.Count == 0)
                return false;
            // The item must already be in the list; an unknown value leaves the selection
            // unchanged and returns false.
            if (!comboBox.Items.Contains(selectedItem))
                return false;

            comboBox.SelectedItem = selectedItem;
            return true;
        }
        #endregion Selection Utilities

        #region query build/save functions

        private void buttonThemeOptions_Click(object sender, EventArgs e)
        {
            // Only one options form is kept: a disposed form is recreated, a visible one is
            // brought to the front, and a hidden one is shown again.
            if (formOptions == null || formOptions.IsDisposed)
            {
                formOptions = new FormOptions();
                formOptions.Show();
            }
            else if (formOptions.Visible)
                formOptions.BringToFront();
            else
            {
                formOptions.Show();
                formOptions.Activate();
            }
        }

        private void textBoxResultsColumn_Leave(object sender, EventArgs e)
        {
            // Selectable controls are reset only while no widget controller query form is open.
            if (formWidgetControllerQuery == null || formWidgetControllerQuery.IsDisposed)
                ResetSelectablesWhenWindowIsOpen();
        }

        #endregion query build/save functions

        #region DensityReport

        private void comboBoxDensityReportClass_SelectedIndexChanged(object sender, EventArgs e)
        {
            int index = comboBoxDensityReportClass.SelectedIndex;
            string item = comboBoxDensityReportClass.Items[index].ToString();
            List<string> subs = queryData.linkRelatedRisk.schemaHolderClosed.Schema.HTTEGetClassSubclassTitles(item);
            comboBoxDensityReportSubclass.Items.Clear();
            foreach (var sub in subs)
                comboBoxDensityReportSubclass.Items.Add(sub);
            // Index 0 is selected after filling, which expects every class to have at least one
            // subclass.
            comboBoxDensityReportSubclass.SelectedIndex = 0;
        }

        private void comboBoxDensityReportSubclass_SelectedIndexChanged(object sender, EventArgs e)
        {
            int index = comboBoxDensityReportSubclass.SelectedIndex;
            // Index -1, meaning no selection, stores a null subclass title.
            queryData.linkRelatedRisk.densityReportSubClassTitle = (index == -1) ?
                null : comboBoxDensityReportSubclass.Items[index].ToString();
        }

        private void comboBoxLinkRelatedRiskOverlay_SelectedIndexChanged(object sender, EventArgs e)
        {
            int index = comboBoxLinkRelatedRiskOverlay.SelectedIndex;
            queryData.linkRelatedRisk.overlay.Name = comboBoxLinkRelatedRiskOverlay.Items[index].ToString();
            getSelectedOverlayWithName(ref queryData.linkRelatedRisk.overlay); // update to include attributes
            // An overlay that is not on the map leaves the schema holder unchanged.
            if (queryData.linkRelatedRisk.overlay.MapNo < 0)
                return;
            try
            {
                // Failing to read the link schema is logged and ignored, so the previous schema
                // holder stays in use.
                queryData.linkRelatedRisk.schemaHolderClosed = new LinkData(queryData.linkRelatedRisk.overlay);
            }
            catch (Exception edf)
            {
                SU.debug(edf.Message);
            }
        }

        #endregion DensityReport

        #region Form Widget Controller Query

        /// <summary>
        /// on closing, enables controls dissabled by the function ResetSelectablesWhenWindowIsOpen() 
        /// (called in textBoxResultsColumn_Leave)
        /// </summary>
        private void resetSelectablesAfterWindowIsClosed()
        {
            groupBoxResultsLocation.Enabled = true;
        }

        #endregion Form Widget Controller Query

        #region ATTRIBUTE RISK

        /// <summary>
        /// Get from the table the attributes and weightings and assign to the query
        /// Returns true if cannot proceed to next page 
        /// </summary>
        /// <param name="newAttributeValues"> The attribute values to fill. </param>
        /// <param name="dataGridTable"> The data grid view. </param>
        /// <param name="columnAttribute"> The values column. </param>
        /// <param name="columnRelative"> The relative values column. </param>
        /// <param name="checkBoxes"> The check boxes. </param>
        /// <param name="itemName"> Name of the item. </param>
        /// <returns> </returns>
        private bool ProcessAttributeValuesTableToQuery(
            ref Dictionary<string, AttributeRiskAttributeValue> newAttributeValues,
            ref DataGridView dataGridTable,
            DataGridViewColumn columnAttribute,
            DataGridViewColumn columnRelative,
            ref CheckBox[] checkBoxes,
            string itemName = "The attribute shall",
            RiskMappingEnumerations.EnumConditionalOutput nullValueStatus = RiskMappingEnumerations.EnumConditionalOutput.SET_NO_VALUE,
            RiskMappingEnumerations.EnumConditionalOutputNoValueTreatment treatmentNoValueStatus = RiskMappingEnumerations.EnumConditionalOutputNoValueTreatment.IGNORED)
        {
            #region check attributes
            // An empty table blocks the page: at least one value row is required before the
            // attribute model can be committed.
            if (dataGridTable.Rows.Count <= 0)
            {
                queryData.quitCommandString = itemName + " (or same value in aggregation attribute(s)), must have at least one piece of value data!";
                MessageBox.Show(queryData.quitCommandString);
                return true;
            }
            #endregion check attributes

            // The dictionary is rebuilt from the grid on every commit, so rows deleted in the grid
            // do not survive in the query.
            newAttributeValues.Clear();

            foreach (DataGridViewRow row in dataGridTable.Rows)
            {
                if (row.Cells[columnAttribute.Name] != null)
                {
                    // get attribute
                    if (!(row.Cells[columnAttribute.Name].Value is string sav))
                    {
                        queryData.quitCommandString = itemName + " must select attribute(s) from attribute values list. No selection made in row [" + (row.Index + 1).ToString() + "].";
                        MessageBox.Show(queryData.quitCommandString);
                        return true;
                    }
                    // get weighting for values used for equal attribute values aggregation
                    if (checkBoxes[0].Checked && !(row.Cells[columnRelative.Name].Value is double rav))
                    {
                        queryData.quitCommandString = itemName + " has checked the use of importance (xWt) so every attribute value must have an assigned relative weight. No weight entered in row [" + (row.Index + 1).ToString() + "].";
                        MessageBox.Show(queryData.quitCommandString);
                        return true;
                    }

                    // for scored values, the use of labels requires scores for null values that cannot be converted
                    // and to be safe, a treatment is also defined

                    RiskMappingEnumerations.EnumConditionalOutputNoValueTreatment rst =
                        RiskMappingEnumerations.EnumConditionalOutputNoValueTreatment.IGNORED;
                    // not used currently, so just follow previous processes defining these as EnumConditionalOutputNoValueTreatment.ACT_AS_VALUE below
                    // prevent use of unexpected/uncalculated setting
                    if (treatmentNoValueStatus != RiskMappingEnumerations.EnumConditionalOutputNoValueTreatment.ACT_AS_VALUE &&
                        treatmentNoValueStatus != RiskMappingEnumerations.EnumConditionalOutputNoValueTreatment.IGNORED)
                        throw new Exception("Unrecognised EnumConditionalOutputNoValueTreatment");
                    // check passed
                    else
                        rst = treatmentNoValueStatus;
                    // Each row gets the fixed pair SET_NO_VALUE for the original output and
                    // SET_DEFAULT for the null output, whatever nullValueStatus was passed in.
                    RiskMappingEnumerations.EnumConditionalOutput os = RiskMappingEnumerations.EnumConditionalOutput.SET_NO_VALUE, // 0.0 for score
                        ns = RiskMappingEnumerations.EnumConditionalOutput.SET_DEFAULT; // 0.5 for score
                    // With relative values off, every attribute value receives a weight of 1.0, so
                    // all values count equally.
                    AttributeRiskAttributeValue scoreValues = new AttributeRiskAttributeValue(
                        sav, checkBoxes[0].Checked ? (double)row.Cells[columnRelative.Name].Value : 1.0, null, os,
                        ns, rst, queryData.attributeRisk.dt1 // not a score, so no need to define any score values
                        );
                    // Dictionary.Add throws on a repeated key, so two grid rows with the same
                    // attribute value cannot both be stored.
                    newAttributeValues.Add(sav, scoreValues);
                }
            }
            return false;
        }
        #endregion ATTRIBUTE RISK
    }
}

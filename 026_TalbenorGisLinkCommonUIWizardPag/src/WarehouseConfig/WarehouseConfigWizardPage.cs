/*
 * A wizard page where the user picks a spatial table and the GIS systems to make it compatible
 * with. On initialization it asks the controller for its initial state and the table list, and it
 * binds tables it receives through OnTableListChanged to the list box. Next stays disabled until a
 * table name of at most 14 characters is selected and ESRI or MapInfo is checked; each of those
 * two enables its own sub-option. On commit the selected table and all four checkbox states go to
 * the controller, and the model's command changes also set the sub-options' enabled state.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Talbenor.GisLink.Common.Data;
using Talbenor.GisLink.Common.Data.Db;
using Talbenor.GisLink.Common.UI.WizardPageControls.DbTable;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.WarehouseConfig
{
    /// <summary>
    /// Wizard page specific to the config module.
    /// Note this has the DesignerCategory necessary to allow this 
    /// to be soft-referenced by the wizard mechanism that reads the 
    /// plugin control and page definition.xml files.
    /// </summary>
    [DesignerCategory("Code")]
    public class WarehouseConfigWizardPage : GisLinkWizardPage, IWarehouseConfigView, IWarehouseConfigModelObserver, IWizardControlRegisterable, IDbSpatialTableModelObserver
    {

        #region -Properties-

        /// <summary>
        /// Typed as the concrete controller class, which is why AttachController casts.
        /// </summary>
        private WarehouseConfigController Controller
        {
            get; set;
        }

        #endregion

        #region -Constructors-

        public WarehouseConfigWizardPage(string title)
            : base(title)
        {
            // These controls are built in InitControls, so they must exist by the time the base
            // constructor returns; the two sub-options start disabled until their parent box is
            // checked.
            EsriMaterialisedCheckBox.Enabled = false;
            MasterMapStylesCheckBox.Enabled = false;
            // Next starts disabled; only AllowNextChallenge, run by its three triggers below,
            // turns it on.
            AllowNext = false;
            Name = "ConfigureWizardPage";
            // Controller must be attached before the wizard raises Initialize or Commit, since
            // both handlers call it.
            Initialize += WarehouseConfigWizardPage_Init;
            Commit += WarehouseConfigWizardPage_Commit;
            // AllowNextChallenge reruns whenever one of the three inputs that decide Next changes;
            // the two sub-option boxes are not among them.
            TableListBox.SelectedIndexChanged += AllowNextChallenge;
            EsriCheckBox.CheckedChanged += AllowNextChallenge;
            MapInfoCheckBox.CheckedChanged += AllowNextChallenge;
        }

        #endregion

        #region -Page Events-

        private void AllowNextChallenge(object sender, EventArgs e)
        {
            // SelectedValue is the TableName, per the ValueMember set in OnTableListChanged.
            // Example: "ROADS_POLYGONS" has 14 characters, so with ESRI checked Next is enabled. A
            // 15-character name or no selection disables Next whatever the boxes show, and a valid
            // name with neither ESRI nor MapInfo checked also disables it.
            AllowNext = (TableListBox.SelectedValue == null || TableListBox.SelectedValue.ToString().Length > 14) ? false : ((EsriCheckBox.Checked || MapInfoCheckBox.Checked) ? true : false);
        }
        private void WarehouseConfigWizardPage_Commit(object sender, AeroWizard.WizardPageConfirmEventArgs e)
        {
            // The list box is bound to the table list, so the selected item must be a
            // SpatialTableMetaData or the cast throws; with no selection the cast passes null.
            Controller.SetSelectedTable((SpatialTableMetaData)this.TableListBox.SelectedItem);
            
            // Arguments go in the order ESRI, materialised views, MapInfo, MasterMap styles. A
            // sub-option keeps its Checked value when unchecking its parent disables it, and that
            // value is passed as it is.
            Controller.SetConfigCommands(
                EsriCheckBox.Checked,
                EsriMaterialisedCheckBox.Checked,
                MapInfoCheckBox.Checked,
                MasterMapStylesCheckBox.Checked
            );
        }
        private void WarehouseConfigWizardPage_Init(object sender, AeroWizard.WizardPageInitEventArgs e)
        {
            // The initial state is set before the table list is requested.
            Controller.SetInitialState();
            Controller.GetTableList();
        }
        #endregion

        #region -Public Methods-

        public void AttachController(IWarehouseConfigController controller)
        {
            // Any IWarehouseConfigController that is not a WarehouseConfigController throws
            // InvalidCastException here.
            Controller = (WarehouseConfigController)controller;
        }

        public void OnTableListChanged(object sender, SpatialTableModelChangeEventArgs e)
        {
            // The members are set before DataSource so the bound items display and yield TableName
            // as soon as they are bound; the length check in AllowNextChallenge relies on
            // ValueMember being TableName.
            this.TableListBox.DisplayMember = "TableName";
            this.TableListBox.ValueMember = "TableName";
            this.TableListBox.DataSource = e.TableList;
            this.TableListBox.Refresh();
        }

        #endregion

        #region -Control Code-
        /// <summary>
        /// Initialize all controls on the page.
        /// </summary>
        protected override void InitControls()
        {
            // Every control is created first, then configured and nested. The list fills the left
            // column across both rows, the compatibility group sits top right and the labels panel
            // bottom right.
            this.WizardPageTable = new System.Windows.Forms.TableLayoutPanel();
            this.TableListBox = new System.Windows.Forms.ListBox();
            this.CompatibleGroupBox = new System.Windows.Forms.GroupBox();
            this.CompatibleTable = new System.Windows.Forms.TableLayoutPanel();
            this.TopCompatiblePanel = new System.Windows.Forms.Panel();
            this.EsriMaterialisedCheckBox = new System.Windows.Forms.CheckBox();
            this.EsriCheckBox = new System.Windows.Forms.CheckBox();
            this.BottomCompatiblePanel = new System.Windows.Forms.Panel();
            this.MasterMapStylesCheckBox = new System.Windows.Forms.CheckBox();
            this.MapInfoCheckBox = new System.Windows.Forms.CheckBox();
            this.BottomRightLabelsPanel = new System.Windows.Forms.Panel();
            this.InstructionsLabel = new System.Windows.Forms.Label();
            this.TableLengthWarningLabel = new System.Windows.Forms.Label();

            // Two equal columns, with rows split 40 to 60 percent below and 25 pixels of padding
            // on the right.
            this.WizardPageTable.ColumnCount = 2;
            this.WizardPageTable.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.WizardPageTable.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.WizardPageTable.Controls.Add(this.TableListBox, 0, 0);
            this.WizardPageTable.Controls.Add(this.CompatibleGroupBox, 1, 0);
            this.WizardPageTable.Controls.Add(this.BottomRightLabelsPanel, 1, 1);
            // With Dock set to Fill, the layout overrides the Location and Size set here.
            this.WizardPageTable.Dock = System.Windows.Forms.DockStyle.Fill;
            this.WizardPageTable.Location = new System.Drawing.Point(0, 0);
            this.WizardPageTable.Name = "WizardPageTable";
            this.WizardPageTable.Padding = new System.Windows.Forms.Padding(0, 0, 25, 0);
            this.WizardPageTable.RowCount = 2;
            this.WizardPageTable.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 40F));
            this.WizardPageTable.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 60F));
            this.WizardPageTable.Size = new System.Drawing.Size(465, 326);
            this.WizardPageTable.TabIndex = 0;
            // 
            // talbeListBox
            // 
            this.TableListBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TableListBox.FormattingEnabled = true;
            this.TableListBox.ItemHeight = 15;
            this.TableListBox.Location = new System.Drawing.Point(3, 11);
            this.TableListBox.Margin = new System.Windows.Forms.Padding(3, 11, 3, 3);
            this.TableListBox.Name = "TableListBox";
            // Spanning both rows gives the list the full height of the left column.
            this.WizardPageTable.SetRowSpan(this.TableListBox, 2);
            this.TableListBox.Size = new System.Drawing.Size(214, 312);
            this.TableListBox.TabIndex = 0;
            // 
            // compatibleGroupBox
            // 
            this.CompatibleGroupBox.Controls.Add(this.CompatibleTable);
            // Docked left, so its width of 214 is kept while its height follows the cell.
            this.CompatibleGroupBox.Dock = System.Windows.Forms.DockStyle.Left;
            this.CompatibleGroupBox.Location = new System.Drawing.Point(223, 3);
            this.CompatibleGroupBox.Name = "CompatibleGroupBox";
            this.CompatibleGroupBox.Size = new System.Drawing.Size(214, 165);
            this.CompatibleGroupBox.TabIndex = 1;
            this.CompatibleGroupBox.TabStop = false;
            // Group caption; the ESRI pair sits in the top row of the inner table and the MapInfo
            // pair in the bottom row.
            this.CompatibleGroupBox.Text = "Make Compatible with:";
            // 
            // compatibleTable
            // 
            this.CompatibleTable.ColumnCount = 1;
            // One column with two equal rows.
            this.CompatibleTable.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.CompatibleTable.Controls.Add(this.TopCompatiblePanel, 0, 0);
            this.CompatibleTable.Controls.Add(this.BottomCompatiblePanel, 0, 1);
            this.CompatibleTable.Dock = System.Windows.Forms.DockStyle.Fill;
            this.CompatibleTable.Location = new System.Drawing.Point(3, 19);
            this.CompatibleTable.Name = "CompatibleTable";
            this.CompatibleTable.RowCount = 2;
            this.CompatibleTable.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.CompatibleTable.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.CompatibleTable.Size = new System.Drawing.Size(208, 143);
            this.CompatibleTable.TabIndex = 0;
            // 
            // topCompatiblePanel
            // 
            this.TopCompatiblePanel.Controls.Add(this.EsriMaterialisedCheckBox);
            this.TopCompatiblePanel.Controls.Add(this.EsriCheckBox);
            this.TopCompatiblePanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TopCompatiblePanel.Location = new System.Drawing.Point(3, 3);
            this.TopCompatiblePanel.Name = "TopCompatiblePanel";
            this.TopCompatiblePanel.Size = new System.Drawing.Size(202, 65);
            this.TopCompatiblePanel.TabIndex = 0;
            // 
            // esriMaterialisedCheckBox
            // 
            this.EsriMaterialisedCheckBox.AutoSize = true;
            this.EsriMaterialisedCheckBox.Location = new System.Drawing.Point(4, 23);
            this.EsriMaterialisedCheckBox.Name = "EsriMaterialisedCheckBox";
            // Left padding of 15 indents the sub-option under its ESRI parent, which sits above it
            // at y 4.
            this.EsriMaterialisedCheckBox.Padding = new System.Windows.Forms.Padding(15, 0, 0, 0);
            this.EsriMaterialisedCheckBox.Size = new System.Drawing.Size(138, 19);
            this.EsriMaterialisedCheckBox.TabIndex = 1;
            this.EsriMaterialisedCheckBox.Text = "Materialised Views";
            this.EsriMaterialisedCheckBox.UseVisualStyleBackColor = true;
            // 
            // esriCheckBox
            // 
            this.EsriCheckBox.AutoSize = true;
            this.EsriCheckBox.Location = new System.Drawing.Point(4, 4);
            this.EsriCheckBox.Name = "EsriCheckBox";
            this.EsriCheckBox.Size = new System.Drawing.Size(74, 19);
            this.EsriCheckBox.TabIndex = 0;
            this.EsriCheckBox.Text = "ESRI SDO";
            this.EsriCheckBox.UseVisualStyleBackColor = true;
            // Ties the materialised views option to the ESRI box; the constructor also adds
            // AllowNextChallenge to this same event.
            this.EsriCheckBox.CheckedChanged += EsriCheckBox_CheckedChanged;
            // 
            // bottomCompatiblePanel
            // 
            this.BottomCompatiblePanel.Controls.Add(this.MasterMapStylesCheckBox);
            this.BottomCompatiblePanel.Controls.Add(this.MapInfoCheckBox);
            this.BottomCompatiblePanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.BottomCompatiblePanel.Location = new System.Drawing.Point(3, 74);
            this.BottomCompatiblePanel.Name = "BottomCompatiblePanel";
            this.BottomCompatiblePanel.Size = new System.Drawing.Size(202, 66);
            this.BottomCompatiblePanel.TabIndex = 1;
            // 
            // masterMapStylesCheckBox
            // 
            this.MasterMapStylesCheckBox.AutoSize = true;
            this.MasterMapStylesCheckBox.Location = new System.Drawing.Point(3, 23);
            this.MasterMapStylesCheckBox.Name = "MasterMapStylesCheckBox";
            // Indented like the ESRI sub-option, under the MapInfo box.
            this.MasterMapStylesCheckBox.Padding = new System.Windows.Forms.Padding(15, 0, 0, 0);
            this.MasterMapStylesCheckBox.Size = new System.Drawing.Size(156, 19);
            this.MasterMapStylesCheckBox.TabIndex = 1;
            this.MasterMapStylesCheckBox.Text = "Use MasterMap Styles";
            this.MasterMapStylesCheckBox.UseVisualStyleBackColor = true;
            // 
            // mapInfoCheckBox
            // 
            this.MapInfoCheckBox.AutoSize = true;
            this.MapInfoCheckBox.Location = new System.Drawing.Point(3, 4);
            this.MapInfoCheckBox.Name = "MapInfoCheckBox";
            this.MapInfoCheckBox.Size = new System.Drawing.Size(97, 19);
            this.MapInfoCheckBox.TabIndex = 0;
            this.MapInfoCheckBox.Text = "MapInfo SDO";
            this.MapInfoCheckBox.TextAlign = System.Drawing.ContentAlignment.TopLeft;
            this.MapInfoCheckBox.UseVisualStyleBackColor = true;
            // Ties the MasterMap styles option to the MapInfo box.
            this.MapInfoCheckBox.CheckedChanged += MapInfoCheckBox_CheckedChanged;
            // 
            // bottomRightLabelsPanel
            // 
            this.BottomRightLabelsPanel.Controls.Add(this.TableLengthWarningLabel);
            this.BottomRightLabelsPanel.Controls.Add(this.InstructionsLabel);
            this.BottomRightLabelsPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.BottomRightLabelsPanel.Location = new System.Drawing.Point(223, 174);
            this.BottomRightLabelsPanel.Name = "BottomRightLabelPanel";
            this.BottomRightLabelsPanel.Size = new System.Drawing.Size(214, 149);
            this.BottomRightLabelsPanel.TabIndex = 2;
            // 
            // instructionsLabel
            // 
            this.InstructionsLabel.Dock = System.Windows.Forms.DockStyle.Top;
            this.InstructionsLabel.Location = new System.Drawing.Point(0, 0);
            this.InstructionsLabel.Name = "InstructionsLabel";
            this.InstructionsLabel.Padding = new System.Windows.Forms.Padding(5);
            this.InstructionsLabel.Size = new System.Drawing.Size(214, 58);
            this.InstructionsLabel.TabIndex = 3;
            this.InstructionsLabel.Text = "Select the Oracle table you wish to configure, and the GIS systems you wish to ma" +
                "ke them compatible with. ";
            // 
            // tableLengthWarningLabel
            // 
            this.TableLengthWarningLabel.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.TableLengthWarningLabel.Location = new System.Drawing.Point(0, 116);
            this.TableLengthWarningLabel.Name = "TableLengthWarningLabel";
            this.TableLengthWarningLabel.Size = new System.Drawing.Size(214, 33);
            this.TableLengthWarningLabel.TabIndex = 4;
            // States the same 14-character limit that AllowNextChallenge applies to the selected
            // table name.
            this.TableLengthWarningLabel.Text = "TABLES MUST BE 14 CHARACTERS OR LESS IN LENGTH.";
            // Only the outer table is added to the page directly; every other control hangs from
            // it.
            this.Controls.Add(this.WizardPageTable);
        }


        #endregion

        #region -Control Events-

        private void MapInfoCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            // The cast holds because this handler is attached only to MapInfoCheckBox. Unchecking
            // disables the sub-option but leaves its Checked value as it was.
            MasterMapStylesCheckBox.Enabled = ((CheckBox)sender).Checked;
        }

        private void EsriCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            // Same rule for the ESRI box and its materialised views option.
            EsriMaterialisedCheckBox.Enabled = ((CheckBox)sender).Checked;
        }

        #endregion

        #region -Auto Generated Controls-

        /// <summary>
        /// Created in InitControls and used by the constructor and every handler.
        /// </summary>
        private TableLayoutPanel WizardPageTable;
        private ListBox TableListBox;
        private GroupBox CompatibleGroupBox;
        private TableLayoutPanel CompatibleTable;
        private Panel TopCompatiblePanel;
        private CheckBox EsriMaterialisedCheckBox;
        private CheckBox EsriCheckBox;
        private Panel BottomCompatiblePanel;
        private CheckBox MasterMapStylesCheckBox;
        private CheckBox MapInfoCheckBox;
        private Panel BottomRightLabelsPanel;
        private Label TableLengthWarningLabel;
        private Label InstructionsLabel;
        #endregion




        public void OnConfigCommandsChanged(object sender, WarehouseConfigModelChangeEventArgs e)
        {
            // Both this handler and the checkbox handlers set Enabled on the same sub-options, so
            // whichever runs last decides.
            EsriMaterialisedCheckBox.Enabled = e.EsriMaterialisedEnabled;
            MasterMapStylesCheckBox.Enabled = e.MapInfoMasterMapEnabled;
        }

        /// <summary>
        /// Required by IDbSpatialTableModelObserver; table selection changes from the model are not
        /// reflected on this page.
        /// </summary>
        public void OnSelectedTableChanged(object sender, SpatialTableModelChangeEventArgs e)
        {
        }
    }
}

/*
 * Keeps a list of batch operations in a three-column grid and runs them one at a time, either the
 * whole list or the selected row. Each row keeps type text in cell 0 and the BatchOperation object
 * itself in cell 1. Adding a row branches on the combo box text, while editing and running branch
 * on cell 0; each compares the text, ignoring case, kana type and width, with one loaded string
 * per operation type. Adding and editing show that type's dialog and build a new object from its
 * controls, and running calls SetOptions or SetFilters on the stored object before the matching
 * work. ModellerUtilities.ExportMode is switched to a paused or running value for each path and
 * set back to Normal when the path completes, and the list is saved to and loaded from XML with
 * XmlSerializer.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Runtime.CompilerServices;
using System.Text;
using System.Windows.Forms;
using System.Xml.Serialization;
using Talbenor.WorkloadModeller.Database;
using WorkloadModeller;

namespace WorkloadModeller
{
    /// <summary>
    /// maintains and runs a list of batch operations
    /// </summary>
    public class FormBatch : Form
    {
        /// <summary>
        /// case-insensitive text comparison used for the operation types
        /// </summary>
        private const CompareOptions TextCompare = CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth;

        /// <summary>
        /// the file to which the current batch list is saved in XML format
        /// </summary>
        private string strFileName;

        /// <summary>
        /// base case workbook
        /// </summary>
        private wmWorkbook wmWorkbookBaseCase;

        /// <summary>
        /// comparable workbooks
        /// </summary>
        private List<wmWorkbook> wmWorkbookScenarios;

        /// <summary>
        /// Designer container; Dispose releases it only when it is not null.
        /// </summary>
        private IContainer components;
        private Button cmdClose;
        /// <summary>
        /// Holds the File and Run menus and is set as the form's MainMenuStrip in
        /// InitializeComponent.
        /// </summary>
        internal MenuStrip MenuBar;
        internal ToolStripMenuItem FileMenu;
        private ToolStripMenuItem mnuFile_Open;
        private ToolStripMenuItem mnuFile_Save;
        private ToolStripMenuItem mnuFile_SaveAs;
        private ToolStripMenuItem mnuFile_Clear;
        internal ToolStripSeparator FileMenuSeparator;
        internal ToolStripMenuItem RunMenu;
        /// <summary>
        /// The batch list itself. Rows are only created by code, since AllowUserToAddRows is false.
        /// Every method here reads cell 0 as the type text and cell 1 as the operation object.
        /// </summary>
        private DataGridView dgvBatch;
        private Button cmdRemove;
        private Button cmdDown;
        private Button cmdUp;
        /// <summary>
        /// Filled in Batch_Load; its selected text chooses which dialog CmdNew_Click opens.
        /// </summary>
        internal ComboBox OperationTypeBox;
        internal DataGridViewTextBoxColumn typeTextColumn;
        internal DataGridViewTextBoxColumn detailTextColumn;
        private Button cmdNew;
        private ToolStripMenuItem mnuRun_All;
        private ToolStripMenuItem mnuRun_Selected;
        /// <summary>
        /// These three columns are added to dgvBatch in this order, and the code reaches them only
        /// by index 0, 1 and 2. Inserting a column ahead of them would shift every Cells[] index
        /// used in this class.
        /// </summary>
        internal DataGridViewTextBoxColumn OperationColumn;
        internal DataGridViewTextBoxColumn DescriptionColumn;
        /// <summary>
        /// Button column whose clicks reach DgvBatch_CellContentClick as column index 2.
        /// </summary>
        internal DataGridViewButtonColumn RunColumn;
        /// <summary>
        /// Its LinkClicked handler starts a process for ModellerUtilities.LogFilePath.
        /// </summary>
        private LinkLabel linkHelp;

        #region Constructor

        /// <summary>
        /// initialise
        /// </summary>
        public FormBatch()
        {
            // Must run first: it creates every control that the following lines rename and wires
            // their event handlers.
            InitializeComponent();

            // Replaces the Name that InitializeComponent gave each control with another loaded
            // string. Only Name changes, so layout and the handlers already attached are
            // unaffected.
            cmdClose.Name = EmbeddedStringLoader.GetString(942369683);
            mnuFile_Open.Name = EmbeddedStringLoader.GetString(942369698);
            mnuFile_Save.Name = EmbeddedStringLoader.GetString(942369606);
            mnuFile_SaveAs.Name = EmbeddedStringLoader.GetString(942369626);
            mnuFile_Clear.Name = EmbeddedStringLoader.GetString(942369656);
            mnuRun_All.Name = EmbeddedStringLoader.GetString(942369565);
            mnuRun_Selected.Name = EmbeddedStringLoader.GetString(942369597);
            dgvBatch.Name = EmbeddedStringLoader.GetString(942370008);
            cmdRemove.Name = EmbeddedStringLoader.GetString(942370045);
            cmdDown.Name = EmbeddedStringLoader.GetString(942369931);
            cmdUp.Name = EmbeddedStringLoader.GetString(942369953);
            cmdNew.Name = EmbeddedStringLoader.GetString(942369976);
            linkHelp.Name = EmbeddedStringLoader.GetString(942369873);
        }

        #endregion

        #region Event Handlers

        /// <summary>
        /// init UI and options
        /// </summary>
        private void Batch_Load(object sender, EventArgs e)
        {
            // EnsureConnected is given the SisDesktop object and true. If it returns false the
            // form closes before any operation type is listed, so nothing can be added, edited or
            // run.
            if (!ModellerUtilities.EnsureConnected(ClassWorkloadModeller.SisDesktop, true))
            {
                // cannot run!
                Close();
                // Returning here keeps the setup below from running on a form that is already
                // closing.
                return;
            }

            // configure UI
            OperationTypeBox.Items.Add(EmbeddedStringLoader.GetString(942360768));
            // Seven type entries are added in all. Each loaded string is the same one the add,
            // edit and run branches compare against, so this list and those branches must change
            // together.
            OperationTypeBox.Items.Add(EmbeddedStringLoader.GetString(942366488));
            OperationTypeBox.Items.Add(EmbeddedStringLoader.GetString(942363471));
            OperationTypeBox.Items.Add(EmbeddedStringLoader.GetString(942369898));
            OperationTypeBox.Items.Add(EmbeddedStringLoader.GetString(942369914));
            OperationTypeBox.Items.Add(EmbeddedStringLoader.GetString(942369800));
            OperationTypeBox.Items.Add(EmbeddedStringLoader.GetString(942369822));
            // Selecting the first entry gives CmdNew_Click an item to read. The DropDownList style
            // stops the user typing free text or clearing the selection.
            OperationTypeBox.SelectedIndex = 0;

            // The grid is still empty here, so this disables Run All, Run Selected, Save and Save
            // As until a row exists.
            EnableButtons();
        }

        /// <summary>
        /// exit
        /// </summary>
        private void CmdClose_Click(object sender, EventArgs e) => Close();

        /// <summary>
        /// edit item
        /// </summary>
        private void DgvBatch_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            // Edit button (third cell)
            if (e.RowIndex >= 0 &
                e.ColumnIndex == 2)
            {
                // Only clicks on a data row in column 2 get this far; header clicks arrive with
                // RowIndex -1 and are ignored. The export mode stays paused until the dialog for
                // this row has closed.
                ModellerUtilities.ExportMode = ModellerUtilities.ExportKind.Paused_WhileEditingRow;

                // check reference case type for current row
                string strType = this.dgvBatch.Rows[e.RowIndex].Cells[0].Value.ToString().ToUpper() ?? string.Empty;
                // The branch chosen decides the cast applied to cell 1. Cell 0 and the object in
                // cell 1 must therefore agree, or the cast throws InvalidCastException.
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(strType, EmbeddedStringLoader.GetString(942369800), TextCompare) == 0)
                {
                    TurnOutModel ToModel = (TurnOutModel)this.dgvBatch.Rows[e.RowIndex].Cells[1].Value;
                    // SetOptions runs on the stored model before the dialog is created; the dialog
                    // constructor itself receives only SisDesktop, not the model.
                    ToModel.SetOptions();
                    var frm = new frmModelling(ClassWorkloadModeller.SisDesktop)
                    {
                        StartPosition = FormStartPosition.CenterScreen
                    };
                    // On OK a new TurnOutModel is built from the dialog's three combo box
                    // selections and its file name text. On any other result the old object stays
                    // in the row unchanged.
                    if (frm.ShowDialog() == DialogResult.OK)
                    {
                        ToModel = new TurnOutModel(ClassWorkloadModeller.SisDesktop,
                                                     frm.GetFirstTableComboBox().SelectedItem.ToString(),
                                                     frm.cmbCover.SelectedItem.ToString(),
                                                     frm.ThirdTableComboBox.SelectedItem.ToString(),
                                                     frm.FileNameTextBox.Text);
                        // Only cell 1 is replaced. Cell 0 keeps the type text, which stays correct
                        // because an edit never changes the operation type.
                        this.dgvBatch.Rows[e.RowIndex].Cells[1].Value = ToModel;
                        // If a row was selected, clearing the selection raises SelectionChanged,
                        // which disables Run Selected.
                        this.dgvBatch.ClearSelection();
                    }
                }
                else if (CultureInfo.CurrentCulture.CompareInfo.Compare(strType, EmbeddedStringLoader.GetString(942369914), TextCompare) == 0)
                {
                    PredictModel PmModel = (PredictModel)this.dgvBatch.Rows[e.RowIndex].Cells[1].Value;
                    // Same pattern as the turn-out branch: the stored object's options are set
                    // first, then the dialog opens.
                    PmModel.SetOptions();
                    var frm = new frmPredictStations(ClassWorkloadModeller.SisDesktop)
                    {
                        StartPosition = FormStartPosition.CenterScreen
                    };
                    if (frm.ShowDialog() == DialogResult.OK)
                    {
                        // The fifth argument is the dialog's warningLabel text, passed as it
                        // stands.
                        PmModel = new PredictModel(ClassWorkloadModeller.SisDesktop,
                                                     frm.firstCombo.SelectedItem.ToString(),
                                                     frm.secondCombo.SelectedItem.ToString(),
                                                     frm.thirdCombo.SelectedItem.ToString(),
                                                     frm.warningLabel.Text);
                        this.dgvBatch.Rows[e.RowIndex].Cells[1].Value = PmModel;
                        this.dgvBatch.ClearSelection();
                    }
                }
                else if (CultureInfo.CurrentCulture.CompareInfo.Compare(strType, EmbeddedStringLoader.GetString(942363471), TextCompare) == 0)
                {
                    Filters FModel = (Filters)this.dgvBatch.Rows[e.RowIndex].Cells[1].Value;
                    // Unlike the other branches, this one never checks the dialog result.
                    FModel.SetFilters();
                    var frm = new frmSetFilters()
                    {
                        StartPosition = FormStartPosition.CenterScreen
                    };
                    frm.ShowDialog();
                    // After the dialog closes, however it was closed, a new Filters object built
                    // from SisDesktop alone replaces the stored one.
                    FModel = new Filters(ClassWorkloadModeller.SisDesktop);
                    this.dgvBatch.Rows[e.RowIndex].Cells[1].Value = FModel;
                    this.dgvBatch.ClearSelection();
                }
                else if (CultureInfo.CurrentCulture.CompareInfo.Compare(strType, EmbeddedStringLoader.GetString(942360768), TextCompare) == 0)
                {
                    Attendance AttdModel = (Attendance)this.dgvBatch.Rows[e.RowIndex].Cells[1].Value;
                    // Options come from the stored Attendance object before frmAttendance is
                    // created with no arguments.
                    AttdModel.SetOptions();
                    var frm = new frmAttendance()
                    {
                        StartPosition = FormStartPosition.CenterScreen
                    };
                    if (frm.ShowDialog() == DialogResult.OK)
                    {
                        // Built from the dialog's selected combo box item and its
                        // colourWarningLabel text.
                        AttdModel = new Attendance(ClassWorkloadModeller.SisDesktop,
                                                     frm.SelectionComboBox().SelectedItem.ToString(),
                                                     frm.colourWarningLabel.Text);
                        this.dgvBatch.Rows[e.RowIndex].Cells[1].Value = AttdModel;
                        this.dgvBatch.ClearSelection();
                    }
                }
                else if (CultureInfo.CurrentCulture.CompareInfo.Compare(strType, EmbeddedStringLoader.GetString(942369822), TextCompare) == 0)
                {
                    Utilisation uModel = (Utilisation)this.dgvBatch.Rows[e.RowIndex].Cells[1].Value;
                    // frmUnitUtilisation is used both here and in RunRow; here only an OK result
                    // updates the row.
                    uModel.SetOptions();
                    var frm = new frmUnitUtilisation(ClassWorkloadModeller.SisDesktop)
                    {
                        StartPosition = FormStartPosition.CenterScreen
                    };
                    if (frm.ShowDialog() == DialogResult.OK)
                    {
                        // The second string argument comes from the dialog's FilePathLabel text.
                        uModel = new Utilisation(ClassWorkloadModeller.SisDesktop,
                                                   frm.GetUnitComboBox().SelectedItem.ToString(),
                                                   frm.FilePathLabel.Text);
                        this.dgvBatch.Rows[e.RowIndex].Cells[1].Value = uModel;
                        this.dgvBatch.ClearSelection();
                    }
                }
                else if (CultureInfo.CurrentCulture.CompareInfo.Compare(strType, EmbeddedStringLoader.GetString(942369898), TextCompare) == 0)
                {
                    Incidents iModel = (Incidents)this.dgvBatch.Rows[e.RowIndex].Cells[1].Value;
                    // Sets the stored Incidents options before the dialog opens.
                    iModel.SetOptions();
                    var frm = new frmIncidentsAndStations()
                    {
                        StartPosition = FormStartPosition.CenterScreen
                    };
                    if (frm.ShowDialog() == DialogResult.OK)
                    {
                        // Built from the selected station combo box item and the dialog's
                        // StatusLabel text.
                        iModel = new Incidents(ClassWorkloadModeller.SisDesktop,
                                                 frm.StationComboBox.SelectedItem.ToString(),
                                                 frm.StatusLabel.Text);
                        this.dgvBatch.Rows[e.RowIndex].Cells[1].Value = iModel;
                        this.dgvBatch.ClearSelection();
                    }
                }
                else if (CultureInfo.CurrentCulture.CompareInfo.Compare(strType, EmbeddedStringLoader.GetString(942366488), TextCompare) == 0)
                {
                    Comparison cModel = (Comparison)this.dgvBatch.Rows[e.RowIndex].Cells[1].Value;
                    // A Comparison carries a BaseCase and a list of Scenarios, each with a
                    // WorkbookType and a FileLocation.
                    cModel.SetOptions();

                    // The stored workbooks are copied into fields before FormCompareWorkbooks
                    // opens. That form receives this FormBatch and can reach them through
                    // workbookBaseCase and workbookScenarios.
                    this.wmWorkbookBaseCase = new wmWorkbook(cModel.BaseCase.WorkbookType, cModel.BaseCase.FileLocation);

                    // A fresh list is built for each edit, holding one wmWorkbook per stored
                    // scenario in the stored order.
                    this.wmWorkbookScenarios = new List<wmWorkbook>();
                    foreach (var batchScenario in cModel.Scenarios)
                    {
                        this.wmWorkbookScenarios.Add(new wmWorkbook(batchScenario.WorkbookType, batchScenario.FileLocation));
                    }

                    // Passing this gives the comparison dialog access to the public members of
                    // this form.
                    var frm = new FormCompareWorkbooks(ClassWorkloadModeller.SisDesktop, this)
                    {
                        StartPosition = FormStartPosition.CenterScreen
                    };
                    if (frm.ShowDialog() == DialogResult.OK)
                    {
                        // The new Comparison takes the dialog's BaseCase, its scenario list and
                        // its outputLabel text as the output setting.
                        cModel = new Comparison(ClassWorkloadModeller.SisDesktop,
                                                  frm.BaseCase,
                                                  frm.GetScenarioList(),
                                                  frm.outputLabel.Text);

                        this.dgvBatch.Rows[e.RowIndex].Cells[1].Value = cModel;
                        this.dgvBatch.ClearSelection();
                    }

                    // Cleared whatever the dialog result was, so outside an edit both properties
                    // return null.
                    this.wmWorkbookBaseCase = null;
                    this.wmWorkbookScenarios.Clear();
                    this.wmWorkbookScenarios = null;
                }
                else
                {
                    // shouldn't get here!
                    ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942369832), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                }

                // Reached after every branch, including the unknown-type message, so the export
                // mode goes back to Normal once the edit is done.
                ModellerUtilities.ExportMode = ModellerUtilities.ExportKind.Normal;
            }
        }

        /// <summary>
        /// adds a new row and displays the relevant dialog box for the selected workbook operation
        /// </summary>
        private void CmdNew_Click(object sender, EventArgs e)
        {
            // Stays Paused_WhileAddingRow until the dialog has closed and any new row has been
            // added.
            ModellerUtilities.ExportMode = ModellerUtilities.ExportKind.Paused_WhileAddingRow;

            // Here the type comes from the combo box, not from a row.
            string strType = this.OperationTypeBox.SelectedItem.ToString().ToUpper() ?? string.Empty;
            if (CultureInfo.CurrentCulture.CompareInfo.Compare(strType, EmbeddedStringLoader.GetString(942369800), TextCompare) == 0)
            {
                var frm = new frmModelling(ClassWorkloadModeller.SisDesktop)
                {
                    StartPosition = FormStartPosition.CenterScreen
                };
                if (frm.ShowDialog() == DialogResult.OK)
                {
                    // The constructor arguments are read the same way as in the matching edit
                    // branch.
                    var ToModel = new TurnOutModel(ClassWorkloadModeller.SisDesktop,
                                                     frm.GetFirstTableComboBox().SelectedItem.ToString(),
                                                     frm.cmbCover.SelectedItem.ToString(),
                                                     frm.ThirdTableComboBox.SelectedItem.ToString(),
                                                     frm.FileNameTextBox.Text);
                    // idx is read before Rows.Add, so it is the index of the new row. For example,
                    // with 3 rows idx is 3 and the added row becomes Rows[3]; no placeholder row
                    // shifts this, because AllowUserToAddRows is false.
                    int idx = this.dgvBatch.RowCount;
                    // Rows.Add raises RowsAdded, which runs EnableButtons before the cells are
                    // filled.
                    this.dgvBatch.Rows.Add();
                    // Cell 0 gets the object's own Operation text, which later edit, run and
                    // StorePendingModelNames calls compare with the type strings.
                    this.dgvBatch.Rows[idx].Cells[0].Value = ToModel.Operation;
                    this.dgvBatch.Rows[idx].Cells[1].Value = ToModel;
                    // Leaves no row selected, so Run Selected is disabled until the user picks a
                    // row.
                    this.dgvBatch.ClearSelection();
                }
            }
            else if (CultureInfo.CurrentCulture.CompareInfo.Compare(strType, EmbeddedStringLoader.GetString(942369914), TextCompare) == 0)
            {
                var frm = new frmPredictStations(ClassWorkloadModeller.SisDesktop)
                {
                    StartPosition = FormStartPosition.CenterScreen
                };
                if (frm.ShowDialog() == DialogResult.OK)
                {
                    var PmModel = new PredictModel(ClassWorkloadModeller.SisDesktop,
                                                     frm.firstCombo.SelectedItem.ToString(),
                                                     frm.secondCombo.SelectedItem.ToString(),
                                                     frm.thirdCombo.SelectedItem.ToString(),
                                                     frm.warningLabel.Text);
                    // Same add sequence: index first, then an empty row, then the type text and
                    // the object.
                    int idx = this.dgvBatch.RowCount;
                    this.dgvBatch.Rows.Add();
                    this.dgvBatch.Rows[idx].Cells[0].Value = PmModel.Operation;
                    this.dgvBatch.Rows[idx].Cells[1].Value = PmModel;
                    this.dgvBatch.ClearSelection();
                }
            }
            else if (CultureInfo.CurrentCulture.CompareInfo.Compare(strType, EmbeddedStringLoader.GetString(942363471), TextCompare) == 0)
            {
                var frm = new frmSetFilters()
                {
                    StartPosition = FormStartPosition.CenterScreen
                };
                // The dialog result is ignored here too, so a Filters row is added even when the
                // dialog is cancelled.
                frm.ShowDialog();
                // Filters takes only SisDesktop, so nothing is read from the dialog's controls.
                var FModel = new Filters(ClassWorkloadModeller.SisDesktop);
                int idx = this.dgvBatch.RowCount;
                this.dgvBatch.Rows.Add();
                this.dgvBatch.Rows[idx].Cells[0].Value = FModel.Operation;
                this.dgvBatch.Rows[idx].Cells[1].Value = FModel;
                this.dgvBatch.ClearSelection();
            }
            else if (CultureInfo.CurrentCulture.CompareInfo.Compare(strType, EmbeddedStringLoader.GetString(942360768), TextCompare) == 0)
            {
                // Called only before the Attendance, Utilisation and Incidents dialogs. It writes
                // the names of listed turn-out models that have no table yet to a profile string
                // before the dialog opens.
                StorePendingModelNames();
                var frm = new frmAttendance()
                {
                    StartPosition = FormStartPosition.CenterScreen
                };
                if (frm.ShowDialog() == DialogResult.OK)
                {
                    var AttdModel = new Attendance(ClassWorkloadModeller.SisDesktop,
                                                     frm.SelectionComboBox().SelectedItem.ToString(),
                                                     frm.colourWarningLabel.Text);
                    // Same add sequence as the other types.
                    int idx = this.dgvBatch.RowCount;
                    this.dgvBatch.Rows.Add();
                    this.dgvBatch.Rows[idx].Cells[0].Value = AttdModel.Operation;
                    this.dgvBatch.Rows[idx].Cells[1].Value = AttdModel;
                    this.dgvBatch.ClearSelection();
                }
            }
            else if (CultureInfo.CurrentCulture.CompareInfo.Compare(strType, EmbeddedStringLoader.GetString(942369822), TextCompare) == 0)
            {
                // Refreshes the pending model name profile string before frmUnitUtilisation opens.
                StorePendingModelNames();
                var frm = new frmUnitUtilisation(ClassWorkloadModeller.SisDesktop)
                {
                    StartPosition = FormStartPosition.CenterScreen
                };
                if (frm.ShowDialog() == DialogResult.OK)
                {
                    var uModel = new Utilisation(ClassWorkloadModeller.SisDesktop,
                                                   frm.GetUnitComboBox().SelectedItem.ToString(),
                                                   frm.FilePathLabel.Text);
                    int idx = this.dgvBatch.RowCount;
                    this.dgvBatch.Rows.Add();
                    this.dgvBatch.Rows[idx].Cells[0].Value = uModel.Operation;
                    this.dgvBatch.Rows[idx].Cells[1].Value = uModel;
                    this.dgvBatch.ClearSelection();
                }
            }
            else if (CultureInfo.CurrentCulture.CompareInfo.Compare(strType, EmbeddedStringLoader.GetString(942369898), TextCompare) == 0)
            {
                // Refreshes the pending model name profile string before frmIncidentsAndStations
                // opens.
                StorePendingModelNames();
                var frm = new frmIncidentsAndStations()
                {
                    StartPosition = FormStartPosition.CenterScreen
                };
                if (frm.ShowDialog() == DialogResult.OK)
                {
                    var iModel = new Incidents(ClassWorkloadModeller.SisDesktop,
                                                 frm.StationComboBox.SelectedItem.ToString(),
                                                 frm.StatusLabel.Text);
                    int idx = this.dgvBatch.RowCount;
                    this.dgvBatch.Rows.Add();
                    this.dgvBatch.Rows[idx].Cells[0].Value = iModel.Operation;
                    this.dgvBatch.Rows[idx].Cells[1].Value = iModel;
                    this.dgvBatch.ClearSelection();
                }
            }
            else if (CultureInfo.CurrentCulture.CompareInfo.Compare(strType, EmbeddedStringLoader.GetString(942366488), TextCompare) == 0)
            {
                // No workbooks are placed in the fields when adding, so workbookBaseCase and
                // workbookScenarios are null while this dialog is open.
                var frm = new FormCompareWorkbooks(ClassWorkloadModeller.SisDesktop, this)
                {
                    StartPosition = FormStartPosition.CenterScreen
                };
                if (frm.ShowDialog() == DialogResult.OK)
                {
                    // Built from the same three dialog members as in the edit branch.
                    var cModel = new Comparison(ClassWorkloadModeller.SisDesktop,
                                                  frm.BaseCase,
                                                  frm.GetScenarioList(),
                                                  frm.outputLabel.Text);
                    int idx = this.dgvBatch.RowCount;
                    this.dgvBatch.Rows.Add();
                    this.dgvBatch.Rows[idx].Cells[0].Value = cModel.Operation;
                    this.dgvBatch.Rows[idx].Cells[1].Value = cModel;
                    this.dgvBatch.ClearSelection();
                }
            }
            else
            {
                // shouldn't get here!
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942370252), MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }

            // Reached after every branch, including a cancelled dialog and the unknown-type
            // message.
            ModellerUtilities.ExportMode = ModellerUtilities.ExportKind.Normal;
        }

        /// <summary>
        /// records the names of the listed turn-out models that have no table yet
        /// </summary>
        private void StorePendingModelNames()
        {
            StringBuilder sbNames;
            // Stays empty when the grid has no rows or every turn-out model already has a table.
            // The profile string is then overwritten with an empty value.
            string strNames = string.Empty;

            if (this.dgvBatch.RowCount > 0)
            {
                // Fetched once per call and then checked with List.Contains, which compares names
                // exactly, including case.
                List<string> existingTables = ModellerUtilities.Database.TableList(TableType.Model, true);
                sbNames = new StringBuilder();

                // loopTo fixes the upper bound at RowCount - 1, so with 4 rows i runs from 0 to 3.
                for (int i = 0, loopTo = this.dgvBatch.RowCount - 1; i <= loopTo; i++)
                {
                    // Every row's cell 0 is read, but only turn-out rows go on to the table check.
                    string strType = this.dgvBatch.Rows[i].Cells[0].Value.ToString().ToUpper();
                    if (CultureInfo.CurrentCulture.CompareInfo.Compare(strType, EmbeddedStringLoader.GetString(942369800), TextCompare) == 0)
                    {
                        var ToModel = (TurnOutModel)this.dgvBatch.Rows[i].Cells[1].Value;
                        // A turn-out model is added only when its ModelName is not in the existing
                        // table list.
                        if (!existingTables.Contains(ToModel.ModelName))
                        {
                            // Names are joined with a tab between them and none at the ends; two
                            // pending models A and B give A, a tab, then B.
                            if (sbNames.Length > 0)
                            {
                                sbNames.Append('\t');
                            }
                            sbNames.Append(ToModel.ModelName);
                        }
                    }
                }

                if (sbNames.Length > 0)
                {
                    strNames = sbNames.ToString();
                }
            }

            // Written even when empty, so a list left by an earlier call is replaced every time.
            DesktopBridge.SetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942370275), strNames);
        }

        /// <summary>
        /// execute complete list
        /// </summary>
        private void RunBatch()
        {
            // An empty grid skips straight to the warning below and runs nothing.
            if (this.dgvBatch.RowCount > 0)
            {
                // A start line is logged, then the rows run strictly in grid order, one at a time
                // on the UI thread. Rows that open modal dialogs hold up the rest of the batch
                // until the user closes them.
                ModellerUtilities.WriteLogRaw(EmbeddedStringLoader.GetString(942370212));
                // RowCount is read once for the bound, so with 3 rows i takes 0, 1 and 2.
                for (int i = 0, loopTo = this.dgvBatch.RowCount - 1; i <= loopTo; i++)
                {
                    // Selecting the row shows which one is running. Because MultiSelect is false,
                    // this also deselects the previous row.
                    this.dgvBatch.Rows[i].Selected = true;
                    RunRow(this.dgvBatch.Rows[i]);
                }
                // Clearing the selection afterwards disables Run Selected again.
                this.dgvBatch.ClearSelection();
                // The same loaded string is written to the log and shown as the completion
                // message.
                ModellerUtilities.WriteLogRaw(EmbeddedStringLoader.GetString(942370224));
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942370224), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                // Returning here skips the empty-list warning.
                return;
            }

            // Shown only when there were no rows to run.
            ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942370125), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        }

        /// <summary>
        /// enables/disables list editing buttons
        /// </summary>
        private void DgvBatch_RowsAdded(object sender, DataGridViewRowsAddedEventArgs e) => EnableButtons();

        /// <summary>
        /// enables/disables list editing buttons
        /// </summary>
        private void DgvBatch_RowsRemoved(object sender, DataGridViewRowsRemovedEventArgs e) => EnableButtons();

        /// <summary>
        /// enable/disable list editing buttons
        /// </summary>
        private void EnableButtons()
        {
            // Run All, Save and Save As need at least one row, and Run Selected needs a selected
            // row. Open and Clear are not changed here.
            mnuRun_All.Enabled = this.dgvBatch.RowCount > 0;
            mnuRun_Selected.Enabled = this.dgvBatch.SelectedRows.Count > 0;
            mnuFile_SaveAs.Enabled = this.dgvBatch.RowCount > 0;
            mnuFile_Save.Enabled = this.dgvBatch.RowCount > 0;
        }

        /// <summary>
        /// enable/disable run selected item menu option
        /// </summary>
        private void DgvBatch_SelectionChanged(object sender, EventArgs e)
            => mnuRun_Selected.Enabled = this.dgvBatch.SelectedRows.Count > 0;

        /// <summary>
        /// run all items
        /// </summary>
        private void MnuRun_All_Click(object sender, EventArgs e) => RunBatch();

        /// <summary>
        /// run selected item
        /// </summary>
        private void MnuRun_Selected_Click(object sender, EventArgs e)
        {
            // MultiSelect is false, so SelectedRows holds at most one row and only SelectedRows[0]
            // is run.
            if (this.dgvBatch.SelectedRows.Count > 0)
            {
                // Writes a start line to the log, runs the row, and shows a completion message;
                // there is no loop and no row selection step as in RunBatch.
                ModellerUtilities.WriteLogRaw(EmbeddedStringLoader.GetString(942370150));
                RunRow(this.dgvBatch.SelectedRows[0]);
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942370061), MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            else
            {
                // Shown when nothing is selected; the menu item is normally disabled in that state
                // anyway.
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942370086), MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// run the operation of a row
        /// </summary>
        private void RunRow(DataGridViewRow r)
        {
            // Cell 0 text chooses the branch. ExportMode stays Running_Operation for the whole
            // operation and is reset at the end.
            string strType = r.Cells[0].Value.ToString().ToUpper();
            ModellerUtilities.ExportMode = ModellerUtilities.ExportKind.Running_Operation;

            // Each branch casts cell 1 to the type matching the text, as in the edit handler.
            if (CultureInfo.CurrentCulture.CompareInfo.Compare(strType, EmbeddedStringLoader.GetString(942369800), TextCompare) == 0)
            {
                var ToModel = (TurnOutModel)r.Cells[1].Value;
                // Options are set from the stored model immediately before RunModel reads its sets
                // and name.
                ToModel.SetOptions();
                // The last argument is true only when FavourStation, upper-cased, equals the
                // loaded string, ignoring case, kana type and width; any other value, including an
                // empty one, gives false.
                AppUtilities.RunModel(ClassWorkloadModeller.SisDesktop,
                                      ToModel.CalloutSet,
                                      ToModel.ApplianceSet,
                                      ToModel.StationSet,
                                      ToModel.ModelName,
                                      CultureInfo.CurrentCulture.CompareInfo.Compare(ToModel.FavourStation.ToUpper(), EmbeddedStringLoader.GetString(942358550), TextCompare) == 0);
            }
            else if (CultureInfo.CurrentCulture.CompareInfo.Compare(strType, EmbeddedStringLoader.GetString(942369914), TextCompare) == 0)
            {
                var PmModel = (PredictModel)r.Cells[1].Value;
                // The stored options are applied before the workbook export.
                PmModel.SetOptions();
                // Writes the workbook to the row's stored OutputFile.
                AppUtilities.ExportWorkloadWorkbook(ClassWorkloadModeller.SisDesktop,
                                                    PmModel.CalloutSet,
                                                    PmModel.ApplianceSet,
                                                    PmModel.StationSet,
                                                    PmModel.OutputFile);
            }
            else if (CultureInfo.CurrentCulture.CompareInfo.Compare(strType, EmbeddedStringLoader.GetString(942363471), TextCompare) == 0)
            {
                // Filters rows only log their description and call SetFilters; no other work runs
                // for them.
                var FModel = (Filters)r.Cells[1].Value;
                ModellerUtilities.WriteLogRaw(string.Format(EmbeddedStringLoader.GetString(942370501), FModel.ToString()));
                FModel.SetFilters();
            }
            else if (CultureInfo.CurrentCulture.CompareInfo.Compare(strType, EmbeddedStringLoader.GetString(942360768), TextCompare) == 0)
            {
                // Logs the object's ToString through a loaded format string before applying its
                // options.
                var AttdModel = (Attendance)r.Cells[1].Value;
                ModellerUtilities.WriteLogRaw(string.Format(EmbeddedStringLoader.GetString(942370520), AttdModel.ToString()));
                AttdModel.SetOptions();
                var frmResults = new frmResults()
                {
                    StartPosition = FormStartPosition.CenterParent
                };
                // Shown modally, so RunBatch waits here until the user closes the results before
                // the next row starts.
                frmResults.ShowDialog();
            }
            else if (CultureInfo.CurrentCulture.CompareInfo.Compare(strType, EmbeddedStringLoader.GetString(942369822), TextCompare) == 0)
            {
                // Same log, apply options, show dialog pattern as the Attendance branch, with its
                // own format string.
                var uModel = (Utilisation)r.Cells[1].Value;
                ModellerUtilities.WriteLogRaw(string.Format(EmbeddedStringLoader.GetString(942370559), uModel.ToString()));
                uModel.SetOptions();
                var frmUnitUtilisation = new frmUnitUtilisation(ClassWorkloadModeller.SisDesktop)
                {
                    StartPosition = FormStartPosition.CenterParent
                };
                // A new frmUnitUtilisation is shown modally with CenterParent, and the batch waits
                // for it to close; its result is not checked.
                frmUnitUtilisation.ShowDialog();
            }
            else if (CultureInfo.CurrentCulture.CompareInfo.Compare(strType, EmbeddedStringLoader.GetString(942369898), TextCompare) == 0)
            {
                // Uses the same log format string as Attendance rows.
                var iModel = (Incidents)r.Cells[1].Value;
                ModellerUtilities.WriteLogRaw(string.Format(EmbeddedStringLoader.GetString(942370520), iModel.ToString()));
                iModel.SetOptions();
                var frmResults = new frmResults()
                {
                    StartPosition = FormStartPosition.CenterParent
                };
                // Also blocks the batch until the results dialog closes.
                frmResults.ShowDialog();
            }
            else if (CultureInfo.CurrentCulture.CompareInfo.Compare(strType, EmbeddedStringLoader.GetString(942366488), TextCompare) == 0)
            {
                // Comparison rows log their description and then compare workbooks directly, with
                // no SetOptions call.
                var cModel = (Comparison)r.Cells[1].Value;
                ModellerUtilities.WriteLogRaw(string.Format(EmbeddedStringLoader.GetString(942370451), cModel.ToString()));

                // carry out comparison
                var baseCase = new wmWorkbook();
                // Workbooks are opened fresh from each stored FileLocation at run time, not taken
                // from the fields used while editing.
                baseCase.openWorkbook(cModel.BaseCase.FileLocation);

                var scenarios = new List<wmWorkbook>();
                // Scenarios are opened and listed in their stored order, and Compare receives them
                // in that order.
                foreach (var scenario in cModel.Scenarios)
                {
                    var comparableWorkbook = new wmWorkbook();
                    comparableWorkbook.openWorkbook(scenario.FileLocation);
                    scenarios.Add(comparableWorkbook);
                }

                // The current cursor is saved so it can be put back after the comparison.
                Cursor curCursor = Cursor.Current;
                Cursor.Current = Cursors.WaitCursor;
                // Compare returns false on failure. The workbook's ErrorMessage is then shown as a
                // warning, and the batch carries on with the next row.
                if (!baseCase.Compare(scenarios, cModel.OutputFile))
                {
                    AppUtilities.ShowAlert(baseCase.ErrorMessage, MessageBoxIcon.Warning);
                }
                // Restored after the alert, so the wait cursor also covers the time the alert is
                // open.
                Cursor.Current = curCursor;
            }
            else
            {
                // shouldn't get here!
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942370252), MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }

            // Reached after every branch, including the unknown-type message.
            ModellerUtilities.ExportMode = ModellerUtilities.ExportKind.Normal;
        }

        /// <summary>
        /// invoke the "Save As" dialog box
        /// </summary>
        private void MnuFile_SaveAs_Click(object sender, EventArgs e)
        {
            // An empty list gets a warning instead of the dialog. Save also comes here when no
            // file name is known yet.
            if (this.dgvBatch.RowCount == 0)
            {
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942370482), MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            else
            {
                // OverwritePrompt makes the user confirm replacing an existing file before OK is
                // returned. The filter string is the same one the Open dialog uses.
                var dlgFile = new SaveFileDialog
                {
                    Title = EmbeddedStringLoader.GetString(942370383),
                    OverwritePrompt = true,
                    Filter = EmbeddedStringLoader.GetString(942370423)
                };
                if (dlgFile.ShowDialog() == DialogResult.OK)
                {
                    // An existing file is deleted before writing. If the delete fails, its message
                    // is shown and strFileName is left unchanged.
                    if (File.Exists(dlgFile.FileName))
                    {
                        try
                        {
                            File.Delete(dlgFile.FileName);
                        }
                        catch (Exception ex)
                        {
                            ModellerUtilities.ShowMessage(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                            return;
                        }
                    }
                    // strFileName records the path only after a successful save. It is emptied
                    // after a failed one, so the next Save asks for a name again.
                    if (SaveFile(dlgFile.FileName))
                    {
                        this.strFileName = dlgFile.FileName;
                    }
                    else
                    {
                        this.strFileName = string.Empty;
                    }
                }
            }
        }

        /// <summary>
        /// save the content of the dgvBatch item to file
        /// </summary>
        private bool SaveFile(string strFilename)
        {
            // Returns true only when serialization completes.
            bool bReturn = false;
            // Every row adds its cell 1 object in grid order, so the file keeps the run order.
            // Cell 0 is not stored; on load it is rebuilt from each object's Operation.
            List<BatchOperation> obs = new List<BatchOperation>();

            // prepare the batch operation objects for serialization
            foreach (DataGridViewRow row in this.dgvBatch.Rows)
            {
                // add the workbook object to the list
                obs.Add((BatchOperation)row.Cells[1].Value);
            }

            // serialize batch object list to disk
            var xmlBatch = new XmlSerializer(typeof(List<BatchOperation>), new XmlRootAttribute(EmbeddedStringLoader.GetString(942366697)));

            // The root element name here must match the one in MnuLoad_Click, or Deserialize will
            // not accept the file. FileMode.Create creates the file or truncates an existing one,
            // and only errors raised by Serialize are caught and reported below.
            using (var txtWriter = File.Open(strFilename, FileMode.Create, FileAccess.Write))
            {
                try
                {
                    xmlBatch.Serialize(txtWriter, obs);
                    bReturn = true;
                }
                catch (Exception ex)
                {
                    ModellerUtilities.ShowMessage(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
            }

            // false when Serialize threw; the caller decides what to do with strFileName.
            return bReturn;
        }

        /// <summary>
        /// load batch list
        /// </summary>
        private void MnuLoad_Click(object sender, EventArgs e)
        {
            // CheckFileExists makes the dialog return only paths of existing files. The filter
            // matches the one used by Save As.
            var dlgFile = new OpenFileDialog
            {
                FileName = string.Empty,
                Title = EmbeddedStringLoader.GetString(942370313),
                CheckFileExists = true,
                Filter = EmbeddedStringLoader.GetString(942370423),
                FilterIndex = 0
            };
            if (dlgFile.ShowDialog() == DialogResult.OK)
            {
                // bMatch turns false when any loaded operation names a database other than the
                // connected one. strDB keeps the last such name for the warning.
                bool bMatch = true;
                string strDB = null;
                List<BatchOperation> loadedOps;

                // Built with the same root element name as in SaveFile.
                var xmlBatch = new XmlSerializer(typeof(List<BatchOperation>), new XmlRootAttribute(EmbeddedStringLoader.GetString(942366697)));

                try
                {
                    // The whole file is read before the grid is cleared, so a file that fails to
                    // read or parse leaves the current list as it was.
                    using (var txtReader = File.OpenRead(dlgFile.FileName))
                    {
                        loadedOps = (List<BatchOperation>)xmlBatch.Deserialize(txtReader);
                    }

                    // Rows.Clear raises RowsRemoved, and each Rows.Add below raises RowsAdded;
                    // both call EnableButtons.
                    this.dgvBatch.Rows.Clear();

                    foreach (var b in loadedOps)
                    {
                        // must reconstruct active model object
                        b.setSIS(ClassWorkloadModeller.SisDesktop);

                        // Same add sequence as CmdNew_Click, using the deserialized object's
                        // Operation as the type text.
                        int idx = this.dgvBatch.RowCount;
                        this.dgvBatch.Rows.Add();
                        this.dgvBatch.Rows[idx].Cells[0].Value = b.Operation;
                        this.dgvBatch.Rows[idx].Cells[1].Value = b;
                        // A null name on either side counts as empty, and the comparison ignores
                        // case, so a null name and an empty name match.
                        if (CultureInfo.CurrentCulture.CompareInfo.Compare(b.WmDatabase ?? string.Empty, ModellerUtilities.Database.DatabaseName ?? string.Empty, TextCompare) != 0)
                        {
                            bMatch = false;
                            strDB = b.WmDatabase;
                        }
                    }
                    // Set only after all rows are loaded, so a later Save writes back to this
                    // file.
                    this.strFileName = dlgFile.FileName;
                    // No row is left selected, so Run Selected starts disabled.
                    this.dgvBatch.ClearSelection();

                    // At most one warning is shown, naming the connected database and the last
                    // mismatching one.
                    if (!bMatch)
                    {
                        ModellerUtilities.ShowMessage(string.Format(EmbeddedStringLoader.GetString(942370353), ModellerUtilities.Database.DatabaseName, strDB), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    }
                }
                catch (Exception ex)
                {
                    // Any read, parse or rebuild error is shown with the Hand icon. If it happens
                    // after the clear, the grid keeps only the rows added so far.
                    ModellerUtilities.ShowMessage(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                }
            }
        }

        /// <summary>
        /// save current list to existing filespec
        /// </summary>
        private void MnuSave_Click(object sender, EventArgs e)
        {
            // An empty list is never saved, with or without a known file name.
            if (this.dgvBatch.RowCount == 0)
            {
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942370482), MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            else
            {
                // A null, empty or whitespace name falls back to Save As, which asks for a path.
                if (string.IsNullOrWhiteSpace(this.strFileName))
                {
                    MnuFile_SaveAs_Click(null, null);
                }
                else
                {
                    // The result is not used here; SaveFile reports its own serialization errors.
                    SaveFile(this.strFileName);
                }
            }
        }

        /// <summary>
        /// clear list
        /// </summary>
        private void MnuClear_Click(object sender, EventArgs e)
        {
            // Raises RowsRemoved, so EnableButtons disables Run and Save.
            this.dgvBatch.Rows.Clear();
            // Forgetting the file name means the next Save opens Save As.
            this.strFileName = null;
        }

        /// <summary>
        /// generic list reorder
        /// </summary>
        private void ReOrder(int offset)
        {
            // has an item been selected?
            if (this.dgvBatch.SelectedRows.Count == 0)
            {
                // Up and Down both need a selected row.
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942370695), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            // With FullRowSelect and MultiSelect false, the first selected cell lies in the
            // selected row, so this is that row's index.
            int idx = this.dgvBatch.SelectedCells[0].RowIndex;
            // Moving the first row up or the last row down is refused. For example, with 5 rows,
            // idx 4 and offset 1 give 5, which is not below RowCount.
            if ((idx + offset < 0) | (idx + offset >= this.dgvBatch.RowCount))
            {
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942370717), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            // Row Clone copies the row's template and cells but not the cell values, so the loop
            // below copies each value across.
            var tmp = (DataGridViewRow)this.dgvBatch.SelectedRows[0].Clone();

            // Copies all three cells, including the operation object in cell 1.
            for (int i = 0, loopTo1 = this.dgvBatch.Rows[idx].Cells.Count - 1; i <= loopTo1; i++)
            {
                tmp.Cells[i].Value = this.dgvBatch.Rows[idx].Cells[i].Value;
            }

            // The row is removed first, so idx + offset indexes the shortened list. Moving row 2
            // down removes it, then inserts it at 3, which puts it after the row that was at 3.
            this.dgvBatch.Rows.Remove(this.dgvBatch.SelectedRows[0]);
            // Remove and Insert raise RowsRemoved and RowsAdded, which refresh the menu states.
            this.dgvBatch.Rows.Insert(idx + offset, tmp);
            // Reselecting the moved row lets repeated clicks keep moving it.
            this.dgvBatch.Rows[idx + offset].Selected = true;
        }

        /// <summary>
        /// reorder up
        /// </summary>
        private void CmdUp_Click(object sender, EventArgs e) => ReOrder(-1);

        /// <summary>
        /// reorder down
        /// </summary>
        private void CmdDown_Click(object sender, EventArgs e) => ReOrder(1);

        /// <summary>
        /// remove an item
        /// </summary>
        private void CmdRemove_Click(object sender, EventArgs e)
        {
            if (this.dgvBatch.SelectedRows.Count == 0)
            {
                // Shares its warning string with ReOrder.
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942370695), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            // Removes the one selected row, which raises RowsRemoved and updates the menu items.
            this.dgvBatch.Rows.Remove(this.dgvBatch.SelectedRows[0]);
            // Afterwards no row is selected, so Run Selected is disabled.
            this.dgvBatch.ClearSelection();
        }

        /// <summary>
        /// open the linked page
        /// </summary>
        private void LinkHelp_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e) => Process.Start(ModellerUtilities.LogFilePath);

        #endregion

        #region Properties

        /// <summary>
        /// get comparable workbooks
        /// </summary>
        public int NumComparableWorkbooks()
        {
            // Stays 0 for an empty grid. With rows reporting workbook types 0, 2 and 1 the result
            // is 2.
            int count = 0;

            if (this.dgvBatch.RowCount > 0)
            {
                // loop through the rows and count the number of those that are not base case workbooks
                for (int i = 0, loopTo = this.dgvBatch.RowCount - 1; i <= loopTo; i++)
                {
                    // Cell 1 must hold a BatchOperation, or the cast throws.
                    if (((BatchOperation)this.dgvBatch.Rows[i].Cells[1].Value).getWorkbookType() != 0)
                    {
                        count += 1;
                    }
                }
            }

            return count;
        }

        /// <summary>
        /// Builds one wmWorkbook for each row whose operation reports a non-zero workbook type.
        /// Only Attendance rows are turned into workbooks, from their workbook type and OutputFile;
        /// any other such row shows an error message, once per row, and is left out of the list.
        /// </summary>
        public List<wmWorkbook> getComparableWorkbooks()
        {
            var comparableWorkbooks = new List<wmWorkbook>();

            if (this.dgvBatch.RowCount > 0)
            {
                // loop through the rows and if not a base case workbook add it to the list
                for (int i = 0, loopTo = this.dgvBatch.RowCount - 1; i <= loopTo; i++)
                {
                    if (((BatchOperation)this.dgvBatch.Rows[i].Cells[1].Value).getWorkbookType() != 0)
                    {
                        // Read only for rows that pass the workbook type check.
                        string strType = this.dgvBatch.Rows[i].Cells[0].Value.ToString().ToUpper() ?? string.Empty;
                        if (CultureInfo.CurrentCulture.CompareInfo.Compare(strType, EmbeddedStringLoader.GetString(942360768), TextCompare) == 0)
                        {
                            var AttdModel = (Attendance)this.dgvBatch.Rows[i].Cells[1].Value;
                            // The workbook takes the row's own type and output file, so it refers
                            // to the file that Attendance writes.
                            var wb = new wmWorkbook(AttdModel.getWorkbookType(), AttdModel.OutputFile);
                            comparableWorkbooks.Add(wb);
                        }
                        else
                        {
                            // The loop continues after the message, so later Attendance rows are
                            // still collected.
                            ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942370632), MessageBoxButtons.OK, MessageBoxIcon.Error);
                        }
                    }
                }
            }

            // Empty when the grid has no rows or no row qualifies.
            return comparableWorkbooks;
        }

        /// <summary>
        /// store the base case workbook
        /// </summary>
        public wmWorkbook workbookBaseCase => this.wmWorkbookBaseCase;

        /// <summary>
        /// store the comparable workbooks
        /// </summary>
        public List<wmWorkbook> workbookScenarios => this.wmWorkbookScenarios;

        #endregion

        #region Control Accessors

        /// <summary>
        /// All Get and Set accessors below are Synchronized, which locks on this form instance for
        /// the length of each call.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal Button GetCloseButton() => this.cmdClose;

        /// <summary>
        /// Detaches CmdClose_Click from the old button before storing the new one, then attaches it
        /// to the new one. A swapped-out control never keeps the handler.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetCloseButton(Button value)
        {
            // Detaching first also removes the subscription InitializeComponent added straight to
            // the field, so passing the same button again leaves exactly one handler.
            if (this.cmdClose != null)
            {
                this.cmdClose.Click -= CmdClose_Click;
            }
            this.cmdClose = value;
            if (this.cmdClose != null)
            {
                this.cmdClose.Click += CmdClose_Click;
            }
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal ToolStripMenuItem GetOpenMenuItem() => this.mnuFile_Open;

        /// <summary>
        /// The Open item is paired with MnuLoad_Click, in the same detach, store, attach order.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetOpenMenuItem(ToolStripMenuItem value)
        {
            if (this.mnuFile_Open != null)
            {
                this.mnuFile_Open.Click -= MnuLoad_Click;
            }
            this.mnuFile_Open = value;
            if (this.mnuFile_Open != null)
            {
                this.mnuFile_Open.Click += MnuLoad_Click;
            }
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal ToolStripMenuItem GetSaveMenuItem() => this.mnuFile_Save;

        /// <summary>
        /// The Save item is paired with MnuSave_Click.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetSaveMenuItem(ToolStripMenuItem value)
        {
            if (this.mnuFile_Save != null)
            {
                this.mnuFile_Save.Click -= MnuSave_Click;
            }
            this.mnuFile_Save = value;
            if (this.mnuFile_Save != null)
            {
                this.mnuFile_Save.Click += MnuSave_Click;
            }
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal ToolStripMenuItem GetSaveAsMenuItem() => this.mnuFile_SaveAs;

        /// <summary>
        /// The Save As item is paired with MnuFile_SaveAs_Click.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetSaveAsMenuItem(ToolStripMenuItem value)
        {
            if (this.mnuFile_SaveAs != null)
            {
                this.mnuFile_SaveAs.Click -= MnuFile_SaveAs_Click;
            }
            this.mnuFile_SaveAs = value;
            if (this.mnuFile_SaveAs != null)
            {
                this.mnuFile_SaveAs.Click += MnuFile_SaveAs_Click;
            }
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal ToolStripMenuItem GetClearMenuItem() => this.mnuFile_Clear;

        /// <summary>
        /// The Clear item is paired with MnuClear_Click.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetClearMenuItem(ToolStripMenuItem value)
        {
            if (this.mnuFile_Clear != null)
            {
                this.mnuFile_Clear.Click -= MnuClear_Click;
            }
            this.mnuFile_Clear = value;
            if (this.mnuFile_Clear != null)
            {
                this.mnuFile_Clear.Click += MnuClear_Click;
            }
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal DataGridView GetOperationsGrid() => this.dgvBatch;

        /// <summary>
        /// All four grid handlers move together. Without them the edit buttons, menu enabling and
        /// Run Selected state stop updating for the new grid.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetOperationsGrid(DataGridView value)
        {
            if (this.dgvBatch != null)
            {
                this.dgvBatch.CellContentClick -= DgvBatch_CellContentClick;
                this.dgvBatch.RowsAdded -= DgvBatch_RowsAdded;
                this.dgvBatch.RowsRemoved -= DgvBatch_RowsRemoved;
                this.dgvBatch.SelectionChanged -= DgvBatch_SelectionChanged;
            }
            this.dgvBatch = value;
            if (this.dgvBatch != null)
            {
                this.dgvBatch.CellContentClick += DgvBatch_CellContentClick;
                this.dgvBatch.RowsAdded += DgvBatch_RowsAdded;
                this.dgvBatch.RowsRemoved += DgvBatch_RowsRemoved;
                this.dgvBatch.SelectionChanged += DgvBatch_SelectionChanged;
            }
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal Button GetRemoveButton() => this.cmdRemove;

        /// <summary>
        /// The Remove button is paired with CmdRemove_Click.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetRemoveButton(Button value)
        {
            if (this.cmdRemove != null)
            {
                this.cmdRemove.Click -= CmdRemove_Click;
            }
            this.cmdRemove = value;
            if (this.cmdRemove != null)
            {
                this.cmdRemove.Click += CmdRemove_Click;
            }
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal Button GetMoveDownButton() => this.cmdDown;

        /// <summary>
        /// The Down button is paired with CmdDown_Click, which calls ReOrder(1).
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetMoveDownButton(Button value)
        {
            if (this.cmdDown != null)
            {
                this.cmdDown.Click -= CmdDown_Click;
            }
            this.cmdDown = value;
            if (this.cmdDown != null)
            {
                this.cmdDown.Click += CmdDown_Click;
            }
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal Button GetMoveUpButton() => this.cmdUp;

        /// <summary>
        /// The Up button is paired with CmdUp_Click, which calls ReOrder(-1).
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetMoveUpButton(Button value)
        {
            if (this.cmdUp != null)
            {
                this.cmdUp.Click -= CmdUp_Click;
            }
            this.cmdUp = value;
            if (this.cmdUp != null)
            {
                this.cmdUp.Click += CmdUp_Click;
            }
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal Button GetAddButton() => this.cmdNew;

        /// <summary>
        /// The Add button is paired with CmdNew_Click.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetAddButton(Button value)
        {
            if (this.cmdNew != null)
            {
                this.cmdNew.Click -= CmdNew_Click;
            }
            this.cmdNew = value;
            if (this.cmdNew != null)
            {
                this.cmdNew.Click += CmdNew_Click;
            }
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal ToolStripMenuItem GetRunAllMenuItem() => this.mnuRun_All;

        /// <summary>
        /// The Run All item is paired with MnuRun_All_Click.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetRunAllMenuItem(ToolStripMenuItem value)
        {
            if (this.mnuRun_All != null)
            {
                this.mnuRun_All.Click -= MnuRun_All_Click;
            }
            this.mnuRun_All = value;
            if (this.mnuRun_All != null)
            {
                this.mnuRun_All.Click += MnuRun_All_Click;
            }
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal ToolStripMenuItem GetRunSelectedMenuItem() => this.mnuRun_Selected;

        /// <summary>
        /// The Run Selected item is paired with MnuRun_Selected_Click.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetRunSelectedMenuItem(ToolStripMenuItem value)
        {
            if (this.mnuRun_Selected != null)
            {
                this.mnuRun_Selected.Click -= MnuRun_Selected_Click;
            }
            this.mnuRun_Selected = value;
            if (this.mnuRun_Selected != null)
            {
                this.mnuRun_Selected.Click += MnuRun_Selected_Click;
            }
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal LinkLabel GetHelpLinkLabel() => this.linkHelp;

        /// <summary>
        /// The link label's LinkClicked event is paired with LinkHelp_LinkClicked.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetHelpLinkLabel(LinkLabel value)
        {
            if (this.linkHelp != null)
            {
                this.linkHelp.LinkClicked -= LinkHelp_LinkClicked;
            }
            this.linkHelp = value;
            if (this.linkHelp != null)
            {
                this.linkHelp.LinkClicked += LinkHelp_LinkClicked;
            }
        }

        #endregion

        #region Form Disposal/Initialisation

        /// <summary>
        /// dispose of this instance
        /// </summary>
        [DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            // try and finally make sure base.Dispose runs even if disposing the components throws.
            try
            {
                // Components are released only on an explicit Dispose, not when called with
                // disposing false.
                if (disposing && components != null)
                {
                    components.Dispose();
                }
            }
            finally
            {
                // Always runs, so the form's own handle and controls are released in every case.
                base.Dispose(disposing);
            }
        }

        /// <summary>
        /// create and lay out the controls
        /// </summary>
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            var resources = new ComponentResourceManager(typeof(FormBatch));
            this.cmdClose = new Button();
            this.MenuBar = new MenuStrip();
            this.FileMenu = new ToolStripMenuItem();
            this.mnuFile_Open = new ToolStripMenuItem();
            this.mnuFile_Save = new ToolStripMenuItem();
            this.mnuFile_SaveAs = new ToolStripMenuItem();
            this.mnuFile_Clear = new ToolStripMenuItem();
            this.FileMenuSeparator = new ToolStripSeparator();
            this.RunMenu = new ToolStripMenuItem();
            this.mnuRun_All = new ToolStripMenuItem();
            this.mnuRun_Selected = new ToolStripMenuItem();
            this.dgvBatch = new DataGridView();
            this.OperationColumn = new DataGridViewTextBoxColumn();
            this.DescriptionColumn = new DataGridViewTextBoxColumn();
            this.RunColumn = new DataGridViewButtonColumn();
            this.cmdRemove = new Button();
            this.cmdDown = new Button();
            this.cmdUp = new Button();
            this.OperationTypeBox = new ComboBox();
            this.typeTextColumn = new DataGridViewTextBoxColumn();
            this.detailTextColumn = new DataGridViewTextBoxColumn();
            this.cmdNew = new Button();
            this.linkHelp = new LinkLabel();
            this.MenuBar.SuspendLayout();
            ((ISupportInitialize)this.dgvBatch).BeginInit();
            this.SuspendLayout();
            //
            // cmdClose
            //
            this.cmdClose.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.cmdClose.Location = new System.Drawing.Point(343, 245);
            this.cmdClose.Name = EmbeddedStringLoader.GetString(942370682);
            this.cmdClose.Size = new System.Drawing.Size(81, 26);
            this.cmdClose.TabIndex = 3;
            this.cmdClose.Text = EmbeddedStringLoader.GetString(942364379);
            this.cmdClose.UseVisualStyleBackColor = true;
            this.cmdClose.Click += CmdClose_Click;
            //
            // MenuBar
            //
            this.MenuBar.Items.AddRange(new ToolStripItem[] { this.FileMenu, this.RunMenu });
            this.MenuBar.Location = new System.Drawing.Point(0, 0);
            this.MenuBar.Name = EmbeddedStringLoader.GetString(942370570);
            this.MenuBar.Size = new System.Drawing.Size(436, 24);
            this.MenuBar.TabIndex = 4;
            this.MenuBar.Text = EmbeddedStringLoader.GetString(942370570);
            //
            // FileMenu
            //
            this.FileMenu.DropDownItems.AddRange(new ToolStripItem[] { this.mnuFile_Open, this.mnuFile_Save, this.mnuFile_SaveAs, this.mnuFile_Clear, this.FileMenuSeparator });
            this.FileMenu.Name = EmbeddedStringLoader.GetString(942370587);
            this.FileMenu.Size = new System.Drawing.Size(37, 20);
            this.FileMenu.Text = EmbeddedStringLoader.GetString(942370623);
            //
            // mnuFile_Open
            //
            this.mnuFile_Open.Name = EmbeddedStringLoader.GetString(942366914);
            this.mnuFile_Open.Size = new System.Drawing.Size(114, 22);
            this.mnuFile_Open.Text = EmbeddedStringLoader.GetString(942366602);
            this.mnuFile_Open.Click += MnuLoad_Click;
            //
            // mnuFile_Save
            //
            this.mnuFile_Save.Name = EmbeddedStringLoader.GetString(942366951);
            this.mnuFile_Save.Size = new System.Drawing.Size(114, 22);
            this.mnuFile_Save.Text = EmbeddedStringLoader.GetString(942366852);
            this.mnuFile_Save.Click += MnuSave_Click;
            //
            // mnuFile_SaveAs
            //
            this.mnuFile_SaveAs.Name = EmbeddedStringLoader.GetString(942366863);
            this.mnuFile_SaveAs.Size = new System.Drawing.Size(114, 22);
            this.mnuFile_SaveAs.Text = EmbeddedStringLoader.GetString(942366894);
            this.mnuFile_SaveAs.Click += MnuFile_SaveAs_Click;
            //
            // mnuFile_Clear
            //
            this.mnuFile_Clear.Name = EmbeddedStringLoader.GetString(942366908);
            this.mnuFile_Clear.Size = new System.Drawing.Size(114, 22);
            this.mnuFile_Clear.Text = EmbeddedStringLoader.GetString(942364379);
            this.mnuFile_Clear.Click += MnuClear_Click;
            //
            // FileMenuSeparator
            //
            this.FileMenuSeparator.Name = EmbeddedStringLoader.GetString(942366802);
            this.FileMenuSeparator.Size = new System.Drawing.Size(111, 6);
            //
            // RunMenu
            //
            this.RunMenu.DropDownItems.AddRange(new ToolStripItem[] { this.mnuRun_All, this.mnuRun_Selected });
            this.RunMenu.Name = EmbeddedStringLoader.GetString(942366836);
            this.RunMenu.Size = new System.Drawing.Size(40, 20);
            this.RunMenu.Text = EmbeddedStringLoader.GetString(942366735);
            //
            // mnuRun_All
            //
            this.mnuRun_All.Name = EmbeddedStringLoader.GetString(942366737);
            this.mnuRun_All.Size = new System.Drawing.Size(118, 22);
            this.mnuRun_All.Text = EmbeddedStringLoader.GetString(942366697);
            this.mnuRun_All.Click += MnuRun_All_Click;
            //
            // mnuRun_Selected
            //
            this.mnuRun_Selected.Name = EmbeddedStringLoader.GetString(942366770);
            this.mnuRun_Selected.Size = new System.Drawing.Size(118, 22);
            this.mnuRun_Selected.Text = EmbeddedStringLoader.GetString(942367198);
            this.mnuRun_Selected.Click += MnuRun_Selected_Click;
            //
            // dgvBatch
            //
            this.dgvBatch.AllowUserToAddRows = false;
            this.dgvBatch.AllowUserToDeleteRows = false;
            this.dgvBatch.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.dgvBatch.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvBatch.Columns.AddRange(new DataGridViewColumn[] { this.OperationColumn, this.DescriptionColumn, this.RunColumn });
            this.dgvBatch.Location = new System.Drawing.Point(12, 23);
            this.dgvBatch.MultiSelect = false;
            this.dgvBatch.Name = EmbeddedStringLoader.GetString(942367213);
            this.dgvBatch.RowHeadersVisible = false;
            this.dgvBatch.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            this.dgvBatch.Size = new System.Drawing.Size(412, 183);
            this.dgvBatch.TabIndex = 5;
            this.dgvBatch.CellContentClick += DgvBatch_CellContentClick;
            this.dgvBatch.RowsAdded += DgvBatch_RowsAdded;
            this.dgvBatch.RowsRemoved += DgvBatch_RowsRemoved;
            this.dgvBatch.SelectionChanged += DgvBatch_SelectionChanged;
            //
            // OperationColumn
            //
            this.OperationColumn.HeaderText = EmbeddedStringLoader.GetString(942367107);
            this.OperationColumn.Name = EmbeddedStringLoader.GetString(942367123);
            this.OperationColumn.ReadOnly = true;
            this.OperationColumn.SortMode = DataGridViewColumnSortMode.NotSortable;
            //
            // DescriptionColumn
            //
            this.DescriptionColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            this.DescriptionColumn.HeaderText = EmbeddedStringLoader.GetString(942367144);
            this.DescriptionColumn.Name = EmbeddedStringLoader.GetString(942367166);
            this.DescriptionColumn.ReadOnly = true;
            this.DescriptionColumn.SortMode = DataGridViewColumnSortMode.NotSortable;
            //
            // RunColumn
            //
            this.RunColumn.HeaderText = EmbeddedStringLoader.GetString(942367049);
            this.RunColumn.Name = EmbeddedStringLoader.GetString(942367071);
            this.RunColumn.ReadOnly = true;
            this.RunColumn.Text = EmbeddedStringLoader.GetString(942367087);
            this.RunColumn.UseColumnTextForButtonValue = true;
            this.RunColumn.Width = 60;
            //
            // cmdRemove
            //
            this.cmdRemove.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.cmdRemove.Location = new System.Drawing.Point(70, 212);
            this.cmdRemove.Name = EmbeddedStringLoader.GetString(942367090);
            this.cmdRemove.Size = new System.Drawing.Size(23, 23);
            this.cmdRemove.TabIndex = 8;
            this.cmdRemove.Text = EmbeddedStringLoader.GetString(942366985);
            this.cmdRemove.UseVisualStyleBackColor = true;
            this.cmdRemove.Click += CmdRemove_Click;
            //
            // cmdDown
            //
            this.cmdDown.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.cmdDown.Location = new System.Drawing.Point(41, 212);
            this.cmdDown.Name = EmbeddedStringLoader.GetString(942366994);
            this.cmdDown.Size = new System.Drawing.Size(23, 23);
            this.cmdDown.TabIndex = 7;
            this.cmdDown.Text = EmbeddedStringLoader.GetString(942367017);
            this.cmdDown.UseVisualStyleBackColor = true;
            this.cmdDown.Click += CmdDown_Click;
            //
            // cmdUp
            //
            this.cmdUp.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.cmdUp.Location = new System.Drawing.Point(12, 212);
            this.cmdUp.Name = EmbeddedStringLoader.GetString(942367026);
            this.cmdUp.Size = new System.Drawing.Size(23, 23);
            this.cmdUp.TabIndex = 6;
            this.cmdUp.Text = EmbeddedStringLoader.GetString(942367434);
            this.cmdUp.UseVisualStyleBackColor = true;
            this.cmdUp.Click += CmdUp_Click;
            //
            // OperationTypeBox
            //
            this.OperationTypeBox.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.OperationTypeBox.DropDownStyle = ComboBoxStyle.DropDownList;
            this.OperationTypeBox.FormattingEnabled = true;
            this.OperationTypeBox.Location = new System.Drawing.Point(237, 214);
            this.OperationTypeBox.Name = EmbeddedStringLoader.GetString(942367443);
            this.OperationTypeBox.Size = new System.Drawing.Size(100, 21);
            this.OperationTypeBox.TabIndex = 9;
            //
            // typeTextColumn
            //
            this.typeTextColumn.HeaderText = EmbeddedStringLoader.GetString(942367107);
            this.typeTextColumn.Name = EmbeddedStringLoader.GetString(942364579);
            this.typeTextColumn.ReadOnly = true;
            //
            // detailTextColumn
            //
            this.detailTextColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            this.detailTextColumn.HeaderText = EmbeddedStringLoader.GetString(942367049);
            this.detailTextColumn.Name = EmbeddedStringLoader.GetString(942364496);
            this.detailTextColumn.ReadOnly = true;
            //
            // cmdNew
            //
            this.cmdNew.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.cmdNew.Location = new System.Drawing.Point(343, 212);
            this.cmdNew.Name = EmbeddedStringLoader.GetString(942367467);
            this.cmdNew.Size = new System.Drawing.Size(81, 26);
            this.cmdNew.TabIndex = 10;
            this.cmdNew.Text = EmbeddedStringLoader.GetString(942364317);
            this.cmdNew.UseVisualStyleBackColor = true;
            this.cmdNew.Click += CmdNew_Click;
            //
            // linkHelp
            //
            this.linkHelp.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.linkHelp.AutoSize = true;
            this.linkHelp.LinkBehavior = LinkBehavior.AlwaysUnderline;
            this.linkHelp.Location = new System.Drawing.Point(9, 258);
            this.linkHelp.Name = EmbeddedStringLoader.GetString(942367373);
            this.linkHelp.Size = new System.Drawing.Size(75, 13);
            this.linkHelp.TabIndex = 27;
            this.linkHelp.TabStop = true;
            this.linkHelp.Text = EmbeddedStringLoader.GetString(942367399);
            this.linkHelp.LinkClicked += LinkHelp_LinkClicked;
            //
            // FormBatch
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(436, 283);
            this.Controls.Add(this.linkHelp);
            this.Controls.Add(this.cmdNew);
            this.Controls.Add(this.OperationTypeBox);
            this.Controls.Add(this.cmdRemove);
            this.Controls.Add(this.cmdDown);
            this.Controls.Add(this.cmdUp);
            this.Controls.Add(this.dgvBatch);
            this.Controls.Add(this.cmdClose);
            this.Controls.Add(this.MenuBar);
            this.Icon = (System.Drawing.Icon)resources.GetObject(EmbeddedStringLoader.GetString(942368919));
            this.MainMenuStrip = this.MenuBar;
            this.Name = EmbeddedStringLoader.GetString(942367421);
            this.Text = EmbeddedStringLoader.GetString(942367309);
            this.Load += Batch_Load;
            this.MenuBar.ResumeLayout(false);
            this.MenuBar.PerformLayout();
            ((ISupportInitialize)this.dgvBatch).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion
    }
}

/*
 * Edits the rows of one resource set in a grid and saves them as a database table. The constructor
 * restores window geometry and column widths from a comma-separated profile string. Load checks
 * the connection, fills the combo columns and, when a set name was passed in, loads that set's
 * rows. Saving checks the name, runs validateEntries (which calls isResourceOrderCorrect to name
 * rows), rebuilds the table with one row per required copy, then reloads the grid. The
 * self_populatingDataGrid flag stops the colour handler from reacting to loading writes, and
 * closing writes geometry and checkbox states back to the profile.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Database;
using DbSelect = Talbenor.WorkloadModeller.Database.Select;

namespace WorkloadModeller
{
    /// <summary>
    /// Form holding the resource grid, the name and comment boxes, the save, close and
    /// historic-appliance buttons and three checkboxes that hide grid columns.
    /// </summary>
    public class frmResourceSets : Form
    {
        /// <summary>
        /// Refreshed from the database on every save click and used only to reject a new set whose
        /// name already exists.
        /// </summary>
        private List<string> m_tableList;
        /// <summary>
        /// Desktop handle passed to every profile read and write, to the connection check and to
        /// table creation.
        /// </summary>
        private Desktop m_sisDesktop;
        /// <summary>
        /// Answers isDualStaffed for a vehicle class value; that answer decides both the row
        /// colouring and the shift rule in validateEntries.
        /// </summary>
        private listOfVehicleClasses vehicleClasses;
        /// <summary>
        /// Set by the form size and column width handlers; geometry is written to the profile on
        /// close only when this is true.
        /// </summary>
        private bool saveChangesMade;
        /// <summary>
        /// True only while PopulateDataGridResources writes cells, so
        /// DataGridResources_CellValueChanged skips colouring during the load.
        /// </summary>
        private bool self_populatingDataGrid;
        /// <summary>
        /// Messages already shown by DgvResources_DataError; created on first use and kept for the
        /// form's lifetime, so each distinct message appears once.
        /// </summary>
        private List<string> m_drEnteredList;
        private IContainer components;

        private Button btnReload;

        private DataGridView dgvResources;

        internal Label CommentLabel;

        internal Label NameLabel;

        internal TextBox CommentTextBox;

        internal TextBox NameTextBox;

        private Button btnUse;

        internal DataGridViewTextBoxColumn SpareStartColumn;

        private Button btnShifts;

        internal Panel NamePanel;
        internal ToolTip ToolTips;
        internal DataGridViewTextBoxColumn SpareEndColumn;
        private CheckBox cbHideResourceName;
        private CheckBox cbHidePrioritisation;
        private CheckBox cbHideSignOns;
        private DataGridViewTextBoxColumn colResource;
        private DataGridViewComboBoxColumn colVehicleClass;
        private DataGridViewComboBoxColumn colShiftClass;
        private DataGridViewComboBoxColumn colSignOn;
        private DataGridViewComboBoxColumn colPublicDefinition;
        private DataGridViewComboBoxColumn colPrioritisation;
        private DataGridViewTextBoxColumn colNumberRequired;
        /// <summary>
        /// Empty means a new set is being created; otherwise the form edits that set, and after a
        /// save it holds the prefixed table name.
        /// </summary>
        private string sCurrentResourceSet = string.Empty;
        /// <summary>
        /// Comment shown in CommentTextBox on load when an existing set is edited.
        /// </summary>
        private string sCommentField = string.Empty;

        /// <summary>
        /// Restores geometry from the profile. Fields are read by position: 0 and 1 are the
        /// location, 2 and 3 the size, and 4 onward the column widths in Columns order. For
        /// "50,60,800,500,60,120" the form opens at (50,60) at 800 by 500, column 0 is 60 wide and
        /// column 1 is 120.
        /// </summary>
        public frmResourceSets(Desktop sisDesktop, string resourceSet = "", string resourceComment = "")
        {
            this.InitializeComponent();
            this.m_sisDesktop = sisDesktop;
            this.sCurrentResourceSet = resourceSet;
            this.sCommentField = resourceComment;

            vehicleClasses = new listOfVehicleClasses();

            string oldSize = DesktopBridge.GetProfileString(this.m_sisDesktop, EmbeddedStringLoader.GetString(942363675), string.Empty);
            if (!string.IsNullOrEmpty(oldSize))
            {
                // A malformed field ends the restore without a message; whatever was assigned
                // before the bad field keeps its value.
                try
                {
                    string[] positionStrings = oldSize.Split(',');
                    // GetUpperBound(0) is the count minus one, so this needs at least two fields.
                    if (positionStrings.GetUpperBound(0) >= 1)
                    {
                        Point newLocation = new Point();
                        newLocation.X = Convert.ToInt32(positionStrings[0]);
                        newLocation.Y = Convert.ToInt32(positionStrings[1]);
                        Rectangle resolution = Screen.PrimaryScreen.Bounds;
                        // Uses a non-short-circuit or, so both tests run; a point beyond the
                        // primary screen's width or height falls back to (100,100).
                        if (newLocation.X >= resolution.Width | newLocation.Y >= resolution.Height)
                        {
                            newLocation.X = 100;
                            newLocation.Y = 100;
                        } // Stop windows from appearing off screen.
                        base.Location = newLocation;
                        // Manual start position is needed, or the form would ignore Location and
                        // place itself.
                        base.StartPosition = FormStartPosition.Manual;
                    }
                    if (positionStrings.GetUpperBound(0) >= 3)
                    {
                        base.Width = Convert.ToInt32(positionStrings[2]);
                        base.Height = Convert.ToInt32(positionStrings[3]);
                    }

                    int columnIndex;
                    // Only the fields after the first four are widths. For six fields the upper
                    // bound is 5, so the loop runs for columns 0 and 1.
                    if (positionStrings.GetUpperBound(0) > 3)
                    {
                        for (columnIndex = 0; columnIndex <= positionStrings.GetUpperBound(0) - 4; columnIndex++)
                        {
                            // Widths beyond the grid's column count are skipped rather than
                            // indexing past the end.
                            if (columnIndex < this.dgvResources.Columns.GetColumnCount(DataGridViewElementStates.None))
                            {
                                this.dgvResources.Columns[columnIndex].Width = Convert.ToInt32(positionStrings[columnIndex + 4]);
                            }
                        }
                    }
                }
                catch (Exception)
                {
                }

            }
            // Replaces the Name values that InitializeComponent gave these controls. The grid's
            // column names, which every cell lookup uses as keys, are not changed here.
            this.btnReload.Name = EmbeddedStringLoader.GetString(942369683);
            this.dgvResources.Name = EmbeddedStringLoader.GetString(942375657);
            this.btnUse.Name = EmbeddedStringLoader.GetString(942375666);
            this.btnShifts.Name = EmbeddedStringLoader.GetString(942375567);
            this.cbHideResourceName.Name = EmbeddedStringLoader.GetString(942375591);
            this.cbHidePrioritisation.Name = EmbeddedStringLoader.GetString(942375613);
            this.cbHideSignOns.Name = EmbeddedStringLoader.GetString(942375518);
        }

        /// <summary>
        /// Geometry is saved only when something was resized. The three checkbox states are always
        /// saved, each as one of two fixed strings that Load compares against.
        /// </summary>
        private void frmResourceSets_FormClosing(object sender, FormClosingEventArgs e)
        {
            string value;

            if (this.saveChangesMade)
            {
                // The first four fields come from location and size. Each column's width is then
                // appended in Columns collection order, which is the index order the constructor
                // reads back.
                StringBuilder sizeBuilder = new StringBuilder(string.Format(EmbeddedStringLoader.GetString(942374577), new object[]
                {
                    this.Location.X,
                    this.Location.Y,
                    this.Size.Width,
                    this.Size.Height
                }));
                foreach (DataGridViewColumn column in this.dgvResources.Columns)
                {
                    sizeBuilder.Append(',');
                    sizeBuilder.Append(column.Width.ToString());
                }
                DesktopBridge.SetProfileString(this.m_sisDesktop, EmbeddedStringLoader.GetString(942363675), sizeBuilder.ToString());
            }

            // Starts from the unchecked string and switches to the checked string only when the
            // box is ticked; the same pattern repeats for each checkbox.
            value = EmbeddedStringLoader.GetString(942375551);
            if (this.cbHideResourceName.Checked)
            {
                value = EmbeddedStringLoader.GetString(942375424);
            }
            DesktopBridge.SetProfileString(this.m_sisDesktop, EmbeddedStringLoader.GetString(942375434), value);

            value = EmbeddedStringLoader.GetString(942375551);
            if (this.cbHidePrioritisation.Checked)
            {
                value = EmbeddedStringLoader.GetString(942375424);
            }
            DesktopBridge.SetProfileString(this.m_sisDesktop, EmbeddedStringLoader.GetString(942375881), value);

            value = EmbeddedStringLoader.GetString(942375551);
            if (this.cbHideSignOns.Checked)
            {
                value = EmbeddedStringLoader.GetString(942375424);
            }
            DesktopBridge.SetProfileString(this.m_sisDesktop, EmbeddedStringLoader.GetString(942375829), value);
        }

        /// <summary>
        /// Wired to btnReload. Closing raises FormClosing, which saves the profile values.
        /// </summary>
        private void btnDone_Click(object sender, EventArgs e)
        {
            Close();
        }

        /// <summary>
        /// If the connection cannot be ensured the form closes before any grid work is done.
        /// </summary>
        private void FormResourceSets_Load(object sender, EventArgs e)
        {
            if (!ModellerUtilities.EnsureConnected(this.m_sisDesktop, true))
            {
                Close();
                return;
            }
            // The combo lists are filled before any rows are loaded, so loaded values can match
            // existing combo items.
            ModellerUtilities.FillGridComboColumn(DbSelect.SelectVClassesFromVClassTable, this.dgvResources, EmbeddedStringLoader.GetString(942363400), false);
            ModellerUtilities.FillGridComboColumn(DbSelect.SelectSiggnOnsFromResourceTable, this.dgvResources, EmbeddedStringLoader.GetString(942363514), true);
            ModellerUtilities.FillGridComboColumn(DbSelect.SelectShiftsFromShiftsTable, this.dgvResources, EmbeddedStringLoader.GetString(942364343), false);
            ModellerUtilities.FillGridComboColumn(DbSelect.ListPrioritisationNames, this.dgvResources, EmbeddedStringLoader.GetString(942406889), true);
            ModellerUtilities.FillGridComboColumn(DbSelect.SelectPublicDefinition, this.dgvResources, EmbeddedStringLoader.GetString(942375761), true);

            // Editing an existing set: the name box is locked because the name identifies the
            // table, and the save button text changes to the editing caption.
            if (!string.IsNullOrEmpty(this.sCurrentResourceSet))
            {
                this.Text = EmbeddedStringLoader.GetString(942392713);
                this.NameTextBox.Text = this.sCurrentResourceSet;
                this.NameTextBox.Enabled = false;
                this.CommentTextBox.Text = this.sCommentField;
                this.btnUse.Text = EmbeddedStringLoader.GetString(942366852);
                PopulateDataGridResources();
            }
            // Retrieve the state for visible columns that was used last time.
            this.cbHideResourceName.Checked = string.Compare(DesktopBridge.GetProfileString(this.m_sisDesktop, EmbeddedStringLoader.GetString(942375434), EmbeddedStringLoader.GetString(942375551)), EmbeddedStringLoader.GetString(942375424), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0;
            // Each box is ticked only when its stored string equals the checked string, compared
            // under the current culture ignoring case, kana type and width; a missing entry
            // defaults to the unchecked string. Setting Checked raises CheckedChanged, which
            // applies the column visibility.
            this.cbHidePrioritisation.Checked = string.Compare(DesktopBridge.GetProfileString(this.m_sisDesktop, EmbeddedStringLoader.GetString(942375881), EmbeddedStringLoader.GetString(942375551)), EmbeddedStringLoader.GetString(942375424), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0;
            this.cbHideSignOns.Checked = string.Compare(DesktopBridge.GetProfileString(this.m_sisDesktop, EmbeddedStringLoader.GetString(942375829), EmbeddedStringLoader.GetString(942375551)), EmbeddedStringLoader.GetString(942375424), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0;
        }

        /// <summary>
        /// Save path: name checks, validation (which may rename rows), then drop, create, fill and
        /// register the table, followed by a log line, a message and a reload of the grid.
        /// </summary>
        private void btnUse_Click(object sender, EventArgs e)
        {
            string nameOfTable = this.NameTextBox.Text;
            // A non-numeric name stops the save with a message before anything touches the
            // database.
            if (!ModellerUtilities.IsNumericText(nameOfTable))
            {
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942373956), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }
            // The table name is the prefix string plus the typed number. The duplicate check below
            // compares the unprefixed typed text against the table list.
            nameOfTable = EmbeddedStringLoader.GetString(942406458) + nameOfTable;

            this.m_tableList = ModellerUtilities.Database.TableList(TableType.ResourceSet, true);

            // Only a new set is checked for a clash; an edited set reuses its own name.
            if (string.IsNullOrEmpty(this.sCurrentResourceSet))
            {
                bool resourceSetFound = false;
                foreach (string set in this.m_tableList)
                {
                    if (set.Equals(this.NameTextBox.Text, StringComparison.OrdinalIgnoreCase))
                    {
                        resourceSetFound = true;
                    }
                }
                if (resourceSetFound)
                {
                    ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942356181), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    return;
                }
            }
            // validateEntries runs isResourceOrderCorrect first, and that can write new resource
            // names into the grid before it is exported.
            if (validateEntries())
            {
                if (!string.IsNullOrEmpty(this.sCurrentResourceSet))
                {
                    // When editing, the old table is dropped so CreateTable can make it again and
                    // fill it with the current grid.
                    ModellerUtilities.Database.DropTable(nameOfTable);
                }
                if (ModellerUtilities.Database.CreateTable(this.m_sisDesktop, TableType.ResourceSet, nameOfTable, string.Empty))
                {
                    // Builds one table row per required copy of each grid row.
                    DataTable dataTable = PopulateResourceSetExportTable(this.dgvResources, null);
                    ModellerUtilities.Database.PopulateTable(TableType.ResourceSet, nameOfTable, dataTable);
                    ModellerUtilities.Database.TableSetAddEntry(TableType.ResourceSet, nameOfTable, this.CommentTextBox.Text);

                    string updateMessage;
                    updateMessage = EmbeddedStringLoader.GetString(942375790);
                    if (!string.IsNullOrEmpty(this.sCurrentResourceSet))
                    {
                        updateMessage = EmbeddedStringLoader.GetString(942343800);
                    }
                    // The logged and displayed count is the expanded count; a grid row needing 3
                    // contributes 3.
                    ModellerUtilities.WriteLogLine(updateMessage + EmbeddedStringLoader.GetString(942375804) + nameOfTable + EmbeddedStringLoader.GetString(942392579) + dataTable.Rows.Count + EmbeddedStringLoader.GetString(942392593), true);
                    ModellerUtilities.ShowMessage(updateMessage + EmbeddedStringLoader.GetString(942375694) +
                        dataTable.Rows.Count + EmbeddedStringLoader.GetString(942375716),MessageBoxButtons.OK,MessageBoxIcon.Asterisk);

                    // Reloading from the saved table shows every copy as its own grid row with
                    // number required 1.
                    this.dgvResources.Rows.Clear();
                    this.sCurrentResourceSet = nameOfTable;
                    PopulateDataGridResources();
                    // After the first save the form is in editing mode, so the button takes the
                    // editing caption.
                    this.btnUse.Text = EmbeddedStringLoader.GetString(942366852);
                }
            }
        }

        /// <summary>
        /// Converts grid rows into a resource-set DataTable. Display names for vehicle class, shift
        /// and prioritisation are turned into keys by database lookups. Each row is written as many
        /// times as its number-required cell asks, and copies after the first get generated names.
        /// </summary>
        private DataTable PopulateResourceSetExportTable(DataGridView source, string target)
        {
            DataRow dataRow;
            DataTable resourceSet = ModellerUtilities.Database.GetEmptyDataTable(TableType.ResourceSet);
            // Rows.Count includes the new-row placeholder at the bottom, so it is excluded. A grid
            // showing 3 data rows has Count 4, and i runs from 0 to 2.
            int resourceRowCount = source.Rows.Count - 1;

            int i = 0;
            for (i = 0; i <= resourceRowCount-1; i++)
            {
                // Defaults to 1 when the cell is DBNull; a null cell converts to 0, and that row
                // then adds no table rows.
                int numberRequired = 1;
                if (source.Rows[i].Cells[EmbeddedStringLoader.GetString(942375735)].Value != DBNull.Value)
                {
                    numberRequired = Convert.ToInt32(source.Rows[i].Cells[EmbeddedStringLoader.GetString(942375735)].Value);
                }
                int vehicleClassPk = 0;
                long shiftClassPk = 0L;
                string signOnPoint = string.Empty;
                long priorityPk = 0L;
                string publicDefinition = string.Empty;
                // Each lookup runs only for a non-DBNull cell; otherwise the value stays 0 or
                // empty and the matching column is left unset below.
                if (source.Rows[i].Cells[EmbeddedStringLoader.GetString(942363400)].Value != DBNull.Value)
                {
                    vehicleClassPk = ModellerUtilities.Database.GetVehicleClassPkExact(Convert.ToString(source.Rows[i].Cells[EmbeddedStringLoader.GetString(942363400)].Value));
                }
                if (source.Rows[i].Cells[EmbeddedStringLoader.GetString(942364343)].Value != DBNull.Value)
                {
                    shiftClassPk = ModellerUtilities.Database.GetShiftPk(Convert.ToString(source.Rows[i].Cells[EmbeddedStringLoader.GetString(942364343)].Value));
                }
                if (source.Rows[i].Cells[EmbeddedStringLoader.GetString(942363514)].Value != DBNull.Value)
                {
                    signOnPoint = Convert.ToString(source.Rows[i].Cells[EmbeddedStringLoader.GetString(942363514)].Value);
                }
                if (source.Rows[i].Cells[EmbeddedStringLoader.GetString(942406889)].Value != DBNull.Value)
                {
                    priorityPk = ModellerUtilities.Database.GetPrioritisationPk(Convert.ToString(source.Rows[i].Cells[EmbeddedStringLoader.GetString(942406889)].Value));
                }
                if (source.Rows[i].Cells[EmbeddedStringLoader.GetString(942375761)].Value != DBNull.Value)
                {
                    publicDefinition = Convert.ToString(source.Rows[i].Cells[EmbeddedStringLoader.GetString(942375761)].Value);
                }

                // Copy counter; the loop adds numberRequired rows for this grid row.
                int copy = 1;

                while (copy <= numberRequired)  // generating extra rows for numbers
                {

                    dataRow = resourceSet.NewRow();
                    // The first copy keeps the grid's resource name. Later copies are named by
                    // formatting the next free number, which is searched from the grid and from
                    // the rows already added to this table, so copies of one row get distinct
                    // numbers.
                    if (copy == 1)
                    {
                        dataRow[EmbeddedStringLoader.GetString(942364133)] = source.Rows[i].Cells[EmbeddedStringLoader.GetString(942364133)].Value;
                    }
                    else // if numberRequired > 1
                    {
                        int currentRowIndex = this.GetNextResourceRowIndexNumber(source, resourceSet, 0);
                        dataRow[EmbeddedStringLoader.GetString(942364133)] = string.Format(EmbeddedStringLoader.GetString(942376132), currentRowIndex);
                    }
                    // The vehicle class column is always written, as 0 when no class was found;
                    // the other keys are written only when found.
                    dataRow[EmbeddedStringLoader.GetString(942364149)] = vehicleClassPk;
                    if (vehicleClassPk > 0)
                    {
                        dataRow[EmbeddedStringLoader.GetString(942364149)] = vehicleClassPk;
                    }
                    if (shiftClassPk > 0L)
                    {
                        dataRow[EmbeddedStringLoader.GetString(942376138)] = shiftClassPk;
                    }
                    if (!string.IsNullOrEmpty(signOnPoint))
                    {
                        dataRow[EmbeddedStringLoader.GetString(942364032)] = signOnPoint;
                    }
                    if (priorityPk > 0L)
                    {
                        dataRow[EmbeddedStringLoader.GetString(942406889)] = priorityPk;
                    }
                    if (!string.IsNullOrEmpty(publicDefinition))
                    {
                        dataRow[EmbeddedStringLoader.GetString(942376164)] = publicDefinition;
                    }
                    resourceSet.Rows.Add(dataRow);
                    copy += 1;
                }
            }
            return resourceSet;
        }

        /// <summary>
        /// Returns the smallest number above rowNumber that no resource name uses. Names are
        /// collected from the grid and from target, and only those matching the pattern are parsed
        /// as integers. With rowNumber 0 and used numbers 1, 2 and 5 the loop returns 3. When every
        /// used number is below rowNumber, it returns rowNumber + 1.
        /// </summary>
        private int GetNextResourceRowIndexNumber(DataGridView source, DataTable target, int rowNumber)
        {
            int nextRowIndex = 1;
            List<int> arrUsedRowNunbers = new List<int>();
            int numIndex = rowNumber;

            int i;
            for (i = 0; i <= source.Rows.Count - 1; i++)
            {
                // Reads this.dgvResources while looping to source's row count; the export passes
                // this same grid as source.
                if (this.dgvResources.Rows[i].Cells[EmbeddedStringLoader.GetString(942364133)].Value != DBNull.Value)
                {
                    string dgRow = Convert.ToString(this.dgvResources.Rows[i].Cells[EmbeddedStringLoader.GetString(942364133)].Value);
                    if (Regex.IsMatch(dgRow, EmbeddedStringLoader.GetString(942345698)))
                    {
                        arrUsedRowNunbers.Add(Convert.ToInt32(dgRow));
                    }
                }
            }

            int i2;
            for (i2 = 0; i2 <= target.Rows.Count - 1; i2++)
            {
                string tgRow = target.Rows[i2][EmbeddedStringLoader.GetString(942364133)].ToString();
                // Numbers already taken from the grid are not added twice.
                if (Regex.IsMatch(tgRow, EmbeddedStringLoader.GetString(942345698)) && !arrUsedRowNunbers.Contains(Convert.ToInt32(tgRow)))
                {
                    arrUsedRowNunbers.Add(Convert.ToInt32(tgRow));
                }
            }

            // Seeding rowNumber keeps Max() from throwing on an empty list. The search then starts
            // at rowNumber + 1, so with rowNumber 0 it returns 1.
            if (arrUsedRowNunbers.Count == 0)
            {
                arrUsedRowNunbers.Add(rowNumber);
            }

            if (arrUsedRowNunbers.Max() < rowNumber)
            {
                //the rowNumber is the next available row number
                nextRowIndex = rowNumber + 1;
            }
            else
            {
                // otherwise we will find the available row number by looping through available numbers
                var freeRowNumFound = false;
                // The loop ends because the list is finite, so some number above rowNumber is
                // always missing from it.
                while (!freeRowNumFound)
                {
                    numIndex += 1;
                    if (!arrUsedRowNunbers.Contains(numIndex))
                    {
                        nextRowIndex = numIndex;
                        freeRowNumFound = true;
                    }
                }
            }

            return nextRowIndex;
        }

        /// <summary>
        /// Stops at the first failing row and shows a message with its 1-based row number. The
        /// order is: no data rows, names and duplicates via isResourceOrderCorrect, vehicle class
        /// present, shift present, the dual-staffed shift rule, then number required of at least 1.
        /// </summary>
        private bool validateEntries()
        {
            int intCounter;
            int rowIndex;
            bool isValid = false;

            isValid = true;
            // Count - 1 is the number of data rows without the placeholder, so 0 means nothing was
            // entered.
            int intCounterEnd = this.dgvResources.Rows.Count - 1;
            if (intCounterEnd == 0)
            {
                isValid = false;
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942376189), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return isValid;
            }
            // A No to the duplicate prompt ends validation here, without a further message.
            if (!isResourceOrderCorrect())
            {
                return false;
            }
            // logical data validation process for the DataGrid
            for (intCounter = 0; intCounter <= intCounterEnd - 1; intCounter++)
            {
                if (this.dgvResources.Rows[intCounter].Cells[EmbeddedStringLoader.GetString(942363400)].Value == null)
                {
                    isValid = false;
                    string ErrorMessage = EmbeddedStringLoader.GetString(942376090);
                    rowIndex = intCounter + 1;
                    ModellerUtilities.ShowMessage(ErrorMessage + rowIndex, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    break;
                }
                else if (this.dgvResources.Rows[intCounter].Cells[EmbeddedStringLoader.GetString(942364343)].Value == null)
                {
                    isValid = false;
                    string ErrorMessage = EmbeddedStringLoader.GetString(942376005);
                    rowIndex = intCounter + 1;
                    ModellerUtilities.ShowMessage(ErrorMessage + rowIndex, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    break;
                }

                // dual staff checks
                string col_A =  Convert.ToString(this.dgvResources.Rows[intCounter].Cells[1].Value);
                bool isDualStaff = vehicleClasses.isDualStaffed(col_A);
                string col_B = Convert.ToString(this.dgvResources.Rows[intCounter].Cells[2].Value);
                // A dual-staffed class needs the shift to equal EmptyComboText, and any other
                // class must not have it. Both tests compare under the current culture ignoring
                // case, kana type and width, with null treated as empty.
                if (isDualStaff && (string.Compare(col_B ?? string.Empty, ModellerUtilities.EmptyComboText ?? string.Empty, CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0))
                {
                    isValid = false;
                    string ErrorMessage = EmbeddedStringLoader.GetString(942376038) + ModellerUtilities.EmptyComboText + EmbeddedStringLoader.GetString(942376051);
                    rowIndex = intCounter + 1;
                    ModellerUtilities.ShowMessage(ErrorMessage + rowIndex, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    break;
                } 
                else if (!isDualStaff && (string.Compare(col_B ?? string.Empty, ModellerUtilities.EmptyComboText ?? string.Empty, CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth))==0)
                {
                    isValid = false;
                    string ErrorMessage = EmbeddedStringLoader.GetString(942375938) + ModellerUtilities.EmptyComboText + EmbeddedStringLoader.GetString(942376051);
                    rowIndex = intCounter + 1;
                    ModellerUtilities.ShowMessage(ErrorMessage + rowIndex, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    break;
                }
                else
                {
                    if (this.dgvResources.Rows[intCounter].Cells[EmbeddedStringLoader.GetString(942375735)].Value != null)
                    {
                        // Non-numeric text makes Convert throw, and a value below 1 throws
                        // InvalidConstraintException, so both reach the same catch and message.
                        try
                        {
                            if (Convert.ToInt32(this.dgvResources.Rows[intCounter].Cells[EmbeddedStringLoader.GetString(942375735)].Value) < 1)
                            {
                                throw new InvalidConstraintException();
                            }
                        }
                        catch
                        {
                            isValid = false;
                            string ErrorMessage = EmbeddedStringLoader.GetString(942375963);
                            rowIndex = intCounter + 1;
                            ModellerUtilities.ShowMessage(ErrorMessage + rowIndex, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                            break;
                        }
                    }
                }
            }
            return isValid;
        }

        /// <summary>
        /// Loads the current set's stored rows into the grid. Each row gets its name, vehicle
        /// class, sign-on, prioritisation and public definition, and number required is set to 1.
        /// The shift decides the row colour. Missing vehicle or shift values raise one warning
        /// after the loop, and any colouring shows a legend.
        /// </summary>
        private void PopulateDataGridResources()
        {
            int rowIndex;
            DataTable dataTable;
            string signOff;
            bool isHighlightedOrange = false;
            List<string> rejectedRecords = new List<string>();
            // Table rows come from the template query run against the prefixed table name for
            // sCurrentResourceSet.
            dataTable = ModellerUtilities.Database.GetData(DbSelect.ResourceSetTemplate,ModellerUtilities.Database.PrefixedTableName(TableType.ResourceSet, this.sCurrentResourceSet));
            bool veryMissingVehicle = false;
            bool veryMissingShift = false;
            // Must be set before the cell writes below and cleared after them, so colouring does
            // not run while loading.
            this.self_populatingDataGrid = true;
            int rowCount = dataTable.Rows.Count - 1;
            for (rowIndex = 0; rowIndex <= rowCount; rowIndex++)
            {
                DataGridViewRow gridViewRow = new DataGridViewRow();
                // Adding a row places it above the new-row placeholder, so its index is Count - 2.
                // For an empty grid Count goes from 1 to 2 and the row lands at 0.
                this.dgvResources.Rows.Add(gridViewRow);
                int linkedRowIndex = this.dgvResources.Rows.Count - 2;
                this.dgvResources.Rows[linkedRowIndex].Cells[EmbeddedStringLoader.GetString(942364133)].Value = dataTable.Rows[rowIndex][EmbeddedStringLoader.GetString(942364133)];
                if (dataTable.Rows[rowIndex][EmbeddedStringLoader.GetString(942364149)] != DBNull.Value)
                {
                    this.dgvResources.Rows[linkedRowIndex].Cells[EmbeddedStringLoader.GetString(942363400)].Value = dataTable.Rows[rowIndex][EmbeddedStringLoader.GetString(942364149)];
                }
                else
                {
                    veryMissingVehicle = true;
                }
                // A DBNull sign-on is shown as an empty string instead of being left unset.
                if (dataTable.Rows[rowIndex][EmbeddedStringLoader.GetString(942364032)] == DBNull.Value)
                {
                    this.dgvResources.Rows[linkedRowIndex].Cells[EmbeddedStringLoader.GetString(942363514)].Value = string.Empty;
                }
                else
                {
                    this.dgvResources.Rows[linkedRowIndex].Cells[EmbeddedStringLoader.GetString(942363514)].Value = dataTable.Rows[rowIndex][EmbeddedStringLoader.GetString(942364032)];
                }
                // The stored table already holds one row per copy, so each loaded row needs
                // exactly one.
                this.dgvResources.Rows[linkedRowIndex].Cells[EmbeddedStringLoader.GetString(942375735)].Value = 1;
                if (dataTable.Rows[rowIndex][EmbeddedStringLoader.GetString(942406889)] != DBNull.Value)
                {
                    this.dgvResources.Rows[linkedRowIndex].Cells[EmbeddedStringLoader.GetString(942406889)].Value = dataTable.Rows[rowIndex][EmbeddedStringLoader.GetString(942406889)];
                }
                if (dataTable.Rows[rowIndex][EmbeddedStringLoader.GetString(942376164)] != DBNull.Value)
                {
                    this.dgvResources.Rows[linkedRowIndex].Cells[EmbeddedStringLoader.GetString(942375761)].Value = dataTable.Rows[rowIndex][EmbeddedStringLoader.GetString(942376164)];
                }
                string vehicleClass = Convert.ToString(dataTable.Rows[rowIndex][EmbeddedStringLoader.GetString(942364149)]);
                // Dual-staffed with the empty-combo shift shows that value uncoloured;
                // dual-staffed with another shift shows it in orange. Other classes with the
                // empty-combo shift turn yellow and leave the shift cell unset, so a later save
                // stops at the shift check. Any other shift is shown as stored.
                if (dataTable.Rows[rowIndex][EmbeddedStringLoader.GetString(942376138)] != DBNull.Value)
                {
                    signOff = Convert.ToString(dataTable.Rows[rowIndex][EmbeddedStringLoader.GetString(942376138)]);
                    if (vehicleClasses.isDualStaffed(vehicleClass))
                    {
                        if (string.Compare(signOff ?? string.Empty, ModellerUtilities.EmptyComboText ?? string.Empty, CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                        {
                            this.dgvResources.Rows[linkedRowIndex].Cells[EmbeddedStringLoader.GetString(942364343)].Value = ModellerUtilities.EmptyComboText;
                        }
                        else
                        {
                            // Set for both the orange and the yellow case, so one legend message
                            // covers both colours.
                            isHighlightedOrange = true;
                            this.dgvResources.Rows[linkedRowIndex].Cells[EmbeddedStringLoader.GetString(942364343)].Value = signOff;
                            this.dgvResources.Rows[linkedRowIndex].DefaultCellStyle.BackColor = Color.Orange;
                        }
                    }
                    else if (string.Compare(signOff ?? string.Empty, ModellerUtilities.EmptyComboText ?? string.Empty, CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                    {
                        isHighlightedOrange = true;
                        this.dgvResources.Rows[linkedRowIndex].DefaultCellStyle.BackColor = Color.Yellow;
                    }
                    else
                    {
                        this.dgvResources.Rows[linkedRowIndex].Cells[EmbeddedStringLoader.GetString(942364343)].Value = signOff;
                    }
                }
                else
                {
                    veryMissingShift = true;
                }
            }
            // Cleared before ClearSelection, so later edits by the user are coloured again.
            this.self_populatingDataGrid = false;
            this.dgvResources.ClearSelection();
            if (veryMissingVehicle | veryMissingShift)
            {
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942375995), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }
            if (rejectedRecords.Count > 0)
            {
                StringBuilder rejectedBuilder = new StringBuilder(EmbeddedStringLoader.GetString(942376338));
                foreach (string rejectValue in rejectedRecords)
                {
                    rejectedBuilder.AppendFormat(EmbeddedStringLoader.GetString(942376319), rejectValue);
                }
                ModellerUtilities.ShowMessage(rejectedBuilder.ToString(), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }
            // The legend lines are joined with newline characters into a single message.
            if (isHighlightedOrange)
            {
                StringBuilder colourMeaningBuilder = new StringBuilder(EmbeddedStringLoader.GetString(942376194));
                colourMeaningBuilder.Append('\n');
                colourMeaningBuilder.Append(EmbeddedStringLoader.GetString(942376679));
                colourMeaningBuilder.Append('\n');
                colourMeaningBuilder.Append(EmbeddedStringLoader.GetString(942376614));
                colourMeaningBuilder.Append('\n');
                colourMeaningBuilder.Append(EmbeddedStringLoader.GetString(942376533));
                ModellerUtilities.ShowMessage(colourMeaningBuilder.ToString(),MessageBoxButtons.OK,MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// Recolours a row when its vehicle class or shift cell changes; RowIndex -1 is the header.
        /// Dual-staffed rows turn white when the shift equals EmptyComboText and orange otherwise.
        /// Other rows turn yellow on an exact ordinal match with EmptyComboText and white
        /// otherwise.
        /// </summary>
        private void DataGridResources_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (this.self_populatingDataGrid)
            {
                return;
            }
            if (e.RowIndex != -1 && ((e.ColumnIndex == 1) | (e.ColumnIndex == 2)))
            {
                string col_A = Convert.ToString(this.dgvResources.Rows[e.RowIndex].Cells[1].Value);
                string col_B = Convert.ToString(this.dgvResources.Rows[e.RowIndex].Cells[2].Value);
                if (vehicleClasses.isDualStaffed(col_A))
                {
                    if (string.Compare(col_B ?? string.Empty, ModellerUtilities.EmptyComboText ?? string.Empty, CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                    {
                        this.dgvResources.Rows[e.RowIndex].DefaultCellStyle.BackColor = Color.White;
                        return;
                    }
                    this.dgvResources.Rows[e.RowIndex].DefaultCellStyle.BackColor = Color.Orange;
                    return;
                }
                else
                {
                    if (this.dgvResources.Rows[e.RowIndex].Cells[2].Value != null && this.dgvResources.Rows[e.RowIndex].Cells[2].Value.ToString() == ModellerUtilities.EmptyComboText)
                    {
                        this.dgvResources.Rows[e.RowIndex].DefaultCellStyle.BackColor = Color.Yellow;
                        return;
                    }
                    this.dgvResources.Rows[e.RowIndex].DefaultCellStyle.BackColor = Color.White;
                }
            }
        }

        /// <summary>
        /// Wired to the form's own SizeChanged event in InitializeComponent, not the grid's, so
        /// moving or resizing the window marks geometry for saving.
        /// </summary>
        private void dgvResources_SizeChanged(object sender, EventArgs e)
        {
            this.saveChangesMade = true;
        }

        private void dgvResources_ColumnWidthChanged(object sender, DataGridViewColumnEventArgs e)
        {
            this.saveChangesMade = true;
        }

        /// <summary>
        /// Opens the historic appliance dialog owned by this form. On OK, every appliance row whose
        /// tick cell converts to true is appended with its name, vehicle class, sign-on and shift,
        /// and number required 1. A blank shift takes the dialog's selected type. The colour
        /// handler runs for these writes, because the loading flag is not set here.
        /// </summary>
        private void btnAddShifts_Click(object sender, EventArgs e)
        {
            FormAddHistoricAppliances frmHistoricAppliances = new FormAddHistoricAppliances(this.m_sisDesktop);
            frmHistoricAppliances.Owner = this;
            frmHistoricAppliances.StartPosition = FormStartPosition.CenterParent;
            if (frmHistoricAppliances.ShowDialog() == DialogResult.OK)
            {
                string selectedItem = frmHistoricAppliances.GetTypeCombo().SelectedItem.ToString();
                foreach (DataGridViewRow row in frmHistoricAppliances.GetApplianceGrid().Rows)
                {
                    if (Convert.ToBoolean(row.Cells[EmbeddedStringLoader.GetString(942363960)].Value))
                    {
                        DataGridViewRow gridViewRow = new DataGridViewRow();
                        this.dgvResources.Rows.Add(gridViewRow);
                        // Same Count - 2 placement as in PopulateDataGridResources, because the
                        // new row sits above the placeholder.
                        int linkedRowIndex = this.dgvResources.Rows.Count - 2;
                        this.dgvResources.Rows[linkedRowIndex].Cells[EmbeddedStringLoader.GetString(942364133)].Value = row.Cells[EmbeddedStringLoader.GetString(942364053)].Value;
                        this.dgvResources.Rows[linkedRowIndex].Cells[EmbeddedStringLoader.GetString(942363400)].Value = row.Cells[EmbeddedStringLoader.GetString(942363973)].Value;
                        this.dgvResources.Rows[linkedRowIndex].Cells[EmbeddedStringLoader.GetString(942363514)].Value = row.Cells[EmbeddedStringLoader.GetString(942363998)].Value;
                        string shiftName = Convert.ToString(row.Cells[EmbeddedStringLoader.GetString(942364107)].Value);
                        if (string.IsNullOrWhiteSpace(shiftName))
                        {
                            shiftName = selectedItem;
                        }
                        this.dgvResources.Rows[linkedRowIndex].Cells[EmbeddedStringLoader.GetString(942364343)].Value = shiftName;
                        this.dgvResources.Rows[linkedRowIndex].Cells[EmbeddedStringLoader.GetString(942375735)].Value = 1;
                    }
                }
            }
        }

        /// <summary>
        /// Makes resource names unique before saving, in two passes. The first pass collects names
        /// case-insensitively, flags duplicates and records the highest numeric name. The second
        /// pass gives unnamed rows, and rows repeating a name already kept, the next number above
        /// that highest. Returns false only when the user answers No to the duplicate prompt.
        /// </summary>
        private bool isResourceOrderCorrect()
        {
            int i;
            int rowIndex = 0;
            List<string> resourceList = new List<string>();
            int intCounterEnd;
            string strCellToValidate;
            bool hasDuplicates = false;
            for (intCounterEnd = 0; intCounterEnd < this.dgvResources.Rows.Count - 1; intCounterEnd++)
            {
                if (this.dgvResources.Rows[intCounterEnd].Cells[EmbeddedStringLoader.GetString(942364133)].Value != DBNull.Value)
                {
                    strCellToValidate = Convert.ToString(this.dgvResources.Rows[intCounterEnd].Cells[EmbeddedStringLoader.GetString(942364133)].Value);
                    // Case-insensitive, so names that differ only in case count as duplicates.
                    if (resourceList.Contains(strCellToValidate, StringComparer.OrdinalIgnoreCase))
                    {
                        hasDuplicates = true;
                    }
                    else
                    {
                        resourceList.Add(strCellToValidate);
                    }
                    // Only names matching the pattern take part in the highest-number count; other
                    // names are just checked for duplicates.
                    if (Regex.IsMatch(strCellToValidate, EmbeddedStringLoader.GetString(942345698)))
                    {
                        int regVal = Convert.ToInt32(strCellToValidate);
                        if (regVal > rowIndex)
                        {
                            rowIndex = regVal;
                        }
                    }
                }
            }
            // Answering Yes goes on to the second pass, which renames the later duplicates.
            if (hasDuplicates && ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942376574), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
            {
                return false;
            }
            resourceList.Clear();
            // Only rows whose vehicle class and shift cells are not DBNull are named; both tests
            // are always evaluated because of the non-short-circuit and.
            for (i = 0; i < this.dgvResources.Rows.Count - 1; i++)
            {
                if (!(this.dgvResources.Rows[i].Cells[EmbeddedStringLoader.GetString(942363400)].Value == DBNull.Value) & !(this.dgvResources.Rows[i].Cells[EmbeddedStringLoader.GetString(942364343)].Value == DBNull.Value))
                {
                    if (this.dgvResources.Rows[i].Cells[EmbeddedStringLoader.GetString(942364133)].Value == null)
                    {
                        // An unnamed row takes the next number, and numbers for its extra copies
                        // are reserved by advancing the counter. With a highest name of 4 and
                        // number required 3, the row becomes 5 and the counter moves to 7, so the
                        // next unnamed row gets 8.
                        rowIndex += 1;
                        this.dgvResources.Rows[i].Cells[EmbeddedStringLoader.GetString(942364133)].Value = string.Format(EmbeddedStringLoader.GetString(942376132), rowIndex);
                        resourceList.Add(Convert.ToString(this.dgvResources.Rows[i].Cells[EmbeddedStringLoader.GetString(942364133)].Value));
                        if (this.dgvResources.Rows[i].Cells[EmbeddedStringLoader.GetString(942375735)].Value != DBNull.Value)
                        {
                            int numRequired = Convert.ToInt32(this.dgvResources.Rows[i].Cells[EmbeddedStringLoader.GetString(942375735)].Value);
                            if (numRequired > 1)
                            {
                                rowIndex = rowIndex + numRequired - 1;
                            }
                        }
                    }
                    else
                    {
                        // Only the second and later rows with a name seen in this pass get a new
                        // number; the first keeps its name.
                        if (resourceList.Contains(Convert.ToString(this.dgvResources.Rows[i].Cells[EmbeddedStringLoader.GetString(942364133)].Value), StringComparer.OrdinalIgnoreCase))
                        {
                            rowIndex += 1;
                            this.dgvResources.Rows[i].Cells[EmbeddedStringLoader.GetString(942364133)].Value = string.Format(EmbeddedStringLoader.GetString(942376132), rowIndex);
                            resourceList.Add(Convert.ToString(this.dgvResources.Rows[i].Cells[EmbeddedStringLoader.GetString(942364133)].Value));
                        }
                        else
                        {
                            resourceList.Add(Convert.ToString(this.dgvResources.Rows[i].Cells[EmbeddedStringLoader.GetString(942364133)].Value));
                        }
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Also runs when Load restores the checkbox state, so the saved visibility applies as the
        /// form opens.
        /// </summary>
        private void CbHideColumn(object sender, EventArgs e)
        {
            this.dgvResources.Columns[EmbeddedStringLoader.GetString(942364133)].Visible = !this.cbHideResourceName.Checked;
        }

        private void CbHidePrioritisation(object sender, EventArgs e)
        {
            this.dgvResources.Columns[EmbeddedStringLoader.GetString(942406889)].Visible = !this.cbHidePrioritisation.Checked;
        }

        private void CbHideSignOns(object sender, EventArgs e)
        {
            // Toggles the column named like colPublicDefinition, the same column name Load uses
            // for the public-definition list.
            this.dgvResources.Columns[EmbeddedStringLoader.GetString(942375761)].Visible = !this.cbHideSignOns.Checked;
        }

        /// <summary>
        /// Handles values the grid cannot accept, such as a loaded value missing from a combo list.
        /// The message is built from the column header and the offending value, shown only the
        /// first time that text occurs (invariant culture, ignoring case), and the cell is then set
        /// to an empty string.
        /// </summary>
        private void DgvResources_DataError(object sender, DataGridViewDataErrorEventArgs anError)
        {
            string validationMessage;
            if (this.m_drEnteredList == null)
            {
                this.m_drEnteredList = new List<string>();
            }

            validationMessage = string.Format(EmbeddedStringLoader.GetString(942376927),this.dgvResources.Columns[anError.ColumnIndex].HeaderText, this.dgvResources[anError.ColumnIndex, anError.RowIndex].Value);
            if (!this.m_drEnteredList.Contains(validationMessage, StringComparer.InvariantCultureIgnoreCase))
            {
                this.m_drEnteredList.Add(validationMessage);
                ModellerUtilities.ShowMessage(validationMessage, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }
            this.dgvResources[anError.ColumnIndex, anError.RowIndex].Value = string.Empty;
        }

        /// <summary>
        /// When the user starts typing in the placeholder, it becomes a data row and a new
        /// placeholder is added below it, so the row above e.RowIndex is the one just started and
        /// gets number required 1. Index 0 has no row above it, hence the test.
        /// </summary>
        private void DgvResources_RowsAdded(object sender, DataGridViewRowsAddedEventArgs e)
        {
            if (e.RowIndex > 0)
            {
                this.dgvResources.Rows[e.RowIndex - 1].Cells[EmbeddedStringLoader.GetString(942375735)].Value = 1;
            }
        }

        /// <summary>
        /// The components container holds the tooltip; the base Dispose runs in finally even if
        /// disposing the container throws.
        /// </summary>
        [DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && this.components != null)
                {
                    this.components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        /// <summary>
        /// Designer setup. The column Names set here are the keys that every cell lookup in this
        /// form uses, and the AddRange order fixes Cells[1] as vehicle class and Cells[2] as shift.
        /// The close button is wired to btnDone_Click, and the form's SizeChanged event to
        /// dgvResources_SizeChanged.
        /// </summary>
        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            DataGridViewCellStyle dataGridViewCellStyle = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle2 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle3 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle4 = new DataGridViewCellStyle();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(frmResourceSets));
            this.btnReload = new Button();
            this.dgvResources = new DataGridView();
            this.CommentLabel = new Label();
            this.NameLabel = new Label();
            this.CommentTextBox = new TextBox();
            this.NameTextBox = new TextBox();
            this.btnUse = new Button();
            this.btnShifts = new Button();
            this.NamePanel = new Panel();
            this.ToolTips = new ToolTip(this.components);
            this.SpareStartColumn = new DataGridViewTextBoxColumn();
            this.SpareEndColumn = new DataGridViewTextBoxColumn();
            this.cbHideResourceName = new CheckBox();
            this.cbHidePrioritisation = new CheckBox();
            this.cbHideSignOns = new CheckBox();
            this.colResource = new DataGridViewTextBoxColumn();
            this.colVehicleClass = new DataGridViewComboBoxColumn();
            this.colShiftClass = new DataGridViewComboBoxColumn();
            this.colSignOn = new DataGridViewComboBoxColumn();
            this.colPublicDefinition = new DataGridViewComboBoxColumn();
            this.colPrioritisation = new DataGridViewComboBoxColumn();
            this.colNumberRequired = new DataGridViewTextBoxColumn();
            ((ISupportInitialize)this.dgvResources).BeginInit();
            this.NamePanel.SuspendLayout();
            base.SuspendLayout();
            this.btnReload.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
            this.btnReload.Location = new Point(637, 407);
            this.btnReload.Margin = new Padding(2, 3, 2, 3);
            this.btnReload.Name = EmbeddedStringLoader.GetString(942370682);
            this.btnReload.Size = new Size(80, 26);
            this.btnReload.TabIndex = 2;
            this.btnReload.Text = EmbeddedStringLoader.GetString(942364379);
            this.btnReload.UseVisualStyleBackColor = true;
            this.btnReload.Click += new EventHandler(this.btnDone_Click);
            this.dgvResources.AllowUserToOrderColumns = true;
            this.dgvResources.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right);
            dataGridViewCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle.BackColor = SystemColors.Control;
            dataGridViewCellStyle.ForeColor = SystemColors.WindowText;
            dataGridViewCellStyle.SelectionBackColor = SystemColors.Highlight;
            dataGridViewCellStyle.SelectionForeColor = SystemColors.HighlightText;
            dataGridViewCellStyle.WrapMode = DataGridViewTriState.True;
            this.dgvResources.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle;
            this.dgvResources.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvResources.Columns.AddRange(new DataGridViewColumn[]
            {
                this.colResource,
                this.colVehicleClass,
                this.colShiftClass,
                this.colSignOn,
                this.colPublicDefinition,
                this.colPrioritisation,
                this.colNumberRequired
            });
            this.dgvResources.Location = new Point(13, 12);
            this.dgvResources.Margin = new Padding(2, 3, 2, 3);
            this.dgvResources.MultiSelect = false;
            this.dgvResources.Name = EmbeddedStringLoader.GetString(942376959);
            this.dgvResources.Size = new Size(705, 337);
            this.dgvResources.TabIndex = 3;
            this.dgvResources.CellValueChanged += new DataGridViewCellEventHandler(this.DataGridResources_CellValueChanged);
            this.dgvResources.ColumnWidthChanged += new DataGridViewColumnEventHandler(this.dgvResources_ColumnWidthChanged);
            this.dgvResources.DataError += new DataGridViewDataErrorEventHandler(this.DgvResources_DataError);
            this.dgvResources.RowsAdded += new DataGridViewRowsAddedEventHandler(this.DgvResources_RowsAdded);
            this.CommentLabel.Anchor = (AnchorStyles.Bottom | AnchorStyles.Left);
            this.CommentLabel.AutoSize = true;
            this.CommentLabel.Location = new Point(10, 415);
            this.CommentLabel.Margin = new Padding(2, 0, 2, 0);
            this.CommentLabel.Name = EmbeddedStringLoader.GetString(942373180);
            this.CommentLabel.Size = new Size(51, 13);
            this.CommentLabel.TabIndex = 11;
            this.CommentLabel.Text = EmbeddedStringLoader.GetString(942371055);
            this.NameLabel.Anchor = (AnchorStyles.Bottom | AnchorStyles.Left);
            this.NameLabel.AutoSize = true;
            this.NameLabel.Location = new Point(10, 386);
            this.NameLabel.Margin = new Padding(2, 0, 2, 0);
            this.NameLabel.Name = EmbeddedStringLoader.GetString(942367356);
            this.NameLabel.Size = new Size(35, 13);
            this.NameLabel.TabIndex = 10;
            this.NameLabel.Text = EmbeddedStringLoader.GetString(942363460);
            this.CommentTextBox.Location = new Point(2, 32);
            this.CommentTextBox.Margin = new Padding(2, 3, 2, 3);
            this.CommentTextBox.Name = EmbeddedStringLoader.GetString(942393712);
            this.CommentTextBox.Size = new Size(352, 20);
            this.CommentTextBox.TabIndex = 9;
            this.NameTextBox.Location = new Point(2, 3);
            this.NameTextBox.Margin = new Padding(2, 3, 2, 3);
            this.NameTextBox.Name = EmbeddedStringLoader.GetString(942393601);
            this.NameTextBox.Size = new Size(200, 20);
            this.NameTextBox.TabIndex = 8;
            this.btnUse.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
            this.btnUse.Location = new Point(549, 407);
            this.btnUse.Margin = new Padding(2, 3, 2, 3);
            this.btnUse.Name = EmbeddedStringLoader.GetString(942376833);
            this.btnUse.Size = new Size(80, 27);
            this.btnUse.TabIndex = 7;
            this.btnUse.Text = EmbeddedStringLoader.GetString(942370953);
            this.btnUse.UseVisualStyleBackColor = true;
            this.btnUse.Click += new EventHandler(this.btnUse_Click);
            this.btnShifts.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
            this.btnShifts.Location = new Point(637, 355);
            this.btnShifts.Margin = new Padding(2, 3, 2, 3);
            this.btnShifts.Name = EmbeddedStringLoader.GetString(942376863);
            this.btnShifts.Size = new Size(80, 27);
            this.btnShifts.TabIndex = 12;
            this.btnShifts.Text = EmbeddedStringLoader.GetString(942376880);
            this.ToolTips.SetToolTip(this.btnShifts, EmbeddedStringLoader.GetString(942368832));
            this.btnShifts.UseVisualStyleBackColor = true;
            this.btnShifts.Click += new EventHandler(this.btnAddShifts_Click);
            this.NamePanel.Anchor = (AnchorStyles.Bottom | AnchorStyles.Left);
            this.NamePanel.Controls.Add(this.NameTextBox);
            this.NamePanel.Controls.Add(this.CommentTextBox);
            this.NamePanel.Location = new Point(66, 380);
            this.NamePanel.Name = EmbeddedStringLoader.GetString(942376771);
            this.NamePanel.Size = new Size(364, 56);
            this.NamePanel.TabIndex = 13;
            dataGridViewCellStyle2.Alignment = DataGridViewContentAlignment.MiddleRight;
            dataGridViewCellStyle2.NullValue = EmbeddedStringLoader.GetString(942361672);
            this.SpareStartColumn.DefaultCellStyle = dataGridViewCellStyle2;
            this.SpareStartColumn.HeaderText = EmbeddedStringLoader.GetString(942371138);
            this.SpareStartColumn.MaxInputLength = 3;
            this.SpareStartColumn.Name = EmbeddedStringLoader.GetString(942364579);
            this.SpareStartColumn.Width = 60;
            dataGridViewCellStyle3.Alignment = DataGridViewContentAlignment.MiddleRight;
            dataGridViewCellStyle3.NullValue = EmbeddedStringLoader.GetString(942361672);
            this.SpareEndColumn.DefaultCellStyle = dataGridViewCellStyle3;
            this.SpareEndColumn.HeaderText = EmbeddedStringLoader.GetString(942371138);
            this.SpareEndColumn.MaxInputLength = 3;
            this.SpareEndColumn.Name = EmbeddedStringLoader.GetString(942364496);
            this.SpareEndColumn.Width = 60;
            this.cbHideResourceName.Anchor = (AnchorStyles.Bottom | AnchorStyles.Left);
            this.cbHideResourceName.AutoSize = true;
            this.cbHideResourceName.Location = new Point(14, 355);
            this.cbHideResourceName.Name = EmbeddedStringLoader.GetString(942376784);
            this.cbHideResourceName.Size = new Size(124, 17);
            this.cbHideResourceName.TabIndex = 14;
            this.cbHideResourceName.Text = EmbeddedStringLoader.GetString(942376815);
            this.cbHideResourceName.UseVisualStyleBackColor = true;
            this.cbHideResourceName.CheckedChanged += new EventHandler(this.CbHideColumn);
            this.cbHidePrioritisation.Anchor = (AnchorStyles.Bottom | AnchorStyles.Left);
            this.cbHidePrioritisation.AutoSize = true;
            this.cbHidePrioritisation.Location = new Point(410, 355);
            this.cbHidePrioritisation.Name = EmbeddedStringLoader.GetString(942376706);
            this.cbHidePrioritisation.Size = new Size(167, 17);
            this.cbHidePrioritisation.TabIndex = 15;
            this.cbHidePrioritisation.Text = EmbeddedStringLoader.GetString(942376748);
            this.cbHidePrioritisation.UseVisualStyleBackColor = true;
            this.cbHidePrioritisation.CheckedChanged += new EventHandler(this.CbHidePrioritisation);
            this.cbHideSignOns.Anchor = (AnchorStyles.Bottom | AnchorStyles.Left);
            this.cbHideSignOns.AutoSize = true;
            this.cbHideSignOns.Location = new Point(191, 355);
            this.cbHideSignOns.Name = EmbeddedStringLoader.GetString(942381257);
            this.cbHideSignOns.Size = new Size(154, 17);
            this.cbHideSignOns.TabIndex = 16;
            this.cbHideSignOns.Text = EmbeddedStringLoader.GetString(942381291);
            this.cbHideSignOns.UseVisualStyleBackColor = true;
            this.cbHideSignOns.CheckedChanged += new EventHandler(this.CbHideSignOns);
            this.colResource.AutoSizeMode = DataGridViewAutoSizeColumnMode.None;
            this.colResource.HeaderText = EmbeddedStringLoader.GetString(942381205);
            this.colResource.Name = EmbeddedStringLoader.GetString(942364133);
            this.colResource.Width = 60;
            this.colVehicleClass.AutoSizeMode = DataGridViewAutoSizeColumnMode.None;
            this.colVehicleClass.HeaderText = EmbeddedStringLoader.GetString(942381220);
            this.colVehicleClass.Name = EmbeddedStringLoader.GetString(942363400);
            this.colVehicleClass.SortMode = DataGridViewColumnSortMode.Automatic;
            this.colShiftClass.AutoSizeMode = DataGridViewAutoSizeColumnMode.None;
            this.colShiftClass.HeaderText = EmbeddedStringLoader.GetString(942381236);
            this.colShiftClass.Name = EmbeddedStringLoader.GetString(942364343);
            this.colShiftClass.SortMode = DataGridViewColumnSortMode.Automatic;
            this.colSignOn.AutoSizeMode = DataGridViewAutoSizeColumnMode.None;
            this.colSignOn.HeaderText = EmbeddedStringLoader.GetString(942363514);
            this.colSignOn.Name = EmbeddedStringLoader.GetString(942363514);
            this.colSignOn.SortMode = DataGridViewColumnSortMode.Automatic;
            this.colPublicDefinition.AutoSizeMode = DataGridViewAutoSizeColumnMode.None;
            this.colPublicDefinition.HeaderText = EmbeddedStringLoader.GetString(942381242);
            this.colPublicDefinition.Name = EmbeddedStringLoader.GetString(942375761);
            this.colPublicDefinition.ToolTipText = EmbeddedStringLoader.GetString(942381136);
            this.colPrioritisation.AutoSizeMode = DataGridViewAutoSizeColumnMode.None;
            this.colPrioritisation.HeaderText = EmbeddedStringLoader.GetString(942381511);
            this.colPrioritisation.Name = EmbeddedStringLoader.GetString(942406889);
            this.colPrioritisation.ToolTipText = EmbeddedStringLoader.GetString(942381528);
            this.colNumberRequired.AutoSizeMode = DataGridViewAutoSizeColumnMode.None;
            dataGridViewCellStyle4.Alignment = DataGridViewContentAlignment.MiddleCenter;
            this.colNumberRequired.DefaultCellStyle = dataGridViewCellStyle4;
            this.colNumberRequired.HeaderText = EmbeddedStringLoader.GetString(942381565);
            this.colNumberRequired.MaxInputLength = 3;
            this.colNumberRequired.Name = EmbeddedStringLoader.GetString(942375735);
            this.colNumberRequired.Width = 75;
            base.AutoScaleDimensions = new SizeF(6f, 13f);
            base.AutoScaleMode = AutoScaleMode.Font;
            base.ClientSize = new Size(733, 446);
            base.Controls.Add(this.cbHideSignOns);
            base.Controls.Add(this.cbHidePrioritisation);
            base.Controls.Add(this.cbHideResourceName);
            base.Controls.Add(this.NamePanel);
            base.Controls.Add(this.btnShifts);
            base.Controls.Add(this.CommentLabel);
            base.Controls.Add(this.NameLabel);
            base.Controls.Add(this.btnUse);
            base.Controls.Add(this.dgvResources);
            base.Controls.Add(this.btnReload);
            base.Icon = (Icon)resources.GetObject(EmbeddedStringLoader.GetString(942368919));
            base.Margin = new Padding(2, 3, 2, 3);
            base.MaximizeBox = false;
            base.MinimizeBox = false;
            this.Name = EmbeddedStringLoader.GetString(942381443);
            this.Text = EmbeddedStringLoader.GetString(942381465);
            base.FormClosing += new FormClosingEventHandler(this.frmResourceSets_FormClosing);
            base.Load += new EventHandler(this.FormResourceSets_Load);
            base.SizeChanged += new EventHandler(this.dgvResources_SizeChanged);
            ((ISupportInitialize)this.dgvResources).EndInit();
            this.NamePanel.ResumeLayout(false);
            this.NamePanel.PerformLayout();
            base.ResumeLayout(false);
            base.PerformLayout();
        }

        /// <summary>
        /// Gives other code access to the close button.
        /// </summary>
        internal Button GetCloseButton()
        {
            return this.btnReload;
        }

        /// <summary>
        /// Moves the close handler: it is detached from the old button before the swap and attached
        /// to the new one; null is allowed on either side.
        /// </summary>
        internal void SetCloseButton(Button button)
        {
            if (this.btnReload != null)
            {
                this.btnReload.Click -= new EventHandler(this.btnDone_Click);
            }
            this.btnReload = button;
            if (this.btnReload != null)
            {
                this.btnReload.Click += new EventHandler(this.btnDone_Click);
            }
        }

        /// <summary>
        /// Gives other code access to the resource grid.
        /// </summary>
        internal DataGridView GetResourceGrid()
        {
            return this.dgvResources;
        }

        /// <summary>
        /// Moves the CellValueChanged, ColumnWidthChanged and DataError handlers from the old grid
        /// to the new one, so only the current grid drives colouring, width tracking and error
        /// messages.
        /// </summary>
        internal void SetResourceGrid(DataGridView grid)
        {
            if (this.dgvResources != null)
            {
                this.dgvResources.CellValueChanged -= new DataGridViewCellEventHandler(this.DataGridResources_CellValueChanged);
                this.dgvResources.ColumnWidthChanged -= new DataGridViewColumnEventHandler(this.dgvResources_ColumnWidthChanged);
                this.dgvResources.DataError -= new DataGridViewDataErrorEventHandler(this.DgvResources_DataError);
            }
            this.dgvResources = grid;
            if (this.dgvResources != null)
            {
                this.dgvResources.CellValueChanged += new DataGridViewCellEventHandler(this.DataGridResources_CellValueChanged);
                this.dgvResources.ColumnWidthChanged += new DataGridViewColumnEventHandler(this.dgvResources_ColumnWidthChanged);
                this.dgvResources.DataError += new DataGridViewDataErrorEventHandler(this.DgvResources_DataError);
            }
        }

        /// <summary>
        /// Gives other code access to the save button.
        /// </summary>
        internal Button GetSaveButton()
        {
            return this.btnUse;
        }

        /// <summary>
        /// Rewires btnUse_Click from the old button to the new one, so only one button triggers a
        /// save.
        /// </summary>
        internal void SetSaveButton(Button button)
        {
            if (this.btnUse != null)
            {
                this.btnUse.Click -= new EventHandler(this.btnUse_Click);
            }
            this.btnUse = button;
            if (this.btnUse != null)
            {
                this.btnUse.Click += new EventHandler(this.btnUse_Click);
            }
        }

        /// <summary>
        /// Gives other code access to the button that opens the historic appliance dialog.
        /// </summary>
        internal Button GetHistoricButton()
        {
            return this.btnShifts;
        }

        /// <summary>
        /// Rewires the historic appliance click handler onto the replacement button, detaching it
        /// from the previous one.
        /// </summary>
        internal void SetHistoricButton(Button button)
        {
            if (this.btnShifts != null)
            {
                this.btnShifts.Click -= new EventHandler(this.btnAddShifts_Click);
            }
            this.btnShifts = button;
            if (this.btnShifts != null)
            {
                this.btnShifts.Click += new EventHandler(this.btnAddShifts_Click);
            }
        }

        /// <summary>
        /// Gives other code access to the checkbox that hides the resource name column.
        /// </summary>
        internal CheckBox GetHideNameCheckBox()
        {
            return this.cbHideResourceName;
        }

        /// <summary>
        /// Moves CbHideColumn to the new checkbox. FormClosing saves the Checked state of whichever
        /// box the field holds at that time.
        /// </summary>
        internal void SetHideNameCheckBox(CheckBox checkBox)
        {
            if (this.cbHideResourceName != null)
            {
                this.cbHideResourceName.CheckedChanged -= new EventHandler(this.CbHideColumn);
            }
            this.cbHideResourceName = checkBox;
            if (this.cbHideResourceName != null)
            {
                this.cbHideResourceName.CheckedChanged += new EventHandler(this.CbHideColumn);
            }
        }

        /// <summary>
        /// Gives other code access to the checkbox that hides the prioritisation column.
        /// </summary>
        internal CheckBox GetHidePrioritisationCheckBox()
        {
            return this.cbHidePrioritisation;
        }

        /// <summary>
        /// Moves CbHidePrioritisation to the new checkbox, detaching it from the old one first.
        /// </summary>
        internal void SetHidePrioritisationCheckBox(CheckBox checkBox)
        {
            if (this.cbHidePrioritisation != null)
            {
                this.cbHidePrioritisation.CheckedChanged -= new EventHandler(this.CbHidePrioritisation);
            }
            this.cbHidePrioritisation = checkBox;
            if (this.cbHidePrioritisation != null)
            {
                this.cbHidePrioritisation.CheckedChanged += new EventHandler(this.CbHidePrioritisation);
            }
        }

        /// <summary>
        /// Returns cbHideSignOns, the box whose handler toggles the public-definition column.
        /// </summary>
        internal CheckBox GetHideNoteCheckBox()
        {
            return this.cbHideSignOns;
        }

        /// <summary>
        /// Moves CbHideSignOns to the new checkbox, detaching it from the old one first; passing
        /// null leaves the handler unattached.
        /// </summary>
        internal void SetHideNoteCheckBox(CheckBox checkBox)
        {
            if (this.cbHideSignOns != null)
            {
                this.cbHideSignOns.CheckedChanged -= new EventHandler(this.CbHideSignOns);
            }
            this.cbHideSignOns = checkBox;
            if (this.cbHideSignOns != null)
            {
                this.cbHideSignOns.CheckedChanged += new EventHandler(this.CbHideSignOns);
            }
        }
    }
}

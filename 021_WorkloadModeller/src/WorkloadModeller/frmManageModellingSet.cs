/*
 * Lists one kind of stored set and lets the user add, delete, copy and edit its entries. The
 * integer passed to the constructor picks the kind: 0 scenario sets, 1 appliance request sets, 2
 * base sets, 3 named shifts, 4 named periods, 5 deployment rules, 6 prioritisations. OnFormLoad
 * sets the captions, shows the optional buttons and fills ItemList through one of the two LoadBas
 * overloads. The selection handler NameAndDescription keeps _setName and _setDescription current,
 * and every button handler switches on the same integer, reads those fields, opens a modal child
 * dialog and then reloads the list. Some buttons open a nested instance of this dialog for another
 * kind, while the parent is dimmed.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Text;
using System.Windows.Forms;

using Talbenor.SIS.GisLink.Library;
using WorkloadModeller.Properties;
using System.Text.RegularExpressions;
using Database = Talbenor.WorkloadModeller.Database;


namespace WorkloadModeller
{
    /// <summary>
    /// Form to manage shared databases
    /// </summary>
    public class frmManageModellingSet : Form
    {
        /// <summary>
        /// Owns the tooltip and context menu created in InitializeComponent; Dispose releases it
        /// together with them.
        /// </summary>
        private IContainer components;
        internal GroupBox SetGroupBox;
        internal Label InfoLabel;
        /// <summary>
        /// Its columns are cleared and rebuilt on every load, and its selection is the only source
        /// of _setName and _setDescription for the button handlers.
        /// </summary>
        internal ListView ItemList;
        /// <summary>
        /// Wired to OnDelete, which drops tables for kinds 0 to 2 and deletes records by name or
        /// key for kinds 3 to 6.
        /// </summary>
        internal Button DeleteButton2;
        internal Button AddButton2;
        internal Button CloseButton2;
        /// <summary>
        /// Wired to OnCopy; for kind 1 it adds a map overlay instead of copying.
        /// </summary>
        internal Button CopyButton2;
        internal Button EditButton2;
        /// <summary>
        /// Wired to OnServices, whose action depends on the kind: resource sharing, a nested
        /// deployment rules dialog, or a point pick for a new station.
        /// </summary>
        internal Button NewStationButton2;
        /// <summary>
        /// Wired to OnNew3rdBt; it is visible only for kinds 0 and 2.
        /// </summary>
        internal Button MappingButton2;
        internal ToolTip ToolTipHelper;
        /// <summary>
        /// Wired to OnNew4rthBt; only kind 0 makes it visible.
        /// </summary>
        internal Button PrioritisationButton2;
        /// <summary>
        /// Used only for kind 3, where the add button drops this menu down to choose between a
        /// rolling shift and a one-off shift.
        /// </summary>
        internal ContextMenuStrip ListContextMenu;
        internal ToolStripMenuItem RollingShiftMenuItem2;
        internal ToolStripMenuItem ShiftMenuItem2;

        /// <summary>
        /// Table suffix
        /// </summary>
        private string TableSuffix = string.Empty;

        /// <summary>
        /// Selected set name - will be the table name: TableSuffix + setName
        /// </summary>
        private string _setName = string.Empty;

        /// <summary>
        /// Selected set description
        /// </summary>
        private string _setDescription = string.Empty;

        /// <summary>
        /// new Set Name 
        /// </summary>
        private string networkName = string.Empty;

        /// <summary>
        /// new Set Comment 
        /// </summary>
        private string setComment = string.Empty;
        

        /// <summary>
        /// The type of named set to work with in this dialog.
        /// </summary>
        private int _sharedDatabaseType;

        /// <summary>
        /// Builds the controls and stores the kind, which every handler switches on. Values outside
        /// 0 to 6 make OnFormLoad show an error and close. No database access happens here; the
        /// list is filled when the Load event fires.
        /// </summary>
        public frmManageModellingSet(int modellingSet)
        {
            InitializeComponent();

            // Must be stored before the form is shown, because OnFormLoad reads it to choose
            // captions, buttons and the query.
            _sharedDatabaseType = modellingSet;
            
            //Set names to something unique for tests
            PrioritisationButton2.Name = "btnSelect";
            // These lines run after InitializeComponent, so they replace the designer-assigned
            // names. Any lookup by control name sees these strings, which do not follow the
            // buttons' roles; for example, NewStationButton2 becomes "btnDelete".
            MappingButton2.Name = "btnEdit";
            NewStationButton2.Name = "btnDelete";
            EditButton2.Name = "btnCommand1";
            CopyButton2.Name = "btnCommand2";
            CloseButton2.Name = "btnCommand3";
            ItemList.Name = "lvDBSets";
            DeleteButton2.Name = "btnServices";
            AddButton2.Name = "btnNew";
            RollingShiftMenuItem2.Name = "tsmiNewSharedRollingShift";
            ShiftMenuItem2.Name = "tsmiNewSharedOneOffShift";
        }

        /// <summary>
        /// Table suffix of the sets shown in this dialog
        /// </summary>
        public string tableSuffix
        {
            // Empty before the form loads and for kinds 3 to 6; for kinds 0 to 2 it is the prefix
            // that OnDelete and OnCopy put before _setName.
            get { return TableSuffix; }
        }

        /// <summary>
        /// Name of the selected set
        /// </summary>
        public string setName
        {
            // Rewritten by NameAndDescription on every selection change, and reset to empty when
            // nothing is selected.
            get { return _setName; }
        }

        /// <summary>
        /// Name of the new set created by a copy
        /// </summary>
        public string newSetName
        {
            // OnCopy reads the backing field right after ShowCopySetDialog returns and skips the
            // copy while it is empty. The value is not cleared between copies.
            get { return networkName; }
            set { networkName = value; }
        }

        /// <summary>
        /// Comment of the new set created by a copy
        /// </summary>
        public string newSetComment
        {
            // Passed as the comment of the new entry by each copy branch and by TableSetAddEntry.
            get { return setComment; }
            set { setComment = value; }
        }

        /// <summary>
        /// Closes the form.
        /// </summary>
        /// <param name="sender">The close button.</param>
        /// <param name="e">Event arguments.</param>
        private void OnCancel(object sender, EventArgs e)
        {
            // The form is built with ControlBox false, so this button is the normal way to close
            // it.
            this.Close();
        }

        /// <summary>
        /// Loads the form
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnFormLoad(object sender, EventArgs e)
        {
            //Force SiS desktop
            if (!ModellerUtilities.EnsureConnected(ClassWorkloadModeller.SisDesktop, true))
            {
                // If EnsureConnected reports failure, the dialog closes before any list or button
                // is set up; the return keeps the switch from running on a closing form.
                Close();
                return;
            }
            // By checking this value can tailor the form appropriatly
            switch (_sharedDatabaseType)
            {
                // Base sets: all four optional buttons except prioritisation become visible, and
                // the list comes from the BaseSets query.
                case 2:
                    //Baseset form
                    Text = Resources.StrShDBBFormTitle;
                    SetGroupBox.Text = Resources.StrShDBBFormList;
                    // Kinds 0 to 2 need TableSuffix here, because OnDelete builds the table to
                    // drop as TableSuffix + _setName.
                    TableSuffix = EmbeddedStringLoader.GetString(942392676);

                    CopyButton2.Text = EmbeddedStringLoader.GetString(942374175);
                    CopyButton2.Visible = true;
                    EditButton2.Text = EmbeddedStringLoader.GetString(942367087);
                    EditButton2.Visible = true;
                    NewStationButton2.Text = EmbeddedStringLoader.GetString(942406604);
                    NewStationButton2.Visible = true;
                    MappingButton2.Text = EmbeddedStringLoader.GetString(942406622);
                    MappingButton2.Visible = true;

                    // This overload runs TableSetTidy for the same select before reading, and
                    // shows two columns: ID and description.
                    LoadBas(Database.Select.BaseSets); //BASESET Select                                                            
                    break;

                // Appliance request sets: the mapping and prioritisation buttons stay hidden, and
                // the copy button adds the set as a map overlay (see OnCopy).
                case 1:
                    //Appliance form
                    Text = Resources.StripFormManageARS;
                    SetGroupBox.Text = Resources.strShDBAFormList;
                    TableSuffix = EmbeddedStringLoader.GetString(942406579);

                    CopyButton2.Text = EmbeddedStringLoader.GetString(942406465);
                    CopyButton2.Visible = true;
                    // The list is filled before the edit and new-station buttons are labelled; the
                    // order does not matter, since LoadBas touches only ItemList.
                    LoadBas(Database.Select.ApplianceRequestSets); //Appliance request set select
                    EditButton2.Text = EmbeddedStringLoader.GetString(942406483);
                    EditButton2.Visible = true;
                    NewStationButton2.Text = EmbeddedStringLoader.GetString(942406511);
                    NewStationButton2.Visible = true;
                    break;

                // Scenario sets: the only kind that shows all five optional buttons, and two of
                // them get tooltips.
                case 0:
                    //Level of service form
                    Text = Resources.StrLodSManageSetsCaption;
                    SetGroupBox.Text = Resources.StrSBDSharedSets;
                    TableSuffix = EmbeddedStringLoader.GetString(942406458);

                    CopyButton2.Text = EmbeddedStringLoader.GetString(942374175);
                    CopyButton2.Visible = true;
                    EditButton2.Text = EmbeddedStringLoader.GetString(942367087);
                    EditButton2.Visible = true;

                    //Get the data and load the list view
                    LoadBas(Database.Select.ScenarioSets); //SCENARIO SELECT

                    // For this kind, NewStationButton2 opens the vehicle class resource sharing
                    // dialog through OnServices.
                    NewStationButton2.Text = EmbeddedStringLoader.GetString(942346912);
                    NewStationButton2.Visible = true;

                    MappingButton2.Text = EmbeddedStringLoader.GetString(942366272);
                    ToolTipHelper.SetToolTip(MappingButton2, EmbeddedStringLoader.GetString(942406856));
                    MappingButton2.Visible = true;

                    PrioritisationButton2.Text = EmbeddedStringLoader.GetString(942406889);
                    ToolTipHelper.SetToolTip(PrioritisationButton2, EmbeddedStringLoader.GetString(942406790));
                    PrioritisationButton2.Visible = true;
                    break;

                // Kinds 3 to 6 are deleted by name or key rather than by dropping a table.
                // TableSuffix is therefore cleared, and the CopySetKind overload of LoadBas fills
                // the list.
                case 3: // Named shifts
                    Text = Resources.StrShDBSMTitle;
                    SetGroupBox.Text = Resources.StrShDSLDShiftList;

                    CopyButton2.Text = EmbeddedStringLoader.GetString(942374175);
                    CopyButton2.Visible = true;
                    EditButton2.Text = EmbeddedStringLoader.GetString(942367087);
                    EditButton2.Visible = true;
                    TableSuffix = String.Empty;

                    // Named shifts get a three-column list; in OnAdd, the add button opens a menu
                    // instead of a dialog.
                    LoadBas(CopySetKind.NamedShifts); //SHIFT
                    break;

                case 4: // Named periods
                    Text = Resources.StrShDNPMTitle;
                    SetGroupBox.Text = Resources.StrShDPLDPeriodList;

                    CopyButton2.Text = EmbeddedStringLoader.GetString(942374175);
                    CopyButton2.Visible = true;
                    EditButton2.Text = EmbeddedStringLoader.GetString(942367087);
                    EditButton2.Visible = true;
                    TableSuffix = String.Empty;

                    LoadBas(CopySetKind.NamedPeriods); //NAMEDPERIOD SELECT
                    break;

                case 5: // Deployment rules
                    Text = Resources.StrDRMgmtTitle;
                    SetGroupBox.Text = Resources.StrDRList;

                    CopyButton2.Text = EmbeddedStringLoader.GetString(942374175);
                    CopyButton2.Visible = true;
                    EditButton2.Text = EmbeddedStringLoader.GetString(942367087);
                    EditButton2.Visible = true;
                    TableSuffix = String.Empty;

                    LoadBas(CopySetKind.DeploymentRules); //DEPLOYMENTRULES
                    break;
                // Prioritisations: reached from OnNew4rthBt of a scenario set dialog, or from any
                // caller passing 6.
                case 6:
                    Text = Resources.StrManagePrioritisation;
                    SetGroupBox.Text = Resources.StrListExistingPrioritisations;

                    CopyButton2.Text = EmbeddedStringLoader.GetString(942374175);
                    CopyButton2.Visible = true;
                    EditButton2.Text = EmbeddedStringLoader.GetString(942367087);
                    EditButton2.Visible = true;
                    TableSuffix = string.Empty;

                    LoadBas(CopySetKind.Prioritisations);
                    break;

                // An unknown kind shows its number in an error message and closes, so no list is
                // ever built.
                default:
                    ModellerUtilities.ShowMessage(Resources.StrManageSharedDB + _sharedDatabaseType.ToString() + Resources.StrNotDefined, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    Close();
                    break;
            }
            
        }

        /// <summary>
        /// Creates a new set of the type shown in this dialog
        /// </summary>
        /// <param name="sender">The add button.</param>
        /// <param name="e">Event arguments.</param>
        private void OnAdd(object sender, EventArgs e)
        {
            // The same creator dialogs are opened by OnEdit with the selected name; here, empty
            // strings are passed instead. Every branch except kind 3 reloads the list whatever the
            // child dialog returns.
            switch (_sharedDatabaseType)
            {
                case 2:
                    frmBasesSets bases = new frmBasesSets(string.Empty, string.Empty);
                    bases.StartPosition = FormStartPosition.CenterScreen;
                    bases.ShowDialog();
                    LoadBas(Database.Select.BaseSets);
                    break;

                case 1:
                    frmApplianceRequestSets applianceRequestSets = new frmApplianceRequestSets();
                    applianceRequestSets.StartPosition = FormStartPosition.CenterScreen;
                    applianceRequestSets.ShowDialog();
                    LoadBas(Database.Select.ApplianceRequestSets);
                    break;

                case 0:
                    // No StartPosition is set for this dialog, unlike the other branches, so it
                    // keeps its own default placement.
                    frmResourceSets resourceSets = new frmResourceSets(ClassWorkloadModeller.SisDesktop, string.Empty, string.Empty);
                    resourceSets.ShowDialog();
                    LoadBas(Database.Select.ScenarioSets);
                    break;

                case 3:
                    //Let the user choose the kind of shift
                    ListContextMenu.Show(AddButton2, new Point(0, AddButton2.Height));
                    break;

                case 4:
                    FormNamedPeriod namedPeriodForm = new FormNamedPeriod(string.Empty, string.Empty);
                    namedPeriodForm.StartPosition = FormStartPosition.CenterScreen;
                    namedPeriodForm.ShowDialog();
                    LoadBas(CopySetKind.NamedPeriods);
                    break;

                case 5:
                    FormDeploymentRule deploymentRuleForm = new FormDeploymentRule(string.Empty, string.Empty);
                    deploymentRuleForm.StartPosition = FormStartPosition.CenterScreen;
                    deploymentRuleForm.ShowDialog();
                    LoadBas(CopySetKind.DeploymentRules);
                    break;

                case 6:
                    FormPrioritisation prioritisationForm = new FormPrioritisation(string.Empty);
                    prioritisationForm.StartPosition = FormStartPosition.CenterScreen;
                    prioritisationForm.ShowDialog();
                    LoadBas(CopySetKind.Prioritisations);
                    break;

                default:
                    // Reached only for a kind outside 0 to 6; nothing is created or reloaded.
                    ModellerUtilities.ShowMessage(Resources.StrManageSharedDB + _sharedDatabaseType.ToString() + Resources.StrNotDefined, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    break;
            }
        }

        /// <summary>
        /// Gets data from the database and loads it in the appropriate set list
        /// </summary>
        /// <param name="databaseSelect">The query that lists the sets</param>
        private void LoadBas(Database.Select databaseSelect)
        {
            // TableSetTidy gets the same select and runs before GetData, so whatever it changes is
            // already in the rows read next.
            ModellerUtilities.Database.TableSetTidy(databaseSelect);

            //Execute the query
            int row;
            // Each row is read positionally: column 0 is a table name, and column 1 is a
            // description that may be DBNull.
            DataTable resultsData = ModellerUtilities.Database.GetData(databaseSelect);

            //Set up the list box
            ItemList.Items.Clear();
            ItemList.Columns.Clear();
            // Fixed starting widths of 100 and 300 px; OnListResize and SelectFirstItem may later
            // change the second column.
            ItemList.Columns.Add(Resources.StrID, 100, HorizontalAlignment.Left);
            ItemList.Columns.Add(Resources.StrDescription, 300, HorizontalAlignment.Left);
            ItemList.HeaderStyle = ColumnHeaderStyle.Nonclickable;


            //Load the results in the list view
            for (row = 0; row <= resultsData.Rows.Count - 1; row++)
            {
                // The loop runs from 0 to Count - 1, so an empty result leaves the list with
                // headers and no items.
                string tableName = resultsData.Rows[row][0].ToString();
                ListViewItem lvItem = new ListViewItem();
                // The displayed text becomes _setName on selection. OnDelete and OnCopy rebuild
                // the full table name as TableSuffix + _setName, so they rely on this stripped
                // text joining back onto the suffix.
                lvItem.Text = ModellerUtilities.Database.TableNameWithNoPrefix(tableName);
                // A DBNull description still adds an empty subitem, so every item has exactly two
                // subitems, which NameAndDescription indexes.
                if (resultsData.Rows[row][1] != DBNull.Value)
                {
                    lvItem.SubItems.Add(resultsData.Rows[row][1].ToString());
                }
                else
                {
                    lvItem.SubItems.Add(string.Empty);
                }
                ItemList.Items.Add(lvItem);
            }

            //Fit the columns to the content
            SelectFirstItem(ItemList, 0, 1);
        }
        
        /// <summary>
        /// This method deletes the currently selected set.
        /// </summary>
        /// <param name="sender">The delete button.</param>
        /// <param name="e">Event arguments.</param>
        private void OnDelete(object sender, EventArgs e)
        {
            //Check that something is selected
            if (ItemList.SelectedItems.Count == 0)
            {
                // An empty selection stops here, before the confirmation prompt, so no delete ever
                // runs with a stale name.
                ModellerUtilities.ShowMessage(Resources.StrNothingToDelete, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            // The prompt joins the resource text directly to _setName. Only an explicit No aborts;
            // Yes proceeds.
            DialogResult dr = ModellerUtilities.ShowMessage(Resources.StrReallyDelete + _setName, MessageBoxButtons.YesNo, MessageBoxIcon.Question);
            if (dr == DialogResult.No) { return; }

            //Set the cursor
            Cursor.Current = Cursors.WaitCursor;

            // Used only by kinds 0 to 2. For example, a suffix "X" with the selection "North"
            // drops the table "XNorth".
            string fullTableName = TableSuffix + _setName;
            switch (_sharedDatabaseType)
            {
                // The table is dropped first, then its registry entry is removed; both calls use
                // the same full name, and the list is reloaded afterwards.
                case 0:
                    //Delete the scenario set from the database and the scenario settings
                    ModellerUtilities.Database.DropTable(fullTableName);
                    ModellerUtilities.Database.TableSetRemoveEntry(Database.TableType.ScenarioSet, fullTableName);

                    //Reload the data
                    LoadBas(Database.Select.ScenarioSets); //SCENARIO SELECT
                    break;

                case 1:
                    ModellerUtilities.Database.DropTable(fullTableName);
                    ModellerUtilities.Database.TableSetRemoveEntry(Database.TableType.ApplianceRequestSet, fullTableName);

                    //Reload the data
                    LoadBas(Database.Select.ApplianceRequestSets); //Appliance request set select
                    break;
                case 2:
                    ModellerUtilities.Database.DropTable(fullTableName);
                    // Base sets are registered under TableType.StationSet, although their list
                    // comes from Select.BaseSets.
                    ModellerUtilities.Database.TableSetRemoveEntry(Database.TableType.StationSet, fullTableName);

                    //Reload the data
                    LoadBas(Database.Select.BaseSets); //BASESET Select
                    break;

                case 3: // Named shifts
                    // Names matching this pattern are refused with a warning before any lookup.
                    // OnCopy and OnEdit apply the same pattern to kind 3.
                    if (Regex.IsMatch(_setName, EmbeddedStringLoader.GetString(942363307)))
                    {
                        ModellerUtilities.ShowMessage(string.Format(Resources.StrNamedShiftScrambled, _setName), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        return;
                    }

                    // -1 means the name was not found; then nothing is deleted and the list is not
                    // reloaded.
                    int shiftpk = ModellerUtilities.LookupIdByName(_setName);

                    if (shiftpk != -1)
                    {
                        ModellerUtilities.Database.Delete(Database.Delete.NamedShift, shiftpk, null);

                        //Reload the data
                        LoadBas(CopySetKind.NamedShifts);
                    }

                    break;

                case 4: // Named periods
                    // Named periods and deployment rules are deleted by name, with no existence
                    // check, and the list is always reloaded.
                    ModellerUtilities.Database.Delete(Database.Delete.NamedPeriod, _setName, null);

                    //Reload the data

                    LoadBas(CopySetKind.NamedPeriods); //NAMEDPERIOD SELECT
                    break;

                case 5: // Deployment rules
                    ModellerUtilities.Database.Delete(Database.Delete.DRule, _setName, null);

                    //Reload the data

                    LoadBas(CopySetKind.DeploymentRules); //DEPLOYMENTRULES
                    break;
                case 6:
                    // The key is looked up once and used for both deletes: first the
                    // prioritisation row, then every URL row with the same key. A -1 key skips
                    // both deletes, but the list is still reloaded.
                    int prioritisationPk = ModellerUtilities.Database.GetPrioritisationPk(_setName);
                    if(prioritisationPk != -1)
                    {
                        ModellerUtilities.Database.Delete(Database.Delete.Prioritisation, prioritisationPk, null);
                        //Remove all associated prioritisation url entries:
                        ModellerUtilities.Database.Delete(Database.Delete.PrioritisationUrl, prioritisationPk, null);
                    }

                    LoadBas(CopySetKind.Prioritisations);
                    break;
                default:
                    // Shown for a kind outside 0 to 6; the cursor is still reset below.
                    ModellerUtilities.ShowMessage(Resources.StrManagedSharedDBError, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    break;
            }

            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Copies the selected set, or adds the selected appliance request set to the map
        /// </summary>
        /// <param name="sender">The copy button.</param>
        /// <param name="e">Event arguments.</param>
        private void OnCopy(object sender, EventArgs e)
        {
            //Check that something is selected
            if (ItemList.SelectedItems.Count == 0)
            {
                // Copying needs a selection, because every branch uses _setName as the source.
                ModellerUtilities.ShowMessage(Resources.StrNothingToDelete, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            // Kind 1 does not copy anything; it adds the selected table as an overlay on the
            // desktop map. Kinds 0, 2 to 6 ask for the new name through FormCopySet and act only
            // when networkName is non-empty afterwards.
            switch (_sharedDatabaseType)
            {
                case 1:
                    Cursor.Current = Cursors.WaitCursor;
                    string fullTableName = TableSuffix + _setName;
                    // The overlay uses the full table name, a label made of a loaded prefix plus
                    // _setName, the default sheet name and the chart scale.
                    ModellerUtilities.Database.AddOverlay(ClassWorkloadModeller.SisDesktop, fullTableName, EmbeddedStringLoader.GetString(942407013) + _setName, ModellerUtilities.DefaultSheetName, ModellerUtilities.ChartScale, false);
                    Cursor.Current = Cursors.Default;
                    break;

                case 0:
                    ShowCopySetDialog(0);
                    // Short-circuit evaluation means CopyTable is not attempted when networkName
                    // is empty. The registry entry, log line, reload and confirmation follow only
                    // when CopyTable returns true. Unlike OnDelete, the names passed here carry no
                    // TableSuffix.
                    if (!string.IsNullOrEmpty(networkName) && ModellerUtilities.Database.CopyTable(Database.TableType.ScenarioSet, networkName, _setName))
                    {
                        ModellerUtilities.Database.TableSetAddEntry(Database.TableType.ScenarioSet, networkName, setComment);
                        ModellerUtilities.WriteLogLine(EmbeddedStringLoader.GetString(942407031) + networkName + EmbeddedStringLoader.GetString(942406930) + _setName, true);
                        LoadBas(Database.Select.ScenarioSets);
                        ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942406952), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    }
                    break;

                case 3:
                    // The same pattern refusal as in OnDelete, but with a different message; no
                    // copy dialog is shown.
                    if (Regex.IsMatch(_setName, EmbeddedStringLoader.GetString(942363307)))
                    {
                        ModellerUtilities.ShowMessage(string.Format(EmbeddedStringLoader.GetString(942407363), _setName), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        return;
                    }
                    ShowCopySetDialog(3);
                    if (!string.IsNullOrEmpty(networkName))
                    {
                        // The source shift is loaded by its old name, then written back under
                        // networkName with setComment by makeCopyOfShiftInDatabase.
                        ClassShifts shifts = new ClassShifts();
                        shifts.loadNamedShift(_setName);
                        shifts.makeCopyOfShiftInDatabase(_setName, networkName, setComment);
                        LoadBas(CopySetKind.NamedShifts);
                    }
                    break;

                case 4:
                    ShowCopySetDialog(4);
                    if (!string.IsNullOrEmpty(networkName))
                    {
                        // The period is loaded under its old name, renamed in memory, and inserted
                        // as a new record; these lines do not change the source record.
                        namedPeriod period = new namedPeriod(_setName, null);
                        period.Name = networkName;
                        period.Comment = setComment;
                        period.InsertIntoDatabase();
                        LoadBas(CopySetKind.NamedPeriods);
                    }
                    break;

                case 5:
                    ShowCopySetDialog(5);
                    if (!string.IsNullOrEmpty(networkName))
                    {
                        // The same load, rename and insert sequence as for named periods, applied
                        // to a deployment rule.
                        DeploymentRule rule = new DeploymentRule(_setName, null);
                        rule.Name = networkName;
                        rule.Comment = setComment;
                        rule.InsertIntoDatabase();
                        LoadBas(CopySetKind.DeploymentRules);
                    }
                    break;

                case 2:
                    ShowCopySetDialog(2);
                    // Same flow as scenario sets, but registered as TableType.StationSet, with its
                    // own log and message strings.
                    if (!string.IsNullOrEmpty(networkName) && ModellerUtilities.Database.CopyTable(Database.TableType.StationSet, networkName, _setName))
                    {
                        ModellerUtilities.Database.TableSetAddEntry(Database.TableType.StationSet, networkName, setComment);
                        ModellerUtilities.WriteLogLine(EmbeddedStringLoader.GetString(942407387) + networkName + EmbeddedStringLoader.GetString(942406930) + _setName, true);
                        LoadBas(Database.Select.BaseSets);
                        ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942407301), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    }
                    break;

                case 6:
                    ShowCopySetDialog(6);
                    if (!string.IsNullOrEmpty(networkName))
                    {
                        ClassPrioritisations prioritisations = new ClassPrioritisations();
                        // ClassPrioritisations.CopySet does the whole copy from the old name to
                        // networkName, with setComment.
                        prioritisations.CopySet(_setName, networkName, setComment);
                        LoadBas(CopySetKind.Prioritisations);
                    }
                    break;

                default:
                    ModellerUtilities.ShowMessage(Resources.StrManageSharedDB + _sharedDatabaseType.ToString() + Resources.StrNotDefined, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    break;
            }
        }

        /// <summary>
        /// Asks the user for the name and comment of the copy
        /// </summary>
        /// <param name="setType">The type of set being copied.</param>
        private void ShowCopySetDialog(int setType)
        {
            // FormCopySet receives this form and the kind. ShowDialog blocks until it closes, so
            // the caller reads networkName and setComment only after the user has finished.
            FormCopySet copySetForm = new FormCopySet(this, setType);
            copySetForm.Owner = this;
            copySetForm.StartPosition = FormStartPosition.CenterParent;
            copySetForm.ShowDialog();
        }

        /// <summary>
        /// Loads the named shifts, periods, deployment rules or prioritisations in the list
        /// </summary>
        /// <param name="setKind">The kind of named set to list.</param>
        private void LoadBas(CopySetKind setKind)
        {
            // Stays null if the kind is not one of the four handled below.
            DataTable resultsData = null;
            ItemList.Items.Clear();
            ItemList.Columns.Clear();

            switch (setKind)
            {
                case CopySetKind.NamedShifts:
                    // Named shifts get three columns: name, a kind label and description, at 150,
                    // 50 and 220 px.
                    ItemList.Columns.Add(EmbeddedStringLoader.GetString(942364343), 150, HorizontalAlignment.Left);
                    ItemList.Columns.Add(EmbeddedStringLoader.GetString(942407327), 50, HorizontalAlignment.Left);
                    ItemList.Columns.Add(Resources.StrDescription, 220, HorizontalAlignment.Left);
                    ItemList.HeaderStyle = ColumnHeaderStyle.Nonclickable;

                    resultsData = ModellerUtilities.Database.GetData(Database.Select.NamedShifts);
                    // Only this branch checks for a null result; a null table leaves the list
                    // empty with just the headers.
                    if (resultsData != null)
                    {
                        foreach (DataRow dataRow in resultsData.Rows)
                        {
                            ListViewItem lvItem = new ListViewItem();
                            // Row columns are read positionally: 1 is the name, 2 the description,
                            // and 3 a flag that decides the label in the second list column.
                            lvItem.Text = dataRow[1].ToString();
                            // A DBNull flag, or one equal to the loaded string, is labelled
                            // StrIsNamed. OnEdit compares that label to choose between FormShift
                            // and FormRollingShift.
                            if (dataRow[3] == DBNull.Value || dataRow[3].ToString() == EmbeddedStringLoader.GetString(942361672))
                            {
                                lvItem.SubItems.Add(Resources.StrIsNamed);
                            }
                            else
                            {
                                lvItem.SubItems.Add(EmbeddedStringLoader.GetString(942363166));
                            }
                            // A DBNull description still adds an empty subitem, so every shift
                            // item has three subitems.
                            if (dataRow[2] != DBNull.Value)
                            {
                                lvItem.SubItems.Add(dataRow[2].ToString());
                            }
                            else
                            {
                                lvItem.SubItems.Add(string.Empty);
                            }
                            ItemList.Items.Add(lvItem);
                        }
                    }

                    // Widths are set again after filling. SelectFirstItem is not called in this
                    // branch, so shift columns keep these fixed widths.
                    ItemList.Columns[0].Width = 150;
                    ItemList.Columns[1].Width = 50;
                    ItemList.Columns[2].Width = 220;
                    break;

                case CopySetKind.NamedPeriods:
                    // The remaining kinds use two columns. FillListView takes source columns 1 and
                    // 2 of the result, and SelectFirstItem then adjusts the widths.
                    ItemList.Columns.Add(EmbeddedStringLoader.GetString(942407330), 150, HorizontalAlignment.Left);
                    // The query runs between the two column adds; the order does not matter,
                    // because GetData does not touch ItemList.
                    resultsData = ModellerUtilities.Database.GetData(Database.Select.NamedPeriods);
                    ItemList.Columns.Add(Resources.StrDescription, 270, HorizontalAlignment.Left);
                    ItemList.HeaderStyle = ColumnHeaderStyle.Nonclickable;
                    ModellerUtilities.FillListView(ItemList, resultsData, 1, 2);
                    SelectFirstItem(ItemList, 0, 1);
                    break;

                case CopySetKind.DeploymentRules:
                    ItemList.Columns.Add(EmbeddedStringLoader.GetString(942407351), 150, HorizontalAlignment.Left);
                    resultsData = ModellerUtilities.Database.GetData(Database.Select.DeploymentRules);
                    ItemList.Columns.Add(Resources.StrDescription, 270, HorizontalAlignment.Left);
                    ItemList.HeaderStyle = ColumnHeaderStyle.Nonclickable;
                    ModellerUtilities.FillListView(ItemList, resultsData, 1, 2);
                    SelectFirstItem(ItemList, 0, 1);
                    break;

                case CopySetKind.Prioritisations:
                    ItemList.Columns.Add(EmbeddedStringLoader.GetString(942406889), 150, HorizontalAlignment.Left);
                    resultsData = ModellerUtilities.Database.GetData(Database.Select.Prioritisations);
                    ItemList.Columns.Add(Resources.StrDescription, 270, HorizontalAlignment.Left);
                    ItemList.HeaderStyle = ColumnHeaderStyle.Nonclickable;
                    ModellerUtilities.FillListView(ItemList, resultsData, 1, 2);
                    SelectFirstItem(ItemList, 0, 1);
                    break;

                default:
                    // Any other kind leaves the list cleared and without columns, after the error
                    // message.
                    ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942407232), MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    break;
            }
        }

        /// <summary>
        /// Edits the selected set
        /// </summary>
        /// <param name="sender">Object that has initiated the call</param>
        /// <param name="e">Event details</param>
        private void OnEdit(object sender, EventArgs e)
        {
            // Most branches check for a selection and open an editor on _setName. Kind 1 ignores
            // the selection and instead opens a nested named periods dialog (kind 4).
            switch (_sharedDatabaseType)
            {
                case 0:
                    if (ItemList.SelectedItems.Count == 0)
                    {
                        ModellerUtilities.ShowMessage(Resources.StrNoSetSelected, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        return;
                    }

                    //Launch the d-box to edit the scenario
                    frmResourceSets formResourceSetEdit = new frmResourceSets(ClassWorkloadModeller.SisDesktop, _setName, _setDescription);
                    // The dialog receives the description captured by NameAndDescription, and the
                    // list is reloaded after it closes.
                    formResourceSetEdit.ShowDialog();
                    LoadBas(Database.Select.ScenarioSets); //SCENARIO SELECT
                    break;

                case 3:
                    if (ItemList.SelectedItems.Count == 0)
                    {
                        ModellerUtilities.ShowMessage(Resources.StrNothingToDelete, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        return;
                    }

                    // Shift names matching the pattern are refused before any editor opens.
                    if (Regex.IsMatch(_setName, EmbeddedStringLoader.GetString(942363307)))
                    {
                        ModellerUtilities.ShowMessage(string.Format(Resources.StrStationSetScrambled, _setName), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        return;
                    }

                    // Named shift items carry the description in subitem 2, so it is re-read here
                    // rather than taken from NameAndDescription.
                    if (ItemList.SelectedItems[0].SubItems.Count > 2)
                    {
                        _setDescription = ItemList.SelectedItems[0].SubItems[2].Text;
                    }
                    else
                    {
                        _setDescription = string.Empty;
                    }

                    // The comparison follows the current culture and ignores case, kana type and
                    // width; 0 means equal. For example, "abc" and "ABC" compare as equal, so both
                    // open FormShift.
                    if (CultureInfo.CurrentCulture.CompareInfo.Compare(ItemList.SelectedItems[0].SubItems[1].Text, Resources.StrIsNamed, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                    {
                        // Named Shift
                        FormShift pk = new FormShift(_setName, _setDescription);
                        pk.StartPosition = FormStartPosition.CenterScreen;
                        pk.ShowDialog();
                    }
                    else
                    {

                        FormRollingShift pk = new FormRollingShift(_setName);
                        pk.StartPosition = FormStartPosition.CenterScreen;
                        pk.ShowDialog();
                    }
                    // Reloaded after either editor, whatever it returned.
                    LoadBas(CopySetKind.NamedShifts);
                    break;

                case 1:
                    // This dialog is dimmed to half opacity while the modal child is open and
                    // restored after ShowDialog returns.
                    Opacity = 0.5;
                    //Named periods
                    frmManageModellingSet servicesDlg = new frmManageModellingSet(4);

                    // Location takes effect because StartPosition is Manual. With this form at
                    // (200, 100), the child opens at (250, 150).
                    servicesDlg.Location = OffsetDialog(50);
                    servicesDlg.StartPosition = FormStartPosition.Manual;
                    servicesDlg.ShowDialog();
                    Opacity = 1.00;
                    break;

                case 4:
                    if (ItemList.SelectedItems.Count == 0)
                    {
                        ModellerUtilities.ShowMessage(Resources.StrNoSetSelected, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        return;
                    }

                    //Launch the d-box to edit the named period
                    FormNamedPeriod formNamedEdit = new FormNamedPeriod(_setName, _setDescription);
                    formNamedEdit.StartPosition = FormStartPosition.CenterScreen;
                    formNamedEdit.ShowDialog();
                    LoadBas(CopySetKind.NamedPeriods); //NAMEDPERIOD SELECT
                    break;
                case 5:
                    if (ItemList.SelectedItems.Count == 0)
                    {
                        ModellerUtilities.ShowMessage(Resources.StrNoSetSelected, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        return;
                    }

                    //Launch the d-box to edit the deployment rule
                    FormDeploymentRule formRuleEdit = new FormDeploymentRule(_setName, _setDescription);
                    formRuleEdit.StartPosition = FormStartPosition.CenterScreen;
                    formRuleEdit.ShowDialog();
                    LoadBas(CopySetKind.DeploymentRules); //DEPLOYMENTRULES
                    break;

                case 2:
                    if (ItemList.SelectedItems.Count == 0)
                    {
                        ModellerUtilities.ShowMessage(Resources.StrNoSetSelected, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        return;
                    }

                    // The same dialog as OnAdd, given the selected name and description instead of
                    // empty strings.
                    frmBasesSets bases = new frmBasesSets(_setName, _setDescription);
                    bases.StartPosition = FormStartPosition.CenterScreen;
                    bases.ShowDialog();
                    LoadBas(Database.Select.BaseSets);
                    break;
                case 6:
                    if (ItemList.SelectedItems.Count == 0)
                    {
                        ModellerUtilities.ShowMessage(Resources.StrNoSetSelected, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        return;
                    }

                    //Launch the d-box to edit the prioritisation
                    FormPrioritisation formPrioritisation = new FormPrioritisation(_setName);
                    formPrioritisation.StartPosition = FormStartPosition.CenterScreen;
                    formPrioritisation.ShowDialog();
                    LoadBas(CopySetKind.Prioritisations);
                    break;
                default:
                    ModellerUtilities.ShowMessage(Resources.StrManageSharedDB + _sharedDatabaseType.ToString() + Resources.StrNotDefined, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    break;
            }
        }



        /// <summary>
        /// Gets the name and description from the selected item in the list view.
        /// The name is in the first column, or in the second one when the first column
        /// holds the scenario set name.
        /// </summary>
        /// <param name="sender">The list view.</param>
        /// <param name="e">Event arguments.</param>
        private void NameAndDescription(object sender, ListViewItemSelectionChangedEventArgs e)
        {
            // Fires on both select and deselect. With MultiSelect off, at most one item is
            // selected, and a deselect clears both fields.
            if (ItemList.SelectedItems.Count == 0)
            {
                _setName = string.Empty;
                _setDescription = string.Empty;
            }
            else
            {
                int columnIndex = 0;
                // When column 0's header equals StrScenarioSetName, the name is read from subitem
                // 1 and the description from subitem 2; otherwise from 0 and 1. In a standard
                // two-column list, the name is subitem 0 and the description subitem 1.
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(ItemList.Columns[0].Text, Resources.StrScenarioSetName, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                {
                    columnIndex = 1;
                }

                _setName = ItemList.SelectedItems[0].SubItems[columnIndex].Text;
                // Needs at least columnIndex + 2 subitems on the selected item.
                _setDescription = ItemList.SelectedItems[0].SubItems[columnIndex + 1].Text;
            }
        }

        /// <summary>
        /// Stretches the last column to the width of the list
        /// </summary>
        /// <param name="sender">The list view.</param>
        /// <param name="e">Event arguments.</param>
        private void OnListResize(object sender, EventArgs e)
        {
            // Only the last column is stretched; the others keep their widths. With the list 436
            // px wide and column 0 at 100, column 1 becomes 436 - 100 - 25 = 311.
            if (ItemList.Columns.Count > 0)
            {
                if (ItemList.Columns.Count == 2)
                {
                    ItemList.Columns[1].Width = ItemList.Width - ItemList.Columns[0].Width - 25;
                }
                if (ItemList.Columns.Count == 3)
                {
                    // For three columns, for example 150 and 50 with a 436 px list, column 2
                    // becomes 436 - 150 - 50 - 25 = 211.
                    ItemList.Columns[2].Width = ItemList.Width - ItemList.Columns[0].Width - ItemList.Columns[1].Width - 25;
                }
            }
        }

        /// <summary>
        /// Launches the select methods form
        /// </summary>
        /// <param name="sender">Object that has initiated the call</param>
        /// <param name="e">Event details</param>
        private void OnServices(object sender, EventArgs e)
        {
            // Kind 0 opens resource sharing; kind 1 opens a nested deployment rules dialog (kind
            // 5); kind 2 asks for a map position and creates a new station there.
            switch (_sharedDatabaseType)
            {
                case 0:
                    //Launch the d-box to edit the resource sharing
                    FormVehicleClassResourceSharing formclassSharing = new FormVehicleClassResourceSharing();
                    formclassSharing.StartPosition = FormStartPosition.CenterParent;
                    formclassSharing.ShowDialog();
                    break;

                case 1:
                    // The same dimming and offset pattern as the nested named periods dialog in
                    // OnEdit.
                    Opacity = 0.5;
                    //Deployment rules
                    frmManageModellingSet servicesDlg = new frmManageModellingSet(5);

                    servicesDlg.Location = OffsetDialog(50);
                    servicesDlg.StartPosition = FormStartPosition.Manual;
                    servicesDlg.ShowDialog();
                    Opacity = 1.00;
                    break;

                case 2:
                    // The wait cursor covers the prompt and the blocking pick; it is reset as soon
                    // as GetPosEx returns.
                    Cursor.Current = Cursors.WaitCursor;

                    //Switch off the user interface while the position is picked
                    DisableUserInterface(false);

                    // The user is prompted for a map click before GetPosEx waits for the position.
                    ClassWorkloadModeller.SisDesktop.SetStr(2, 0, Resources.StrSetLocationBase, Resources.StrPleaseClickToSelectPosition);
                    double x, y, Xy;
                    // Only a return code of 3 goes on to FormNewStation, with the picked x and y;
                    // any other code skips to re-enabling the interface.
                    int e1 = ClassWorkloadModeller.SisDesktop.GetPosEx(out x, out y, out Xy);

                    Cursor.Current = Cursors.Default;
                    if (e1 == 3)
                    {
                        FormNewStation newStationForm = new FormNewStation(x, y);
                        newStationForm.StartPosition = FormStartPosition.CenterParent;
                        DialogResult result1 = newStationForm.ShowDialog();
                        if (result1 == DialogResult.OK)
                        {
                            // The station search and zoom run only when FormNewStation returns OK.
                            RunFindStationNormAccess(x, y);
                            
                        }
                    }
                    // Runs whether or not a position was picked or a station created, so the
                    // dialog is always usable again.
                    DisableUserInterface(true);
                    break;

                default:
                    ModellerUtilities.ShowMessage(Resources.StrManageSharedDB + _sharedDatabaseType.ToString() + Resources.StrNotDefined, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    break;
            }
        }

        /// <summary>
        /// Opens the vehicle incident mapping or the station capacities
        /// </summary>
        /// <param name="sender">The mapping button.</param>
        /// <param name="e">Event arguments.</param>
        private void OnNew3rdBt(object sender, EventArgs e)
        {
            //Check the type of the calling form
            switch (_sharedDatabaseType)
            {
                // Only kinds 0 and 2 show this button. Each dims this form while its modal child
                // is open.
                case 0:
                    Opacity = 0.5;
                    FormVehicleIncidentMapping vehicleIncidentMappingForm = new FormVehicleIncidentMapping(ClassWorkloadModeller.SisDesktop);
                    vehicleIncidentMappingForm.StartPosition = FormStartPosition.CenterParent;
                    vehicleIncidentMappingForm.ShowDialog();
                    Opacity = 1.00;
                    break;
                case 2:
                    Opacity = 0.5;
                    FormCapacities pk = new FormCapacities();
                    pk.StartPosition = FormStartPosition.CenterParent;
                    pk.ShowDialog();
                    Opacity = 1.00;
                    break;
                default:
                    ModellerUtilities.ShowMessage(Resources.StrManageSharedDB + _sharedDatabaseType.ToString() + Resources.StrNotDefined, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    break;
            }
        }

        /// <summary>
        /// Opens the management of the prioritisations.
        /// </summary>
        /// <param name="sender">The prioritisation button.</param>
        /// <param name="e">Event arguments.</param>
        private void OnNew4rthBt(Object sender, System.EventArgs e)
        {
            // Only kind 0 makes this button visible; it opens a nested prioritisations dialog
            // (kind 6), offset 50 px.
            if (_sharedDatabaseType == 0)
            {
                Opacity = 0.5;
                frmManageModellingSet servicesDlg = new frmManageModellingSet(6);
                servicesDlg.Location = OffsetDialog(50);
                servicesDlg.StartPosition = FormStartPosition.Manual;
                servicesDlg.ShowDialog();
                Opacity = 1.00;
            }
            else
            {
                ModellerUtilities.ShowMessage(Resources.StrManageSharedDB + _sharedDatabaseType.ToString() + Resources.StrNotDefined, MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
        }

        /// <summary>
        /// Gets the current point of the object and offsets the point by an
        /// appropriate width and height.
        /// </summary>
        /// <param name="Offset">The amount to move the object by.</param>
        private Point OffsetDialog(int Offset)
        {
            // Both axes get the same offset from this form's top-left corner in screen
            // coordinates: with an offset of 50, (10, 20) becomes (60, 70).
            Point p = new Point();
            p.X = this.Location.X + Offset;
            p.Y = this.Location.Y + Offset;
            return p;
        }


        /// <summary>
        /// Disables the user interface whilst we are doing a point pick.
        /// </summary>
        /// <param name="enable">If true then everything enabled. If false everything is disabled.</param>
        private void DisableUserInterface(bool enable)
        {
            // The add, delete and close buttons and the list are always toggled.
            AddButton2.Enabled = enable; 
            DeleteButton2.Enabled = enable;
            CloseButton2.Enabled = enable;
            ItemList.Enabled = enable;
            // Of the optional buttons, only the four below are changed, and only when visible, so
            // hidden ones keep their Enabled state.
            if (CopyButton2.Visible)
                CopyButton2.Enabled = enable;
            if (EditButton2.Visible)
                EditButton2.Enabled = enable;
            if (NewStationButton2.Visible)
                NewStationButton2.Enabled = enable;
            if (MappingButton2.Visible)
                MappingButton2.Enabled = enable;
            // DoEvents processes pending messages, so the disabled state is painted before the
            // blocking position pick starts.
            Application.DoEvents();
        }

        /// <summary>
        /// This method searches the station overlays near the new station position and
        /// zooms to it.
        /// </summary>
        /// <param name="x">The x pos of where to find the base near.</param>
        /// <param name="y">The y pos of where to find the base near.</param>
        private void RunFindStationNormAccess(double x, double y)
        {
            //Create an internal overlay to work on
            Desktop SISDesktop = ClassWorkloadModeller.SisDesktop;
            // A temporary internal overlay is created and configured with the chart scale and
            // search strings, then made current. A $LOCATION point is placed at x and y and the
            // map redrawn, after which the overlay is removed. Then every overlay is scanned, and
            // those whose directory and source names match the loaded strings are refreshed and
            // zoomed to.
            DesktopBridge.SafeSetInt(SISDesktop, 4, 0, EmbeddedStringLoader.GetString(942407635), Convert.ToInt32(true));

            // This integer is read before the overlay is created and passed to
            // CreateInternalOverlay as its object id.
            int internalOverlayObjId = SISDesktop.GetInt(4, 0, EmbeddedStringLoader.GetString(942372033));
            SISDesktop.CreateInternalOverlay(EmbeddedStringLoader.GetString(942407651), internalOverlayObjId);

            //Create an internal dataset - natural search theme in which to perform the point search
            DesktopBridge.SafeSetFloat(SISDesktop, 5, internalOverlayObjId, EmbeddedStringLoader.GetString(942407677), ModellerUtilities.ChartScale);
            DesktopBridge.SafeSetString(SISDesktop, 5, internalOverlayObjId, "Search", EmbeddedStringLoader.GetString(942407568));
            DesktopBridge.SafeSetString(SISDesktop, 5, internalOverlayObjId, "ShortSearch", EmbeddedStringLoader.GetString(942407594));
            SISDesktop.SetInt(4, 0, EmbeddedStringLoader.GetString(942351373), internalOverlayObjId);

            //Create a point to search from
            SISDesktop.CreatePoint(x, y, 0.0, "$LOCATION", 0.0, 1.00);
            // The redraw happens after the point is created and before the overlay is removed.
            SISDesktop.Redraw(1);

            //Get rid of the overlay associated with the click point
            SISDesktop.RemoveOverlay(internalOverlayObjId);
            
            //Get the number of overlays in the SiS Desktop
            int noOfOverlays = SISDesktop.GetInt(4, 0, EmbeddedStringLoader.GetString(942372033));
            int i;

            //To geo-search we need to know whta the max search distance is, this is in the layer search properties
            bool belowSearch = false;
            // Read once, then used as the margin for every EnsureOpenWithin call.
            double maxSearchDistance = SISDesktop.GetFlt(4, 0, "$STATION_LOCATION_LINK_SEARCH_WIDTH");

            //Go through all of the overlays looking for the station overlays
            for (i = 0; i < noOfOverlays; i++)
            {
                // Each overlay is read inside its own try, so a failure leaves belowSearch as
                // earlier overlays set it and the loop moves on.
                try 
                {
                    // The overlay index i is turned into an object id before its properties are
                    // read.
                    int overlayObjId = SISDesktop.GetInt(5, i, EmbeddedStringLoader.GetString(942357460));
                    // The directory name is compared by culture, ignoring case, kana type and
                    // width; the source name test uses Contains, which is ordinal and
                    // case-sensitive.
                    if ((CultureInfo.CurrentCulture.CompareInfo.Compare(SISDesktop.GetStr(6, overlayObjId, "$DIRNAME"), EmbeddedStringLoader.GetString(942407518), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                        && SISDesktop.GetStr(6, overlayObjId, "$SOURCE_NAME").Contains(EmbeddedStringLoader.GetString(942399988)))
                    {

                        //Need to refresh the data from the database - as we have just placed a new station
                        SISDesktop.RefreshDataset(overlayObjId);

                        //EnsureOpenWithin: 
                        //does an ortho zoom and pan operation that encompasses the extent closes the theme menu down. 
                        SISDesktop.EnsureOpenWithin(x - 1.0, y - 1.0, 0.0, x + 1.0, y + 1.0, 0.0, maxSearchDistance);

                        //Jump into natural search
                        belowSearch = true;
                    }
                }
                catch (Exception)
                {
                    // Skip overlays that cannot be read
                }
            }
            //If there are overlays then we need to jump back into search
            if (belowSearch)
            {
                // The command is sent once, and only when at least one overlay matched. For a
                // point at (1000, 2000), each match was zoomed to the box from 999 to 1001 in x
                // and 1999 to 2001 in y, plus the search margin.
                SISDesktop.DoCommand("//Q");
            }
        }

        /// <summary>
        /// This method resizes the column widths so as long as there is only two columns.
        /// </summary>
        /// <param name="list">The relevant ListView control.</param>
        /// <param name="columnOne">The first column.</param>
        /// <param name="columnTwo">The second column.</param>
        private void SelectFirstItem(ListView list, int columnOne, int columnTwo)
        {
            //If there are any items
            if (list.Items.Count > 0)
            {
                //If any text in the first column is longer than 15 chars, auto resize the width
                bool autoResize = false;
                // Stops at the first item whose text in columnOne is longer than 15 characters; a
                // 16-character name triggers the resize, a 15-character one does not.
                foreach (ListViewItem item in list.Items)
                {
                    if (item.SubItems[columnOne].Text.Length > 15)
                    {
                        autoResize = true;
                        break;
                    }
                }

                if (autoResize == true)
                {
                    // Sizing to the header first and then to the content makes the result depend
                    // on the content only.
                    list.Columns[columnOne].AutoResize(ColumnHeaderAutoResizeStyle.None);
                    list.Columns[columnOne].AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent);
                    // The second column gets the rest of the list width with no margin, unlike the
                    // 25 px that OnListResize leaves.
                    list.Columns[columnTwo].Width = list.Width - list.Columns[columnOne].Width;
                }
            }
        }

        /// <summary>
        /// Calls the rolling shift dialogue to create a new shift
        /// </summary>
        /// <param name="sender">Object that has initiated the call</param>
        /// <param name="e">Event details</param>
        private void OnMenuRollingShiftClick(object sender, EventArgs e)
        {
            FormRollingShift rollingShiftForm = new FormRollingShift(string.Empty);
            rollingShiftForm.StartPosition = FormStartPosition.CenterScreen;
            // The shift list is reloaded for any result except Cancel.
            if (rollingShiftForm.ShowDialog() != DialogResult.Cancel)
            {
                LoadBas(CopySetKind.NamedShifts);
            }
        }

        /// <summary>
        /// Calls the named shift dialog to create a new shift
        /// </summary>
        /// <param name="sender">Object that has initiated the call</param>
        /// <param name="e">Event details</param>
        private void OnMenuOneOffShiftClick(object sender, EventArgs e)
        {
            FormShift shiftForm = new FormShift(string.Empty, string.Empty);
            shiftForm.StartPosition = FormStartPosition.CenterScreen;
            // Same rule as the rolling shift item: only Cancel skips the reload.
            if (shiftForm.ShowDialog() != DialogResult.Cancel)
            {
                LoadBas(CopySetKind.NamedShifts);
            }
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed.</param>
        protected override void Dispose(bool disposing)
        {
            // The container, and with it the tooltip and menu, is disposed only when disposing is
            // true. The finally block makes sure base.Dispose runs even if that throws.
            try
            {
                if (disposing && components != null)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        /// <summary>
        /// Creates and lays out the controls with layout suspended, then resumes it. Every optional
        /// button starts hidden, so OnFormLoad decides which appear. Click handlers are attached
        /// here, along with ItemSelectionChanged to NameAndDescription, Resize to OnListResize and
        /// Load to OnFormLoad.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(frmManageModellingSet));
            this.SetGroupBox = new GroupBox();
            this.PrioritisationButton2 = new Button();
            this.MappingButton2 = new Button();
            this.NewStationButton2 = new Button();
            this.EditButton2 = new Button();
            this.CopyButton2 = new Button();
            this.CloseButton2 = new Button();
            this.InfoLabel = new Label();
            this.ItemList = new ListView();
            this.DeleteButton2 = new Button();
            this.AddButton2 = new Button();
            this.ToolTipHelper = new ToolTip(this.components);
            this.ListContextMenu = new ContextMenuStrip(this.components);
            this.RollingShiftMenuItem2 = new ToolStripMenuItem();
            this.ShiftMenuItem2 = new ToolStripMenuItem();
            this.SetGroupBox.SuspendLayout();
            this.ListContextMenu.SuspendLayout();
            this.SuspendLayout();
            // 
            // SetGroupBox
            // 
            this.SetGroupBox.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.SetGroupBox.Controls.Add(this.PrioritisationButton2);
            this.SetGroupBox.Controls.Add(this.MappingButton2);
            this.SetGroupBox.Controls.Add(this.NewStationButton2);
            this.SetGroupBox.Controls.Add(this.EditButton2);
            this.SetGroupBox.Controls.Add(this.CopyButton2);
            this.SetGroupBox.Controls.Add(this.CloseButton2);
            this.SetGroupBox.Controls.Add(this.InfoLabel);
            this.SetGroupBox.Controls.Add(this.ItemList);
            this.SetGroupBox.Controls.Add(this.DeleteButton2);
            this.SetGroupBox.Controls.Add(this.AddButton2);
            this.SetGroupBox.Location = new Point(12, 12);
            this.SetGroupBox.Name = EmbeddedStringLoader.GetString(942407444);
            this.SetGroupBox.Size = new Size(571, 304);
            this.SetGroupBox.TabIndex = 6;
            this.SetGroupBox.TabStop = false;
            this.SetGroupBox.Text = EmbeddedStringLoader.GetString(942407454);
            // 
            // PrioritisationButton2
            // 
            this.PrioritisationButton2.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.PrioritisationButton2.Location = new Point(456, 217);
            this.PrioritisationButton2.Name = EmbeddedStringLoader.GetString(942407472);
            this.PrioritisationButton2.Size = new Size(109, 27);
            this.PrioritisationButton2.TabIndex = 18;
            this.PrioritisationButton2.Text = EmbeddedStringLoader.GetString(942403777);
            this.PrioritisationButton2.UseVisualStyleBackColor = true;
            this.PrioritisationButton2.Visible = false;
            this.PrioritisationButton2.Click += new EventHandler(this.OnNew4rthBt);
            // 
            // MappingButton2
            // 
            this.MappingButton2.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.MappingButton2.Location = new Point(456, 184);
            this.MappingButton2.Name = EmbeddedStringLoader.GetString(942403798);
            this.MappingButton2.Size = new Size(109, 27);
            this.MappingButton2.TabIndex = 17;
            this.MappingButton2.Text = EmbeddedStringLoader.GetString(942403815);
            this.MappingButton2.UseVisualStyleBackColor = true;
            this.MappingButton2.Visible = false;
            this.MappingButton2.Click += new EventHandler(this.OnNew3rdBt);
            // 
            // NewStationButton2
            // 
            this.NewStationButton2.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.NewStationButton2.Location = new Point(456, 151);
            this.NewStationButton2.Name = EmbeddedStringLoader.GetString(942403828);
            this.NewStationButton2.Size = new Size(109, 27);
            this.NewStationButton2.TabIndex = 16;
            this.NewStationButton2.Text = EmbeddedStringLoader.GetString(942403717);
            this.NewStationButton2.UseVisualStyleBackColor = true;
            this.NewStationButton2.Visible = false;
            this.NewStationButton2.Click += new EventHandler(this.OnServices);
            // 
            // EditButton2
            // 
            this.EditButton2.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.EditButton2.Location = new Point(456, 118);
            this.EditButton2.Name = EmbeddedStringLoader.GetString(942403722);
            this.EditButton2.Size = new Size(109, 27);
            this.EditButton2.TabIndex = 15;
            this.EditButton2.Text = EmbeddedStringLoader.GetString(942403739);
            this.EditButton2.UseVisualStyleBackColor = true;
            this.EditButton2.Visible = false;
            this.EditButton2.Click += new EventHandler(this.OnEdit);
            // 
            // CopyButton2
            // 
            this.CopyButton2.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.CopyButton2.Location = new Point(456, 85);
            this.CopyButton2.Name = EmbeddedStringLoader.GetString(942403752);
            this.CopyButton2.Size = new Size(109, 27);
            this.CopyButton2.TabIndex = 14;
            this.CopyButton2.Text = EmbeddedStringLoader.GetString(942403768);
            this.CopyButton2.UseVisualStyleBackColor = true;
            this.CopyButton2.Visible = false;
            this.CopyButton2.Click += new EventHandler(this.OnCopy);
            // 
            // CloseButton2
            // 
            this.CloseButton2.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.CloseButton2.Location = new Point(456, 271);
            this.CloseButton2.Name = EmbeddedStringLoader.GetString(942370682);
            this.CloseButton2.Size = new Size(109, 27);
            this.CloseButton2.TabIndex = 13;
            this.CloseButton2.Text = EmbeddedStringLoader.GetString(942364379);
            this.CloseButton2.UseVisualStyleBackColor = true;
            this.CloseButton2.Click += new EventHandler(this.OnCancel);
            // 
            // InfoLabel
            // 
            this.InfoLabel.AutoSize = true;
            this.InfoLabel.Location = new Point(4, 19);
            this.InfoLabel.Name = EmbeddedStringLoader.GetString(942403660);
            this.InfoLabel.Size = new Size(0, 13);
            this.InfoLabel.TabIndex = 12;
            // 
            // ItemList
            // 
            this.ItemList.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.ItemList.FullRowSelect = true;
            this.ItemList.HideSelection = false;
            this.ItemList.Location = new Point(10, 19);
            this.ItemList.MultiSelect = false;
            this.ItemList.Name = EmbeddedStringLoader.GetString(942403671);
            this.ItemList.Size = new Size(436, 279);
            this.ItemList.TabIndex = 11;
            this.ItemList.UseCompatibleStateImageBehavior = false;
            this.ItemList.View = View.Details;
            this.ItemList.ItemSelectionChanged += new ListViewItemSelectionChangedEventHandler(this.NameAndDescription);
            this.ItemList.Resize += new EventHandler(this.OnListResize);
            // 
            // DeleteButton2
            // 
            this.DeleteButton2.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.DeleteButton2.Location = new Point(456, 52);
            this.DeleteButton2.Name = EmbeddedStringLoader.GetString(942403673);
            this.DeleteButton2.Size = new Size(109, 27);
            this.DeleteButton2.TabIndex = 10;
            this.DeleteButton2.Text = EmbeddedStringLoader.GetString(942405837);
            this.DeleteButton2.UseVisualStyleBackColor = true;
            this.DeleteButton2.Click += new EventHandler(this.OnDelete);
            // 
            // AddButton2
            // 
            this.AddButton2.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.AddButton2.Location = new Point(456, 19);
            this.AddButton2.Name = EmbeddedStringLoader.GetString(942403703);
            this.AddButton2.Size = new Size(109, 27);
            this.AddButton2.TabIndex = 3;
            this.AddButton2.Text = EmbeddedStringLoader.GetString(942370953);
            this.AddButton2.UseVisualStyleBackColor = true;
            this.AddButton2.Click += new EventHandler(this.OnAdd);
            // 
            // ListContextMenu
            // 
            this.ListContextMenu.Items.AddRange(new ToolStripItem[] { this.RollingShiftMenuItem2, this.ShiftMenuItem2 });
            this.ListContextMenu.Name = EmbeddedStringLoader.GetString(942403597);
            this.ListContextMenu.Size = new Size(113, 48);
            // 
            // RollingShiftMenuItem2
            // 
            this.RollingShiftMenuItem2.DisplayStyle = ToolStripItemDisplayStyle.Text;
            this.RollingShiftMenuItem2.Name = EmbeddedStringLoader.GetString(942403618);
            this.RollingShiftMenuItem2.Size = new Size(112, 22);
            this.RollingShiftMenuItem2.Text = EmbeddedStringLoader.GetString(942404034);
            this.RollingShiftMenuItem2.Click += new EventHandler(this.OnMenuRollingShiftClick);
            // 
            // ShiftMenuItem2
            // 
            this.ShiftMenuItem2.DisplayStyle = ToolStripItemDisplayStyle.Text;
            this.ShiftMenuItem2.Name = EmbeddedStringLoader.GetString(942404048);
            this.ShiftMenuItem2.Size = new Size(112, 22);
            this.ShiftMenuItem2.Text = EmbeddedStringLoader.GetString(942404085);
            this.ShiftMenuItem2.Click += new EventHandler(this.OnMenuOneOffShiftClick);
            // 
            // frmManageModellingSet
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(595, 322);
            this.ControlBox = false;
            this.Controls.Add(this.SetGroupBox);
            this.Icon = (Icon)resources.GetObject(EmbeddedStringLoader.GetString(942368919));
            this.Name = EmbeddedStringLoader.GetString(942404090);
            this.Text = EmbeddedStringLoader.GetString(942404090);
            this.Load += new EventHandler(this.OnFormLoad);
            this.SetGroupBox.ResumeLayout(false);
            this.SetGroupBox.PerformLayout();
            this.ListContextMenu.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }

}

/*
 * A dialog for creating a shift, or for editing the schedule of an existing one. The schedule is a
 * grid of rows, each holding a weekday, a start time, an end time and two numeric values. Load
 * builds the grid columns and, when a shift name was passed in, fills the grid through the
 * ClassShifts field. OK reads the grid back into that same ClassShifts instance and writes it to
 * the database as either a new shift or an update. The duplicate group copies the rows of one day,
 * picked in cboNaming, onto the day or days picked in DayTypeComboBox: the target days' existing
 * rows are removed first and the copies are appended afterwards. Every cell is looked up by the
 * column Name strings set in Load, and days are matched against the exact English day names.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace WorkloadModeller
{
    public partial class FormShift : Form
    {

        #region Private members

        /// <summary>
        /// Name of the shift being edited. A non-empty value switches both Load and OK into edit
        /// mode, and an empty value means a new shift is being created.
        /// </summary>
        private string shiftNm = string.Empty;
        /// <summary>
        /// Comment passed in for an existing shift. Load copies it into CommentTextBox; after that
        /// the text box, not this field, is what OK saves.
        /// </summary>
        private string shiftComment = string.Empty;
        /// <summary>
        /// Shared between Load, which fills the grid from it, and OK, which loads the grid back
        /// into it before saving. One instance therefore lives for the whole life of the form.
        /// </summary>
        private ClassShifts shift = new ClassShifts();

        #endregion

        #region Public methods

        /// <summary>
        /// Both arguments default to empty, and an empty name opens the form in new-shift mode.
        /// </summary>
        public FormShift(string shiftName = "",string shiftComment = "")
        {
            // This must run first, because it creates the controls that are renamed just below;
            // before this call they are null.
            InitializeComponent(); 
            this.shiftNm = shiftName;
            this.shiftComment = shiftComment;

            //set controls names

            this.ctlOK.Name = "FormShift.ctlOK";
            this.ctlCancel.Name = "FormShift.ctlCancel";
            this.gridActivities.Name = "FormShift.gridActivities";
            this.ctlDuplicate.Name = "FormShift.ctlDuplicate";
            this.cboNaming.Name = "FormShift.cboNaming";
        }

        #endregion

        #region Private methods

        /// <summary>
        /// The grid columns are built here rather than in the designer. The cell names "dayPeriod",
        /// "StartTime", "EndTime", "PercentAvailable" and "reactionMinutes" are the keys that every
        /// handler below looks up, so renaming one breaks those lookups.
        /// </summary>
        private void FormShift_Load(object sender, System.EventArgs e)
        {
            // With no open database there is nothing to load or save, so the form closes before
            // any columns are built.
            if (ModellerUtilities.Database == null)
            {
                Close();
                return;
            }
            //type
            DataGridViewComboBoxColumn TypeColumn = new DataGridViewComboBoxColumn();
            // These seven strings are the only values the Type cell can take. RemoveAllRows,
            // Duplicate and the duplicate check compare against them with exact ==, so their
            // spelling and case must stay the same in all of those places.
            TypeColumn.Items.Add("Sunday");
            TypeColumn.Items.Add("Monday");
            TypeColumn.Items.Add("Tuesday");
            TypeColumn.Items.Add("Wednesday");
            TypeColumn.Items.Add("Thursday");
            TypeColumn.Items.Add("Friday");
            TypeColumn.Items.Add("Saturday");
            TypeColumn.SortMode = DataGridViewColumnSortMode.Automatic;
            TypeColumn.HeaderText = "Type";
            // "dayPeriod" is the key every handler uses to read a row's day.
            TypeColumn.Name = "dayPeriod";
            gridActivities.Columns.Add(TypeColumn);

            //Start time field
            GridTimeControl StartTimeColumn = new GridTimeControl();            
            // This local column shadows the designer field of the same name. The designer columns
            // are never added to the grid; this one is.
            StartTimeColumn.SortMode = DataGridViewColumnSortMode.Automatic;
            StartTimeColumn.Width = 80;

            StartTimeColumn.HeaderText = "Start Time";
            // The name is the cell key read by DefaultValuesNeeded, Duplicate and Duplicated.
            StartTimeColumn.Name = "StartTime";
            gridActivities.Columns.Add(StartTimeColumn);
            
            GridTimeControl EndTimeColumn = new GridTimeControl();
            EndTimeColumn.SortMode = DataGridViewColumnSortMode.Automatic;
            EndTimeColumn.Width = 80;
            EndTimeColumn.HeaderText = "End Time";
            EndTimeColumn.Name = "EndTime";
            gridActivities.Columns.Add(EndTimeColumn);

            DataGridViewTextBoxColumn ExtraColumn = new DataGridViewTextBoxColumn();
            ExtraColumn.SortMode = DataGridViewColumnSortMode.Automatic;
            ExtraColumn.Width = 70;
            ExtraColumn.HeaderText = "Concurrent jobs";
            // The name and the header differ: cells keyed "PercentAvailable" show under
            // "Concurrent jobs". New rows default to 100 here.
            ExtraColumn.Name = "PercentAvailable";
            gridActivities.Columns.Add(ExtraColumn);

            DataGridViewTextBoxColumn PosColumn = new DataGridViewTextBoxColumn();
            PosColumn.SortMode = DataGridViewColumnSortMode.Automatic;
            PosColumn.Width = 70;
            PosColumn.HeaderText = "Max Concurrent";
            // Cells keyed "reactionMinutes" show under "Max Concurrent". New rows default to 0
            // here.
            PosColumn.Name = "reactionMinutes";
            gridActivities.Columns.Add(PosColumn);

            // for existing shifts           
            if (!string.IsNullOrEmpty(shiftNm))
            {
                // Edit mode. The name box is locked, so on OK, NameTextBox.Text still equals
                // shiftNm, and that is the name the update is written under.
                Text = "Shift properties";
                NameTextBox.Text = shiftNm;
                NameTextBox.Enabled = false;
                CommentTextBox.Text = shiftComment;
                ctlOK.Text = "Modify shape";

                // get the activities for this shift from the database and fill in the grid table
                
                shift.loadNamedShiftIntoGrid(shiftNm, gridActivities); 
            }
            else
            {
                // New-shift mode leaves the grid empty, apart from the row the user adds.
                Text = "New shift";
                NameTextBox.Enabled = true;
            }
            
        }

        private void ctlCancel_Click(object sender, System.EventArgs e)
        {
            // Setting DialogResult lets a caller using ShowDialog tell a cancel apart from a saved
            // new shift.
            DialogResult = System.Windows.Forms.DialogResult.Cancel;
            Close();
        }

        /// <summary>
        /// The two branches are decided by whether a shift name was supplied. Edit mode skips the
        /// name checks, because the name cannot be changed there.
        /// </summary>
        private void ctlOK_Click(object sender, System.EventArgs e)
        {
            // we're modifying an existing shape!
            if (!string.IsNullOrEmpty(shiftNm))
            {
                // read the grid values into the shift and compare with the database, then write an update into the database
                if (!shift.loadShiftFromGrid(1, NameTextBox.Text, CommentTextBox.Text, gridActivities, 0, default(DateTime)))
                {
                    // A failed read of the grid keeps the form open so the user can correct the
                    // rows; nothing is written.
                    return;
                }

                // The update is keyed by the name in the locked text box, which is the original
                // shift name.
                shift.updateExistingShiftInDatabase(NameTextBox.Text, CommentTextBox.Text);

                // The form closes here without setting DialogResult, unlike the new-shift branch
                // below.
                Close();
            }
            else
            {
                // we're creating a new one: validate the name
                if (Regex.IsMatch(NameTextBox.Text, "^[0-9]"))
                {
                    // This only tests the first character. For example, "2nd shift" is rejected
                    // while "Shift2" passes, and an empty name does not match at all.
                    ModellerUtilities.ShowMessage("Name must not begin with a number.", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return;
                }

                // Any primary key above zero means a shift with this name is already stored, so
                // creation stops before the grid is read.
                if (ModellerUtilities.Database.GetShiftPk(NameTextBox.Text) > 0)
                {
                    ModellerUtilities.ShowMessage(NameTextBox.Text + " already exists in the project. Choose another name.", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return;
                }

                // fill shift object with parameters from grid
                shift.clear();
                
                // The shared object is cleared just before this, so the load starts from an empty
                // state even if an earlier OK press on this form failed partway. On failure the
                // form stays open and nothing is written.
                if (shift.loadShiftFromGrid(1, NameTextBox.Text, CommentTextBox.Text, gridActivities, 0, default(DateTime)))
                {
                    // write to database
                    shift.writeNewShiftToDatabase(1, 0, default(DateTime));
                    // Close the shift form
                    DialogResult = System.Windows.Forms.DialogResult.OK;
                    Close();
                }
            }
        }

        /// <summary>
        /// The grid raises this for the placeholder row when the user starts a new row. The day is
        /// left empty, so the user still has to pick one before the row takes part in duplication.
        /// </summary>
        private void gridActivities_DefaultValuesNeeded(object sender, DataGridViewRowEventArgs e)
        {
            // Called when the user adds a new row to the shape's table
            e.Row.Cells["StartTime"].Value = "08:30:00";
            e.Row.Cells["EndTime"].Value = "17:00:00";           
            e.Row.Cells["reactionMinutes"].Value = 0;            
            e.Row.Cells["PercentAvailable"].Value = 100;            
        }

        /// <summary>
        /// Copies one day's rows onto other days. The source day is cboNaming, and the target day
        /// or day group is DayTypeComboBox. For example, with Monday rows 09:00:00–17:00:00,
        /// choosing "Weekday (Mon-friday)" and "Monday" removes the Tuesday to Friday rows and then
        /// adds a copy of each Monday row to each of those four days.
        /// </summary>
        private void ctlDuplicate_Click(object sender, EventArgs e)
        {
            // DayTypeComboBox is a drop-down list, so its text is empty until an item is chosen.
            if (string.IsNullOrEmpty(DayTypeComboBox.Text))
            {
                ModellerUtilities.ShowMessage("Please select a day to copy from", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            // cboNaming is filled on click, so its text is empty until a day present in the grid
            // has been chosen.
            if (string.IsNullOrEmpty(cboNaming.Text))
            {
                ModellerUtilities.ShowMessage("Please select a day to copy to", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            // Choosing the same single day on both sides would first delete and then re-add
            // nothing useful, so it is rejected. The comparison ignores case and width.
            if (CultureInfo.CurrentCulture.CompareInfo.Compare(cboNaming.Text??string.Empty,DayTypeComboBox.Text ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
            {
                ModellerUtilities.ShowMessage("Select a different day to copy to", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            // An exact, case-sensitive match against the dayPeriod values is required here; the
            // rows found this way are the ones Duplicate will copy.
            bool rowprsnt = false;
            foreach (DataGridViewRow row in gridActivities.Rows)
            {
                if (row.Cells["dayPeriod"].Value != null && row.Cells["dayPeriod"].Value.ToString() == cboNaming.Text)
                {
                    rowprsnt = true;
                    break;
                }
            }
            // With no source rows, removing the target days' rows and copying nothing would only
            // empty those days, so the method stops first.
            if (rowprsnt == false)
            {
                ModellerUtilities.ShowMessage("The shift doesn't have schedule for this day" + cboNaming.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            // The order matters: the target days are emptied before copying, so the copies replace
            // the old rows instead of being mixed in with them.
            RemoveRows(DayTypeComboBox.Text);
            Duplicate(DayTypeComboBox.Text, cboNaming.Text);

        }

        /// <summary>
        /// The parameter names the target selection (a day, a weekday group, the weekend or all
        /// days). Every day it covers is cleared, except the source day in cboNaming, whose rows
        /// must survive to be copied.
        /// </summary>
        private void RemoveRows(string from)
        {
            // Null becomes empty so that the comparisons below fall through to the final else
            // branch rather than comparing null.
            string lowerfrom = from ?? string.Empty;
            // Each comparison ignores case, kana type and width, so "monday" matches the Monday
            // entry. Each branch covers one of the ten DayTypeComboBox entries.
            if (CultureInfo.CurrentCulture.CompareInfo.Compare(lowerfrom , "Sunday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) ==0)
            {
                if(CultureInfo.CurrentCulture.CompareInfo.Compare(cboNaming.Text ,"Sunday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) !=0 )
                RemoveAllRows("Sunday");
            }
            else if (CultureInfo.CurrentCulture.CompareInfo.Compare(lowerfrom ,"Monday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) ==0)
            {
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(cboNaming.Text , "Monday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                    RemoveAllRows("Monday");
            }
            else if (CultureInfo.CurrentCulture.CompareInfo.Compare(lowerfrom, "Tuesday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
            {
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(cboNaming.Text, "Tuesday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                    RemoveAllRows("Tuesday");
            }
            else if (CultureInfo.CurrentCulture.CompareInfo.Compare(lowerfrom, "Wednesday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
            {
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(cboNaming.Text, "Wednesday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                    RemoveAllRows("Wednesday");
            }
            else if (CultureInfo.CurrentCulture.CompareInfo.Compare(lowerfrom, "Thursday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
            {
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(cboNaming.Text, "Thursday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                    RemoveAllRows("Thursday");
            }
            else if (CultureInfo.CurrentCulture.CompareInfo.Compare(lowerfrom, "Friday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
            {
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(cboNaming.Text, "Friday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                    RemoveAllRows("Friday");
            }
            else if (CultureInfo.CurrentCulture.CompareInfo.Compare(lowerfrom, "Saturday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
            {
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(cboNaming.Text, "Saturday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                    RemoveAllRows("Saturday");
            }
            else if (CultureInfo.CurrentCulture.CompareInfo.Compare(lowerfrom, "Weekday (Mon-friday)", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
            {
                // For a group target, the source day is skipped when it lies inside the group. For
                // example, source Wednesday with target "Weekday (Mon-friday)" clears Monday,
                // Tuesday, Thursday and Friday.
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(cboNaming.Text, "Monday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                    RemoveAllRows("Monday");
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(cboNaming.Text, "Tuesday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                    RemoveAllRows("Tuesday");
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(cboNaming.Text, "Wednesday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                    RemoveAllRows("Wednesday");
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(cboNaming.Text, "Thursday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                    RemoveAllRows("Thursday");
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(cboNaming.Text, "Friday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                    RemoveAllRows("Friday");

            }
            else if (CultureInfo.CurrentCulture.CompareInfo.Compare(lowerfrom, "Weekend (Sat-Sun)", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
            {
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(cboNaming.Text, "Sunday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                    RemoveAllRows("Sunday");
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(cboNaming.Text, "Saturday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                    RemoveAllRows("Saturday");

            }
            else if (CultureInfo.CurrentCulture.CompareInfo.Compare(lowerfrom, "All days", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
            {
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(cboNaming.Text, "Sunday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                    RemoveAllRows("Sunday");
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(cboNaming.Text, "Monday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                    RemoveAllRows("Monday");
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(cboNaming.Text, "Tuesday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                    RemoveAllRows("Tuesday");
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(cboNaming.Text, "Wednesday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                    RemoveAllRows("Wednesday");
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(cboNaming.Text, "Thursday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                    RemoveAllRows("Thursday");
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(cboNaming.Text, "Friday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                    RemoveAllRows("Friday");
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(cboNaming.Text, "Saturday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                    RemoveAllRows("Saturday");

            }
            else
            {
                    // This is reached only if the text matches none of the ten entries. The caller
                    // still goes on to call Duplicate after this returns.
                    ModellerUtilities.ShowMessage("Please select a day to copy from", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
            }
        }

        // to remove the rows
        private void RemoveAllRows(string src)
        {
            // Count - 2 skips the last row, which is the grid's placeholder for new entries. The
            // loop runs backwards so that RemoveAt does not shift rows it has not yet visited.
            for (int i = (gridActivities.Rows.Count - 2); i >= 0; i--)
            {
                // Day matching here is exact and case-sensitive against the fixed combo-column
                // values. Rows with no day chosen are left alone.
                if (gridActivities.Rows[i].Cells["dayPeriod"].Value != null && gridActivities.Rows[i].Cells["dayPeriod"].Value.ToString() == src)
                {                    
                   gridActivities.Rows.RemoveAt(i);
                }
            }
        }

        // to duplicate the rows
        private void Duplicate(string src, string dest)
        {            
            // A snapshot of the source rows, taken before any copies are added, so rows appended
            // by Duplicated are never read back as sources.
            List<GridRowData> lstRows = new List<GridRowData>(); 

            // This captures the first run of the form digits-colon-digits-colon-digits from a
            // cell's text; underscores are allowed in place of digits. For example, "08:30:00" is
            // captured whole.
            Regex reg = new Regex(@"(?<Time>[_0-9]*:[_0-9]*:[_0-9]*)");         

            string s = string.Empty;
            

            foreach (DataGridViewRow row in gridActivities.Rows)
            {
                if (row.Cells["dayPeriod"].Value != null)
                {
                    // The source rows are those whose day equals the parameter named dest (the
                    // cboNaming day). The comparison is exact and case-sensitive.
                    if (row.Cells["dayPeriod"].Value.ToString() == dest)
                    {
                        GridRowData r = new GridRowData();
                        // If the cell text holds no such pattern, the group is unsuccessful and
                        // ToString gives an empty string, so the copy gets an empty time.
                        Match m = reg.Match( Convert.ToString(row.Cells["StartTime"].Value));
                        r.StartTime = m.Groups["Time"].ToString();

                        m = reg.Match(Convert.ToString(row.Cells["EndTime"].Value));
                        r.EndTime = m.Groups["Time"].ToString();

                        // Percent holds the "reactionMinutes" cell and Weight holds
                        // "PercentAvailable". Duplicated writes them back to the same two keys, so
                        // the values keep their columns.
                        r.Percent = Convert.ToString(row.Cells["reactionMinutes"].Value);
                        r.Weight = Convert.ToString(row.Cells["PercentAvailable"].Value);
                        lstRows.Add(r);
                    }
                }
            }
          
            // Here s is the target selection from DayTypeComboBox. Each branch hands the snapshot
            // to Duplicated once for each day it covers, skipping the source day so that its own
            // rows are not doubled.
            s = src ?? string.Empty;
            {
                // The same case- and width-insensitive comparison is used as in RemoveRows, so the
                // two methods always pick the same set of target days.
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(s, "Sunday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                {
                    if (CultureInfo.CurrentCulture.CompareInfo.Compare(dest, "Sunday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth)!=0)
                      Duplicated("Sunday", lstRows);
                }
                
                else if (CultureInfo.CurrentCulture.CompareInfo.Compare(s, "Monday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                {
                    if (CultureInfo.CurrentCulture.CompareInfo.Compare(dest, "Monday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                        Duplicated("Monday", lstRows);
                }
                else if (CultureInfo.CurrentCulture.CompareInfo.Compare(s, "Tuesday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                {
                    if (CultureInfo.CurrentCulture.CompareInfo.Compare(dest, "Tuesday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                        Duplicated("Tuesday", lstRows);
                }
                else if (CultureInfo.CurrentCulture.CompareInfo.Compare(s, "Wednesday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                {
                    if (CultureInfo.CurrentCulture.CompareInfo.Compare(dest, "Wednesday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                        Duplicated("Wednesday", lstRows);
                }
                else if (CultureInfo.CurrentCulture.CompareInfo.Compare(s, "Thursday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                {
                    if (CultureInfo.CurrentCulture.CompareInfo.Compare(dest, "Thursday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                        Duplicated("Thursday", lstRows);
                }
                else if (CultureInfo.CurrentCulture.CompareInfo.Compare(s, "Friday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                {
                    if (CultureInfo.CurrentCulture.CompareInfo.Compare(dest, "Friday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                        Duplicated("Friday", lstRows);
                }
                else if (CultureInfo.CurrentCulture.CompareInfo.Compare(s, "Saturday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                {
                    if (CultureInfo.CurrentCulture.CompareInfo.Compare(dest, "Saturday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                        Duplicated("Saturday", lstRows);
                }
                else if (CultureInfo.CurrentCulture.CompareInfo.Compare(s, "Weekday (Mon-friday)", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                {
                    // For example, with a Monday source and "Weekday (Mon-friday)" as target,
                    // Duplicated runs four times, once each for Tuesday to Friday.
                    if (CultureInfo.CurrentCulture.CompareInfo.Compare(dest, "Monday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                        Duplicated("Monday", lstRows);
                    if (CultureInfo.CurrentCulture.CompareInfo.Compare(dest, "Tuesday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                        Duplicated("Tuesday", lstRows);
                    if (CultureInfo.CurrentCulture.CompareInfo.Compare(dest, "Wednesday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                        Duplicated("Wednesday", lstRows);
                    if (CultureInfo.CurrentCulture.CompareInfo.Compare(dest, "Thursday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                        Duplicated("Thursday", lstRows);
                    if (CultureInfo.CurrentCulture.CompareInfo.Compare(dest, "Friday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                        Duplicated("Friday", lstRows);
                }
                            
                else if (CultureInfo.CurrentCulture.CompareInfo.Compare(s, "Weekend (Sat-Sun)", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                {
                    if (CultureInfo.CurrentCulture.CompareInfo.Compare(dest, "Sunday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                        Duplicated("Sunday", lstRows);
                    if (CultureInfo.CurrentCulture.CompareInfo.Compare(dest, "Saturday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                        Duplicated("Saturday", lstRows);
                }

                else if (CultureInfo.CurrentCulture.CompareInfo.Compare(s, "All days", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                {
                    if (CultureInfo.CurrentCulture.CompareInfo.Compare(dest, "Sunday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                        Duplicated("Sunday", lstRows);
                    if (CultureInfo.CurrentCulture.CompareInfo.Compare(dest, "Monday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                        Duplicated("Monday", lstRows);
                    if (CultureInfo.CurrentCulture.CompareInfo.Compare(dest, "Tuesday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                        Duplicated("Tuesday", lstRows);
                    if (CultureInfo.CurrentCulture.CompareInfo.Compare(dest, "Wednesday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                        Duplicated("Wednesday", lstRows);
                    if (CultureInfo.CurrentCulture.CompareInfo.Compare(dest, "Thursday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                        Duplicated("Thursday", lstRows);
                    if (CultureInfo.CurrentCulture.CompareInfo.Compare(dest, "Friday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                        Duplicated("Friday", lstRows);
                    if (CultureInfo.CurrentCulture.CompareInfo.Compare(dest, "Saturday", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                        Duplicated("Saturday", lstRows);
                }
                else            
                        ModellerUtilities.ShowMessage("Please select a day to copy from", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Appends one grid row for each snapshot entry and stamps it with the given day. Called
        /// once per target day, so n source rows across four days add 4n rows.
        /// </summary>
        private void Duplicated(string src, List<GridRowData> lstRows)
        {
            foreach (GridRowData r in lstRows)
            {
                DataGridViewRow gridrow = new DataGridViewRow();

                // The new row is inserted ahead of the placeholder row, which stays last.
                gridActivities.Rows.Add(gridrow);
                // Count - 2 is the row just added. For example, with three data rows plus the
                // placeholder, Count becomes 5 after the add, and index 3 is the new row.
                int numRws = gridActivities.Rows.Count-2;

                // The day is written as the plain day name, one of the combo-column values, so
                // later exact comparisons will match it.
                gridActivities.Rows[numRws].Cells["dayPeriod"].Value = src;
                gridActivities.Rows[numRws].Cells["StartTime"].Value = r.StartTime ;
                gridActivities.Rows[numRws].Cells["EndTime"].Value = r.EndTime;
                // Percent came from this same key in Duplicate, so the value round-trips
                // unchanged.
                gridActivities.Rows[numRws].Cells["reactionMinutes"].Value = r.Percent;
                gridActivities.Rows[numRws].Cells["PercentAvailable"].Value = r.Weight;



            }


        }
        /// <summary>
        /// Rebuilt on every click, so the list offers only days that have rows right now. The order
        /// is always Sunday to Saturday, and an empty grid gives an empty list.
        /// </summary>
        private void cboNaming_Click(object sender, EventArgs e)
        {
            // Clearing first stops days from piling up as duplicates across repeated clicks.
            cboNaming.Items.Clear();
            if (GridContainsDay("Sunday"))
                cboNaming.Items.Add("Sunday");

            if (GridContainsDay("Monday"))
                cboNaming.Items.Add("Monday");

            if (GridContainsDay("Tuesday"))
                cboNaming.Items.Add("Tuesday");

            if (GridContainsDay("Wednesday"))
                cboNaming.Items.Add("Wednesday");

            if (GridContainsDay("Thursday"))
                cboNaming.Items.Add("Thursday");

            if (GridContainsDay("Friday"))
                cboNaming.Items.Add("Friday");

            if (GridContainsDay("Saturday"))
                cboNaming.Items.Add("Saturday");

        }

        /// <summary>
        /// Returns true at the first row whose day matches, ignoring case. Rows with no day chosen,
        /// such as the placeholder, are skipped.
        /// </summary>
        private bool GridContainsDay(string day)
        {
            foreach (DataGridViewRow row in gridActivities.Rows)
            {
                if (row.Cells["dayPeriod"].Value != null)
                {
                    // This comparison ignores case, unlike the exact == checks used by
                    // duplication. The combo-column values are fixed, so in practice both kinds of
                    // check agree.
                    if (day.Equals(row.Cells["dayPeriod"].Value.ToString(), StringComparison.OrdinalIgnoreCase))
                        return true;
                }
            }
            return false;
        }

        #endregion

        #region Nested type: GridRowData

        /// <summary>
        /// Holds one source row's cell text while rows are being copied. All four values are stored
        /// as strings, so no parsing happens between read and write.
        /// </summary>
        private struct GridRowData
        {
            public string StartTime { get; set; }

            public string EndTime { get; set; }

            /// <summary>
            /// Carries the "reactionMinutes" cell value, not "PercentAvailable"; Weight carries
            /// that one.
            /// </summary>
            public string Percent { get; set; }

            public string Weight { get; set; }
        }

        #endregion
        
    }
}

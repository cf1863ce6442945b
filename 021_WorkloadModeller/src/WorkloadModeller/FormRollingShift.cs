/*
 * Shows a dialog that creates or edits a rolling shift. The shift's slots are edited as grid rows
 * and written to the project database through a ClassShifts instance. The constructor only records
 * the name. Load builds the columns and, for an existing shift, fills the grid, comment, pattern
 * length and first day. OK needs loadShiftFromGrid to succeed before either the update or the
 * new-shift write runs.
 */
using System;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace WorkloadModeller
{
    /// <summary>
    /// Edits a rolling shift: a pattern of a number of days that repeats from its first day, each
    /// slot given by its day number in the pattern. It is the numdays counterpart of FormShift and
    /// stores through ClassShifts, whose grid column names it uses. An empty name opens a new shift;
    /// for an existing one the pattern length and first day are shown but kept, as only the comment
    /// and the slots are updated.
    /// </summary>
    public class FormRollingShift : Form
    {
        /// <summary>
        /// Passed to both loadShiftFromGrid and writeNewShiftToDatabase, so reading the grid and
        /// writing a new shift use the same type value.
        /// </summary>
        private const int RollingShiftType = 2;

        private readonly string shiftNm;
        /// <summary>
        /// Shared by Load and OK; on the new-shift path OK calls clear on it before reading the
        /// grid.
        /// </summary>
        private readonly ClassShifts shift = new ClassShifts();

        private readonly DataGridView gridActivities = new DataGridView();
        private readonly TextBox NameTextBox = new TextBox();
        private readonly TextBox CommentTextBox = new TextBox();
        private readonly NumericUpDown DaysUpDown = new NumericUpDown();
        private readonly DateTimePicker DayOnePicker = new DateTimePicker();
        private readonly Button ctlOK = new Button();
        private readonly Button ctlCancel = new Button();

        public FormRollingShift(string shiftName)
        {
            // Null is stored as empty, so a null name also opens the dialog for a new shift.
            shiftNm = shiftName ?? string.Empty;
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            ClientSize = new Size(496, 560);
            MinimizeBox = false;
            MaximizeBox = false;
            Name = "FormRollingShift";
            gridActivities.Name = "FormRollingShift.gridActivities";
            gridActivities.Location = new Point(12, 12);
            gridActivities.Size = new Size(472, 378);
            gridActivities.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            gridActivities.DefaultValuesNeeded += gridActivities_DefaultValuesNeeded;
            AddLabelled("Days in pattern", DaysUpDown, 406, 80);
            DaysUpDown.Minimum = 1;
            DaysUpDown.Maximum = 366;
            AddLabelled("First day", DayOnePicker, 437, 192);
            AddLabelled("Name", NameTextBox, 468, 192);
            AddLabelled("Comment", CommentTextBox, 497, 398);
            ctlOK.Name = "FormRollingShift.ctlOK";
            ctlOK.Text = "OK";
            ctlOK.Location = new Point(291, 527);
            ctlOK.Size = new Size(81, 27);
            ctlOK.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            ctlOK.Click += ctlOK_Click;
            ctlCancel.Name = "FormRollingShift.ctlCancel";
            ctlCancel.Text = "Cancel";
            ctlCancel.Location = new Point(403, 527);
            ctlCancel.Size = new Size(81, 27);
            ctlCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            ctlCancel.Click += ctlCancel_Click;
            Controls.AddRange(new Control[] { gridActivities, ctlOK, ctlCancel });
            AcceptButton = ctlOK;
            CancelButton = ctlCancel;
            Load += FormRollingShift_Load;
        }

        /// <summary>
        /// The label sits at x 12, 3 pixels lower so it lines up with the control's text, and the
        /// control sits at x 110. Both are anchored bottom-left, so they stay under the grid, which
        /// stretches on all sides as the form resizes.
        /// </summary>
        private void AddLabelled(string text, Control control, int top, int width)
        {
            Label label = new Label();
            label.Text = text;
            label.AutoSize = true;
            label.Location = new Point(12, top + 3);
            label.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            control.Location = new Point(110, top);
            control.Size = new Size(width, 20);
            control.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            Controls.Add(label);
            Controls.Add(control);
        }

        private void AddColumn(DataGridViewColumn column, string name, string header, int width)
        {
            column.Name = name;
            column.HeaderText = header;
            column.Width = width;
            // Automatic lets a click on the column header sort the rows.
            column.SortMode = DataGridViewColumnSortMode.Automatic;
            gridActivities.Columns.Add(column);
        }

        private void FormRollingShift_Load(object sender, EventArgs e)
        {
            // Without a database there is nothing to load or save.
            if (ModellerUtilities.Database == null)
            {
                Close();
                return;
            }
            // Columns are added only after the database check. Their names must match the cell
            // keys used in gridActivities_DefaultValuesNeeded, or those lookups fail.
            AddColumn(new DataGridViewTextBoxColumn(), "dayPeriod", "Day", 50);
            AddColumn(new GridTimeControl(), "StartTime", "Start Time", 80);
            AddColumn(new GridTimeControl(), "EndTime", "End Time", 80);
            AddColumn(new DataGridViewTextBoxColumn(), "reactionMinutes", "Reaction (minutes)", 90);
            AddColumn(new DataGridViewTextBoxColumn(), "PercentAvailable", "Available (%)", 80);
            if (string.IsNullOrEmpty(shiftNm))
            {
                Text = "New rolling shift";
                return;
            }
            Text = "Rolling shift properties";
            NameTextBox.Text = shiftNm;
            NameTextBox.Enabled = false;
            shift.loadNamedShiftIntoGrid(shiftNm, gridActivities);
            CommentTextBox.Text = shift.getShiftComment(shiftNm);
            int numDays;
            DateTime dayOne;
            shift.getShiftDetailsFromShiftName(shiftNm, out numDays, out dayOne);
            // Setting Value outside Minimum..Maximum throws, so the stored length is clamped to
            // 1..366 first; for example, 400 shows as 366 and 0 as 1.
            DaysUpDown.Value = Math.Max(DaysUpDown.Minimum, Math.Min(DaysUpDown.Maximum, numDays));
            // A first day earlier than the picker's MinDate is shown as MinDate, because assigning
            // an earlier value would throw.
            DayOnePicker.Value = dayOne < DayOnePicker.MinDate ? DayOnePicker.MinDate : dayOne;
            DaysUpDown.Enabled = false;
            DayOnePicker.Enabled = false;
        }

        private void ctlCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        /// <summary>
        /// An existing shift has its slots and comment replaced; a new one needs a free name that
        /// does not begin with a number. A grid that fails its checks keeps the dialog open.
        /// </summary>
        private void ctlOK_Click(object sender, EventArgs e)
        {
            int numDays = (int)DaysUpDown.Value;
            // Date drops the time of day the picker carries, so only the day is passed on.
            DateTime dayOne = DayOnePicker.Value.Date;
            if (!string.IsNullOrEmpty(shiftNm))
            {
                // On failure the dialog stays open and nothing is written. The name comes from
                // shiftNm, not from the disabled text box.
                if (!shift.loadShiftFromGrid(RollingShiftType, shiftNm, CommentTextBox.Text, gridActivities, numDays, dayOne))
                {
                    return;
                }
                shift.updateExistingShiftInDatabase(shiftNm, CommentTextBox.Text);
                DialogResult = DialogResult.OK;
                Close();
                return;
            }
            if (Regex.IsMatch(NameTextBox.Text, "^[0-9]"))
            {
                ModellerUtilities.ShowMessage("Name must not begin with a number.", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            // A key above 0 from GetShiftPk is treated as the name already being in use.
            if (ModellerUtilities.Database.GetShiftPk(NameTextBox.Text) > 0)
            {
                ModellerUtilities.ShowMessage(NameTextBox.Text + " already exists in the project. Choose another name.", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            // Runs on every new-shift attempt, including one made again after an earlier check
            // failed.
            shift.clear();
            if (shift.loadShiftFromGrid(RollingShiftType, NameTextBox.Text, CommentTextBox.Text, gridActivities, numDays, dayOne))
            {
                // Pattern length and first day are passed again here, as well as to
                // loadShiftFromGrid above.
                shift.writeNewShiftToDatabase(RollingShiftType, numDays, dayOne);
                DialogResult = DialogResult.OK;
                Close();
            }
        }

        /// <summary>
        /// Seeds each new row with day 1, 08:30 to 17:00, no reaction delay and full availability.
        /// </summary>
        private void gridActivities_DefaultValuesNeeded(object sender, DataGridViewRowEventArgs e)
        {
            e.Row.Cells["dayPeriod"].Value = 1;
            // Times are seeded as HH:mm:ss text for the GridTimeControl columns.
            e.Row.Cells["StartTime"].Value = "08:30:00";
            e.Row.Cells["EndTime"].Value = "17:00:00";
            e.Row.Cells["reactionMinutes"].Value = 0;
            e.Row.Cells["PercentAvailable"].Value = 100;
        }
    }
}

/*
 * Dialog that creates or edits a named period: a name, a comment and a grid whose rows hold two
 * time cells, seven weekday checkboxes, two button cells and type, unit, remark and note cells.
 * The constructor stores an optional existing name and comment. OnLoad treats a non-empty name as
 * edit mode: it fills and locks the name box and constructs a namedPeriod from that name and the
 * grid. Otherwise the dialog stays in create mode. OK builds a namedPeriod from the text boxes,
 * fills it with loadFromGrid and saves it with InsertIntoDatabase, closing only when both succeed.
 * Button cells in the grid tick or clear a row's weekday boxes, and new rows start with preset
 * values.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace WorkloadModeller
{
    public class FormNamedPeriod : System.Windows.Forms.Form
    {
        private System.ComponentModel.IContainer components;
        internal Label CommentLabel;
        internal Label NameLabel;
        internal TextBox CommentTextBox;
        internal TextBox NameTextBox;
        private Button btnOK;
        private Button btnCancel;
        private DataGridView dgNamedTime;
        /// <summary>
        /// Hold the "Hour" and "Duration" cells that dgNamedTime_DefaultValuesNeeded fills by name.
        /// </summary>
        internal GridTimeControl StartTimeColumn;
        internal GridTimeControl EndTimeColumn;
        internal DataGridViewCheckBoxColumn MondayColumn;
        internal DataGridViewCheckBoxColumn TuesdayColumn;
        internal DataGridViewCheckBoxColumn WednesdayColumn;
        internal DataGridViewCheckBoxColumn ThursdayColumn;
        internal DataGridViewCheckBoxColumn FridayColumn;
        internal DataGridViewCheckBoxColumn SaturdayColumn;
        internal DataGridViewCheckBoxColumn SundayColumn;
        internal DataGridViewButtonColumn SelectAllColumn;
        internal DataGridViewButtonColumn ClearAllColumn;
        internal DataGridViewComboBoxColumn PrimaryTypeColumn;
        internal DataGridViewComboBoxColumn PrimaryUnitColumn;
        internal DataGridViewTextBoxColumn RemarksColumn;
        internal DataGridViewComboBoxColumn SecondaryTypeColumn;
        internal DataGridViewComboBoxColumn SecondaryUnitColumn;
        internal DataGridViewTextBoxColumn NotesColumn;

        /// <summary>
        /// A non-empty value here switches OnLoad and OnButtonOKClick into edit mode.
        /// </summary>
        private string _periodName = string.Empty;
        private string _periodComment = string.Empty;

        public FormNamedPeriod(string periodName = "", string periodComment = "")
        {
            InitializeComponent();

            // Replaces the names InitializeComponent assigned, so these three controls carry these
            // literal names from here on.
            btnOK.Name = "BtnOk";
            btnCancel.Name = "BtnCancel";
            dgNamedTime.Name = "DgNamedTime";

            _periodName = periodName;
            _periodComment = periodComment;
        }

        private void OnLoad(object sender, EventArgs e)
        {
            // Without a database the form closes before showing, and none of the set-up below
            // runs.
            if (ModellerUtilities.Database == null)
            {
                Close();
                return;
            }

            if (!string.IsNullOrEmpty(_periodName))
            {
                Text = EmbeddedStringLoader.GetString(942345874);
                NameTextBox.Text = _periodName;
                // The name is locked while editing. This is why the edit path of OnButtonOKClick
                // skips the blank and duplicate checks.
                NameTextBox.Enabled = false;
                CommentTextBox.Text = _periodComment;
                btnOK.Text = EmbeddedStringLoader.GetString(942366852);
                namedPeriod np = new namedPeriod(_periodName, dgNamedTime);
            }
            else
            {
                Text = EmbeddedStringLoader.GetString(942345908);
                NameTextBox.Enabled = true;
            }
        }

        private void OnCancelButtonClick(object sender, EventArgs e)
        {
            Close();
        }

        /// <summary>
        /// Runs on every cell click, not only on button cells. Rows are matched by column index, so
        /// with the column order in InitializeComponent, index 9 is SelectAllColumn and 10 is
        /// ClearAllColumn. For example, a click at row 3, column 10 sets cells 2 to 8 of row 3, the
        /// seven weekday boxes, to false. Clicks on the header row (RowIndex -1) are ignored.
        /// </summary>
        private void cbSelectAll_CheckedChanged(object sender, System.Windows.Forms.DataGridViewCellEventArgs e)
        {
            if (e.RowIndex != -1)
            {
                if(e.ColumnIndex == 9)
                {
                    for (int i = 2; i <= 8; i++)
                    {
                        dgNamedTime.Rows[e.RowIndex].Cells[i].Value = true;
                    }
                }
                else if (e.ColumnIndex == 10)
                {
                    for (int i = 2; i <= 8; i++)
                    {
                        dgNamedTime.Rows[e.RowIndex].Cells[i].Value = false;
                    }
                }
            }
        }

        /// <summary>
        /// A new row starts at "00:00" with "01:00" and all seven days ticked. The lookups use the
        /// column names set in InitializeComponent, so renaming a column breaks them.
        /// </summary>
        private void dgNamedTime_DefaultValuesNeeded(object sender, System.Windows.Forms.DataGridViewRowEventArgs e)
        {
            e.Row.Cells["Hour"].Value = "00:00";
            e.Row.Cells["Duration"].Value = "01:00";
            e.Row.Cells["cSu"].Value = true;
            e.Row.Cells["cMo"].Value = true;
            e.Row.Cells["cTu"].Value = true;
            e.Row.Cells["cWe"].Value = true;
            e.Row.Cells["cTh"].Value = true;
            e.Row.Cells["cFr"].Value = true;
            e.Row.Cells["cSa"].Value = true;
            e.Row.Cells["cSet"].Value = EmbeddedStringLoader.GetString(942363936);
            e.Row.Cells["cDeselect"].Value = EmbeddedStringLoader.GetString(942363887);
        }

        private void OnButtonOKClick(object sender, EventArgs e)
        {
            if (!string.IsNullOrEmpty(_periodName))
            {
                namedPeriod np = new namedPeriod(string.Empty, null);
                np.Name = NameTextBox.Text;
                np.Comment = CommentTextBox.Text;
                // The stored period is deleted once the grid is read, and inserted again; if
                // InsertIntoDatabase returns false, the form stays open and the delete has already
                // run.
                if (np.loadFromGrid(dgNamedTime))
                {
                    ModellerUtilities.Database.Delete(Talbenor.WorkloadModeller.Database.Delete.NamedPeriod, np.Name, null);
                    if (np.InsertIntoDatabase())
                        Close();

                }
            }
            else
            {
                // Whitespace-only names are rejected as well as empty ones.
                if (string.IsNullOrWhiteSpace(NameTextBox.Text))
                {
                    ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942374411), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
                    return;
                }

                // Names are compared case-insensitively, so "Night" is refused when "night"
                // already exists.
                if (ModellerUtilities.GetColumnValues(Talbenor.WorkloadModeller.Database.Select.NamedPeriod, null, null, false, 1).Contains(NameTextBox.Text, StringComparer.OrdinalIgnoreCase))
                {
                    ModellerUtilities.ShowMessage(NameTextBox.Text + EmbeddedStringLoader.GetString(942373899), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
                    return;
                }


                namedPeriod np = new namedPeriod(string.Empty, null);
                np.Name = NameTextBox.Text;
                np.Comment = CommentTextBox.Text;
                // If loadFromGrid returns false, nothing is written and the dialog stays open.
                if (np.loadFromGrid(dgNamedTime))
                {
                    if (np.InsertIntoDatabase())
                        Close();

                }
            }
        }

        [System.Diagnostics.DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
        {
            try
            {
                // The finally block makes base.Dispose run even if disposing components throws.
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
        /// The order of Columns.AddRange fixes the indices that cbSelectAll_CheckedChanged depends
        /// on: days at 2 to 8, buttons at 9 and 10. Reordering columns changes which cells those
        /// buttons set.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormNamedPeriod));
            CommentLabel = new Label();
            NameLabel = new Label();
            CommentTextBox = new TextBox();
            NameTextBox = new TextBox();
            btnOK = new Button();
            btnCancel = new Button();
            dgNamedTime = new DataGridView();
            StartTimeColumn = new GridTimeControl();
            EndTimeColumn = new GridTimeControl();
            MondayColumn = new DataGridViewCheckBoxColumn();
            TuesdayColumn = new DataGridViewCheckBoxColumn();
            WednesdayColumn = new DataGridViewCheckBoxColumn();
            ThursdayColumn = new DataGridViewCheckBoxColumn();
            FridayColumn = new DataGridViewCheckBoxColumn();
            SaturdayColumn = new DataGridViewCheckBoxColumn();
            SundayColumn = new DataGridViewCheckBoxColumn();
            SelectAllColumn = new DataGridViewButtonColumn();
            ClearAllColumn = new DataGridViewButtonColumn();
            PrimaryTypeColumn = new DataGridViewComboBoxColumn();
            PrimaryUnitColumn = new DataGridViewComboBoxColumn();
            RemarksColumn = new DataGridViewTextBoxColumn();
            SecondaryTypeColumn = new DataGridViewComboBoxColumn();
            SecondaryUnitColumn = new DataGridViewComboBoxColumn();
            NotesColumn = new DataGridViewTextBoxColumn();
            ((System.ComponentModel.ISupportInitialize)dgNamedTime).BeginInit();
            SuspendLayout();
            //
            // CommentLabel
            //
            CommentLabel.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            CommentLabel.AutoSize = true;
            CommentLabel.Location = new Point(30, 265);
            CommentLabel.Name = EmbeddedStringLoader.GetString(942373180);
            CommentLabel.Size = new Size(51, 13);
            CommentLabel.TabIndex = 24;
            CommentLabel.Text = EmbeddedStringLoader.GetString(942371055);
            //
            // NameLabel
            //
            NameLabel.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            NameLabel.AutoSize = true;
            NameLabel.Location = new Point(30, 236);
            NameLabel.Name = EmbeddedStringLoader.GetString(942367356);
            NameLabel.Size = new Size(35, 13);
            NameLabel.TabIndex = 23;
            NameLabel.Text = EmbeddedStringLoader.GetString(942363460);
            //
            // CommentTextBox
            //
            CommentTextBox.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            CommentTextBox.Location = new Point(86, 262);
            CommentTextBox.Name = EmbeddedStringLoader.GetString(942374215);
            CommentTextBox.Size = new Size(683, 20);
            CommentTextBox.TabIndex = 22;
            //
            // NameTextBox
            //
            NameTextBox.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            NameTextBox.Location = new Point(86, 233);
            NameTextBox.Name = EmbeddedStringLoader.GetString(942374325);
            NameTextBox.Size = new Size(200, 20);
            NameTextBox.TabIndex = 21;
            //
            // btnOK
            //
            btnOK.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnOK.Location = new Point(576, 298);
            btnOK.Name = EmbeddedStringLoader.GetString(942371069);
            btnOK.Size = new Size(81, 27);
            btnOK.TabIndex = 20;
            btnOK.Text = EmbeddedStringLoader.GetString(942370953);
            btnOK.UseVisualStyleBackColor = true;
            btnOK.Click += new EventHandler(OnButtonOKClick);
            //
            // btnCancel
            //
            btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnCancel.Location = new Point(688, 298);
            btnCancel.Name = EmbeddedStringLoader.GetString(942364360);
            btnCancel.Size = new Size(81, 26);
            btnCancel.TabIndex = 19;
            btnCancel.Text = EmbeddedStringLoader.GetString(942364379);
            btnCancel.UseVisualStyleBackColor = true;
            btnCancel.Click += new EventHandler(OnCancelButtonClick);
            //
            // dgNamedTime
            //
            dgNamedTime.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            dgNamedTime.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            dgNamedTime.Columns.AddRange(new DataGridViewColumn[]
            {
                StartTimeColumn, EndTimeColumn, MondayColumn, TuesdayColumn, WednesdayColumn, ThursdayColumn,
                FridayColumn, SaturdayColumn, SundayColumn, SelectAllColumn, ClearAllColumn, PrimaryTypeColumn,
                PrimaryUnitColumn, RemarksColumn, SecondaryTypeColumn, SecondaryUnitColumn, NotesColumn
            });
            dgNamedTime.Location = new Point(12, 11);
            dgNamedTime.Name = EmbeddedStringLoader.GetString(942370896);
            dgNamedTime.Size = new Size(757, 205);
            dgNamedTime.TabIndex = 26;
            dgNamedTime.CellClick += new DataGridViewCellEventHandler(cbSelectAll_CheckedChanged);
            dgNamedTime.DefaultValuesNeeded += new DataGridViewRowEventHandler(dgNamedTime_DefaultValuesNeeded);
            //
            // StartTimeColumn
            //
            StartTimeColumn.HeaderText = EmbeddedStringLoader.GetString(942363064);
            StartTimeColumn.Name = "Hour";
            StartTimeColumn.Width = 70;
            //
            // EndTimeColumn
            //
            EndTimeColumn.HeaderText = EmbeddedStringLoader.GetString(942346153);
            EndTimeColumn.Name = "Duration";
            EndTimeColumn.Width = 70;
            //
            // MondayColumn
            //
            MondayColumn.HeaderText = EmbeddedStringLoader.GetString(942346163);
            MondayColumn.Name = "cMo";
            MondayColumn.ToolTipText = EmbeddedStringLoader.GetString(942360273);
            MondayColumn.Width = 20;
            //
            // TuesdayColumn
            //
            TuesdayColumn.HeaderText = EmbeddedStringLoader.GetString(942346171);
            TuesdayColumn.Name = "cTu";
            TuesdayColumn.ToolTipText = EmbeddedStringLoader.GetString(942360294);
            TuesdayColumn.Width = 20;
            //
            // WednesdayColumn
            //
            WednesdayColumn.HeaderText = EmbeddedStringLoader.GetString(942346051);
            WednesdayColumn.Name = "cWe";
            WednesdayColumn.ToolTipText = EmbeddedStringLoader.GetString(942360308);
            WednesdayColumn.Width = 20;
            //
            // ThursdayColumn
            //
            ThursdayColumn.HeaderText = EmbeddedStringLoader.GetString(942346171);
            ThursdayColumn.Name = "cTh";
            ThursdayColumn.ToolTipText = EmbeddedStringLoader.GetString(942360196);
            ThursdayColumn.Width = 20;
            //
            // FridayColumn
            //
            FridayColumn.HeaderText = EmbeddedStringLoader.GetString(942346059);
            FridayColumn.Name = "cFr";
            FridayColumn.ToolTipText = EmbeddedStringLoader.GetString(942360203);
            FridayColumn.Width = 20;
            //
            // SaturdayColumn
            //
            SaturdayColumn.HeaderText = EmbeddedStringLoader.GetString(942346067);
            SaturdayColumn.Name = "cSa";
            SaturdayColumn.ToolTipText = EmbeddedStringLoader.GetString(942360216);
            SaturdayColumn.Width = 20;
            //
            // SundayColumn
            //
            SundayColumn.HeaderText = EmbeddedStringLoader.GetString(942346067);
            SundayColumn.Name = "cSu";
            SundayColumn.ToolTipText = EmbeddedStringLoader.GetString(942360239);
            SundayColumn.Width = 20;
            //
            // SelectAllColumn
            //
            SelectAllColumn.HeaderText = EmbeddedStringLoader.GetString(942363936);
            SelectAllColumn.Name = "cSet";
            SelectAllColumn.Text = EmbeddedStringLoader.GetString(942363936);
            SelectAllColumn.ToolTipText = EmbeddedStringLoader.GetString(942346075);
            SelectAllColumn.UseColumnTextForButtonValue = true;
            SelectAllColumn.Width = 40;
            //
            // ClearAllColumn
            //
            ClearAllColumn.HeaderText = EmbeddedStringLoader.GetString(942363887);
            ClearAllColumn.Name = "cDeselect";
            ClearAllColumn.Text = EmbeddedStringLoader.GetString(942363887);
            ClearAllColumn.ToolTipText = EmbeddedStringLoader.GetString(942346097);
            ClearAllColumn.UseColumnTextForButtonValue = true;
            ClearAllColumn.Width = 40;
            //
            // PrimaryTypeColumn
            //
            PrimaryTypeColumn.HeaderText = EmbeddedStringLoader.GetString(942345994);
            PrimaryTypeColumn.Items.AddRange(new object[]
            {
                string.Empty,
                EmbeddedStringLoader.GetString(942361672), EmbeddedStringLoader.GetString(942358967), EmbeddedStringLoader.GetString(942361541),
                EmbeddedStringLoader.GetString(942346012), EmbeddedStringLoader.GetString(942346020), EmbeddedStringLoader.GetString(942346028),
                EmbeddedStringLoader.GetString(942346036), EmbeddedStringLoader.GetString(942346044), EmbeddedStringLoader.GetString(942342340),
                EmbeddedStringLoader.GetString(942342348), EmbeddedStringLoader.GetString(942342357), EmbeddedStringLoader.GetString(942342366),
                EmbeddedStringLoader.GetString(942342375), EmbeddedStringLoader.GetString(942342376), EmbeddedStringLoader.GetString(942342385),
                EmbeddedStringLoader.GetString(942342394), EmbeddedStringLoader.GetString(942342275), EmbeddedStringLoader.GetString(942342292),
                EmbeddedStringLoader.GetString(942342301), EmbeddedStringLoader.GetString(942342310), EmbeddedStringLoader.GetString(942342319),
                EmbeddedStringLoader.GetString(942342320), EmbeddedStringLoader.GetString(942342329), EmbeddedStringLoader.GetString(942342210),
                EmbeddedStringLoader.GetString(942342219), EmbeddedStringLoader.GetString(942342236), EmbeddedStringLoader.GetString(942342245),
                EmbeddedStringLoader.GetString(942342254), EmbeddedStringLoader.GetString(942342263), EmbeddedStringLoader.GetString(942342264),
                EmbeddedStringLoader.GetString(942342145)
            });
            PrimaryTypeColumn.Name = EmbeddedStringLoader.GetString(942342154);
            PrimaryTypeColumn.SortMode = DataGridViewColumnSortMode.Automatic;
            PrimaryTypeColumn.ToolTipText = EmbeddedStringLoader.GetString(942342170);
            PrimaryTypeColumn.Width = 40;
            //
            // PrimaryUnitColumn
            //
            PrimaryUnitColumn.HeaderText = EmbeddedStringLoader.GetString(942342204);
            PrimaryUnitColumn.Items.AddRange(new object[]
            {
                string.Empty,
                EmbeddedStringLoader.GetString(942342598), EmbeddedStringLoader.GetString(942342612), EmbeddedStringLoader.GetString(942342619),
                EmbeddedStringLoader.GetString(942342639), EmbeddedStringLoader.GetString(942342643), EmbeddedStringLoader.GetString(942342533),
                EmbeddedStringLoader.GetString(942342536), EmbeddedStringLoader.GetString(942342547), EmbeddedStringLoader.GetString(942342560),
                EmbeddedStringLoader.GetString(942342576), EmbeddedStringLoader.GetString(942342470), EmbeddedStringLoader.GetString(942342485)
            });
            PrimaryUnitColumn.Name = EmbeddedStringLoader.GetString(942342500);
            PrimaryUnitColumn.ToolTipText = EmbeddedStringLoader.GetString(942342518);
            PrimaryUnitColumn.Width = 80;
            //
            // RemarksColumn
            //
            RemarksColumn.HeaderText = EmbeddedStringLoader.GetString(942342410);
            RemarksColumn.Name = EmbeddedStringLoader.GetString(942342428);
            RemarksColumn.SortMode = DataGridViewColumnSortMode.NotSortable;
            RemarksColumn.ToolTipText = EmbeddedStringLoader.GetString(942342447);
            RemarksColumn.Width = 40;
            //
            // SecondaryTypeColumn
            //
            SecondaryTypeColumn.HeaderText = EmbeddedStringLoader.GetString(942342850);
            SecondaryTypeColumn.Items.AddRange(new object[]
            {
                string.Empty,
                EmbeddedStringLoader.GetString(942361672), EmbeddedStringLoader.GetString(942358967), EmbeddedStringLoader.GetString(942361541),
                EmbeddedStringLoader.GetString(942346012), EmbeddedStringLoader.GetString(942346020), EmbeddedStringLoader.GetString(942346028),
                EmbeddedStringLoader.GetString(942346036), EmbeddedStringLoader.GetString(942346044), EmbeddedStringLoader.GetString(942342340),
                EmbeddedStringLoader.GetString(942342348), EmbeddedStringLoader.GetString(942342357), EmbeddedStringLoader.GetString(942342366),
                EmbeddedStringLoader.GetString(942342375), EmbeddedStringLoader.GetString(942342376), EmbeddedStringLoader.GetString(942342385),
                EmbeddedStringLoader.GetString(942342394), EmbeddedStringLoader.GetString(942342275), EmbeddedStringLoader.GetString(942342292),
                EmbeddedStringLoader.GetString(942342301), EmbeddedStringLoader.GetString(942342310), EmbeddedStringLoader.GetString(942342319),
                EmbeddedStringLoader.GetString(942342320), EmbeddedStringLoader.GetString(942342329), EmbeddedStringLoader.GetString(942342210),
                EmbeddedStringLoader.GetString(942342219), EmbeddedStringLoader.GetString(942342236), EmbeddedStringLoader.GetString(942342245),
                EmbeddedStringLoader.GetString(942342254), EmbeddedStringLoader.GetString(942342263), EmbeddedStringLoader.GetString(942342264),
                EmbeddedStringLoader.GetString(942342145)
            });
            SecondaryTypeColumn.Name = EmbeddedStringLoader.GetString(942342868);
            SecondaryTypeColumn.ToolTipText = EmbeddedStringLoader.GetString(942342874);
            SecondaryTypeColumn.Width = 40;
            //
            // SecondaryUnitColumn
            //
            SecondaryUnitColumn.HeaderText = EmbeddedStringLoader.GetString(942342896);
            SecondaryUnitColumn.Items.AddRange(new object[]
            {
                string.Empty,
                EmbeddedStringLoader.GetString(942342598), EmbeddedStringLoader.GetString(942342612), EmbeddedStringLoader.GetString(942342619),
                EmbeddedStringLoader.GetString(942342639), EmbeddedStringLoader.GetString(942342643), EmbeddedStringLoader.GetString(942342533),
                EmbeddedStringLoader.GetString(942342536), EmbeddedStringLoader.GetString(942342547), EmbeddedStringLoader.GetString(942342560),
                EmbeddedStringLoader.GetString(942342576), EmbeddedStringLoader.GetString(942342470), EmbeddedStringLoader.GetString(942342485)
            });
            SecondaryUnitColumn.Name = EmbeddedStringLoader.GetString(942342906);
            SecondaryUnitColumn.ToolTipText = EmbeddedStringLoader.GetString(942342794);
            SecondaryUnitColumn.Width = 80;
            //
            // NotesColumn
            //
            NotesColumn.HeaderText = EmbeddedStringLoader.GetString(942342818);
            NotesColumn.Name = EmbeddedStringLoader.GetString(942342836);
            NotesColumn.ToolTipText = EmbeddedStringLoader.GetString(942342725);
            NotesColumn.Width = 40;
            //
            // FormNamedPeriod
            //
            AutoScaleDimensions = new SizeF(6f, 13f);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(781, 337);
            Controls.Add(dgNamedTime);
            Controls.Add(CommentLabel);
            Controls.Add(NameLabel);
            Controls.Add(CommentTextBox);
            Controls.Add(NameTextBox);
            Controls.Add(btnOK);
            Controls.Add(btnCancel);
            Icon = (Icon)resources.GetObject(EmbeddedStringLoader.GetString(942368919));
            MaximizeBox = false;
            MinimizeBox = false;
            Name = EmbeddedStringLoader.GetString(942342748);
            Text = EmbeddedStringLoader.GetString(942342748);
            Load += new EventHandler(OnLoad);
            ((System.ComponentModel.ISupportInitialize)dgNamedTime).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }
    }
}

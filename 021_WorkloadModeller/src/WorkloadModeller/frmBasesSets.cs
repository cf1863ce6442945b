/*
 * Lets the user tick bases in a checkbox list and save them as a named base set table, or rewrite
 * an existing set. The constructor's name argument picks the mode, stored in baseSetName: empty
 * means create, non-empty means edit. In edit mode the load handler fills the list, locks the name
 * and ticks the saved entries. The OK handler validates the input only when creating. It then
 * drops the old table if editing, and creates, fills and registers the table with its comment.
 */
namespace WorkloadModeller
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Data;
    using System.Diagnostics;
    using System.Drawing;
    using System.Globalization;
    using System.Linq;
    using System.Runtime.CompilerServices;
    using System.Windows.Forms;
    using Talbenor.SIS.GisLink.Library;
    using Talbenor.WorkloadModeller.Database;
    using DbSelect = Talbenor.WorkloadModeller.Database.Select;

    /// <summary>
    /// Holds no database state of its own; every read and write goes through
    /// ModellerUtilities.Database on each event.
    /// </summary>
    public class frmBasesSets : Form
    {
        private IContainer components;

        /// <summary>
        /// Empty selects create mode; any other value selects edit mode in the load handler, the OK
        /// handler and CheckExistingEntries. It is held without the table prefix, which each use
        /// adds itself.
        /// </summary>
        private string baseSetName = string.Empty;

        /// <summary>
        /// Used only to prefill the comment box in edit mode; the saved comment is whatever the box
        /// holds when OK is pressed.
        /// </summary>
        private string baseSetComment = string.Empty;

        internal Label CommentLabel;

        internal Label NameLabel;

        internal TextBox CommentTextBox;

        internal TextBox NameTextBox;

        private Button okButton;

        private Button cancelButton;

        internal ListView BaseListView;

        private Button deselectAllButton;

        private Button selectAllButton;

        internal Label HeadingLabel;

        internal ColumnHeader NameColumn;

        internal ColumnHeader DescriptionColumn;

        /// <summary>
        /// With the default empty arguments the form opens in create mode. The four button names
        /// are reassigned after InitializeComponent, so these values replace the names set there.
        /// </summary>
        public frmBasesSets(
            string resourceSet = "",
            string resourceComment = "")
        {
            this.InitializeComponent();
            this.baseSetName = resourceSet;
            this.baseSetComment = resourceComment;
            this.okButton.Name = EmbeddedStringLoader.GetString(942392778);
            this.cancelButton.Name = EmbeddedStringLoader.GetString(942369683);
            this.deselectAllButton.Name = EmbeddedStringLoader.GetString(942392802);
            this.selectAllButton.Name = EmbeddedStringLoader.GetString(942392830);
        }

        private void CancelButton_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        private void FrmBasesSets_Load(object sender, EventArgs e)
        {
            // If no connection can be ensured, the form closes before any list is filled.
            if (!ModellerUtilities.EnsureConnected(ClassWorkloadModeller.SisDesktop, true))
            {
                this.Close();
                return;
            }
            // The list must be filled before CheckExistingEntries runs, since that method only
            // ticks items already present.
            ModellerUtilities.FillListView(this.BaseListView, ModellerUtilities.Database.GetData(DbSelect.Bases), 0, -1);
            if (!string.IsNullOrEmpty(this.baseSetName))
            {
                this.Text = EmbeddedStringLoader.GetString(942392713);
                this.NameTextBox.Text = this.baseSetName;
                // Locking the name keeps the edited table under the same name, which is why the OK
                // handler skips its name checks in this mode.
                this.NameTextBox.Enabled = false;
                this.CommentTextBox.Text = this.baseSetComment;
                this.GetOkButton().Text = EmbeddedStringLoader.GetString(942366852);
                this.CheckExistingEntries();
            }
        }

        private void SelectAllButton_Click(object sender, EventArgs e)
        {
            foreach (ListViewItem listViewItem in this.BaseListView.Items)
                listViewItem.Checked = true;
        }

        private void DeselectAllButton_Click(object sender, EventArgs e)
        {
            foreach (ListViewItem listViewItem in this.BaseListView.Items)
                listViewItem.Checked = false;
        }

        private void OkButton_Click(object sender, EventArgs e)
        {
            ArrayList arrayList = new ArrayList();
            ModellerUtilities.LoadCheckedItems(arrayList, this.BaseListView);
            // At least one ticked base is required; nothing is written to the database otherwise.
            if (arrayList.Count == 0)
            {
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942392739), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }
            string tableName = this.NameTextBox.Text;
            // Name checks apply only in create mode; in edit mode the disabled box still holds
            // baseSetName.
            if (string.IsNullOrEmpty(this.baseSetName))
            {
                if (string.IsNullOrEmpty(tableName))
                {
                    ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942392646), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    return;
                }
                if (!ModellerUtilities.IsNumericText(tableName))
                {
                    ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942373956), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    return;
                }
                // The duplicate test builds the same prefixed name as the line below and compares
                // it ignoring case, so a new name "ab" collides with an existing set saved as
                // "AB".
                if (Enumerable.Contains<string>(ModellerUtilities.Database.TableList(TableType.BaseSet, false), EmbeddedStringLoader.GetString(942392676) + tableName, StringComparer.OrdinalIgnoreCase))
                {
                    Cursor.Current = Cursors.Default;
                    ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942356181), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    return;
                }
            }
            // The prefix is added exactly once here, for both modes, before any table call.
            tableName = EmbeddedStringLoader.GetString(942392676) + tableName;
            Cursor.Current = Cursors.WaitCursor;
            if (!string.IsNullOrEmpty(this.baseSetName))
            {
                // Editing replaces the whole table: the old one is dropped and recreated from the
                // current ticks rather than updated row by row.
                ModellerUtilities.Database.DropTable(tableName);
            }
            // When creation fails the method returns at once, so nothing is populated, registered
            // or logged.
            if (!ModellerUtilities.Database.CreateTable(null, TableType.BaseSet, tableName, string.Empty))
                return;
            // The same row count is reported in both the log line and the message box.
            DataTable dataTable = ModellerUtilities.BuildTableFromList(this.BaseListView);
            ModellerUtilities.Database.PopulateTable(TableType.BaseSet, tableName, dataTable);
            ModellerUtilities.Database.TableSetAddEntry(TableType.BaseSet, tableName, this.CommentTextBox.Text);
            ModellerUtilities.WriteLogLine(EmbeddedStringLoader.GetString(942392682) + tableName + EmbeddedStringLoader.GetString(942392579) + dataTable.Rows.Count.ToString() + EmbeddedStringLoader.GetString(942392593), true);
            ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942392613) + dataTable.Rows.Count.ToString() + EmbeddedStringLoader.GetString(942392634), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            // The form stays open after a save; only the cancel button closes it.
            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Ticks the list items that match the saved entries. For each row it reads column 0 and
        /// ticks the first item whose text compares equal under the current culture, ignoring case,
        /// kana type and width. A saved "ABC" ticks an item "abc". A saved value with no matching
        /// item is skipped, and each value ticks at most one item.
        /// </summary>
        private void CheckExistingEntries()
        {
            string tableName = EmbeddedStringLoader.GetString(942392676) + this.baseSetName;
            DataTable data = ModellerUtilities.Database.GetData(DbSelect.BaseSetItems, tableName);
            for (int index1 = 0; index1 <= data.Rows.Count - 1; index1++)
            {
                string lb = data.Rows[index1][0].ToString();
                foreach (ListViewItem current in this.BaseListView.Items)
                {
                    if (CultureInfo.CurrentCulture.CompareInfo.Compare(current.Text ?? string.Empty, lb ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                    {
                        current.Checked = true;
                        break;
                    }
                }
            }
        }

        [DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
        {
            // The finally block makes base.Dispose run even if disposing the components container
            // throws.
            try
            {
                if (disposing)
                {
                    if (this.components != null)
                        this.components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        /// <summary>
        /// Builds and lays out the controls and wires the click and load handlers. The list view
        /// has CheckBoxes set, which the select, deselect and saved-entry logic relies on.
        /// </summary>
        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            ComponentResourceManager componentResourceManager = new ComponentResourceManager(typeof(frmBasesSets));
            this.CommentLabel = new Label();
            this.NameLabel = new Label();
            this.CommentTextBox = new TextBox();
            this.NameTextBox = new TextBox();
            this.okButton = new Button();
            this.cancelButton = new Button();
            this.BaseListView = new ListView();
            this.NameColumn = new ColumnHeader();
            this.DescriptionColumn = new ColumnHeader();
            this.deselectAllButton = new Button();
            this.selectAllButton = new Button();
            this.HeadingLabel = new Label();
            this.SuspendLayout();
            this.CommentLabel.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.CommentLabel.AutoSize = true;
            this.CommentLabel.Location = new Point(9, 404);
            this.CommentLabel.Name = EmbeddedStringLoader.GetString(942373180);
            this.CommentLabel.Size = new Size(51, 13);
            this.CommentLabel.TabIndex = 17;
            this.CommentLabel.Text = EmbeddedStringLoader.GetString(942371055);
            this.NameLabel.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.NameLabel.AutoSize = true;
            this.NameLabel.Location = new Point(9, 378);
            this.NameLabel.Name = EmbeddedStringLoader.GetString(942367356);
            this.NameLabel.Size = new Size(35, 13);
            this.NameLabel.TabIndex = 16;
            this.NameLabel.Text = EmbeddedStringLoader.GetString(942363460);
            this.CommentTextBox.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.CommentTextBox.Location = new Point(64, 401);
            this.CommentTextBox.Name = EmbeddedStringLoader.GetString(942393712);
            this.CommentTextBox.Size = new Size(350, 20);
            this.CommentTextBox.TabIndex = 15;
            this.NameTextBox.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.NameTextBox.Location = new Point(64, 375);
            this.NameTextBox.Name = EmbeddedStringLoader.GetString(942393601);
            this.NameTextBox.Size = new Size(200, 20);
            this.NameTextBox.TabIndex = 14;
            this.okButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.okButton.Location = new Point(258, 432);
            this.okButton.Name = EmbeddedStringLoader.GetString(942393035);
            this.okButton.Size = new Size(72, 26);
            this.okButton.TabIndex = 13;
            this.okButton.Text = EmbeddedStringLoader.GetString(942370953);
            this.okButton.UseVisualStyleBackColor = true;
            this.okButton.Click += new EventHandler(this.OkButton_Click);
            this.cancelButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.cancelButton.Location = new Point(342, 432);
            this.cancelButton.Name = EmbeddedStringLoader.GetString(942370682);
            this.cancelButton.Size = new Size(72, 26);
            this.cancelButton.TabIndex = 12;
            this.cancelButton.Text = EmbeddedStringLoader.GetString(942364379);
            this.cancelButton.UseVisualStyleBackColor = true;
            this.cancelButton.Click += new EventHandler(this.CancelButton_Click);
            this.BaseListView.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.BaseListView.CheckBoxes = true;
            this.BaseListView.Columns.AddRange(new ColumnHeader[2]
            {
        this.NameColumn,
        this.DescriptionColumn
            });
            this.BaseListView.HideSelection = false;
            this.BaseListView.Location = new Point(12, 35);
            this.BaseListView.Name = EmbeddedStringLoader.GetString(942393068);
            this.BaseListView.Size = new Size(318, 328);
            this.BaseListView.TabIndex = 18;
            this.BaseListView.UseCompatibleStateImageBehavior = false;
            this.BaseListView.View = View.Details;
            this.NameColumn.Text = EmbeddedStringLoader.GetString(942393085);
            this.NameColumn.Width = 80;
            this.DescriptionColumn.Text = EmbeddedStringLoader.GetString(942345625);
            this.DescriptionColumn.Width = 150;
            this.deselectAllButton.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.deselectAllButton.Location = new Point(344, 66);
            this.deselectAllButton.Name = EmbeddedStringLoader.GetString(942392974);
            this.deselectAllButton.Size = new Size(72, 25);
            this.deselectAllButton.TabIndex = 21;
            this.deselectAllButton.Text = EmbeddedStringLoader.GetString(942368496);
            this.deselectAllButton.UseVisualStyleBackColor = true;
            this.deselectAllButton.Click += new EventHandler(this.DeselectAllButton_Click);
            this.selectAllButton.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.selectAllButton.Location = new Point(344, 35);
            this.selectAllButton.Name = EmbeddedStringLoader.GetString(942392987);
            this.selectAllButton.Size = new Size(72, 25);
            this.selectAllButton.TabIndex = 20;
            this.selectAllButton.Text = EmbeddedStringLoader.GetString(942393015);
            this.selectAllButton.UseVisualStyleBackColor = true;
            this.selectAllButton.Click += new EventHandler(this.SelectAllButton_Click);
            this.HeadingLabel.AutoSize = true;
            this.HeadingLabel.Location = new Point(12, 9);
            this.HeadingLabel.Name = EmbeddedStringLoader.GetString(942373510);
            this.HeadingLabel.Size = new Size(138, 13);
            this.HeadingLabel.TabIndex = 22;
            this.HeadingLabel.Text = EmbeddedStringLoader.GetString(942392896);
            this.AutoScaleDimensions = new SizeF(6f, 13f);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(428, 469);
            this.ControlBox = false;
            this.Controls.Add(this.HeadingLabel);
            this.Controls.Add(this.deselectAllButton);
            this.Controls.Add(this.selectAllButton);
            this.Controls.Add(this.BaseListView);
            this.Controls.Add(this.CommentLabel);
            this.Controls.Add(this.NameLabel);
            this.Controls.Add(this.CommentTextBox);
            this.Controls.Add(this.NameTextBox);
            this.Controls.Add(this.okButton);
            this.Controls.Add(this.cancelButton);
            this.Icon = (Icon)componentResourceManager.GetObject(EmbeddedStringLoader.GetString(942368919));
            this.Name = EmbeddedStringLoader.GetString(942392940);
            this.Text = EmbeddedStringLoader.GetString(942392959);
            this.Load += new EventHandler(this.FrmBasesSets_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        /// <summary>
        /// The accessors below are synchronized on the form instance.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal Button GetOkButton()
        {
            return this.okButton;
        }

        /// <summary>
        /// Unhooking the previous button first stops it from still raising OkButton_Click after
        /// replacement; passing null just clears the field.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetOkButton(Button button)
        {
            if (this.okButton != null)
                this.okButton.Click -= new EventHandler(this.OkButton_Click);
            this.okButton = button;
            if (this.okButton == null)
                return;
            this.okButton.Click += new EventHandler(this.OkButton_Click);
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal Button GetCancelButton()
        {
            return this.cancelButton;
        }

        /// <summary>
        /// Same swap pattern as SetOkButton, for the cancel handler.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetCancelButton(Button button)
        {
            if (this.cancelButton != null)
                this.cancelButton.Click -= new EventHandler(this.CancelButton_Click);
            this.cancelButton = button;
            if (this.cancelButton == null)
                return;
            this.cancelButton.Click += new EventHandler(this.CancelButton_Click);
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal Button GetDeselectAllButton()
        {
            return this.deselectAllButton;
        }

        /// <summary>
        /// Same swap pattern, moving DeselectAllButton_Click to the new button.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetDeselectAllButton(Button button)
        {
            if (this.deselectAllButton != null)
                this.deselectAllButton.Click -= new EventHandler(this.DeselectAllButton_Click);
            this.deselectAllButton = button;
            if (this.deselectAllButton == null)
                return;
            this.deselectAllButton.Click += new EventHandler(this.DeselectAllButton_Click);
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal Button GetSelectAllButton()
        {
            return this.selectAllButton;
        }

        /// <summary>
        /// Same swap pattern, moving SelectAllButton_Click to the new button.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetSelectAllButton(Button button)
        {
            if (this.selectAllButton != null)
                this.selectAllButton.Click -= new EventHandler(this.SelectAllButton_Click);
            this.selectAllButton = button;
            if (this.selectAllButton == null)
                return;
            this.selectAllButton.Click += new EventHandler(this.SelectAllButton_Click);
        }
    }
}

/*
 * Dialog that builds up to two workload tables from the source table given to the constructor, one
 * of type TBL_FUTURE_WORKLOAD and one of type TBL_INATTENDANCE_WORKLOAD, and can show each one as
 * an overlay. frmViewName_Load restores each group's checkboxes and table name from desktop
 * profile strings. The CheckedChanged handlers keep each group's text box, label and option boxes
 * enabled or disabled to match its checkboxes. btnOk_Click writes the checkbox states back to the
 * profile and calls SaveFuturework once for each ticked group. It then stores the table name of
 * each successful save, and after any success it replaces ClassWorkloadModeller.SisDesktop. The
 * underscore fields are reached through Get/Set pairs whose setters move the event wiring to a new
 * control.
 */
namespace WorkloadModeller
{
    using Talbenor.SIS.GisLink;
    using Talbenor.SIS.GisLink.Library;
    using Talbenor.WorkloadModeller.Database;
    using System;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Drawing;
    using System.Globalization;
    using System.Runtime.CompilerServices;
    using System.Windows.Forms;

    public class frmViewName : Form
    {
        /// <summary>
        /// Source table name that CreateTable or PopulateTable receives as the data the new
        /// workload table is built from; it is set once, in the constructor.
        /// </summary>
        private string TableName;
        private System.ComponentModel.IContainer components;
        internal TextBox TableNameTextBox;
        internal Label TableNameLabel;
        /// <summary>
        /// The six underscore fields are the controls with wired handlers; code outside
        /// InitializeComponent reaches them through the Get methods below, and the Set methods
        /// rewire their events.
        /// </summary>
        private Button _btnOk;
        private Button _btnCancel;
        private CheckBox _chkFwSave;
        private CheckBox _rbFwSave;
        private CheckBox _rbInAttendanceSave;
        private CheckBox _chkInAttendanceSave;
        internal Label SecondGroupLabel;
        internal TextBox SecondTableNameTextBox;
        internal GroupBox FirstGroupBox;
        internal GroupBox SecondGroupBox;
        internal CheckBox FirstGroupSubOptionCheckBox;
        internal CheckBox SecondGroupSubOptionCheckBox;

        public frmViewName(string TableName)
            : base()
        {
            InitializeComponent();
            this.TableName = TableName;
            // These Name assignments overwrite the ones InitializeComponent gave the same
            // controls, so they only take effect because they run after it.
            this._btnOk.Name = EmbeddedStringLoader.GetString(942342762);
            this._btnCancel.Name = EmbeddedStringLoader.GetString(942342776);
            this._chkFwSave.Name = EmbeddedStringLoader.GetString(942293224);
            this._rbFwSave.Name = EmbeddedStringLoader.GetString(942293124);
            this._rbInAttendanceSave.Name = EmbeddedStringLoader.GetString(942293143);
            this._chkInAttendanceSave.Name = EmbeddedStringLoader.GetString(942293153);
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            // Closes without writing any profile string or building any table.
            Close();
        }

        private void btnOk_Click(object sender, EventArgs e)
        {
            // Set when a ticked group's save fails; it keeps the dialog open so the user can
            // correct the name and press OK again.
            bool saveFailed = false;
            // At least one of the two group checkboxes must be ticked; otherwise only a warning is
            // shown and nothing is stored or built.
            if (!(this.GetFirstGroupCheckBox().Checked || this.GetSecondGroupCheckBox().Checked))
            {
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942293061), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }
            else
            {
                Cursor.Current = Cursors.WaitCursor;
                // Each of the profile writes below stores a checkbox as the same flag string that
                // frmViewName_Load treats as checked, or as the other flag string when unchecked.
                // They all happen before any save, so they persist even when a save then fails.
                if (this.GetFirstGroupOptionCheckBox().Checked)
                {
                    DesktopBridge.SetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942292993), EmbeddedStringLoader.GetString(942360601));
                }
                else
                {
                    DesktopBridge.SetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942292993), EmbeddedStringLoader.GetString(942360668));
                }
                if (this.GetSecondGroupOptionCheckBox().Checked)
                {
                    DesktopBridge.SetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942293053), EmbeddedStringLoader.GetString(942360601));
                }
                else
                {
                    DesktopBridge.SetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942293053), EmbeddedStringLoader.GetString(942360668));
                }
                if (this.GetSecondGroupCheckBox().Checked)
                {
                    DesktopBridge.SetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942293490), EmbeddedStringLoader.GetString(942360601));
                }
                else
                {
                    DesktopBridge.SetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942293490), EmbeddedStringLoader.GetString(942360668));
                }
                if (this.GetFirstGroupCheckBox().Checked)
                {
                    DesktopBridge.SetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942293424), EmbeddedStringLoader.GetString(942360601));
                }
                else
                {
                    DesktopBridge.SetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942293424), EmbeddedStringLoader.GetString(942360668));
                }
                // The sub-option flags come from each box's Checked state even while that box is
                // disabled.
                string subOptionSetting = EmbeddedStringLoader.GetString(942360601);
                if (!this.FirstGroupSubOptionCheckBox.Checked)
                {
                    subOptionSetting = EmbeddedStringLoader.GetString(942360668);
                }
                DesktopBridge.SetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942293367), subOptionSetting);
                subOptionSetting = EmbeddedStringLoader.GetString(942360601);
                if (!this.SecondGroupSubOptionCheckBox.Checked)
                {
                    subOptionSetting = EmbeddedStringLoader.GetString(942360668);
                }
                DesktopBridge.SetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942293289), subOptionSetting);
                // Becomes true once any group has built its table, and drives the desktop refresh
                // below.
                bool save = false;
                if (this.GetFirstGroupCheckBox().Checked)
                {
                    // The first group passes inAttendance false, so SaveFuturework takes the
                    // TBL_FUTURE_WORKLOAD path; its table name is stored in the profile only when
                    // the save succeeds.
                    if (this.SaveFuturework(this.TableNameTextBox.Text, this.GetFirstGroupOptionCheckBox().Checked, false, this.FirstGroupSubOptionCheckBox.Checked))
                    {
                        DesktopBridge.SetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942293730), this.TableNameTextBox.Text);
                        save = true;
                    }
                    else
                    {
                        saveFailed = true;
                    }
                }
                if (this.GetSecondGroupCheckBox().Checked)
                {
                    // The second group passes inAttendance true. It still runs when the first
                    // group failed, so a single OK press can succeed for one group and fail for
                    // the other.
                    if (this.SaveFuturework(this.SecondTableNameTextBox.Text, this.GetSecondGroupOptionCheckBox().Checked, true, this.SecondGroupSubOptionCheckBox.Checked))
                    {
                        DesktopBridge.SetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942293671), this.SecondTableNameTextBox.Text);
                        save = true;
                    }
                    else
                    {
                        saveFailed = true;
                    }
                }
                if (save)
                {
                    // After any successful build, the current desktop is redrawn and disposed, and
                    // a desktop newly taken over from SisApplication becomes
                    // ClassWorkloadModeller.SisDesktop.
                    ClassWorkloadModeller.SisDesktop.Redraw(1);
                    ClassWorkloadModeller.SisDesktop.Dispose();
                    ClassWorkloadModeller.SisDesktop = ClassWorkloadModeller.SisApplication.TakeoverDesktop();
                }
                Cursor.Current = Cursors.Default;
                // On any failure the dialog stays open; the cursor has already been reset in both
                // cases.
                if (!saveFailed)
                {
                    Close();
                }
            }
        }

        /// <summary>
        /// Validates workName, asks before replacing an existing table, builds the table and
        /// optionally adds it as an overlay. Returns false when validation fails, the user
        /// declines, or the table cannot be created or populated.
        /// </summary>
        private bool SaveFuturework(string workName, bool saveWork, bool inAttendance, bool viewWork)
        {
            // groupLabel is only spliced into the warning messages, so the user can tell which
            // group's name was rejected.
            string groupLabel = EmbeddedStringLoader.GetString(942380093);
            if (inAttendance)
            {
                groupLabel = EmbeddedStringLoader.GetString(942381205);
            }
            bool built = false;
            if (string.IsNullOrEmpty(workName))
            {
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942293595) + groupLabel + EmbeddedStringLoader.GetString(942293516), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return false;
            }
            int nameCheck = ModellerUtilities.Database.TableNameOk(workName);
            // Only the first three characters are tested against the two reserved prefixes; a
            // shorter name is compared whole, so "ab" is compared as "AB".
            string namePrefix = workName.Length >= 3 ? workName.Substring(0, 3).ToUpper() : workName.ToUpper();
            // A reserved prefix and a TableNameOk result of -2 share one message, and -1 gets its
            // own message below; any other result lets the save continue.
            if ((CultureInfo.CurrentCulture.CompareInfo.Compare(namePrefix, EmbeddedStringLoader.GetString(942293520), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0) | (CultureInfo.CurrentCulture.CompareInfo.Compare(namePrefix, EmbeddedStringLoader.GetString(942293530), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0) | (nameCheck == -2))
            {
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942293548) + groupLabel + EmbeddedStringLoader.GetString(942293516), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return false;
            }
            if (nameCheck == -1)
            {
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942293977) + groupLabel + EmbeddedStringLoader.GetString(942293892), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return false;
            }
            // Only an existing table triggers the question; answering No returns false and leaves
            // that table untouched.
            if (ModellerUtilities.Database.TableExists(workName) && (ModellerUtilities.ShowMessage(string.Format(EmbeddedStringLoader.GetString(942293945), workName) + EmbeddedStringLoader.GetString(942293848), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No))
            {
                return false;
            }
            // Runs whether or not the table existed. After a Yes, the earlier table is therefore
            // dropped before the new one is created and is not restored if creation then fails.
            ModellerUtilities.Database.DropTable(workName);
            if (inAttendance)
            {
                // In-attendance tables are created empty and then filled from TableName in a
                // separate PopulateTable step; a failed create returns false at once.
                if (!ModellerUtilities.Database.CreateTable(ClassWorkloadModeller.SisDesktop, TableType.TBL_INATTENDANCE_WORKLOAD, workName, string.Empty))
                {
                    return false;
                }
                built = ModellerUtilities.Database.PopulateTable(ClassWorkloadModeller.SisDesktop, TableType.TBL_INATTENDANCE_WORKLOAD, workName, this.TableName);
            }
            else
            {
                // Future-work tables are created and filled from TableName in a single CreateTable
                // call.
                built = ModellerUtilities.Database.CreateTable(ClassWorkloadModeller.SisDesktop, TableType.TBL_FUTURE_WORKLOAD, workName, this.TableName);
            }
            // The overlay is added only for a built table with saveWork set, and the hot-spot grid
            // is added on top of it only when viewWork is set, using the value AddOverlay
            // returned. The return value reflects the build alone, not the overlay.
            if (built && saveWork)
            {
                int mask = ModellerUtilities.Database.AddOverlay(ClassWorkloadModeller.SisDesktop, workName, workName, ModellerUtilities.DefaultSheetName, ModellerUtilities.ChartScale, false);
                if (viewWork)
                {
                    ModellerUtilities.BuildHotSpotGrid(ClassWorkloadModeller.SisDesktop, mask);
                }
            }
            return built;
        }

        private void frmViewName_Load(object sender, EventArgs e)
        {
            // A stored flag counts as checked when it matches the checked flag string, ignoring
            // case, kana type and width. That string is also the default, so a missing key reads
            // as checked. Setting Checked here raises the matching CheckedChanged handler whenever
            // the value changes.
            this.GetFirstGroupOptionCheckBox().Checked = CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942292993), EmbeddedStringLoader.GetString(942360601)), EmbeddedStringLoader.GetString(942360601), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0;
            this.GetSecondGroupOptionCheckBox().Checked = CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942293053), EmbeddedStringLoader.GetString(942360601)), EmbeddedStringLoader.GetString(942360601), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0;
            this.GetFirstGroupCheckBox().Checked = CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942293424), EmbeddedStringLoader.GetString(942360601)), EmbeddedStringLoader.GetString(942360601), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0;
            this.GetSecondGroupCheckBox().Checked = CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942293490), EmbeddedStringLoader.GetString(942360601)), EmbeddedStringLoader.GetString(942360601), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0;
            // Both table names default to empty when none has been stored yet.
            this.TableNameTextBox.Text = DesktopBridge.GetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942293730), string.Empty);
            this.SecondTableNameTextBox.Text = DesktopBridge.GetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942293671), string.Empty);
            // The inputs of an unticked group start disabled; a ticked group keeps whatever its
            // handler or the designer set.
            if (!this.GetSecondGroupCheckBox().Checked)
            {
                this.SecondTableNameTextBox.Enabled = false;
                this.GetSecondGroupOptionCheckBox().Enabled = false;
                this.SecondGroupLabel.Enabled = false;
            }
            if (!this.GetFirstGroupCheckBox().Checked)
            {
                this.TableNameTextBox.Enabled = false;
                this.GetFirstGroupOptionCheckBox().Enabled = false;
                this.TableNameLabel.Enabled = false;
            }
            // These lines run last, so they override what the handlers set while the checkboxes
            // above were being loaded. A sub-option box is enabled only when its option box is
            // both checked and enabled, and it is checked only when the option box is checked and
            // its own stored flag is set. Example: a checked option box in an unticked group gives
            // a disabled sub-option box.
            this.FirstGroupSubOptionCheckBox.Enabled = this.GetFirstGroupOptionCheckBox().Checked & this.GetFirstGroupOptionCheckBox().Enabled;
            this.FirstGroupSubOptionCheckBox.Checked = this.GetFirstGroupOptionCheckBox().Checked & (CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942293367), EmbeddedStringLoader.GetString(942360601)), EmbeddedStringLoader.GetString(942360601), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0);
            this.SecondGroupSubOptionCheckBox.Enabled = this.GetSecondGroupOptionCheckBox().Checked & this.GetSecondGroupOptionCheckBox().Enabled;
            this.SecondGroupSubOptionCheckBox.Checked = this.GetSecondGroupOptionCheckBox().Checked & (CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942293289), EmbeddedStringLoader.GetString(942360601)), EmbeddedStringLoader.GetString(942360601), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0);
        }

        private void rbInAttendanceSave_CheckedChanged(object sender, EventArgs e)
        {
            // Turns all second-group inputs on or off with the group checkbox; the sub-option box
            // is enabled whenever the group is ticked, without looking at the option box.
            if (this.GetSecondGroupCheckBox().Checked)
            {
                this.SecondTableNameTextBox.Enabled = true;
                this.GetSecondGroupOptionCheckBox().Enabled = true;
                this.SecondGroupLabel.Enabled = true;
                this.SecondGroupSubOptionCheckBox.Enabled = true;
            }
            else
            {
                this.SecondTableNameTextBox.Enabled = false;
                this.GetSecondGroupOptionCheckBox().Enabled = false;
                this.SecondGroupLabel.Enabled = false;
                this.SecondGroupSubOptionCheckBox.Enabled = false;
            }
        }

        private void rbFwSave_CheckedChanged(object sender, EventArgs e)
        {
            // Does the same for the first group's inputs as rbInAttendanceSave_CheckedChanged does
            // for the second.
            if (this.GetFirstGroupCheckBox().Checked)
            {
                this.TableNameTextBox.Enabled = true;
                this.GetFirstGroupOptionCheckBox().Enabled = true;
                this.TableNameLabel.Enabled = true;
                this.FirstGroupSubOptionCheckBox.Enabled = true;
            }
            else
            {
                this.TableNameTextBox.Enabled = false;
                this.GetFirstGroupOptionCheckBox().Enabled = false;
                this.TableNameLabel.Enabled = false;
                this.FirstGroupSubOptionCheckBox.Enabled = false;
            }
        }

        private void chkFwSave_CheckedChanged(object sender, EventArgs e)
        {
            // Only the enabled state follows the option box; a sub-option box that was checked
            // stays checked, and btnOk_Click still stores that state.
            this.FirstGroupSubOptionCheckBox.Enabled = this.GetFirstGroupOptionCheckBox().Checked;
        }

        private void chkInAttendanceSave_CheckedChanged(object sender, EventArgs e)
        {
            this.SecondGroupSubOptionCheckBox.Enabled = this.GetSecondGroupOptionCheckBox().Checked;
        }

        [DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
        {
            // base.Dispose sits in finally, so it runs even if disposing the components container
            // throws.
            try
            {
                if (disposing && (this.components != null))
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
        /// Lays out two group boxes whose inner controls sit at the same positions. Each holds a
        /// name text box, a label, a group checkbox, an option checkbox and a sub-option checkbox,
        /// and OK and Cancel are anchored bottom-right. Handlers are attached to the fields
        /// directly here rather than through the Set methods. ControlBox is false, so the title bar
        /// carries no control box.
        /// </summary>
        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(frmViewName));
            this.TableNameTextBox = new TextBox();
            this.TableNameLabel = new Label();
            this._btnOk = new Button();
            this._btnCancel = new Button();
            this._chkFwSave = new CheckBox();
            this._rbFwSave = new CheckBox();
            this._rbInAttendanceSave = new CheckBox();
            this._chkInAttendanceSave = new CheckBox();
            this.SecondGroupLabel = new Label();
            this.SecondTableNameTextBox = new TextBox();
            this.FirstGroupBox = new GroupBox();
            this.FirstGroupSubOptionCheckBox = new CheckBox();
            this.SecondGroupBox = new GroupBox();
            this.SecondGroupSubOptionCheckBox = new CheckBox();
            this.FirstGroupBox.SuspendLayout();
            this.SecondGroupBox.SuspendLayout();
            base.SuspendLayout();
            this.TableNameTextBox.Location = new Point(0xae, 0x13);
            this.TableNameTextBox.Name = EmbeddedStringLoader.GetString(942293879);
            this.TableNameTextBox.Size = new Size(0xe9, 20);
            this.TableNameTextBox.TabIndex = 0;
            this.TableNameLabel.AutoSize = true;
            this.TableNameLabel.Location = new Point(0x6d, 0x16);
            this.TableNameLabel.Name = EmbeddedStringLoader.GetString(942367356);
            this.TableNameLabel.Size = new Size(0x3f, 13);
            this.TableNameLabel.TabIndex = 1;
            this.TableNameLabel.Text = EmbeddedStringLoader.GetString(942293761);
            this._btnOk.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this._btnOk.Location = new Point(0x17f, 0x9d);
            this._btnOk.Name = EmbeddedStringLoader.GetString(942343099);
            this._btnOk.Size = new Size(0x52, 0x17);
            this._btnOk.TabIndex = 2;
            this._btnOk.Text = EmbeddedStringLoader.GetString(942366852);
            this._btnOk.UseVisualStyleBackColor = true;
            this._btnOk.Click += new EventHandler(this.btnOk_Click);
            this._btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this._btnCancel.Location = new Point(0x1e2, 0x9d);
            this._btnCancel.Name = EmbeddedStringLoader.GetString(942342986);
            this._btnCancel.Size = new Size(0x52, 0x17);
            this._btnCancel.TabIndex = 3;
            this._btnCancel.Text = EmbeddedStringLoader.GetString(942374248);
            this._btnCancel.UseVisualStyleBackColor = true;
            this._btnCancel.Click += new EventHandler(this.btnCancel_Click);
            this._chkFwSave.AutoSize = true;
            this._chkFwSave.Location = new Point(0x1a4, 0x15);
            this._chkFwSave.Name = EmbeddedStringLoader.GetString(942293778);
            this._chkFwSave.Size = new Size(0x7c, 0x11);
            this._chkFwSave.TabIndex = 4;
            this._chkFwSave.Text = EmbeddedStringLoader.GetString(942293807);
            this._chkFwSave.UseVisualStyleBackColor = true;
            this._chkFwSave.CheckedChanged += new EventHandler(this.chkFwSave_CheckedChanged);
            this._rbFwSave.AutoSize = true;
            this._rbFwSave.Location = new Point(14, 0x15);
            this._rbFwSave.Name = EmbeddedStringLoader.GetString(942294211);
            this._rbFwSave.Size = new Size(0x57, 0x11);
            this._rbFwSave.TabIndex = 0;
            this._rbFwSave.Text = EmbeddedStringLoader.GetString(942294239);
            this._rbFwSave.UseVisualStyleBackColor = true;
            this._rbFwSave.CheckedChanged += new EventHandler(this.rbFwSave_CheckedChanged);
            this._rbInAttendanceSave.AutoSize = true;
            this._rbInAttendanceSave.Location = new Point(12, 0x15);
            this._rbInAttendanceSave.Name = EmbeddedStringLoader.GetString(942294250);
            this._rbInAttendanceSave.Size = new Size(0x57, 0x11);
            this._rbInAttendanceSave.TabIndex = 6;
            this._rbInAttendanceSave.Text = EmbeddedStringLoader.GetString(942294239);
            this._rbInAttendanceSave.UseVisualStyleBackColor = true;
            this._rbInAttendanceSave.CheckedChanged += new EventHandler(this.rbInAttendanceSave_CheckedChanged);
            this._chkInAttendanceSave.AutoSize = true;
            this._chkInAttendanceSave.Location = new Point(420, 0x15);
            this._chkInAttendanceSave.Name = EmbeddedStringLoader.GetString(942294149);
            this._chkInAttendanceSave.Size = new Size(0x7c, 0x11);
            this._chkInAttendanceSave.TabIndex = 8;
            this._chkInAttendanceSave.Text = EmbeddedStringLoader.GetString(942293807);
            this._chkInAttendanceSave.UseVisualStyleBackColor = true;
            this._chkInAttendanceSave.CheckedChanged += new EventHandler(this.chkInAttendanceSave_CheckedChanged);
            this.SecondGroupLabel.AutoSize = true;
            this.SecondGroupLabel.Location = new Point(0x6d, 0x16);
            this.SecondGroupLabel.Name = EmbeddedStringLoader.GetString(942373180);
            this.SecondGroupLabel.Size = new Size(0x3f, 13);
            this.SecondGroupLabel.TabIndex = 7;
            this.SecondGroupLabel.Text = EmbeddedStringLoader.GetString(942293761);
            this.SecondTableNameTextBox.Location = new Point(0xae, 0x13);
            this.SecondTableNameTextBox.Name = EmbeddedStringLoader.GetString(942294170);
            this.SecondTableNameTextBox.Size = new Size(0xe9, 20);
            this.SecondTableNameTextBox.TabIndex = 5;
            this.FirstGroupBox.Controls.Add(this.FirstGroupSubOptionCheckBox);
            this.FirstGroupBox.Controls.Add(this.TableNameTextBox);
            this.FirstGroupBox.Controls.Add(this.TableNameLabel);
            this.FirstGroupBox.Controls.Add(this._chkFwSave);
            this.FirstGroupBox.Controls.Add(this._rbFwSave);
            this.FirstGroupBox.Location = new Point(12, 6);
            this.FirstGroupBox.Name = EmbeddedStringLoader.GetString(942367808);
            this.FirstGroupBox.Size = new Size(0x224, 70);
            this.FirstGroupBox.TabIndex = 9;
            this.FirstGroupBox.TabStop = false;
            this.FirstGroupBox.Text = EmbeddedStringLoader.GetString(942366272);
            this.FirstGroupSubOptionCheckBox.AutoSize = true;
            this.FirstGroupSubOptionCheckBox.Location = new Point(420, 0x2c);
            this.FirstGroupSubOptionCheckBox.Name = EmbeddedStringLoader.GetString(942294204);
            this.FirstGroupSubOptionCheckBox.Size = new Size(0x7a, 0x11);
            this.FirstGroupSubOptionCheckBox.TabIndex = 5;
            this.FirstGroupSubOptionCheckBox.Text = EmbeddedStringLoader.GetString(942294111);
            this.FirstGroupSubOptionCheckBox.UseVisualStyleBackColor = true;
            this.SecondGroupBox.Controls.Add(this.SecondGroupSubOptionCheckBox);
            this.SecondGroupBox.Controls.Add(this.SecondTableNameTextBox);
            this.SecondGroupBox.Controls.Add(this.SecondGroupLabel);
            this.SecondGroupBox.Controls.Add(this._rbInAttendanceSave);
            this.SecondGroupBox.Controls.Add(this._chkInAttendanceSave);
            this.SecondGroupBox.Location = new Point(12, 80);
            this.SecondGroupBox.Name = EmbeddedStringLoader.GetString(942368232);
            this.SecondGroupBox.Size = new Size(0x224, 70);
            this.SecondGroupBox.TabIndex = 10;
            this.SecondGroupBox.TabStop = false;
            this.SecondGroupBox.Text = EmbeddedStringLoader.GetString(942366260);
            this.SecondGroupSubOptionCheckBox.AutoSize = true;
            this.SecondGroupSubOptionCheckBox.Location = new Point(420, 0x2c);
            this.SecondGroupSubOptionCheckBox.Name = EmbeddedStringLoader.GetString(942294130);
            this.SecondGroupSubOptionCheckBox.Size = new Size(0x7a, 0x11);
            this.SecondGroupSubOptionCheckBox.TabIndex = 9;
            this.SecondGroupSubOptionCheckBox.Text = EmbeddedStringLoader.GetString(942294111);
            this.SecondGroupSubOptionCheckBox.UseVisualStyleBackColor = true;
            base.AutoScaleDimensions = new SizeF(6f, 13f);
            this.AutoScaleMode = AutoScaleMode.Font;
            base.ClientSize = new Size(576, 192);
            base.ControlBox = false;
            base.Controls.Add(this.SecondGroupBox);
            base.Controls.Add(this.FirstGroupBox);
            base.Controls.Add(this._btnCancel);
            base.Controls.Add(this._btnOk);
            base.Icon = (Icon)resources.GetObject(EmbeddedStringLoader.GetString(942368919));
            this.Name = EmbeddedStringLoader.GetString(942294034);
            this.Text = EmbeddedStringLoader.GetString(942294060);
            base.Load += new EventHandler(this.frmViewName_Load);
            this.FirstGroupBox.ResumeLayout(false);
            this.FirstGroupBox.PerformLayout();
            this.SecondGroupBox.ResumeLayout(false);
            this.SecondGroupBox.PerformLayout();
            base.ResumeLayout(false);
        }

        /// <summary>
        /// Synchronized locks the form instance for each Get and Set call.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal Button GetOkButton()
        {
            return this._btnOk;
        }

        /// <summary>
        /// Unhooks btnOk_Click from the old button before storing the new one, then hooks it to the
        /// new button, so the replaced button no longer fires it. Passing null only unhooks.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetOkButton(Button WithEventsValue)
        {
            if (this._btnOk != null)
            {
                this._btnOk.Click -= new EventHandler(this.btnOk_Click);
            }
            this._btnOk = WithEventsValue;
            if (this._btnOk != null)
            {
                this._btnOk.Click += new EventHandler(this.btnOk_Click);
            }
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal Button GetCancelButton()
        {
            return this._btnCancel;
        }

        /// <summary>
        /// Same rewiring as SetOkButton, but for btnCancel_Click.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetCancelButton(Button WithEventsValue)
        {
            if (this._btnCancel != null)
            {
                this._btnCancel.Click -= new EventHandler(this.btnCancel_Click);
            }
            this._btnCancel = WithEventsValue;
            if (this._btnCancel != null)
            {
                this._btnCancel.Click += new EventHandler(this.btnCancel_Click);
            }
        }

        /// <summary>
        /// The first group's option checkbox is the _chkFwSave field; its setter rewires
        /// chkFwSave_CheckedChanged.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal CheckBox GetFirstGroupOptionCheckBox()
        {
            return this._chkFwSave;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetFirstGroupOptionCheckBox(CheckBox WithEventsValue)
        {
            if (this._chkFwSave != null)
            {
                this._chkFwSave.CheckedChanged -= new EventHandler(this.chkFwSave_CheckedChanged);
            }
            this._chkFwSave = WithEventsValue;
            if (this._chkFwSave != null)
            {
                this._chkFwSave.CheckedChanged += new EventHandler(this.chkFwSave_CheckedChanged);
            }
        }

        /// <summary>
        /// The first group's own checkbox is the CheckBox field _rbFwSave; its setter rewires
        /// rbFwSave_CheckedChanged.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal CheckBox GetFirstGroupCheckBox()
        {
            return this._rbFwSave;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetFirstGroupCheckBox(CheckBox WithEventsValue)
        {
            if (this._rbFwSave != null)
            {
                this._rbFwSave.CheckedChanged -= new EventHandler(this.rbFwSave_CheckedChanged);
            }
            this._rbFwSave = WithEventsValue;
            if (this._rbFwSave != null)
            {
                this._rbFwSave.CheckedChanged += new EventHandler(this.rbFwSave_CheckedChanged);
            }
        }

        /// <summary>
        /// The second group's own checkbox is the CheckBox field _rbInAttendanceSave; its setter
        /// rewires rbInAttendanceSave_CheckedChanged.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal CheckBox GetSecondGroupCheckBox()
        {
            return this._rbInAttendanceSave;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetSecondGroupCheckBox(CheckBox WithEventsValue)
        {
            if (this._rbInAttendanceSave != null)
            {
                this._rbInAttendanceSave.CheckedChanged -= new EventHandler(this.rbInAttendanceSave_CheckedChanged);
            }
            this._rbInAttendanceSave = WithEventsValue;
            if (this._rbInAttendanceSave != null)
            {
                this._rbInAttendanceSave.CheckedChanged += new EventHandler(this.rbInAttendanceSave_CheckedChanged);
            }
        }

        /// <summary>
        /// The second group's option checkbox is the _chkInAttendanceSave field; its setter rewires
        /// chkInAttendanceSave_CheckedChanged.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal CheckBox GetSecondGroupOptionCheckBox()
        {
            return this._chkInAttendanceSave;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetSecondGroupOptionCheckBox(CheckBox WithEventsValue)
        {
            if (this._chkInAttendanceSave != null)
            {
                this._chkInAttendanceSave.CheckedChanged -= new EventHandler(this.chkInAttendanceSave_CheckedChanged);
            }
            this._chkInAttendanceSave = WithEventsValue;
            if (this._chkInAttendanceSave != null)
            {
                this._chkInAttendanceSave.CheckedChanged += new EventHandler(this.chkInAttendanceSave_CheckedChanged);
            }
        }
    }
}

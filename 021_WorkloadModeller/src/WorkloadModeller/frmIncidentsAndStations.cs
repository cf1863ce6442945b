/*
 * A dialog in which the user either shows everything or picks one entry from a drop-down list,
 * then opens a results dialog or, in an export mode, chooses a save file. It talks to the rest of
 * the program through static state on ModellerUtilities. SpareCounter is set to 1 for the show-all
 * path and 2 for the single-entry path, and ScratchText holds a selector string built from the
 * chosen entry; both are set before frmResults is created. Each choice (remember checkbox, radio
 * choice, selected entry) is written to a profile through DesktopBridge.SetProfileString as soon
 * as it changes, and the Load handler reads those entries back.
 */
using System;
using System.Windows.Forms;
using System.Globalization;

namespace WorkloadModeller
{
    /// <summary>
    /// Modal picker form; Load must succeed in connecting before any control state is restored.
    /// </summary>
    public class frmIncidentsAndStations : System.Windows.Forms.Form
    {
        private System.ComponentModel.IContainer components;
        internal System.Windows.Forms.Label StationLabel;
        private System.Windows.Forms.ComboBox _StationComboBox;
        private System.Windows.Forms.Button _CancelButton;
        private System.Windows.Forms.CheckBox _RememberChoiceCheckBox;
        private System.Windows.Forms.RadioButton _ShowAllRadioButton;
        private System.Windows.Forms.RadioButton _SelectItemRadioButton;
        private System.Windows.Forms.Button _ConfirmButton;
        internal System.Windows.Forms.Label StatusLabel;
        internal System.Windows.Forms.ToolTip ItemToolTip;
        /// <summary>
        /// Defaults to true; only a config value that parses to 0 or less clears it, and a
        /// non-numeric value makes int.Parse throw inside Load.
        /// </summary>
        private bool allowShowAll = true;

        /// <summary>
        /// The property getters used here return the backing fields that InitializeComponent
        /// creates, so these Name assignments must follow it or they would dereference null.
        /// </summary>
        public frmIncidentsAndStations()
        {
            InitializeComponent();
            RememberChoiceCheckBox.Name = EmbeddedStringLoader.GetString(942398134);
            StationComboBox.Name = EmbeddedStringLoader.GetString(942371574);
            CancelButton.Name = EmbeddedStringLoader.GetString(942369683);
            ShowAllRadioButton.Name = EmbeddedStringLoader.GetString(942398019);
            SelectItemRadioButton.Name = EmbeddedStringLoader.GetString(942398051);
            ConfirmButton.Name = EmbeddedStringLoader.GetString(942394214);
        }
        private void cmdViewIncidents_Click(object sender, EventArgs e)
        {
            // Uses the same counter value as the show-all branch of cmdSave_Click, then opens the
            // results modally with no ScratchText update.
            ModellerUtilities.SpareCounter = 1;
            frmResults frmResults = new frmResults { StartPosition = FormStartPosition.CenterScreen };
            frmResults.ShowDialog();
        }

        private void frmIncidentsAndStations_Load(object sender, EventArgs e)
        {
            // A failed connection closes the form before any profile entry is read or written.
            if (!ModellerUtilities.EnsureConnected(ClassWorkloadModeller.SisDesktop, true))
            {
                this.Close();
                return;
            }
            string text;
            if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942397967), out text))
            {
                // For example, a value of "0" gives false and "3" gives true.
                allowShowAll = int.Parse(text) > 0;
            }
            // The saved choice is checked against this flag further down, so a disabled show-all
            // can never come back selected.
            ShowAllRadioButton.Enabled = allowShowAll;
            // Stays empty for any ExportMode other than the three handled below, so
            // PopulateTableCombo then gets an empty string.
            string cusSubClass = string.Empty;
            if (ModellerUtilities.ExportMode == ModellerUtilities.ExportKind.Stations)
            {
                ConfirmButton.Text = EmbeddedStringLoader.GetString(942368518);
                this.Text = EmbeddedStringLoader.GetString(942397998);
                // Stations and None read the same profile entry that
                // cboStations_SelectedIndexChanged writes, so the last selected entry carries
                // over; Incidents reads a separate entry.
                cusSubClass = DesktopBridge.GetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942371734), string.Empty);
            }
            else if (ModellerUtilities.ExportMode == ModellerUtilities.ExportKind.Incidents)
            {
                ConfirmButton.Text = EmbeddedStringLoader.GetString(942368518);
                this.Text = EmbeddedStringLoader.GetString(942398411);
                cusSubClass = DesktopBridge.GetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942361706), string.Empty);
                // StatusLabel starts hidden and is later handed to ChooseSaveFile, so this only
                // preloads its text.
                StatusLabel.Text = DesktopBridge.GetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942361639), string.Empty);
            }
            else if (ModellerUtilities.ExportMode == ModellerUtilities.ExportKind.None)
            {
                cusSubClass = DesktopBridge.GetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942371734), string.Empty);
            }
            ModellerUtilities.PopulateTableCombo(ClassWorkloadModeller.SisDesktop, StationComboBox, cusSubClass);
            // Checked is true only when the stored value equals the "on" string, ignoring case,
            // kana type and width; a missing entry falls back to the same "off" string that
            // chkSelectAll_CheckedChanged writes when unchecked.
            RememberChoiceCheckBox.Checked = (CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942357529), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0);
            // The fallback default equals the compared string, so a missing entry counts as
            // show-all. Each Checked assignment below raises
            // optViewIncidentsRanked_CheckedChanged, which sets control enabling and writes the
            // profile back; if show-all was stored but allowShowAll is false, selecting the other
            // radio overwrites the stored choice.
            if (CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942357607), EmbeddedStringLoader.GetString(942366272)), EmbeddedStringLoader.GetString(942366272), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
            {
                if (allowShowAll)
                {
                    ShowAllRadioButton.Checked = true;
                }
                else
                {
                    SelectItemRadioButton.Checked = true;
                }
            }
            else
            {
                SelectItemRadioButton.Checked = true;
            }
        }

        private void cmdViewByStation_Click(object sender, EventArgs e)
        {
            // Convert.ToString turns a null SelectedItem into an empty string, so no selection
            // reaches the warning below.
            string str = Convert.ToString(StationComboBox.SelectedItem);
            if (string.IsNullOrEmpty(str))
            {
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942371853), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }
            // One special entry is replaced wholesale by a fixed string; any other entry is
            // appended to a fixed prefix, so an entry "A" becomes prefix + "A".
            if (CultureInfo.CurrentCulture.CompareInfo.Compare(str.ToUpper(), EmbeddedStringLoader.GetString(942362082), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
            {
                str = EmbeddedStringLoader.GetString(942362110);
            }
            else
            {
                str = EmbeddedStringLoader.GetString(942362020) + str;
            }
            // Both statics must be set before frmResults is constructed below.
            ModellerUtilities.ScratchText = str;
            ModellerUtilities.SpareCounter = 2;
            frmResults frmResults = new frmResults { StartPosition = FormStartPosition.CenterScreen };
            frmResults.ShowDialog();
        }

        private void cmdCancel_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        private void chkSelectAll_CheckedChanged(object sender, EventArgs e)
        {
            // Writes the same profile entry and the same on/off strings that Load compares, so the
            // checkbox state survives to the next opening.
            if (RememberChoiceCheckBox.Checked)
            {
                DesktopBridge.SetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942357529), EmbeddedStringLoader.GetString(942360601));
            }
            else
            {
                DesktopBridge.SetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942357529), EmbeddedStringLoader.GetString(942360668));
            }
        }

        private void cmdSave_Click(object sender, EventArgs e)
        {
            // The three branches cover show-all, a single entry and neither radio checked; the
            // last shows an error and returns without touching any shared state.
            if (ShowAllRadioButton.Checked)
            {
                ModellerUtilities.SpareCounter = 1;
            }
            else if (SelectItemRadioButton.Checked)
            {
                // Same null-to-empty check and selector building as cmdViewByStation_Click; the
                // two copies must be kept in step.
                string str = Convert.ToString(StationComboBox.SelectedItem);
                if (string.IsNullOrEmpty(str))
                {
                    ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942371853), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    return;
                }
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(str.ToUpper(), EmbeddedStringLoader.GetString(942362082), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                {
                    str = EmbeddedStringLoader.GetString(942362110);
                }
                else
                {
                    str = EmbeddedStringLoader.GetString(942362020) + str;
                }
                ModellerUtilities.ScratchText = str;
                ModellerUtilities.SpareCounter = 2;
            }
            else
            {
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942398449), MessageBoxButtons.OK, MessageBoxIcon.Hand);
                return;
            }

            // In ExportMode None the results open modally over this form, which stays open
            // afterwards because DialogResult is not set.
            if (ModellerUtilities.ExportMode == ModellerUtilities.ExportKind.None)
            {
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
                frmResults frmResults = new frmResults { StartPosition = FormStartPosition.CenterScreen };
                frmResults.ShowDialog();
                return;
            }
            else
            {
                // SpareCounter and ScratchText are already set at this point, even if the file
                // choice is cancelled. Setting DialogResult on a modal form closes it, so the form
                // closes only when ChooseSaveFile returns true; otherwise it stays open for
                // another try.
                if (ModellerUtilities.ChooseSaveFile(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942395388), StatusLabel))
                {
                    this.DialogResult = System.Windows.Forms.DialogResult.OK;
                }
            }
        }

        private void optViewIncidentsRanked_CheckedChanged(object sender, EventArgs e)
        {
            // Both radios share this handler and it reads their Checked values rather than sender,
            // so whichever radio raised the event, the enabling and the stored choice reflect the
            // current pair.
            StationLabel.Enabled = SelectItemRadioButton.Checked;
            StationComboBox.Enabled = SelectItemRadioButton.Checked;
            RememberChoiceCheckBox.Enabled = SelectItemRadioButton.Checked;
            if (ShowAllRadioButton.Checked)
            {
                DesktopBridge.SetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942357607), EmbeddedStringLoader.GetString(942366272));
            }
            else
            {
                DesktopBridge.SetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942357607), EmbeddedStringLoader.GetString(942398346));
            }
        }

        private void cboStations_SelectedIndexChanged(object sender, EventArgs e)
        {
            // An index of -1 clears the stored entry and the tooltip, so Load then passes an empty
            // string to PopulateTableCombo.
            if (StationComboBox.SelectedIndex == -1)
            {
                DesktopBridge.SetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942371734), String.Empty);
                ItemToolTip.SetToolTip(StationComboBox, String.Empty);
            }
            else
            {
                // The stored item text is what Load reads back in the Stations and None modes; the
                // tooltip shows the text produced by FormatDateRangeText for that item.
                DesktopBridge.SetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942371734), StationComboBox.SelectedItem.ToString());
                ItemToolTip.SetToolTip(StationComboBox, ModellerUtilities.FormatDateRangeText(StationComboBox.SelectedItem.ToString()));
            }
        }

        [System.Diagnostics.DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
        {
            // The finally block makes sure base.Dispose runs even if disposing the container,
            // which owns ItemToolTip, throws.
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
        /// Handlers are attached straight to the backing fields here, so the property setters below
        /// are not used during construction. ControlBox is false, so the form has no title-bar
        /// close button and closes only through Cancel, a successful save or a failed connection in
        /// Load.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmIncidentsAndStations));
            _RememberChoiceCheckBox = new System.Windows.Forms.CheckBox();
            StationLabel = new System.Windows.Forms.Label();
            _StationComboBox = new System.Windows.Forms.ComboBox();
            _CancelButton = new System.Windows.Forms.Button();
            _ShowAllRadioButton = new System.Windows.Forms.RadioButton();
            _SelectItemRadioButton = new System.Windows.Forms.RadioButton();
            _ConfirmButton = new System.Windows.Forms.Button();
            StatusLabel = new System.Windows.Forms.Label();
            ItemToolTip = new System.Windows.Forms.ToolTip(components);
            this.SuspendLayout();
            // 
            // _RememberChoiceCheckBox
            // 
            _RememberChoiceCheckBox.AutoSize = true;
            _RememberChoiceCheckBox.Location = new System.Drawing.Point(82, 112);
            _RememberChoiceCheckBox.Name = EmbeddedStringLoader.GetString(942398371);
            _RememberChoiceCheckBox.Size = new System.Drawing.Size(148, 17);
            _RememberChoiceCheckBox.TabIndex = 3;
            _RememberChoiceCheckBox.Text = EmbeddedStringLoader.GetString(942398393);
            _RememberChoiceCheckBox.UseVisualStyleBackColor = true;
            _RememberChoiceCheckBox.CheckedChanged += new System.EventHandler(chkSelectAll_CheckedChanged);
            // 
            // StationLabel
            // 
            StationLabel.AutoSize = true;
            StationLabel.Location = new System.Drawing.Point(39, 82);
            StationLabel.Name = EmbeddedStringLoader.GetString(942398299);
            StationLabel.Size = new System.Drawing.Size(37, 13);
            StationLabel.TabIndex = 7;
            StationLabel.Text = EmbeddedStringLoader.GetString(942344537);
            // 
            // _StationComboBox
            // 
            _StationComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            _StationComboBox.FormattingEnabled = true;
            _StationComboBox.Location = new System.Drawing.Point(82, 79);
            _StationComboBox.Name = EmbeddedStringLoader.GetString(942344558);
            _StationComboBox.Size = new System.Drawing.Size(270, 21);
            _StationComboBox.TabIndex = 2;
            _StationComboBox.SelectedIndexChanged += new System.EventHandler(cboStations_SelectedIndexChanged);
            // 
            // _CancelButton
            // 
            _CancelButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            _CancelButton.Location = new System.Drawing.Point(328, 152);
            _CancelButton.Name = EmbeddedStringLoader.GetString(942370682);
            _CancelButton.Size = new System.Drawing.Size(84, 26);
            _CancelButton.TabIndex = 5;
            _CancelButton.Text = EmbeddedStringLoader.GetString(942364379);
            _CancelButton.UseVisualStyleBackColor = true;
            _CancelButton.Click += new System.EventHandler(cmdCancel_Click);
            // 
            // _ShowAllRadioButton
            // 
            _ShowAllRadioButton.AutoSize = true;
            _ShowAllRadioButton.Location = new System.Drawing.Point(21, 21);
            _ShowAllRadioButton.Name = EmbeddedStringLoader.GetString(942398320);
            _ShowAllRadioButton.Size = new System.Drawing.Size(385, 17);
            _ShowAllRadioButton.TabIndex = 0;
            _ShowAllRadioButton.TabStop = true;
            _ShowAllRadioButton.Text = EmbeddedStringLoader.GetString(942398225);
            _ShowAllRadioButton.UseVisualStyleBackColor = true;
            _ShowAllRadioButton.CheckedChanged += new System.EventHandler(optViewIncidentsRanked_CheckedChanged);
            // 
            // _SelectItemRadioButton
            // 
            _SelectItemRadioButton.AutoSize = true;
            _SelectItemRadioButton.Location = new System.Drawing.Point(21, 54);
            _SelectItemRadioButton.Name = EmbeddedStringLoader.GetString(942398696);
            _SelectItemRadioButton.Size = new System.Drawing.Size(203, 17);
            _SelectItemRadioButton.TabIndex = 1;
            _SelectItemRadioButton.TabStop = true;
            _SelectItemRadioButton.Text = EmbeddedStringLoader.GetString(942398613);
            _SelectItemRadioButton.UseVisualStyleBackColor = true;
            _SelectItemRadioButton.CheckedChanged += new System.EventHandler(optViewIncidentsRanked_CheckedChanged);
            // 
            // _ConfirmButton
            // 
            _ConfirmButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            _ConfirmButton.Location = new System.Drawing.Point(227, 152);
            _ConfirmButton.Name = EmbeddedStringLoader.GetString(942395243);
            _ConfirmButton.Size = new System.Drawing.Size(95, 26);
            _ConfirmButton.TabIndex = 4;
            _ConfirmButton.Text = EmbeddedStringLoader.GetString(942395143);
            _ConfirmButton.UseVisualStyleBackColor = true;
            _ConfirmButton.Click += new System.EventHandler(cmdSave_Click);
            // 
            // StatusLabel
            // 
            StatusLabel.AutoSize = true;
            StatusLabel.ForeColor = System.Drawing.Color.Blue;
            StatusLabel.Location = new System.Drawing.Point(79, 135);
            StatusLabel.Name = EmbeddedStringLoader.GetString(942373751);
            StatusLabel.Size = new System.Drawing.Size(83, 13);
            StatusLabel.TabIndex = 33;
            StatusLabel.Text = EmbeddedStringLoader.GetString(942373640);
            StatusLabel.Visible = false;
            // 
            // frmIncidentsAndStations
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(424, 190);
            this.ControlBox = false;
            this.Controls.Add(StatusLabel);
            this.Controls.Add(_RememberChoiceCheckBox);
            this.Controls.Add(_ConfirmButton);
            this.Controls.Add(StationLabel);
            this.Controls.Add(_SelectItemRadioButton);
            this.Controls.Add(_ShowAllRadioButton);
            this.Controls.Add(_CancelButton);
            this.Controls.Add(_StationComboBox);
            this.Icon = (System.Drawing.Icon)resources.GetObject(EmbeddedStringLoader.GetString(942368919));
            this.Name = EmbeddedStringLoader.GetString(942398649);
            this.RightToLeftLayout = true;
            this.Text = EmbeddedStringLoader.GetString(942398559);
            this.Load += new System.EventHandler(frmIncidentsAndStations_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        /// <summary>
        /// Each setter detaches the handler from the old control before attaching it to the new
        /// one, so replacing a control never leaves a stale or doubled subscription; null is
        /// accepted on either side.
        /// </summary>
        internal System.Windows.Forms.ComboBox StationComboBox
        {
            get
            {
                return _StationComboBox;
            }
            set
            {
                if (_StationComboBox != null)
                {
                    _StationComboBox.SelectedIndexChanged -= new System.EventHandler(cboStations_SelectedIndexChanged);
                }
                _StationComboBox = value;
                if (_StationComboBox != null)
                {
                    _StationComboBox.SelectedIndexChanged += new System.EventHandler(cboStations_SelectedIndexChanged);
                }
            }
        }

        /// <summary>
        /// The new modifier hides Form.CancelButton, so code that goes through this type gets this
        /// button and assigning it does not set the form's Escape-key button.
        /// </summary>
        internal new System.Windows.Forms.Button CancelButton
        {
            get
            {
                return _CancelButton;
            }
            set
            {
                if (_CancelButton != null)
                {
                    _CancelButton.Click -= new System.EventHandler(cmdCancel_Click);
                }
                _CancelButton = value;
                if (_CancelButton != null)
                {
                    _CancelButton.Click += new System.EventHandler(cmdCancel_Click);
                }
            }
        }

        /// <summary>
        /// Keeps chkSelectAll_CheckedChanged attached to whichever checkbox is current, so the
        /// profile keeps tracking the checkbox after a swap.
        /// </summary>
        internal System.Windows.Forms.CheckBox RememberChoiceCheckBox
        {
            get
            {
                return _RememberChoiceCheckBox;
            }
            set
            {
                if (_RememberChoiceCheckBox != null)
                {
                    _RememberChoiceCheckBox.CheckedChanged -= new System.EventHandler(chkSelectAll_CheckedChanged);
                }
                _RememberChoiceCheckBox = value;
                if (_RememberChoiceCheckBox != null)
                {
                    _RememberChoiceCheckBox.CheckedChanged += new System.EventHandler(chkSelectAll_CheckedChanged);
                }
            }
        }

        /// <summary>
        /// Both radio properties attach the same handler, so swapping either radio keeps the
        /// enabling and profile logic working for the pair.
        /// </summary>
        internal System.Windows.Forms.RadioButton ShowAllRadioButton
        {
            get
            {
                return _ShowAllRadioButton;
            }
            set
            {
                if (_ShowAllRadioButton != null)
                {
                    _ShowAllRadioButton.CheckedChanged -= new System.EventHandler(optViewIncidentsRanked_CheckedChanged);
                }
                _ShowAllRadioButton = value;
                if (_ShowAllRadioButton != null)
                {
                    _ShowAllRadioButton.CheckedChanged += new System.EventHandler(optViewIncidentsRanked_CheckedChanged);
                }
            }
        }

        internal System.Windows.Forms.RadioButton SelectItemRadioButton
        {
            get
            {
                return _SelectItemRadioButton;
            }
            set
            {
                if (_SelectItemRadioButton != null)
                {
                    _SelectItemRadioButton.CheckedChanged -= new System.EventHandler(optViewIncidentsRanked_CheckedChanged);
                }
                _SelectItemRadioButton = value;
                if (_SelectItemRadioButton != null)
                {
                    _SelectItemRadioButton.CheckedChanged += new System.EventHandler(optViewIncidentsRanked_CheckedChanged);
                }
            }
        }

        /// <summary>
        /// The confirm button drives cmdSave_Click, so replacing it must keep that single
        /// subscription intact.
        /// </summary>
        internal System.Windows.Forms.Button ConfirmButton
        {
            get
            {
                return _ConfirmButton;
            }
            set
            {
                if (_ConfirmButton != null)
                {
                    _ConfirmButton.Click -= new System.EventHandler(cmdSave_Click);
                }
                _ConfirmButton = value;
                if (_ConfirmButton != null)
                {
                    _ConfirmButton.Click += new System.EventHandler(cmdSave_Click);
                }
            }
        }
    }
}

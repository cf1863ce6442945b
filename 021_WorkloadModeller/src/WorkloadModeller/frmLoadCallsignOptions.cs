/*
 * Presents a small options dialog for call parameters and keeps each control in step with profile
 * strings held by the SIS desktop, read and written through DesktopBridge. On load, the three text
 * boxes and four check boxes are filled from stored values, with AVERAGE_CALLS and FALSE_STR as
 * defaults for missing keys. After that, each check box writes its state as soon as it changes,
 * and each text box writes its text when focus leaves it. There is no separate save step, so the
 * Close button only dismisses the dialog. The Get/Set pairs let other code swap a control, and the
 * event handler moves with it.
 */
using Talbenor.SIS.GisLink;
using Talbenor.SIS.GisLink.Library;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace WorkloadModeller
{
    /// <summary>
    /// The form keeps no setting values of its own; the profile store reached through sisDesktop is
    /// where the controls read from and write to.
    /// </summary>
    public class frmLoadCallsignOptions : System.Windows.Forms.Form
    {
        // SIS desktop
        private Talbenor.SIS.GisLink.Library.Desktop sisDesktop;
        //Form overrides dispose to clean up the component list
        [DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            // The try/finally makes sure base.Dispose still runs if disposing the component
            // container throws.
            try
            {
                // Components are released only on an explicit Dispose, not from a finalizer, and
                // only when the container exists.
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
        private System.ComponentModel.IContainer components;
        internal System.Windows.Forms.Button okButton;
        internal System.Windows.Forms.GroupBox optionsGroup;
        internal System.Windows.Forms.Label thirdRowLeftLabel;
        /// <summary>
        /// First-row text box, bound to the CALLING_LNG_HOURS profile key.
        /// </summary>
        private System.Windows.Forms.TextBox txtHours;
        /// <summary>
        /// Third-row check box, bound to CALLING_LNG_HOURS_CHECKED.
        /// </summary>
        private System.Windows.Forms.CheckBox chkHours;
        /// <summary>
        /// Second-row check box, bound to CALLING_LNG_HOUR_CHECKED.
        /// </summary>
        private System.Windows.Forms.CheckBox chkHourMinut;
        /// <summary>
        /// First-row check box, bound to CALLING_LNG_MINO_CHECKED.
        /// </summary>
        private System.Windows.Forms.CheckBox chkMinutes;
        internal System.Windows.Forms.Label thirdRowRightLabel;
        internal System.Windows.Forms.Label secondRowLeftLabel;
        /// <summary>
        /// Third-row text box, bound to CALLING_LNG_MINS.
        /// </summary>
        private System.Windows.Forms.TextBox txtMins;
        internal System.Windows.Forms.Label secondRowRightLabel;
        internal System.Windows.Forms.Label firstRowLeftLabel;
        /// <summary>
        /// Second-row text box, bound to CALLING_LNG_LENGTH.
        /// </summary>
        private System.Windows.Forms.TextBox txtHoursLengths;
        internal System.Windows.Forms.Label firstRowRightLabel;
        internal System.Windows.Forms.GroupBox extraGroup;
        /// <summary>
        /// The only control in extraGroup, bound to CALLING_LNG_LABEL_MARKER_CHECKED.
        /// </summary>
        private System.Windows.Forms.CheckBox chkLabelMarker;
        public frmLoadCallsignOptions(Talbenor.SIS.GisLink.Library.Desktop sisDesktop)
        {
            // InitializeComponent must run first because it creates the controls that the lines
            // below rename; before it runs, those fields are null.
            InitializeComponent();
            // save the reference to the SIS Desktop
            this.sisDesktop = sisDesktop;
            // Each control's Name is overwritten with the profile key it edits, replacing the
            // designer name, so a lookup by Name finds the key rather than a name such as
            // "txtMins".
            txtMins.Name = WMTags.CALLING_LNG_MINS;
            txtHoursLengths.Name = WMTags.CALLING_LNG_LENGTH;
            txtHours.Name = WMTags.CALLING_LNG_HOURS;
            chkHours.Name = WMTags.CALLING_LNG_HOURS_CHECKED;
            chkHourMinut.Name = WMTags.CALLING_LNG_HOUR_CHECKED;
            chkMinutes.Name = WMTags.CALLING_LNG_MINO_CHECKED;
            chkLabelMarker.Name = WMTags.CALLING_LNG_LABEL_MARKER_CHECKED;
        }
        /// <summary>
        /// A stored flag counts as checked when it matches TRUE_STR while ignoring case, kana type
        /// and character width. Any other value leaves the box unchecked, and so does the FALSE_STR
        /// default for a missing key.
        /// </summary>
        private void frmLoadCallsignOptions_Load(object sender, System.EventArgs e)
        {
            // Stored text is shown as it is, with no numeric check at this point; validation
            // happens only when focus leaves a box.
            txtHours.Text = DesktopBridge.GetProfileString(sisDesktop, WMTags.CALLING_LNG_HOURS, WMTags.AVERAGE_CALLS);
            txtHoursLengths.Text = DesktopBridge.GetProfileString(sisDesktop, WMTags.CALLING_LNG_LENGTH, WMTags.AVERAGE_CALLS);
            txtMins.Text = DesktopBridge.GetProfileString(sisDesktop, WMTags.CALLING_LNG_MINS, WMTags.AVERAGE_CALLS);
            // Setting Checked raises CheckedChanged when the value changes, so a box that loads as
            // checked writes TRUE_STR straight back to the same key, and any case or width variant
            // is replaced by TRUE_STR itself.
            chkMinutes.Checked = (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(sisDesktop, WMTags.CALLING_LNG_MINO_CHECKED, WMTags.FALSE_STR), WMTags.TRUE_STR, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0);
            chkHours.Checked = (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(sisDesktop, WMTags.CALLING_LNG_HOURS_CHECKED, WMTags.FALSE_STR), WMTags.TRUE_STR, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0);
            chkHourMinut.Checked = (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(sisDesktop, WMTags.CALLING_LNG_HOUR_CHECKED, WMTags.FALSE_STR), WMTags.TRUE_STR, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0);
            chkLabelMarker.Checked = System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(sisDesktop, WMTags.CALLING_LNG_LABEL_MARKER_CHECKED, WMTags.FALSE_STR), WMTags.TRUE_STR, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0;
        }
        /// <summary>
        /// The profile changes on every toggle, without waiting for Close.
        /// </summary>
        private void chkMinutes_CheckedChanged(System.Object sender, System.EventArgs e)
        {
            if (chkMinutes.Checked)
            {
                DesktopBridge.SetProfileString(sisDesktop, WMTags.CALLING_LNG_MINO_CHECKED, WMTags.TRUE_STR);
            }
            else
            {
                DesktopBridge.SetProfileString(sisDesktop, WMTags.CALLING_LNG_MINO_CHECKED, WMTags.FALSE_STR);
            }
        }
        /// <summary>
        /// Same immediate write, for the option in the lower group.
        /// </summary>
        private void chkLabelMarker_CheckedChanged(System.Object sender, System.EventArgs e)
        {
            if (chkLabelMarker.Checked)
            {
                DesktopBridge.SetProfileString(sisDesktop, WMTags.CALLING_LNG_LABEL_MARKER_CHECKED, WMTags.TRUE_STR);
            }
            else
            {
                DesktopBridge.SetProfileString(sisDesktop, WMTags.CALLING_LNG_LABEL_MARKER_CHECKED, WMTags.FALSE_STR);
            }
        }
        /// <summary>
        /// Same immediate write, for the second-row flag.
        /// </summary>
        private void chkHourMinut_CheckedChanged(System.Object sender, System.EventArgs e)
        {
            if (chkHourMinut.Checked)
            {
                DesktopBridge.SetProfileString(sisDesktop, WMTags.CALLING_LNG_HOUR_CHECKED, WMTags.TRUE_STR);
            }
            else
            {
                DesktopBridge.SetProfileString(sisDesktop, WMTags.CALLING_LNG_HOUR_CHECKED, WMTags.FALSE_STR);
            }
        }
        /// <summary>
        /// Same immediate write, for the third-row flag.
        /// </summary>
        private void chkHours_CheckedChanged(System.Object sender, System.EventArgs e)
        {
            if (chkHours.Checked)
            {
                DesktopBridge.SetProfileString(sisDesktop, WMTags.CALLING_LNG_HOURS_CHECKED, WMTags.TRUE_STR);
            }
            else
            {
                DesktopBridge.SetProfileString(sisDesktop, WMTags.CALLING_LNG_HOURS_CHECKED, WMTags.FALSE_STR);
            }
        }
        /// <summary>
        /// Valid text is stored exactly as typed, not reformatted. Invalid text is dropped without
        /// a message, and the box goes back to the stored value, or to AVERAGE_CALLS if none is
        /// stored. Clicking Close moves focus to the button, so this runs before the dialog closes.
        /// </summary>
        private void txtHours_Leave(System.Object sender, System.EventArgs e)
        {
            if (isDouble(txtHours.Text))
            {
                DesktopBridge.SetProfileString(sisDesktop, WMTags.CALLING_LNG_HOURS, txtHours.Text);
            }
            else
            {
                txtHours.Text = DesktopBridge.GetProfileString(sisDesktop, WMTags.CALLING_LNG_HOURS, WMTags.AVERAGE_CALLS);
            }
        }
        /// <summary>
        /// Same accept-or-revert rule for the second row; the designer and SetSecondRowTextBox both
        /// wire up this capitalised name.
        /// </summary>
        private void TxtHoursLengths_Leave(System.Object sender, System.EventArgs e)
        {
            if (isDouble(txtHoursLengths.Text))
            {
                DesktopBridge.SetProfileString(sisDesktop, WMTags.CALLING_LNG_LENGTH, txtHoursLengths.Text);
            }
            else
            {
                txtHoursLengths.Text = DesktopBridge.GetProfileString(sisDesktop, WMTags.CALLING_LNG_LENGTH, WMTags.AVERAGE_CALLS);
            }
        }
        /// <summary>
        /// Same accept-or-revert rule for the third row.
        /// </summary>
        private void txtMins_Leave(System.Object sender, System.EventArgs e)
        {
            if (isDouble(txtMins.Text))
            {
                DesktopBridge.SetProfileString(sisDesktop, WMTags.CALLING_LNG_MINS, txtMins.Text);
            }
            else
            {
                txtMins.Text = DesktopBridge.GetProfileString(sisDesktop, WMTags.CALLING_LNG_MINS, WMTags.AVERAGE_CALLS);
            }
        }
        private bool isDouble(string textBoxContent)
        {
            if (string.IsNullOrEmpty(textBoxContent))
            {
                return false;
            }
            else
            {
                try
                {
                    // Conversion follows the current culture, so which decimal separator passes
                    // depends on the user's regional settings.
                    System.Convert.ToDouble(textBoxContent);
                }
                catch
                {
                    // The catch is bare, so any exception type from the conversion counts as not a
                    // number.
                    return false;
                }
                return true;
            }
        }
        //Required by the Windows Form Designer
        // Note: The following procedure is required by the Windows Form Designer
        // It can be modified using the Windows Form Designer.  
        // Do not modify it using the code editor.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            var resources = new System.ComponentModel.ComponentResourceManager(typeof(frmLoadCallsignOptions));
            this.okButton = new System.Windows.Forms.Button();
            this.optionsGroup = new System.Windows.Forms.GroupBox();
            this.thirdRowLeftLabel = new System.Windows.Forms.Label();
            this.thirdRowRightLabel = new System.Windows.Forms.Label();
            this.secondRowLeftLabel = new System.Windows.Forms.Label();
            this.txtMins = new System.Windows.Forms.TextBox();
            this.secondRowRightLabel = new System.Windows.Forms.Label();
            this.firstRowLeftLabel = new System.Windows.Forms.Label();
            this.firstRowRightLabel = new System.Windows.Forms.Label();
            this.txtHours = new System.Windows.Forms.TextBox();
            this.chkHours = new System.Windows.Forms.CheckBox();
            this.chkHourMinut = new System.Windows.Forms.CheckBox();
            this.chkMinutes = new System.Windows.Forms.CheckBox();
            this.extraGroup = new System.Windows.Forms.GroupBox();
            this.chkLabelMarker = new System.Windows.Forms.CheckBox();
            this.txtHoursLengths = new System.Windows.Forms.TextBox();
            this.optionsGroup.SuspendLayout();
            this.extraGroup.SuspendLayout();
            this.SuspendLayout();
            //
            //okButton
            //
            this.okButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.okButton.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.okButton.Location = new System.Drawing.Point(237, 189);
            this.okButton.Name = "btnOkay";
            this.okButton.Size = new System.Drawing.Size(75, 23);
            this.okButton.TabIndex = 0;
            this.okButton.Text = "&Close";
            this.okButton.UseVisualStyleBackColor = true;
            //
            //optionsGroup
            //
            this.optionsGroup.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right)));
            this.optionsGroup.Controls.Add(this.thirdRowLeftLabel);
            this.optionsGroup.Controls.Add(this.thirdRowRightLabel);
            this.optionsGroup.Controls.Add(this.txtMins);
            this.optionsGroup.Controls.Add(this.secondRowLeftLabel);
            this.optionsGroup.Controls.Add(this.secondRowRightLabel);
            this.optionsGroup.Controls.Add(this.txtHoursLengths);
            this.optionsGroup.Controls.Add(this.firstRowLeftLabel);
            this.optionsGroup.Controls.Add(this.firstRowRightLabel);
            this.optionsGroup.Controls.Add(this.txtHours);
            this.optionsGroup.Controls.Add(this.chkHours);
            this.optionsGroup.Controls.Add(this.chkHourMinut);
            this.optionsGroup.Controls.Add(this.chkMinutes);
            this.optionsGroup.Location = new System.Drawing.Point(13, 13);
            this.optionsGroup.Name = "gpbCallLing";
            this.optionsGroup.Size = new System.Drawing.Size(299, 97);
            this.optionsGroup.TabIndex = 1;
            this.optionsGroup.TabStop = false;
            this.optionsGroup.Text = "Call Parameters";
            //
            //thirdRowLeftLabel
            //
            this.thirdRowLeftLabel.Anchor = (AnchorStyles)(AnchorStyles.Top | AnchorStyles.Right);
            this.thirdRowLeftLabel.AutoSize = true;
            this.thirdRowLeftLabel.Location = new System.Drawing.Point(173, 69);
            this.thirdRowLeftLabel.Name = "lblHours";
            this.thirdRowLeftLabel.Size = new System.Drawing.Size(29, 13);
            this.thirdRowLeftLabel.TabIndex = 13;
            this.thirdRowLeftLabel.Text = "hour";
            //
            //thirdRowRightLabel
            //
            this.thirdRowRightLabel.Anchor = (AnchorStyles)(AnchorStyles.Top | AnchorStyles.Right);
            this.thirdRowRightLabel.AutoSize = true;
            this.thirdRowRightLabel.Location = new System.Drawing.Point(239, 69);
            this.thirdRowRightLabel.Name = "lblMinsLength";
            this.thirdRowRightLabel.Size = new System.Drawing.Size(46, 13);
            this.thirdRowRightLabel.TabIndex = 12;
            this.thirdRowRightLabel.Text = "per minut";
            //
            //secondRowLeftLabel
            //
            this.secondRowLeftLabel.Anchor = (AnchorStyles)(AnchorStyles.Top | AnchorStyles.Right);
            this.secondRowLeftLabel.AutoSize = true;
            this.secondRowLeftLabel.Location = new System.Drawing.Point(173, 45);
            this.secondRowLeftLabel.Name = "lblMins";
            this.secondRowLeftLabel.Size = new System.Drawing.Size(29, 13);
            this.secondRowLeftLabel.TabIndex = 10;
            this.secondRowLeftLabel.Text = "hour";
            //
            //txtMins
            //
            this.txtMins.Anchor = (AnchorStyles)(AnchorStyles.Top | AnchorStyles.Right);
            this.txtMins.Location = new System.Drawing.Point(206, 68);
            this.txtMins.Name = "txtMins";
            this.txtMins.Size = new System.Drawing.Size(29, 20);
            this.txtMins.TabIndex = 11;
            this.txtMins.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.txtMins.Leave += new System.EventHandler(this.txtMins_Leave);
            //
            //secondRowRightLabel
            //
            this.secondRowRightLabel.Anchor = (AnchorStyles)(AnchorStyles.Top | AnchorStyles.Right);
            this.secondRowRightLabel.AutoSize = true;
            this.secondRowRightLabel.Location = new System.Drawing.Point(239, 45);
            this.secondRowRightLabel.Name = "lblHoursLength";
            this.secondRowRightLabel.Size = new System.Drawing.Size(46, 13);
            this.secondRowRightLabel.TabIndex = 9;
            this.secondRowRightLabel.Text = "per minut";
            //
            //firstRowLeftLabel
            //
            this.firstRowLeftLabel.Anchor = (AnchorStyles)(AnchorStyles.Top | AnchorStyles.Right);
            this.firstRowLeftLabel.AutoSize = true;
            this.firstRowLeftLabel.Location = new System.Drawing.Point(173, 21);
            this.firstRowLeftLabel.Name = "lblHoursSelected";
            this.firstRowLeftLabel.Size = new System.Drawing.Size(29, 13);
            this.firstRowLeftLabel.TabIndex = 7;
            this.firstRowLeftLabel.Text = "hour";
            //
            //firstRowRightLabel
            //
            this.firstRowRightLabel.Anchor = (AnchorStyles)(AnchorStyles.Top | AnchorStyles.Right);
            this.firstRowRightLabel.AutoSize = true;
            this.firstRowRightLabel.Location = new System.Drawing.Point(239, 21);
            this.firstRowRightLabel.Name = "lblMinsLengthSelected";
            this.firstRowRightLabel.Size = new System.Drawing.Size(46, 13);
            this.firstRowRightLabel.TabIndex = 4;
            this.firstRowRightLabel.Text = "per minut";
            //
            //txtHours
            //
            this.txtHours.Anchor = (AnchorStyles)(AnchorStyles.Top | AnchorStyles.Right);
            this.txtHours.Location = new System.Drawing.Point(206, 20);
            this.txtHours.Name = "txtHours";
            this.txtHours.Size = new System.Drawing.Size(29, 20);
            this.txtHours.TabIndex = 3;
            this.txtHours.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.txtHours.Leave += new System.EventHandler(this.txtHours_Leave);
            //
            //chkHours
            //
            this.chkHours.AutoSize = true;
            this.chkHours.Location = new System.Drawing.Point(7, 68);
            this.chkHours.Name = "chkHours";
            this.chkHours.Size = new System.Drawing.Size(167, 17);
            this.chkHours.TabIndex = 2;
            this.chkHours.Text = "Out of hours calls by operators";
            this.chkHours.UseVisualStyleBackColor = true;
            this.chkHours.CheckedChanged += new System.EventHandler(this.chkHours_CheckedChanged);
            //
            //chkHourMinut
            //
            this.chkHourMinut.AutoSize = true;
            this.chkHourMinut.Location = new System.Drawing.Point(7, 44);
            this.chkHourMinut.Name = "chkHourMinut";
            this.chkHourMinut.Size = new System.Drawing.Size(166, 17);
            this.chkHourMinut.TabIndex = 1;
            this.chkHourMinut.Text = "Hourly calls by operators";
            this.chkHourMinut.UseVisualStyleBackColor = true;
            this.chkHourMinut.CheckedChanged += new System.EventHandler(this.chkHourMinut_CheckedChanged);
            //
            //chkMinutes
            //
            this.chkMinutes.AutoSize = true;
            this.chkMinutes.Location = new System.Drawing.Point(7, 20);
            this.chkMinutes.Name = "chkMinutes";
            this.chkMinutes.Size = new System.Drawing.Size(145, 17);
            this.chkMinutes.TabIndex = 0;
            this.chkMinutes.Text = "Minutely calls by operators";
            this.chkMinutes.UseVisualStyleBackColor = true;
            this.chkMinutes.CheckedChanged += new System.EventHandler(this.chkMinutes_CheckedChanged);
            //
            //extraGroup
            //
            this.extraGroup.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right)));
            this.extraGroup.Controls.Add(this.chkLabelMarker);
            this.extraGroup.Location = new System.Drawing.Point(13, 126);
            this.extraGroup.Name = "Group";
            this.extraGroup.Size = new System.Drawing.Size(299, 47);
            this.extraGroup.TabIndex = 14;
            this.extraGroup.TabStop = false;
            this.extraGroup.Text = "Call Parameters";
            //
            //chkLabelMarker
            //
            this.chkLabelMarker.AutoSize = true;
            this.chkLabelMarker.Location = new System.Drawing.Point(7, 20);
            this.chkLabelMarker.Name = "chkLabelMarker";
            this.chkLabelMarker.Size = new System.Drawing.Size(166, 17);
            this.chkLabelMarker.TabIndex = 0;
            this.chkLabelMarker.Text = "Create element for each line";
            this.chkLabelMarker.UseVisualStyleBackColor = true;
            this.chkLabelMarker.CheckedChanged += new System.EventHandler(this.chkLabelMarker_CheckedChanged);
            //
            //txtHoursLengths
            //
            this.txtHoursLengths.Anchor = (AnchorStyles)(AnchorStyles.Top | AnchorStyles.Right);
            this.txtHoursLengths.Location = new System.Drawing.Point(206, 44);
            this.txtHoursLengths.Name = "txtHoursLengths";
            this.txtHoursLengths.Size = new System.Drawing.Size(29, 20);
            this.txtHoursLengths.TabIndex = 8;
            this.txtHoursLengths.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.txtHoursLengths.Leave += new System.EventHandler(this.TxtHoursLengths_Leave);
            //
            //frmLoadCallsignOptions
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(6.0f, 13.0f);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(324, 224);
            this.ControlBox = false;
            this.Controls.Add(this.extraGroup);
            this.Controls.Add(this.optionsGroup);
            this.Controls.Add(this.okButton);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "frmLoadCallsignOptions";
            this.Text = "Create Symbol Options";
            this.Load += new System.EventHandler(this.frmLoadCallsignOptions_Load);
            this.optionsGroup.ResumeLayout(false);
            this.optionsGroup.PerformLayout();
            this.extraGroup.ResumeLayout(false);
            this.extraGroup.PerformLayout();
            this.ResumeLayout(false);
        }
        /// <summary>
        /// Synchronized locks on the form instance, so this read cannot interleave with a matching
        /// setter on another thread.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal System.Windows.Forms.TextBox GetFirstRowTextBox()
        {
            return txtHours;
        }
        /// <summary>
        /// Unhooks txtHours_Leave from the old box and hooks it to the new one, so the
        /// accept-or-revert rule follows the field. The -= works because a new delegate for the
        /// same target and method compares equal. Null is allowed on either side, and the new box
        /// is neither added to the form nor renamed to its profile key.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetFirstRowTextBox(System.Windows.Forms.TextBox value)
        {
            if (txtHours != null)
            {
                txtHours.Leave -= new System.EventHandler(this.txtHours_Leave);
            }
            txtHours = value;
            if (txtHours != null)
            {
                txtHours.Leave += new System.EventHandler(this.txtHours_Leave);
            }
        }
        /// <summary>
        /// The third-row check box is chkHours.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal System.Windows.Forms.CheckBox GetThirdRowCheckBox()
        {
            return chkHours;
        }
        /// <summary>
        /// Moves chkHours_CheckedChanged from the old box to the new one, in the same way as
        /// SetFirstRowTextBox.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetThirdRowCheckBox(System.Windows.Forms.CheckBox value)
        {
            if (chkHours != null)
            {
                chkHours.CheckedChanged -= new System.EventHandler(this.chkHours_CheckedChanged);
            }
            chkHours = value;
            if (chkHours != null)
            {
                chkHours.CheckedChanged += new System.EventHandler(this.chkHours_CheckedChanged);
            }
        }
        /// <summary>
        /// The second-row check box is chkHourMinut.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal System.Windows.Forms.CheckBox GetSecondRowCheckBox()
        {
            return chkHourMinut;
        }
        /// <summary>
        /// Same handler swap for chkHourMinut.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetSecondRowCheckBox(System.Windows.Forms.CheckBox value)
        {
            if (chkHourMinut != null)
            {
                chkHourMinut.CheckedChanged -= new System.EventHandler(this.chkHourMinut_CheckedChanged);
            }
            chkHourMinut = value;
            if (chkHourMinut != null)
            {
                chkHourMinut.CheckedChanged += new System.EventHandler(this.chkHourMinut_CheckedChanged);
            }
        }
        /// <summary>
        /// The first-row check box is chkMinutes.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal System.Windows.Forms.CheckBox GetFirstRowCheckBox()
        {
            return chkMinutes;
        }
        /// <summary>
        /// Same handler swap for chkMinutes.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetFirstRowCheckBox(System.Windows.Forms.CheckBox value)
        {
            if (chkMinutes != null)
            {
                chkMinutes.CheckedChanged -= new System.EventHandler(this.chkMinutes_CheckedChanged);
            }
            chkMinutes = value;
            if (chkMinutes != null)
            {
                chkMinutes.CheckedChanged += new System.EventHandler(this.chkMinutes_CheckedChanged);
            }
        }
        /// <summary>
        /// The third-row text box is txtMins.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal System.Windows.Forms.TextBox GetThirdRowTextBox()
        {
            return txtMins;
        }
        /// <summary>
        /// Same handler swap for txtMins and its Leave handler.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetThirdRowTextBox(System.Windows.Forms.TextBox value)
        {
            if (txtMins != null)
            {
                txtMins.Leave -= new System.EventHandler(this.txtMins_Leave);
            }
            txtMins = value;
            if (txtMins != null)
            {
                txtMins.Leave += new System.EventHandler(this.txtMins_Leave);
            }
        }
        /// <summary>
        /// The second-row text box is txtHoursLengths.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal System.Windows.Forms.TextBox GetSecondRowTextBox()
        {
            return txtHoursLengths;
        }
        /// <summary>
        /// Same handler swap for txtHoursLengths and its Leave handler.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetSecondRowTextBox(System.Windows.Forms.TextBox value)
        {
            if (txtHoursLengths != null)
            {
                txtHoursLengths.Leave -= new System.EventHandler(this.TxtHoursLengths_Leave);
            }
            txtHoursLengths = value;
            if (txtHoursLengths != null)
            {
                txtHoursLengths.Leave += new System.EventHandler(this.TxtHoursLengths_Leave);
            }
        }
        /// <summary>
        /// The check box in the lower group is chkLabelMarker.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal System.Windows.Forms.CheckBox GetExtraCheckBox()
        {
            return chkLabelMarker;
        }
        /// <summary>
        /// Same handler swap for chkLabelMarker.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetExtraCheckBox(System.Windows.Forms.CheckBox value)
        {
            if (chkLabelMarker != null)
            {
                chkLabelMarker.CheckedChanged -= new System.EventHandler(this.chkLabelMarker_CheckedChanged);
            }
            chkLabelMarker = value;
            if (chkLabelMarker != null)
            {
                chkLabelMarker.CheckedChanged += new System.EventHandler(this.chkLabelMarker_CheckedChanged);
            }
        }
    }

}

/*
 * Lets the user set how incident life-risk categories change: a direction (getting worse or
 * getting better), a source category and a minimum value, after which a database update runs and
 * its results are summarised. Each choice is written to desktop profile strings through
 * DesktopBridge as soon as it changes, and Load reads them back, so the form reopens with the
 * previous settings. Run checks the inputs, hooks the database progress event to the progress bar,
 * calls SetIncidentLifeRiskCategories, unhooks the event and shows a totals message. The stored
 * desktop handle is the state that every profile read, profile write and combo fill shares.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
// === Custom namespaces ===
using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Database;
using Talbenor.WorkloadModeller.UserInterface;
using Talbenor.WorkloadModeller.Utilities;
using DbSelect = Talbenor.WorkloadModeller.Database.Select;

namespace WorkloadModeller
{
    /// <summary>
    /// Dialog with no control box, so the Close button or the Clear button is the only way to close
    /// it from the form itself.
    /// </summary>
    public class frmSetLifeRisk : System.Windows.Forms.Form
    {

        //Form overrides dispose to clean up the component list.
        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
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

        //Required by the Windows Form Designer
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// The underscored controls have Get/Set accessor pairs that also manage their event
        /// handlers, while the plain internal fields below (labels, group boxes, list and progress
        /// bar) have no handlers attached.
        /// </summary>
        System.Windows.Forms.Button _btnQuit;

        [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.Synchronized
        )]
        internal System.Windows.Forms.Button GetCloseButton()
        {
            return _btnQuit;
        }

        [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.Synchronized
        )]
        internal void SetCloseButton(System.Windows.Forms.Button value)
        {
            // The old control is unhooked before the field is replaced so that it stops calling
            // btnQuit_Click, and the new control is hooked afterwards; a null value just clears
            // the field. Synchronized locks the form instance for the call.
            if (_btnQuit != null)
                _btnQuit.Click -= btnQuit_Click;
            _btnQuit = value;
            if (_btnQuit != null)
                _btnQuit.Click += btnQuit_Click;
        }

        /// <summary>
        /// Static caption label; statusLabel below is the one whose text Load and the radio handler
        /// switch between two stored strings.
        /// </summary>
        internal System.Windows.Forms.Label nameLabel;
        internal System.Windows.Forms.Label statusLabel;
        System.Windows.Forms.ComboBox _cboChangesFrom;

        [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.Synchronized
        )]
        internal System.Windows.Forms.ComboBox GetCategoryBox()
        {
            return _cboChangesFrom;
        }

        [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.Synchronized
        )]
        internal void SetCategoryBox(System.Windows.Forms.ComboBox value)
        {
            // Same unhook-then-hook pattern as the close button, so the category-refill handler
            // follows whichever combo box is assigned.
            if (_cboChangesFrom != null)
                _cboChangesFrom.SelectedValueChanged -= cboChangesFrom_SelectedValueChanged;
            _cboChangesFrom = value;
            if (_cboChangesFrom != null)
                _cboChangesFrom.SelectedValueChanged += cboChangesFrom_SelectedValueChanged;
        }

        System.Windows.Forms.ComboBox _cboMinimum;

        [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.Synchronized
        )]
        internal System.Windows.Forms.ComboBox GetDetailBox()
        {
            return _cboMinimum;
        }

        [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.Synchronized
        )]
        internal void SetDetailBox(System.Windows.Forms.ComboBox value)
        {
            // Moves cboMinimum_SelectedValueChanged to the new control, so the minimum is still
            // saved to the profile on each change.
            if (_cboMinimum != null)
                _cboMinimum.SelectedValueChanged -= cboMinimum_SelectedValueChanged;
            _cboMinimum = value;
            if (_cboMinimum != null)
                _cboMinimum.SelectedValueChanged += cboMinimum_SelectedValueChanged;
        }

        internal System.Windows.Forms.RadioButton primaryRadio;
        System.Windows.Forms.RadioButton _radImproving;

        [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.Synchronized
        )]
        internal System.Windows.Forms.RadioButton GetSecondaryRadio()
        {
            return _radImproving;
        }

        [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.Synchronized
        )]
        internal void SetSecondaryRadio(System.Windows.Forms.RadioButton value)
        {
            // Only the second radio button carries a CheckedChanged handler. Because both buttons
            // sit in the same group box, checking either one unchecks the other, and that raises
            // this handler in both directions.
            if (_radImproving != null)
                _radImproving.CheckedChanged -= radImproving_CheckedChanged;
            _radImproving = value;
            if (_radImproving != null)
                _radImproving.CheckedChanged += radImproving_CheckedChanged;
        }

        System.Windows.Forms.Button _btnApply;

        [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.Synchronized
        )]
        internal System.Windows.Forms.Button GetApplyButton()
        {
            return _btnApply;
        }

        [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.Synchronized
        )]
        internal void SetApplyButton(System.Windows.Forms.Button value)
        {
            // Replacing the apply button moves the Run handler to the new button.
            if (_btnApply != null)
                _btnApply.Click -= btnApply_Click;
            _btnApply = value;
            if (_btnApply != null)
                _btnApply.Click += btnApply_Click;
        }

        internal System.Windows.Forms.GroupBox settingsGroup;
        internal System.Windows.Forms.ProgressBar progressBar;
        internal System.Windows.Forms.GroupBox resultsGroup;
        internal System.Windows.Forms.ListView resultsList;
        internal System.Windows.Forms.ColumnHeader nameColumn;
        System.Windows.Forms.Button _btnClear;

        [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.Synchronized
        )]
        internal System.Windows.Forms.Button GetConfirmButton()
        {
            return _btnClear;
        }

        [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.Synchronized
        )]
        internal void SetConfirmButton(System.Windows.Forms.Button value)
        {
            // Replacing this button moves the handler that saves the checked results and closes
            // the form.
            if (_btnClear != null)
                _btnClear.Click -= btnClear_Click;
            _btnClear = value;
            if (_btnClear != null)
                _btnClear.Click += btnClear_Click;
        }

        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.  
        //Do not modify it using the code editor.
        [System.Diagnostics.DebuggerStepThrough()]
        void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources =
                new System.ComponentModel.ComponentResourceManager(typeof(frmSetLifeRisk));
            this._btnQuit = new System.Windows.Forms.Button();
            this.nameLabel = new System.Windows.Forms.Label();
            this.statusLabel = new System.Windows.Forms.Label();
            this._cboChangesFrom = new System.Windows.Forms.ComboBox();
            this._cboMinimum = new System.Windows.Forms.ComboBox();
            this.primaryRadio = new System.Windows.Forms.RadioButton();
            this._radImproving = new System.Windows.Forms.RadioButton();
            this._btnApply = new System.Windows.Forms.Button();
            this.settingsGroup = new System.Windows.Forms.GroupBox();
            this.progressBar = new System.Windows.Forms.ProgressBar();
            this.resultsGroup = new System.Windows.Forms.GroupBox();
            this._btnClear = new System.Windows.Forms.Button();
            this.resultsList = new System.Windows.Forms.ListView();
            this.nameColumn = new System.Windows.Forms.ColumnHeader();
            this.settingsGroup.SuspendLayout();
            this.resultsGroup.SuspendLayout();
            this.SuspendLayout();
            //
            //btnQuit
            //
            this._btnQuit.Anchor =
                System.Windows.Forms.AnchorStyles.Bottom
                | System.Windows.Forms.AnchorStyles.Right;
            this._btnQuit.Location = new System.Drawing.Point(467, 388);
            this._btnQuit.Name = "btnQuit";
            this._btnQuit.Size = new System.Drawing.Size(62, 25);
            this._btnQuit.TabIndex = 1;
            this._btnQuit.Text = "Close";
            this._btnQuit.UseVisualStyleBackColor = true;
            this._btnQuit.Click += btnQuit_Click;
            //
            //label1
            //
            this.nameLabel.AutoSize = true;
            this.nameLabel.Location = new System.Drawing.Point(29, 77);
            this.nameLabel.Name = "label1";
            this.nameLabel.Size = new System.Drawing.Size(90, 13);
            this.nameLabel.TabIndex = 8;
            this.nameLabel.Text = "Records changing:";
            //
            //label2
            //
            this.statusLabel.AutoSize = true;
            this.statusLabel.Location = new System.Drawing.Point(29, 104);
            this.statusLabel.Name = "label2";
            this.statusLabel.Size = new System.Drawing.Size(78, 13);
            this.statusLabel.TabIndex = 9;
            this.statusLabel.Text = "to look at criteria: ";
            //
            //cboChangesFrom
            //
            this._cboChangesFrom.FormattingEnabled = true;
            this._cboChangesFrom.Location = new System.Drawing.Point(125, 74);
            this._cboChangesFrom.Name = "cboChangesFrom";
            this._cboChangesFrom.Size = new System.Drawing.Size(173, 21);
            this._cboChangesFrom.TabIndex = 10;
            this._cboChangesFrom.SelectedValueChanged += cboChangesFrom_SelectedValueChanged;
            //
            //cboMinimum
            //
            this._cboMinimum.FormattingEnabled = true;
            this._cboMinimum.Location = new System.Drawing.Point(125, 101);
            this._cboMinimum.Name = "cboMinimum";
            this._cboMinimum.Size = new System.Drawing.Size(173, 21);
            this._cboMinimum.TabIndex = 11;
            this._cboMinimum.SelectedValueChanged += cboMinimum_SelectedValueChanged;
            //
            //radWorsening
            //
            this.primaryRadio.AutoSize = true;
            this.primaryRadio.Location = new System.Drawing.Point(9, 22);
            this.primaryRadio.Name = "radWorsening";
            this.primaryRadio.Size = new System.Drawing.Size(380, 17);
            this.primaryRadio.TabIndex = 12;
            this.primaryRadio.TabStop = true;
            this.primaryRadio.Text = "Getting worse         e.g. if Moderate then 10 days becomes 11 days";
            this.primaryRadio.UseVisualStyleBackColor = true;
            //
            //radImproving
            //
            this._radImproving.AutoSize = true;
            this._radImproving.Location = new System.Drawing.Point(9, 45);
            this._radImproving.Name = "radImproving";
            this._radImproving.Size = new System.Drawing.Size(499, 17);
            this._radImproving.TabIndex = 13;
            this._radImproving.TabStop = true;
            this._radImproving.Text = "Getting better         e.g. if Moderate then 10 days becomes 9 days";
            this._radImproving.UseVisualStyleBackColor = true;
            this._radImproving.CheckedChanged += radImproving_CheckedChanged;
            //
            //btnApply
            //
            this._btnApply.Anchor =
                System.Windows.Forms.AnchorStyles.Bottom
                | System.Windows.Forms.AnchorStyles.Right;
            this._btnApply.Location = new System.Drawing.Point(125, 128);
            this._btnApply.Name = "btnApply";
            this._btnApply.Size = new System.Drawing.Size(173, 25);
            this._btnApply.TabIndex = 14;
            this._btnApply.Text = "Run";
            this._btnApply.UseVisualStyleBackColor = true;
            this._btnApply.Click += btnApply_Click;
            //
            //gbParameters
            //
            this.settingsGroup.Controls.Add(this.progressBar);
            this.settingsGroup.Controls.Add(this._cboChangesFrom);
            this.settingsGroup.Controls.Add(this._btnApply);
            this.settingsGroup.Controls.Add(this.statusLabel);
            this.settingsGroup.Controls.Add(this._radImproving);
            this.settingsGroup.Controls.Add(this.nameLabel);
            this.settingsGroup.Controls.Add(this.primaryRadio);
            this.settingsGroup.Controls.Add(this._cboMinimum);
            this.settingsGroup.Location = new System.Drawing.Point(6, 6);
            this.settingsGroup.Name = "gbParameters";
            this.settingsGroup.Size = new System.Drawing.Size(522, 165);
            this.settingsGroup.TabIndex = 15;
            this.settingsGroup.TabStop = false;
            this.settingsGroup.Text = "Parameters";
            //
            //prgInProgress
            //
            this.progressBar.Location = new System.Drawing.Point(308, 128);
            this.progressBar.Name = "prgInProgress";
            this.progressBar.Size = new System.Drawing.Size(208, 24);
            this.progressBar.TabIndex = 16;
            this.progressBar.Visible = false;
            //
            //gbSummary
            //
            this.resultsGroup.Controls.Add(this._btnClear);
            this.resultsGroup.Controls.Add(this.resultsList);
            this.resultsGroup.Location = new System.Drawing.Point(6, 189);
            this.resultsGroup.Name = "gbSummary";
            this.resultsGroup.Size = new System.Drawing.Size(522, 192);
            this.resultsGroup.TabIndex = 17;
            this.resultsGroup.TabStop = false;
            this.resultsGroup.Text = "Summary of events (checked events were affected)";
            //
            //btnClear
            //
            this._btnClear.Anchor =
                System.Windows.Forms.AnchorStyles.Bottom
                | System.Windows.Forms.AnchorStyles.Right;
            this._btnClear.Location = new System.Drawing.Point(454, 150);
            this._btnClear.Name = "btnClear";
            this._btnClear.Size = new System.Drawing.Size(62, 25);
            this._btnClear.TabIndex = 18;
            this._btnClear.Text = "Clear";
            this._btnClear.UseVisualStyleBackColor = true;
            this._btnClear.Click += btnClear_Click;
            //
            //lstEvents
            //
            this.resultsList.Anchor =
                System.Windows.Forms.AnchorStyles.Top
                | System.Windows.Forms.AnchorStyles.Bottom
                | System.Windows.Forms.AnchorStyles.Left
                | System.Windows.Forms.AnchorStyles.Right;
            this.resultsList.CheckBoxes = true;
            this.resultsList.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] { this.nameColumn });
            this.resultsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
            this.resultsList.HideSelection = false;
            this.resultsList.Location = new System.Drawing.Point(9, 19);
            this.resultsList.Name = "lstEvents";
            this.resultsList.Size = new System.Drawing.Size(439, 156);
            this.resultsList.TabIndex = 10;
            this.resultsList.UseCompatibleStateImageBehavior = false;
            this.resultsList.View = System.Windows.Forms.View.Details;
            //
            //colEvent
            //
            this.nameColumn.Width = 355;
            //
            //frmSetLifeRisk
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(6.0f, 13.0f);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(541, 425);
            this.ControlBox = false;
            this.Controls.Add(this.resultsGroup);
            this.Controls.Add(this.settingsGroup);
            this.Controls.Add(this._btnQuit);
            this.Icon = (System.Drawing.Icon)resources.GetObject("$this.Icon");
            this.Name = "frmSetLifeRisk";
            this.Text = "Update Incident Life Risk";
            this.Load += frmSetLifeRiskused_Load;
            this.settingsGroup.ResumeLayout(false);
            this.settingsGroup.PerformLayout();
            this.resultsGroup.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #region "Fields"

        /// <summary>
        /// Desktop handle passed to every DesktopBridge call and profile read or write; it is set
        /// once in the constructor and never reassigned.
        /// </summary>
        private Desktop g_sisDesktop;

        #endregion

        #region "Constructors"

        /// <summary>
        /// InitializeComponent has to run first because the Name assignments below need the
        /// controls to exist.
        /// </summary>
        public frmSetLifeRisk(Desktop sisDesktop)
        {
            InitializeComponent();
            g_sisDesktop = sisDesktop;
            // After the designer has set the control names, these lines overwrite them with values
            // loaded through EmbeddedStringLoader.
            _btnQuit.Name = EmbeddedStringLoader.GetString(942369683);
            _cboChangesFrom.Name = EmbeddedStringLoader.GetString(942377640);
            _cboMinimum.Name = EmbeddedStringLoader.GetString(942378632);
            _radImproving.Name = EmbeddedStringLoader.GetString(942390221);
            _btnApply.Name = EmbeddedStringLoader.GetString(942390240);
            _btnClear.Name = EmbeddedStringLoader.GetString(942342762);
        }

        #endregion
        #region "Events"

        #region "triggered by closing the parameters form"

        private void btnQuit_Click(object sender, System.EventArgs e)
        {
            // -----------------------------
            // User chooses to close the form
            // -----------------------------

            this.Close();
        }

        #endregion

        #region "triggered by opening the form"

        /// <summary>
        /// The order matters: the radio and status label come first, then the category combo, then
        /// the detail combo, which is filled from the category text. The stored minimum is restored
        /// only after that list exists, and the results list is built last so that the stored
        /// checks can be applied to it.
        /// </summary>
        private void frmSetLifeRiskused_Load(object sender, System.EventArgs e)
        {
            // ---------------------------------------------
            // Select the radio button from the profile value
            // ---------------------------------------------
            if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(g_sisDesktop, EmbeddedStringLoader.GetString(942390270), EmbeddedStringLoader.GetString(942390187)), EmbeddedStringLoader.GetString(942390187), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0)
            {
                // The profile value matched the default under a case-, kana- and width-insensitive
                // comparison. Checking this button unchecks the other one, which raises
                // radImproving_CheckedChanged and writes the same value back.
                primaryRadio.Checked = true;
                statusLabel.Text = EmbeddedStringLoader.GetString(942390206);
            }
            else
            {
                // Any other stored value selects the "getting better" option and its status text.
                GetSecondaryRadio().Checked = true;
                statusLabel.Text = EmbeddedStringLoader.GetString(942390094);
            }
            // Must run before the detail fill below, because that call looks up the list index of
            // the category combo's current text.
            FillChangesFromCombo();

            // ------------------------------------------------------
            // combobox values come from the selected category
            // ------------------------------------------------------
            DesktopBridge.FillOverlayComboBox(g_sisDesktop, GetDetailBox(), DesktopBridge.FindListItemIndex(g_sisDesktop, GetCategoryBox().Text, false), true, string.Empty);

            // An empty default means a missing profile entry is skipped rather than written into
            // the box.
            string strMinimum = DesktopBridge.GetProfileString(g_sisDesktop, EmbeddedStringLoader.GetString(942390098), string.Empty);
            if (!(string.IsNullOrEmpty(strMinimum)))
            {
                // The stored minimum is applied only if the freshly filled list contains it, so a
                // value from another category is never shown.
                if (ModellerUtilities.ComboContainsText(GetDetailBox(), strMinimum))
                {
                    GetDetailBox().Text = strMinimum;
                }
            }

            // --------------------------------------------
            // Display the current Life Risk settings values
            // --------------------------------------------
            ModellerUtilities.FillListView(resultsList, ModellerUtilities.Database.GetData(DbSelect.AddCatgsLifeRiskSettings), 0, -1);
            // ChartCaption is added as an extra list item after the rows from the settings query.
            resultsList.Items.Add(ModellerUtilities.ChartCaption);
            // The results group can be used only when at least one matching trigger exists; with a
            // count of zero it stays disabled.
            resultsGroup.Enabled = ModellerUtilities.Database.Count(Count.AddMatchingTriggers, string.Empty, string.Empty) > 0;

            // Re-checks the list items whose text is in the string that btnClear_Click saved, so
            // the checks persist between openings.
            ModellerUtilities.CheckItemsMatching(resultsList, DesktopBridge.GetProfileString(g_sisDesktop, EmbeddedStringLoader.GetString(942390030), string.Empty));
        }

        /// <summary>
        /// Reads the stored category and asks DesktopBridge to fill the combo and select it; an
        /// empty stored value passes an empty string to the selection.
        /// </summary>
        private void FillChangesFromCombo()
        {
            // ------------------------------------------
            // Fill the categories and select the stored one
            // ------------------------------------------
            string strChangesFrom = DesktopBridge.GetProfileString(g_sisDesktop, EmbeddedStringLoader.GetString(942390467), string.Empty);
            DesktopBridge.FillComboBoxAndSelect(g_sisDesktop, GetCategoryBox(), strChangesFrom);
        }

        /// <summary>
        /// A category change refills the detail list for the new category, saves the category and
        /// then decides whether the stored minimum still applies.
        /// </summary>
        private void cboChangesFrom_SelectedValueChanged(object sender, System.EventArgs e)
        {
            // ----------------------------
            // User makes a category choice
            // ----------------------------

            DesktopBridge.FillOverlayComboBox(g_sisDesktop, GetDetailBox(), DesktopBridge.FindListItemIndex(g_sisDesktop, GetCategoryBox().Text, false), true, string.Empty);
            // Blanks the detail text so a value from the previous category's list is not left
            // showing.
            GetDetailBox().Text = string.Empty;
            DesktopBridge.SetProfileString(g_sisDesktop, EmbeddedStringLoader.GetString(942390467), GetCategoryBox().Text);

            // Reads the stored minimum back after the refill and keeps it only if the new list
            // contains it.
            string strMinimum = DesktopBridge.GetProfileString(g_sisDesktop, EmbeddedStringLoader.GetString(942390098), string.Empty);
            if (ModellerUtilities.ComboContainsText(GetDetailBox(), strMinimum))
            {
                GetDetailBox().Text = strMinimum;
            }
            else
            {
                // Otherwise the stored minimum is blanked, so a later Load does not try to restore
                // a value that belongs to another category.
                DesktopBridge.SetProfileString(g_sisDesktop, EmbeddedStringLoader.GetString(942390098), string.Empty);
            }
        }

        /// <summary>
        /// Saves the current detail text on every selection change, including an empty one.
        /// </summary>
        private void cboMinimum_SelectedValueChanged(object sender, System.EventArgs e)
        {
            // -------------------------------
            // User input minimum value change
            // -------------------------------
            DesktopBridge.SetProfileString(g_sisDesktop, EmbeddedStringLoader.GetString(942390098), GetDetailBox().Text);
        }

        /// <summary>
        /// The checks run in order and each stops with a warning: first there must be a nonzero
        /// trigger count, then a selected category, then a non-empty minimum. Only after all three
        /// pass does the update run.
        /// </summary>
        private void btnApply_Click(object sender, System.EventArgs e)
        {
            // -----------
            // User choice
            // -----------
            if (ModellerUtilities.Database.Count(Count.NumberOfTriggers, EmbeddedStringLoader.GetString(942390522), string.Empty) == 0)
            {
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942390421), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }

            // Both conditions are tested because SelectedIndex, not the text, is what goes to the
            // update below, so the category must be an actual list entry.
            if (string.IsNullOrEmpty(GetCategoryBox().Text) || GetCategoryBox().SelectedIndex < 0)
            {
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942390339), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }

            // ------------------------
            // Input minimum LifeRisk
            // ------------------------
            if (string.IsNullOrEmpty(GetDetailBox().Text))
            {
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942390373), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }

            // The progress bar starts hidden. Here it is shown and reset to a range of 0 to 100.
            Cursor.Current = Cursors.WaitCursor;
            progressBar.Visible = true;
            progressBar.Minimum = 0;
            progressBar.Maximum = 100;
            progressBar.Value = 0;
            // Pumps pending messages so that the cursor and progress bar are drawn before the
            // update call below starts.
            Application.DoEvents();

            // The event is subscribed before the update so that its progress reports reach
            // EventProcessingEventHandler while it runs.
            ModellerUtilities.Database.RaiseWmDbEvent += new EventHandler<ProgressChangedEventArgs>(EventProcessingEventHandler);
            // Uses the same comparison as Load on the direction profile value, so true means the
            // "getting worse" option was chosen; a missing entry defaults to that value and also
            // gives true.
            bool boolEvent = System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(g_sisDesktop.GetProfileStr(EmbeddedStringLoader.GetString(942390270), EmbeddedStringLoader.GetString(942390187)), EmbeddedStringLoader.GetString(942390187), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0;

            // Passes the category's list index, the minimum text and the direction flag to the
            // database update.
            ModellerUtilities.Database.SetIncidentLifeRiskCategories(g_sisDesktop, GetCategoryBox().SelectedIndex, GetDetailBox().Text, boolEvent);
            // Removing a new delegate instance still works because C# delegates compare equal by
            // target and method, so the handler is unhooked before the next run.
            ModellerUtilities.Database.RaiseWmDbEvent -= new EventHandler<ProgressChangedEventArgs>(EventProcessingEventHandler);

            // ---------------
            // End of progress
            // ---------------
            progressBar.Visible = false;
            // Recomputed after the update, since the run can change whether any matching triggers
            // exist.
            resultsGroup.Enabled = ModellerUtilities.Database.Count(Count.AddMatchingTriggers, string.Empty, string.Empty) > 0;
            Cursor.Current = Cursors.Default;
            // The summary is shown only after the cursor and progress bar are reset, so the modal
            // message does not appear over a busy state.
            ShowResults();
        }

        private void radImproving_CheckedChanged(object sender, System.EventArgs e)
        {
            // --------------
            // User selection
            // --------------
            if (primaryRadio.Checked)
            {
                DesktopBridge.SetProfileString(g_sisDesktop, EmbeddedStringLoader.GetString(942390270), EmbeddedStringLoader.GetString(942390187));
                statusLabel.Text = EmbeddedStringLoader.GetString(942390206);
            }
            else
            {
                DesktopBridge.SetProfileString(g_sisDesktop, EmbeddedStringLoader.GetString(942390270), EmbeddedStringLoader.GetString(942390079));
                statusLabel.Text = EmbeddedStringLoader.GetString(942390094);
            }
        }

        #endregion

        #region "displaying the results"

        /// <summary>
        /// Builds a tab-separated message with a title, one line per row of the total-count query
        /// and a final total. For example, a row ("Moderate", 12) becomes "Moderate\t12\n".
        /// </summary>
        private void ShowResults()
        {
            DataTable records;
            records = ModellerUtilities.Database.GetData(DbSelect.Display_total_count);

            // The two newline appends below leave a blank line between the title and the rows.
            var strClear = new System.Text.StringBuilder("Results for Incident Life Risk");

            strClear.Append('\n');
            strClear.Append('\n');

            // -------------------------------------------
            // One line per result row
            // -------------------------------------------

            foreach (DataRow drow in records.Rows)
            {
                // Only the first two columns of each row are used.
                strClear.Append(drow[0].ToString());
                strClear.Append('\t');
                strClear.Append(drow[1].ToString());
                strClear.Append('\n');
            }

            // The total comes from a separate count query, not from adding up the rows above.
            int count = ModellerUtilities.Database.Count(Count.Display_count, string.Empty, string.Empty);
            strClear.Append('\n');
            strClear.Append("Total affected");
            strClear.Append('\t');
            strClear.Append(count.ToString());

            // With no rows, the message still shows the title and the total line.
            ModellerUtilities.ShowMessage(strClear.ToString(), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
        }

        #endregion

        #region "triggered by the 'Clear' button being pressed"

        /// <summary>
        /// Despite its caption, this button does not clear the list. It saves the texts of the
        /// checked items to the profile key that Load reads back, and then closes the form.
        /// </summary>
        private void btnClear_Click(object sender, System.EventArgs e)
        {
            // -----------
            // User choice
            // -----------
            var getList = new System.Collections.ArrayList();
            // Collects the checked items of resultsList into the array list.
            ModellerUtilities.LoadCheckedItems(getList, resultsList);
            // JoinArrayList turns the collected items into the single string that
            // CheckItemsMatching parses at Load.
            string actLife = ModellerUtilities.JoinArrayList(getList);
            // With nothing checked, the empty join result is saved, so the next Load checks
            // nothing.
            DesktopBridge.SetProfileString(g_sisDesktop, EmbeddedStringLoader.GetString(942390030), actLife);
            this.Close();
        }

        #endregion

        /// <summary>
        /// EventProcessingEventHandler: counts 0 to 100 for the progress bar
        /// </summary>
        private void EventProcessingEventHandler(object sender, ProgressChangedEventArgs e)
        {
            // Only values from 0 to 100 move the bar, because a value outside Minimum and Maximum
            // is not allowed on a ProgressBar.
            if (e.ProgressPercentage >= 0 & e.ProgressPercentage <= 100)
            {
                // ---------------
                // Progress figure
                // ---------------
                progressBar.Value = e.ProgressPercentage;
                // Repaints the bar during the synchronous update, which otherwise blocks the UI
                // thread.
                Application.DoEvents();
            }

            // A percentage of -1 marks an error report, and its message text is carried in
            // UserState.
            if (e.ProgressPercentage == -1)
            {
                // ---------------
                // Error message
                // ---------------
                ModellerUtilities.ShowMessage(e.UserState.ToString(), MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Exclamation);
            }
        }

        #endregion
    }
}

/*
 * Shows a settings dialog whose options are read from and written back to the Desktop's profile
 * strings. The constructor receives the Desktop, the risk type and the decimal-place flag before
 * the form is shown, so all three are already set when Load fires. Load uses the risk type to
 * choose between a theme drop-down and a distance text box, then fills the shared check boxes from
 * the profile. Ok writes the matching keys back and closes the form, unless the distance is not
 * numeric or the risk type is unknown.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Talbenor.RiskModeller
{
    /// <summary>
    /// This window allows the user to change the default Map Feature theme. It is resposible for both the Grid Theme and the Quantity Theme
    /// </summary>
    public class FormThemeSettings : System.Windows.Forms.Form
    {
        /// <summary>
        /// Chooses both the layout built in SetupFormAccordingTheme and the profile keys written in
        /// btnOk_Click, so the two switches must list the same risk types.
        /// </summary>
        private RiskType _FormMode;
        private Talbenor.SIS.GisLink.Library.Desktop m_pDesktop;
        /// <summary>
        /// When false, the decimal-place group stays hidden, and its two profile keys are neither
        /// read on load nor written on Ok.
        /// </summary>
        private bool m_AllowDecimalPlaceControl;

        #region "initialisation"
        // This constructor sets the variables  required to display the correct options
        public FormThemeSettings(Talbenor.SIS.GisLink.Library.Desktop sis, RiskType formMode, bool AllowDecimalPlaceControl)
        {
            this.InitializeComponent();
            this.m_pDesktop = sis;
            this._FormMode = formMode;
            this.m_AllowDecimalPlaceControl = AllowDecimalPlaceControl;
        }

        // Runs when the window loads initilse the window
        private void FormThemeSettings_Load(object sender, System.EventArgs e)
        {
            // Setup the controls
            this.SetupFormAccordingTheme();

            // A check box is ticked only when the stored string equals KzTrue; a missing key falls
            // back to KzFalse, and any other text also leaves it unticked.
            this.chkSuppressMenu.Checked = (this.m_pDesktop.GetProfileStr(GisLinkAddIn.Constants.ChkSuppressContextMenu, GisLinkAddIn.Constants.KzFalse) == GisLinkAddIn.Constants.KzTrue);
            // This box is stored under the ChkSevenBandTheme key, and btnOk_Click writes its state
            // back to that same key.
            this.chkSuppressXML.Checked = (this.m_pDesktop.GetProfileStr(GisLinkAddIn.Constants.ChkSevenBandTheme, GisLinkAddIn.Constants.KzFalse) == GisLinkAddIn.Constants.KzTrue);

            this.groupDecimalPlaces.Visible = this.m_AllowDecimalPlaceControl;

            if (this.m_AllowDecimalPlaceControl)
            {
                // Ticking the box here raises CheckedChanged, which enables the spinner; if the
                // stored value is false no event fires, and the spinner stays disabled as the
                // designer set it.
                this.chkDecimalPlaceControl.Checked = (this.m_pDesktop.GetProfileStr(GisLinkAddIn.Constants.ChkDecimalPlaceFiltering, GisLinkAddIn.Constants.KzFalse) == GisLinkAddIn.Constants.KzTrue);

                int _DecimalPlaces;
                // A missing key (empty default) or non-integer text fails TryParse, so the spinner
                // keeps its designer value of 10.
                if (int.TryParse(this.m_pDesktop.GetProfileStr(GisLinkAddIn.Constants.DecimalPlaces, string.Empty), out _DecimalPlaces))
                {
                    this.numDecimalPlaces.Value = _DecimalPlaces;
                }
            }
        }
        #endregion

        /// <summary>
        /// Configures controls according to the theme type
        /// </summary>
        private void SetupFormAccordingTheme()
        {
            // Life, Attribute, Quantity, RouteCost and AttributeRiskPlus all get the theme
            // drop-down; only LinkRelatedRisk gets the distance text box and band-width check box.
            switch (this._FormMode)
            {
                case RiskType.LifeRisk:
                case RiskType.AttributeRisk:
                case RiskType.QuantityRisk:
                case RiskType.RouteCost:
                    this.groupBoxDefaults.Text = "Default Number Display";
                    this.labelDefaultLabel.Text = "Decimals Displayed in Label";
                    this.labelDefaultLabel.Visible = true;
                    this.txtLabel.Visible = false;
                    this.chkDefaults.Visible = false;
                    this.cmbDefaults.Visible = true;
                    this.BuildDefaultsDropDown();
                    this.groupBoxDefaults.Visible = true;
                    break;


                case RiskType.AttributeRiskPlus:
                    this.groupBoxDefaults.Text = "Default Number Display";
                    this.labelDefaultLabel.Text = "Decimals Displayed in Label";
                    this.labelDefaultLabel.Visible = true;
                    this.txtLabel.Visible = false;
                    this.chkDefaults.Visible = false;
                    this.cmbDefaults.Visible = true;
                    this.BuildDefaultsDropDown();
                    this.groupBoxDefaults.Visible = true;
                    break;


                case RiskType.LinkRelatedRisk:
                    this.groupBoxDefaults.Text = "Default Maximum Distance ...";
                    this.labelDefaultLabel.Text = "Maximum Distance";
                    this.labelDefaultLabel.Visible = true;
                    this.txtLabel.Visible = true;
                    // The text is not validated here; LabelText_Leave warns when focus leaves the
                    // box, and btnOk_Click checks it again before saving.
                    this.txtLabel.Text = this.m_pDesktop.GetProfileStr(RiskModellerPlus.MaximumDistance, "50.0");
                    // Unlike the other check boxes, this one defaults to ticked when the key has
                    // never been stored, because the fallback value is KzTrue.
                    this.chkDefaults.Checked = (this.m_pDesktop.GetProfileStr(RiskModellerPlus.MaximumDistanceBandWidth, GisLinkAddIn.Constants.KzTrue) == GisLinkAddIn.Constants.KzTrue);
                    this.chkDefaults.Visible = true;
                    this.cmbDefaults.Visible = false;
                    this.groupBoxDefaults.Visible = true;

                    break;
                default:
                    this.groupBoxDefaults.Visible = false;
                    // The form stays open with the defaults group hidden, and btnOk_Click will
                    // also refuse to close for this mode.
                    MessageBox.Show(new Form { TopMost = true }, "Unknown Theme Type Passed to Settings Form", GisLinkAddIn.AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    break;
            }
        }

        /// <summary>
        /// Builds the combo box that lists the available default themes
        /// </summary>
        private void BuildDefaultsDropDown()
        {
            // Index 0 is the "None" entry, so None stays selected when the stored name matches no
            // catalog entry.
            int _Default = 0;
            string _Profile = this.m_pDesktop.GetProfileStr(GisLinkAddIn.Constants.ThmPreviousDefaults, string.Empty);
            this.cmbDefaults.Items.Clear();

            this.cmbDefaults.Items.Add("None");

            // The catalog is a tab-separated list that is read twice: this first pass adds entries
            // without ThemeMask, skipping blank ones, and the second pass appends entries that
            // contain ThemeMask. For example, entries A, M1 and B, where only M1 contains the
            // mask, give None, A, B, M1; a stored name of M1 then selects index 3.
            foreach (string _Recent in this.m_pDesktop.NolCatalog("boolthm", 0).Split('\t'))
            {
                if (!_Recent.Contains(RiskModeller.ThemeConstants.ThemeMask))
                {
                    if (!string.IsNullOrWhiteSpace(_Recent))
                    {
                        this.cmbDefaults.Items.Add(_Recent);

                        if (_Recent == _Profile)
                        {
                            // If the same name appears more than once, the last matching position
                            // wins.
                            _Default = this.cmbDefaults.Items.Count - 1;
                        }
                    }
                }
            }

            foreach (string _Recent in this.m_pDesktop.NolCatalog("boolthm", 0).Split('\t'))
            {
                if (_Recent.Contains(RiskModeller.ThemeConstants.ThemeMask))
                {
                    this.cmbDefaults.Items.Add(_Recent);
                    if (_Recent == _Profile)
                    {
                        _Default = this.cmbDefaults.Items.Count - 1;
                    }
                }
            }
            // This is set after both passes, so the index points into the finished list.
            this.cmbDefaults.SelectedIndex = _Default;
        }

        /// <summary>
        /// Checks that the supplied lable value is a valid distance
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void LabelText_Leave(object sender, System.EventArgs e)
        {
            double _Value = 0.0;

            // This only warns. Focus still moves on and the text is kept, so an invalid value is
            // caught again in btnOk_Click.
            if (!double.TryParse(txtLabel.Text, out _Value))
            {
                MessageBox.Show(new Form { TopMost = true }, "The default distance must be numeric!", GisLinkAddIn.AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Handles the format option box being enabled/disabled
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void chkEnableFormat_CheckedChanged(object sender, System.EventArgs e)
        {
            // The spinner's value is saved on Ok whether or not it is enabled; this only controls
            // whether the user can edit it.
            this.numDecimalPlaces.Enabled = this.chkDecimalPlaceControl.Checked;
        }

        #region "cleanup and closedown"

        /// <summary>
        /// Closes the window
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnCancel_Click(object sender, System.EventArgs e)
        {
            base.Close();
        }

        /// <summary>
        /// Sets the theme according to user selection
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnOk_Click(object sender, System.EventArgs e)
        {
            // Stays true unless validation fails or the mode is unknown; in those cases the dialog
            // remains open so the user can correct the input.
            bool ShowInForm = true;
            switch (this._FormMode)
            {
                case RiskType.LifeRisk:
                case RiskType.AttributeRisk:
                case RiskType.QuantityRisk:
                case RiskType.RouteCost:
                case RiskType.AttributeRiskPlus:
                    // The combo text is stored as is, so choosing the first entry stores the
                    // literal "None", and any typed text is stored too.
                    this.m_pDesktop.SetProfileStr(GisLinkAddIn.Constants.ThmPreviousDefaults, this.cmbDefaults.Text);
                    break;
                case RiskType.LinkRelatedRisk:
                    double _Value = 0.0;
                    // TryParse uses the current culture, and the original text, not a reformatted
                    // number, is what gets stored.
                    if (double.TryParse(this.txtLabel.Text, out _Value))
                    {
                        this.m_pDesktop.SetProfileStr(RiskModellerPlus.MaximumDistance, this.txtLabel.Text);

                        if (this.chkDefaults.Checked)
                        {
                            this.m_pDesktop.SetProfileStr(RiskModellerPlus.MaximumDistanceBandWidth, GisLinkAddIn.Constants.KzTrue);
                        }
                        else
                        {
                            this.m_pDesktop.SetProfileStr(RiskModellerPlus.MaximumDistanceBandWidth, GisLinkAddIn.Constants.KzFalse);
                        }
                    }
                    else
                    {
                        // Neither the distance nor the band-width flag is written in this case,
                        // but the general options below are still saved.
                        MessageBox.Show(new Form { TopMost = true }, "The default distance must be numeric!", GisLinkAddIn.AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        ShowInForm = false;
                    }
                    break;

                default:
                    ShowInForm = false;
                    MessageBox.Show(new Form { TopMost = true }, "Unknown Theming type requested, no Thematics will be displayed", GisLinkAddIn.AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    break;
            }

            // The options from here on are saved in every mode, even when the switch above has
            // kept the dialog open.
            if (this.chkSuppressMenu.Checked)
            {
                this.m_pDesktop.SetProfileStr(GisLinkAddIn.Constants.ChkSuppressContextMenu, GisLinkAddIn.Constants.KzTrue);
            }
            else
            {
                this.m_pDesktop.SetProfileStr(GisLinkAddIn.Constants.ChkSuppressContextMenu, GisLinkAddIn.Constants.KzFalse);
            }

            if (this.m_AllowDecimalPlaceControl)
            {
                if (this.chkDecimalPlaceControl.Checked)
                {
                    this.m_pDesktop.SetProfileStr(GisLinkAddIn.Constants.ChkDecimalPlaceFiltering, GisLinkAddIn.Constants.KzTrue);
                }
                else
                {
                    this.m_pDesktop.SetProfileStr(GisLinkAddIn.Constants.ChkDecimalPlaceFiltering, GisLinkAddIn.Constants.KzFalse);
                }

                // The decimal is stored as text such as "10", which Load reads back with
                // int.TryParse.
                this.m_pDesktop.SetProfileStr(GisLinkAddIn.Constants.DecimalPlaces, this.numDecimalPlaces.Value.ToString());
            }

            if (this.chkSuppressXML.Checked)
            {
                this.m_pDesktop.SetProfileStr(GisLinkAddIn.Constants.ChkSevenBandTheme, GisLinkAddIn.Constants.KzTrue);
            }
            else
            {
                this.m_pDesktop.SetProfileStr(GisLinkAddIn.Constants.ChkSevenBandTheme, GisLinkAddIn.Constants.KzFalse);
            }

            // Cancel closes without writing anything, so profile keys change only through this
            // method.
            if (ShowInForm)
            {
                base.Close();
            }
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            // The base Dispose call runs whether or not disposing is true; only the components
            // container is released here.
            if( disposing )
            {
                if(components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

        #endregion

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormThemeSettings));
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnOk = new System.Windows.Forms.Button();
            this.groupBoxDefaults = new System.Windows.Forms.GroupBox();
            this.chkDefaults = new System.Windows.Forms.CheckBox();
            this.txtLabel = new System.Windows.Forms.TextBox();
            this.cmbDefaults = new System.Windows.Forms.ComboBox();
            this.labelDefaultLabel = new System.Windows.Forms.Label();
            this.groupBoxOptions = new System.Windows.Forms.GroupBox();
            this.chkSuppressMenu = new System.Windows.Forms.CheckBox();
            this.groupDecimalPlaces = new System.Windows.Forms.GroupBox();
            this.numDecimalPlaces = new System.Windows.Forms.NumericUpDown();
            this.chkDecimalPlaceControl = new System.Windows.Forms.CheckBox();
            this.groupSuppressXML = new System.Windows.Forms.GroupBox();
            this.chkSuppressXML = new System.Windows.Forms.CheckBox();
            this.groupBoxDefaults.SuspendLayout();
            this.groupBoxOptions.SuspendLayout();
            this.groupDecimalPlaces.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numDecimalPlaces)).BeginInit();
            this.groupSuppressXML.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Right)));
            this.btnCancel.Location = new System.Drawing.Point(258, 264);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(62, 26);
            this.btnCancel.TabIndex = 0;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnOk
            // 
            this.btnOk.Anchor = ((AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Right)));
            this.btnOk.Location = new System.Drawing.Point(190, 264);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(62, 26);
            this.btnOk.TabIndex = 1;
            this.btnOk.Text = "Ok";
            this.btnOk.UseVisualStyleBackColor = true;
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // groupBoxDefaults
            // 
            this.groupBoxDefaults.Controls.Add(this.chkDefaults);
            this.groupBoxDefaults.Controls.Add(this.txtLabel);
            this.groupBoxDefaults.Controls.Add(this.cmbDefaults);
            this.groupBoxDefaults.Controls.Add(this.labelDefaultLabel);
            this.groupBoxDefaults.Location = new System.Drawing.Point(12, 12);
            this.groupBoxDefaults.Name = "groupBoxDefaults";
            this.groupBoxDefaults.Size = new System.Drawing.Size(309, 52);
            this.groupBoxDefaults.TabIndex = 8;
            this.groupBoxDefaults.TabStop = false;
            this.groupBoxDefaults.Text = "groupBox1";
            this.groupBoxDefaults.Visible = false;
            // 
            // chkDefaults
            // 
            this.chkDefaults.AutoSize = true;
            this.chkDefaults.Location = new System.Drawing.Point(146, 22);
            this.chkDefaults.Name = "chkDefaults";
            this.chkDefaults.Size = new System.Drawing.Size(79, 17);
            this.chkDefaults.TabIndex = 3;
            this.chkDefaults.Text = "checkBox7";
            this.chkDefaults.UseVisualStyleBackColor = true;
            this.chkDefaults.Visible = false;
            // 
            // txtLabel
            // 
            this.txtLabel.Location = new System.Drawing.Point(60, 20);
            this.txtLabel.Name = "txtLabel";
            this.txtLabel.Size = new System.Drawing.Size(69, 20);
            this.txtLabel.TabIndex = 2;
            this.txtLabel.Visible = false;
            this.txtLabel.Leave += new System.EventHandler(this.LabelText_Leave);
            // 
            // cmbDefaults
            // 
            this.cmbDefaults.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left)
            | AnchorStyles.Right)));
            this.cmbDefaults.FormattingEnabled = true;
            this.cmbDefaults.Location = new System.Drawing.Point(59, 20);
            this.cmbDefaults.Name = "cmbDefaults";
            this.cmbDefaults.Size = new System.Drawing.Size(244, 21);
            this.cmbDefaults.TabIndex = 1;
            this.cmbDefaults.Visible = false;
            // 
            // labelDefaultLabel
            // 
            this.labelDefaultLabel.AutoSize = true;
            this.labelDefaultLabel.Location = new System.Drawing.Point(15, 23);
            this.labelDefaultLabel.Name = "labelDefaultLabel";
            this.labelDefaultLabel.Size = new System.Drawing.Size(35, 13);
            this.labelDefaultLabel.TabIndex = 0;
            this.labelDefaultLabel.Text = "Maximum Distance";
            this.labelDefaultLabel.Visible = false;
            // 
            // groupBoxOptions
            // 
            this.groupBoxOptions.Controls.Add(this.chkSuppressMenu);
            this.groupBoxOptions.Location = new System.Drawing.Point(12, 74);
            this.groupBoxOptions.Name = "groupBoxOptions";
            this.groupBoxOptions.Size = new System.Drawing.Size(308, 52);
            this.groupBoxOptions.TabIndex = 9;
            this.groupBoxOptions.TabStop = false;
            this.groupBoxOptions.Text = "General Options";
            // 
            // chkSuppressMenu
            // 
            this.chkSuppressMenu.AutoSize = true;
            this.chkSuppressMenu.Location = new System.Drawing.Point(18, 21);
            this.chkSuppressMenu.Name = "chkSuppressMenu";
            this.chkSuppressMenu.Size = new System.Drawing.Size(171, 17);
            this.chkSuppressMenu.TabIndex = 0;
            this.chkSuppressMenu.TabStop = false;
            this.chkSuppressMenu.Text = "Suppress Context Menu Options";
            this.chkSuppressMenu.UseVisualStyleBackColor = true;
            // 
            // groupDecimalPlaces
            // 
            this.groupDecimalPlaces.Controls.Add(this.numDecimalPlaces);
            this.groupDecimalPlaces.Controls.Add(this.chkDecimalPlaceControl);
            this.groupDecimalPlaces.Location = new System.Drawing.Point(12, 190);
            this.groupDecimalPlaces.Name = "groupDecimalPlaces";
            this.groupDecimalPlaces.Size = new System.Drawing.Size(308, 52);
            this.groupDecimalPlaces.TabIndex = 10;
            this.groupDecimalPlaces.TabStop = false;
            this.groupDecimalPlaces.Text = "Decimal Place Display";
            this.groupDecimalPlaces.Visible = false;
            // 
            // numDecimalPlaces
            // 
            this.numDecimalPlaces.Enabled = false;
            this.numDecimalPlaces.Location = new System.Drawing.Point(159, 19);
            this.numDecimalPlaces.Maximum = new decimal(new int[] {
            15,
            0,
            0,
            0});
            this.numDecimalPlaces.Name = "nudDecimalPlaces";
            this.numDecimalPlaces.Size = new System.Drawing.Size(48, 20);
            this.numDecimalPlaces.TabIndex = 1;
            this.numDecimalPlaces.TabStop = false;
            this.numDecimalPlaces.Value = new decimal(new int[] {
            10,
            0,
            0,
            0});
            // 
            // chkDecimalPlaceControl
            // 
            this.chkDecimalPlaceControl.AutoSize = true;
            this.chkDecimalPlaceControl.Location = new System.Drawing.Point(18, 20);
            this.chkDecimalPlaceControl.Name = "chkDecimalPlaceControl";
            this.chkDecimalPlaceControl.Size = new System.Drawing.Size(135, 17);
            this.chkDecimalPlaceControl.TabIndex = 0;
            this.chkDecimalPlaceControl.TabStop = false;
            this.chkDecimalPlaceControl.Text = "Control Decimal Places";
            this.chkDecimalPlaceControl.UseVisualStyleBackColor = true;
            this.chkDecimalPlaceControl.CheckedChanged += new System.EventHandler(this.chkEnableFormat_CheckedChanged);
            // 
            // groupSuppressXML
            // 
            this.groupSuppressXML.Controls.Add(this.chkSuppressXML);
            this.groupSuppressXML.Location = new System.Drawing.Point(12, 132);
            this.groupSuppressXML.Name = "groupSuppressXML";
            this.groupSuppressXML.Size = new System.Drawing.Size(308, 52);
            this.groupSuppressXML.TabIndex = 11;
            this.groupSuppressXML.TabStop = false;
            this.groupSuppressXML.Text = "XML Results";
            // 
            // chkSuppressXML
            // 
            this.chkSuppressXML.AutoSize = true;
            this.chkSuppressXML.Location = new System.Drawing.Point(18, 19);
            this.chkSuppressXML.Name = "chkSuppressXML";
            this.chkSuppressXML.Size = new System.Drawing.Size(174, 17);
            this.chkSuppressXML.TabIndex = 0;
            this.chkSuppressXML.TabStop = false;
            this.chkSuppressXML.Text = "Suppress XML (JSON Log) Files";
            this.chkSuppressXML.UseVisualStyleBackColor = true;
            // 
            // FormThemeSettings
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(332, 302);
            this.Controls.Add(this.groupSuppressXML);
            this.Controls.Add(this.groupDecimalPlaces);
            this.Controls.Add(this.groupBoxOptions);
            this.Controls.Add(this.groupBoxDefaults);
            this.Controls.Add(this.btnOk);
            this.Controls.Add(this.btnCancel);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "FormThemeSettings";
            this.Text = "Form Settings";
            this.Load += new System.EventHandler(this.FormThemeSettings_Load);
            this.groupBoxDefaults.ResumeLayout(false);
            this.groupBoxDefaults.PerformLayout();
            this.groupBoxOptions.ResumeLayout(false);
            this.groupBoxOptions.PerformLayout();
            this.groupDecimalPlaces.ResumeLayout(false);
            this.groupDecimalPlaces.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numDecimalPlaces)).EndInit();
            this.groupSuppressXML.ResumeLayout(false);
            this.groupSuppressXML.PerformLayout();
            this.ResumeLayout(false);
        }

        /// <summary>
        /// The designer never assigns this container, so it stays null and Dispose skips it.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnOk;
        private System.Windows.Forms.GroupBox groupBoxDefaults;
        private System.Windows.Forms.CheckBox chkDefaults;
        private System.Windows.Forms.TextBox txtLabel;
        private System.Windows.Forms.ComboBox cmbDefaults;
        private System.Windows.Forms.Label labelDefaultLabel;
        private System.Windows.Forms.GroupBox groupBoxOptions;
        private System.Windows.Forms.CheckBox chkSuppressMenu;
        private System.Windows.Forms.GroupBox groupDecimalPlaces;
        private System.Windows.Forms.CheckBox chkDecimalPlaceControl;
        /// <summary>
        /// The designer limits this spinner to 0 through 15 and starts it at 10.
        /// </summary>
        private System.Windows.Forms.NumericUpDown numDecimalPlaces;
        private System.Windows.Forms.GroupBox groupSuppressXML;
        private System.Windows.Forms.CheckBox chkSuppressXML;
        #endregion
    }
}

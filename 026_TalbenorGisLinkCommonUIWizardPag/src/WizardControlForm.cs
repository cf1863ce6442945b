namespace Talbenor.GisLink.Common.UI.WizardPageControls
{
    using System.Windows.Forms;

    public class WizardControlForm : Form
    {
        public AeroWizard.WizardControl wizardControl;

        /// <summary>
        /// This constructor only calls an automatically generated method
        /// that initialises some of the derived wizard controls. 
        /// </summary>
        public WizardControlForm()
        {
            // The wizard stays inside BeginInit and SuspendLayout after this, so
            // FinaliseComponentInit must be called once all pages are added.
            InitializeComponent();
        }

        /// <summary>
        /// This method adds a new wizard page.
        /// </summary>
        public void AddWizardPage(IWizardControlRegisterable page)
        {
            // The page adds itself to the wizard. Call this before FinaliseComponentInit, while
            // layout is still suspended.
            page.Register(WizardControl);
        }

        public AeroWizard.WizardControl WizardControl
        {
            get { return wizardControl; }
        }

        /// <summary>
        /// This method initialises some of the wizard variables.
        /// </summary>
        private void InitializeComponent()
        {
            this.wizardControl = new AeroWizard.WizardControl();
            ((System.ComponentModel.ISupportInitialize) (this.wizardControl)).BeginInit();
            this.SuspendLayout();
            // 
            // wizardControl
            // 
            this.wizardControl.Location = new System.Drawing.Point(0, 0);
            this.wizardControl.Name = "wizardControl";
            this.wizardControl.Size = new System.Drawing.Size(284, 261);
            this.wizardControl.SuppressParentFormCaptionSync = false;
            this.wizardControl.TabIndex = 0;
            // 
            // WizardControlForm
            // 
            this.ClientSize = new System.Drawing.Size(284, 261);
            this.Controls.Add(this.wizardControl);
            this.Name = "WizardControlForm";
        }

        /// <summary>
        /// This method finalises the Wizard pages. It is called after 
        /// the pages have been added.
        /// </summary>
        public void FinaliseComponentInit()
        {
            ((System.ComponentModel.ISupportInitialize) (this.wizardControl)).EndInit();
            // Passing false resumes layout without forcing an immediate layout pass.
            this.ResumeLayout(false);
        }

        public void SuspendEventFiring()
        {
            this.SuspendLayout();
        }
    }
}

using AeroWizard;
using System.Windows.Forms;
using System.ComponentModel;

namespace Talbenor.GisLink.Common.UI.WizardPageControls
{
    /// <summary>
    /// Base wizard page: builds its controls in the constructor and pushes its title to the parent
    /// wizard on initialize.
    /// </summary>
    [System.ComponentModel.DesignerCategory("Code")]
    public abstract class GisLinkWizardPage : WizardPage, IWizardControlRegisterable
    {
        protected string Title;
        protected WizardControl ParentWizardControl;
        protected abstract void InitControls();
             
        public GisLinkWizardPage(string title) : this(title, true)
        {
        }

        /// <summary>
        /// A page whose constructor must set its fields before its controls are built passes
        /// false and calls InitControls itself.
        /// </summary>
        protected GisLinkWizardPage(string title, bool initControls)
        {
            Dock = System.Windows.Forms.DockStyle.Fill;
            Title = title;
            // Runs from the base constructor, so subclass field initializers have run but their
            // constructor bodies have not.
            if (initControls)
            {
                InitControls();
            }
            Initialize += Init_SetTitle;
        }

        /// <summary>
        /// Register must be called before the page initializes, or SetTitle has no parent wizard.
        /// </summary>
        public void Register(WizardControl ctl)
        {
            ParentWizardControl = ctl;
            ctl.Pages.Add(this);
        }

        private void Init_SetTitle(object sender, WizardPageInitEventArgs e)
        {
            SetTitle(Title);
        }

        protected virtual void SetTitle(string Title)
        {
            ParentWizardControl.Title = Title;
        }
    }
}

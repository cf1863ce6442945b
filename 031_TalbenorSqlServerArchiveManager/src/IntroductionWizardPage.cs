using System.Windows.Forms;

using Talbenor.GisLink.Common.UI.WizardPageControls;
using AeroWizard;

namespace Talbenor.SqlServerArchiveManager
{
    /// <summary>
    /// First page; going back from it is disabled.
    /// </summary>
    public class IntroductionWizardPage : GisLinkWizardPage
    {
        private Label m_InfoLabel;
        public IntroductionWizardPage(string title, string introText): base(title, false)
        {
            // Do not allow going back
            AllowBack = false;

            //Initialise the controls on the page
            InitControls();

            this.Initialize += this.IntroductionWizardPage_Initialize;

            //Set the texts for the labels 
            this.m_InfoLabel.Text = introText;
        }

        private void IntroductionWizardPage_Initialize(object sender, WizardPageInitEventArgs e)
        {
            // Width is taken from the fifth ancestor, which only exists once the page is hosted,
            // hence done at Initialize rather than in the constructor.
            int availableWidth = Parent.Parent.Parent.Parent.Parent.Width;
            // Integer division first: a width of 505 gives 50 * 8 = 400.
            int takenWidth = availableWidth / 10 * 8;

            // Height 0 leaves height unbounded so the label wraps within the width.
            m_InfoLabel.MaximumSize = new System.Drawing.Size(takenWidth, 0);
        }

        protected override void InitControls()
        {
            m_InfoLabel = new Label();

            m_InfoLabel.AutoSize = true;

            m_InfoLabel.Anchor = AnchorStyles.Top | AnchorStyles.Left;

            //Add the info label to the wizard pages controls
            this.Controls.Add(m_InfoLabel);
        }
    }
}

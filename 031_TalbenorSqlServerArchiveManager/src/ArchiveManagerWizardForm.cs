using System.ComponentModel;
using System.Windows.Forms;

using Talbenor.GisLink.Common.UI.WizardPageControls;

namespace Talbenor.SqlServerArchiveManager
{
    /// <summary>
    /// The program's window: the wizard in a fixed, centred frame whose caption stays the one the
    /// program gives it. Finish on the last page closes it, and with it the program.
    /// </summary>
    [DesignerCategory("Code")]
    public class ArchiveManagerWizardForm : WizardControlForm
    {
        public ArchiveManagerWizardForm()
        {
            wizardControl.SuppressParentFormCaptionSync = true;
            wizardControl.Finished += (sender, e) => Close();
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.ClientSize = new System.Drawing.Size(600, 450);
        }
    }
}

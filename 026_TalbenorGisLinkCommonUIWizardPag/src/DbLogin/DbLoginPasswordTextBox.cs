using System.Windows.Forms;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
    /// <summary>
    /// Masks input and lets Enter run the connection test on the parent page.
    /// </summary>
    public class DbLoginPasswordTextBox : DbLoginTextBox
    {
        public DbLoginPasswordTextBox(string name, DbLoginWizardPage parent, bool suppressTracking = false) : base(name, parent, suppressTracking)
        {
            PasswordChar = '*';
            this.KeyPress += parent.LoginPasswordKeyPress;
        }
    }
}

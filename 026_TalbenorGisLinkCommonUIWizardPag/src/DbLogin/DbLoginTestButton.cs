using System.Windows.Forms;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
    /// <summary>
    /// Button whose click runs the parent page's connection test.
    /// </summary>
    public class DbLoginTestButton : Button
    {
        public DbLoginTestButton(string name, DbLoginWizardPage parent) : base()
        {
            Name = name;
            Click += parent.ConnTest_Click;
            Text = "Test Connection";
            AutoSize = true;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;
        }
    }
}

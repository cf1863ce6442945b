using System.Windows.Forms;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
    /// <summary>
    /// Checkbox that joins the page's dirty list unless suppressTracking is set.
    /// </summary>
    public class DbLoginCheckBox : DirtyTracking.DirtyTrackedCheckBox
    {
        public DbLoginCheckBox(string name, DbLoginWizardPage parent, bool suppressTracking = false) : base()
        {
            if (!suppressTracking)
            {
                // Registration runs in the base constructor chain, so parent.DirtyTrackedControls
                // must already exist.
                Register(parent.DirtyTrackedControls);
            }
            Name = name;
            AutoSize = true;
            Text = "Save Server and Username connection details in Options database.";
            UseVisualStyleBackColor = true;

        }
    }
}

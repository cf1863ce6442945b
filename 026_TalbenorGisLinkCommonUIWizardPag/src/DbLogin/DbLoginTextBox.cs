using System.Windows.Forms;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
    /// <summary>
    /// Text box that also adds itself to the parent page and drives enabling of the test button.
    /// </summary>
    public class DbLoginTextBox : DirtyTracking.DirtyTrackedTextBox
    {
        protected int _validLength;
        public DbLoginTextBox(string name, DbLoginWizardPage parent, bool suppressTracking = false) : base()
        {
            if (!suppressTracking)
            {
                Register(parent.DirtyTrackedControls);
            }
            // ValidLength tests length greater than this, so one means at least two characters.
            _validLength = 1;
            Name = name;
            TextChanged += parent.LoginTextChanged;
            parent.Controls.Add(this);
        }
        public bool ValidLength()
        {
            return Text.Length > _validLength;
        }
    }
}

using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace Talbenor.GisLink.Common.UI.DirtyTracking
{
    [DesignerCategory("Code")]
    public class DirtyTrackedTextBox : TextBox, IControlDirtyTrackable<string>
    {
        public string CleanValue { get; set; }
        public bool? IsDirty { get; set; }
        protected bool SuppressRegistration { get; set; }

        public DirtyTrackedTextBox() : base()
        {
        }

        public bool CheckIsDirty()
        {
            // With a null CleanValue, any text counts as dirty, including an empty box.
            var isDirty = CleanValue != Text.ToString();
            IsDirty = isDirty;
            return isDirty;
        }

        public void EstablishCleanValue()
        {
            CleanValue = Text.ToString();
            IsDirty = false;
        }

        public void Register(ICollection<IControlDirtyTrackable> Collection)
        {
            // Subclasses can set SuppressRegistration to keep this box out of the page's
            // dirty-tracking list.
            if (!SuppressRegistration)
            {
                Collection.Add(this);
            }
        }
    }
}

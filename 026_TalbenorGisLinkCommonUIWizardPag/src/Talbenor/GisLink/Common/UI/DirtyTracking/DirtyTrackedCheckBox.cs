using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace Talbenor.GisLink.Common.UI.DirtyTracking
{
    [DesignerCategory("Code")]
    public class DirtyTrackedCheckBox : CheckBox, IControlDirtyTrackable<bool?>
    {
        public bool? CleanValue { get; set; }
        public bool? IsDirty { get; set; }

        public void EstablishCleanValue()
        {
            CleanValue = Checked;
            IsDirty = false;
        }

        public bool CheckIsDirty()
        {
            // Before EstablishCleanValue runs, CleanValue is null, so any Checked state counts as
            // dirty.
            IsDirty = CleanValue != Checked;
            return (bool)IsDirty;
        }

        public void Register(ICollection<IControlDirtyTrackable> Collection)
        {
            Collection.Add(this);
        }
    }
}

/*
 * A radio button that remembers a clean checked value. CheckIsDirty compares Checked with that
 * value and stores the result in IsDirty, EstablishCleanValue makes the current state the new
 * baseline, and Register adds the button to a tracking collection.
 */
using System.Collections.Generic;
using System.Windows.Forms;

namespace Talbenor.GisLink.Common.UI.DirtyTracking
{
    public class DirtyTrackedRadioButton : RadioButton, IControlDirtyTrackable<bool?>
    {
        /// <summary>
        /// CleanValue is null until EstablishCleanValue runs, and while it is null the button
        /// always reports dirty.
        /// </summary>
        public bool? CleanValue { get; set; }
        public bool? IsDirty { get; set; }

        public bool CheckIsDirty()
        {
            // A null CleanValue never equals true or false, so isDirty is true in both checked
            // states until a baseline exists.
            bool isDirty = CleanValue != Checked;
            IsDirty = isDirty;

            return isDirty;
        }

        public void EstablishCleanValue()
        {
            CleanValue = Checked;
            IsDirty = false;
        }

        public void Register(ICollection<IControlDirtyTrackable> Collection)
        {
            Collection.Add(this);
        }
    }
}

/*
 * A radio button for the login page that adds itself to the parent page's dirty-tracked controls
 * unless tracking is suppressed, and sizes itself to fit its text.
 */
using Talbenor.GisLink.Common.UI.DirtyTracking;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
    public class DbLoginRadioButton : DirtyTrackedRadioButton
    {
        public DbLoginRadioButton(string name, DbLoginWizardPage parent, bool suppressTracking = false)
        {
            // With suppressTracking set, the button stays out of DirtyTrackedControls, so it takes
            // no part in the page's dirty tracking.
            if (!suppressTracking)
            {
                this.Register(parent.DirtyTrackedControls);
            }
            this.AutoSize = true;
        }
    }
}

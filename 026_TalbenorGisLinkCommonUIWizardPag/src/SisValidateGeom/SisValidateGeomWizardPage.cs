using System;
using System.Windows.Forms;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.SisValidateGeom
{
    public partial class SisValidateGeomWizardPage
    {
        /// <summary>
        /// Sets the reference to the controller object
        /// </summary>
        /// <param name="controller"> The controller object</param>
        public void AttachController(ISisValidateGeomController controller)
        {
            this.Controller = controller;
        }

        /// <summary>
        /// Called when the <see cref="ISisValidateGeomModel">Model</see> sets its ValidationSucess event
        /// </summary>
        /// <param name="sender"> The object that raised the event. In this case the model</param>
        /// <param name="e"> The event data containing the number of fixed features </param>
        public void OnValidationSuccess(object sender, SisValidateGeomSuccessEventArgs e)
        {
            // The success message depends on the count. For example, 3 gives "Fixed 3 items." and
            // 0 or less gives the no-items text.
            string message;

            if (e.FeatureCount > 0)
            {
                message = String.Format("Fixed {0} items.", e.FeatureCount);
            }
            else
            {
                message = "No items can be validated.";
            }

            MessageBox.Show(message, "Validate Geometry", MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

        /// <summary>
        /// Called when the <see cref="ISisValidateGeomModel">Model</see> sets its ValidationFailure event
        /// </summary>
        /// <param name="sender"> The object that raised the event. In this case the model</param>
        /// <param name="e"> The event data containing the error message </param>
        public void OnValidationFailure(object sender, SisValidateGeomFailureEventArgs e)
        {
            // MessageBox.Show takes the text first and the caption second. So the error message
            // appears as the caption here.
            MessageBox.Show("Validate failed.", e.ErrorMessage);
        }

        /// <summary>
        /// Called when the <see cref="ISisValidateGeomModel">Model</see> sets its OverlayList_Changed event
        /// </summary>
        /// <param name="sender"> The object that raised the event. In this case the model</param>
        /// <param name="e"> The event data containing the list of the overlays </param>
        public void OnOverlayListChanged(object sender, SisValidateGeomModelChangeEventArgs e)
        {
            // The list box is cleared and then filled with the incoming items.
            this.OverlaysListBox.Items.Clear();
            foreach (var overlay in e.Overlays)
            {
                this.OverlaysListBox.Items.Add(overlay);
            }
        }

        /// <summary>
        /// Called when the <see cref="ISisValidateGeomModel">Model</see> sets its SelectedOverlay_Changed event
        /// </summary>
        /// <param name="sender"> The object that raised the event. In this case the model</param>
        /// <param name="e"> The event data containing the selected overlay </param>
        public void OnSelectedOverlayChanged(object sender, SisValidateGeomModelChangeEventArgs e)
        {

        }
    }
}

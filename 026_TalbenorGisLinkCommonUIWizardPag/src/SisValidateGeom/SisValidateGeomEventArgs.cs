/*
 * Event payloads for the geometry validation model. One carries the overlay list with the selected
 * index, one the count of validated features, and one an error message.
 */
using System;
using System.Collections.Generic;
using Talbenor.GisLink.Common.Utility.Misc;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.SisValidateGeom
{

    public class SisValidateGeomModelChangeEventArgs : EventArgs
    {
        public SisValidateGeomModelChangeEventArgs(List<string> overlays, int selectedOverlayIndex)
        {
            // Keeps the caller's list reference rather than a copy, so later changes to that list
            // show through these args.
            Overlays = overlays;
            SelectedOverlayIndex = selectedOverlayIndex;
        }

        public List<string> Overlays;
        public int SelectedOverlayIndex;
    }

    public class SisValidateGeomSuccessEventArgs : EventArgs
    {
        public SisValidateGeomSuccessEventArgs(int featureCount)
        {
            FeatureCount = featureCount;
        }
        public int FeatureCount { get; set; }
    }

    public class SisValidateGeomFailureEventArgs : EventArgs
    {
        public SisValidateGeomFailureEventArgs(string errorMessage)
        {
            ErrorMessage = errorMessage;
        }
        public string ErrorMessage { get; set; }
    }
      
}

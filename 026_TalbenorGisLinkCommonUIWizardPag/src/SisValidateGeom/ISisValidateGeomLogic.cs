using System.Collections.Generic;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.SisValidateGeom
{
    /// <summary>
    /// Class implementing the logic of the Validate Geometry page
    /// </summary>
    public interface ISisValidateGeomLogic
    {
        /// <summary>
        /// Gets the number of the overlays
        /// </summary>
        int GetOverlaysNumber();

        /// <summary>
        /// Gets the names of the overlays in the active MapLayer
        /// </summary>
        /// <returns>
        /// A list of the names
        /// </returns>
        List<string> GetOverlayNames();

        /// <summary>
        /// Validates the geometry of the selected overlay
        /// </summary>
        /// <param name="overlayIndex"> The index of the selected overlay</param>
        /// <returns>
        /// The number of the geometries that where fixed
        /// </returns>
        int ValidateItems(int overlayIndex);
    }
}

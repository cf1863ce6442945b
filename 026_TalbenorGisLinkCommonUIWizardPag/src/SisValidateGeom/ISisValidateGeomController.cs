namespace Talbenor.GisLink.Common.UI.WizardPageControls.SisValidateGeom
{
    /// <summary>
    /// Controller interface for user actions
    /// </summary>
    public interface ISisValidateGeomController
    {
        /// <summary>
        /// Populates the overlays list
        /// </summary>
        void GetOverlayList();

        /// <summary>
        /// Sets the index of the overlay from the overlay list
        /// </summary>
        /// <param name="overlayIndex"> New overlay index </param>
        void SetSelectedOverlayIndex(int overlayIndex);

        /// <summary>
        /// Validates the geometries of the selected overlay
        /// </summary>
        void Validate();
    }
}

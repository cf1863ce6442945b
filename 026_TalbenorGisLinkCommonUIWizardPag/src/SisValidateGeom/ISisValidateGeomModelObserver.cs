namespace Talbenor.GisLink.Common.UI.WizardPageControls.SisValidateGeom
{
    /// <summary>
    /// For classes implementing <see cref="ISisValidateGeomModel"/> event handlers
    /// </summary>
    public interface ISisValidateGeomModelObserver
    {
        /// <summary>
        /// Called when the validation process succeeds
        /// </summary>
        /// <param name="sender"> The object that raised this event, in this case, the model </param>
        /// <param name="e"> The event data containing the number of the validated features </param>
        void OnValidationSuccess(object sender, SisValidateGeomSuccessEventArgs e);

        /// <summary>
        /// Called when the validation process fails
        /// </summary>
        /// <param name="sender"> The object that raised this event, in this case, the model </param>
        /// <param name="e"> The event data containing the error message </param>
        void OnValidationFailure(object sender, SisValidateGeomFailureEventArgs e);

        /// <summary>
        /// Called when the overlay list is updated
        /// </summary>
        /// <param name="sender"> The object that raised this event, in this case, the model </param>
        /// <param name="e"> The event data contained the new overlay list</param>
        void OnOverlayListChanged(object sender, SisValidateGeomModelChangeEventArgs e);

        /// <summary>
        /// Called when the selected overlay index changes
        /// </summary>
        /// <param name="sender"> The object that raised this event, in this case, the model </param>
        /// <param name="e"> The event data contained the selected overlay</param>
        void OnSelectedOverlayChanged(object sender, SisValidateGeomModelChangeEventArgs e);
    }
}

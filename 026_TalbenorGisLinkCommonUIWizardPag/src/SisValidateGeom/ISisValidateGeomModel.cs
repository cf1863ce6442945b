using System;
using System.Collections.Generic;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.SisValidateGeom
{
    /// <summary>
    /// Each setter is expected to raise its matching event. In SisValidateGeomModel,
    /// FeaturesValidated raises Validation_Success and ErrorMessage raises Validation_Failure, so
    /// assigning either one is what reports the result.
    /// </summary>
    public interface ISisValidateGeomModel
    {
        /// <summary>
        /// Maintains the list of the overlays present in the SIS active maplayer
        /// </summary>
        List<string> OverlayList { get; set; }

        /// <summary>
        /// The index of the selected overlay
        /// </summary>
        int SelectedOverlayIndex { get; set; }

        /// <summary>
        /// The number of the items validated 
        /// </summary>
        int FeaturesValidated { get; set; }

        /// <summary>
        /// Sets and gets the error message
        /// </summary>
        string ErrorMessage { get; set; }

        #region Events

        /// <summary>
        /// Called when the validate geometry process succeeds
        /// <para>
        /// This event is subscribed to by classes implementing<see cref="ISisValidateGeomModelObserver"/>.
        /// </para>
        /// </summary>
        event EventHandler<SisValidateGeomSuccessEventArgs> Validation_Success;

        /// <summary>
        /// Called when the validate geometry process fails
        /// <para>
        /// This event is subscribed to by classes implementing<see cref="ISisValidateGeomModelObserver"/>. 
        /// </para>
        /// </summary>
        event EventHandler<SisValidateGeomFailureEventArgs> Validation_Failure;

        /// <summary>
        /// Called when the selected overlay changes
        /// <para>
        /// This event is subscribed to by classes implementing<see cref="ISisValidateGeomModelObserver"/>. 
        /// </para>
        /// </summary>
        event EventHandler<SisValidateGeomModelChangeEventArgs> SelectedOverlay_Changed;

        /// <summary>
        /// Called when the validate geometry overlay list is updated
        ///<para>
        /// This event is subscribed to by classes implementing<see cref="ISisValidateGeomModelObserver"/>.
        /// </para>
        /// </summary>
        event EventHandler<SisValidateGeomModelChangeEventArgs> OverlayList_Changed;

        #endregion

        /// <summary>
        /// Attaches the given view to this model
        /// </summary>
        /// <param name="observer"> The view to attach</param>
        void AttachObserver(ISisValidateGeomModelObserver observer);
    }
}

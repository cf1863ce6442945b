/*
 * Stores the state of the geometry validation page and raises one event per property set, carrying
 * the values an observer needs. OverlayList and SelectedOverlayIndex each raise a change event
 * that holds both the list and the index. FeaturesValidated raises the success event and
 * ErrorMessage the failure event, and AttachObserver hooks all four events to one observer.
 */
using System;
using System.Collections.Generic;
using Talbenor.GisLink.Common.Utility.Misc;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.SisValidateGeom
{
    public class SisValidateGeomModel : ISisValidateGeomModel
    {
        private List<string> _overlayList;
        private int _selectedOverlayIndex;
        private int _featuresValidated;
        private string _errorMessage;

        public List<string> OverlayList
        {
            get { return _overlayList; }
            set
            {
                _overlayList = value;
                // Carries the index as it stands, which is 0 until an index is set.
                OverlayList_Changed.SafeInvoke(this, new SisValidateGeomModelChangeEventArgs(value, SelectedOverlayIndex));
            }
        }

        public int SelectedOverlayIndex
        {
            get { return _selectedOverlayIndex; }
            set
            {
                _selectedOverlayIndex = value;
                // Carries the current list, which is null if OverlayList has not been set yet.
                SelectedOverlay_Changed.SafeInvoke(this, new SisValidateGeomModelChangeEventArgs(OverlayList, value));
            }
        }
        
        public int FeaturesValidated
        {
            get { return _featuresValidated; }
            set 
            { 
                _featuresValidated = value;
                // Every set counts as a success, including a repeat of the same count or a count
                // of 0.
                Validation_Success.SafeInvoke(this, new SisValidateGeomSuccessEventArgs(value));
            }
        }

        public string ErrorMessage
        {
            get { return _errorMessage; }
            set 
            { 
                _errorMessage = value;
                // Every set raises the failure event, including null or empty text.
                Validation_Failure.SafeInvoke(this, new SisValidateGeomFailureEventArgs(value));
            }
        }

        public event EventHandler<SisValidateGeomModelChangeEventArgs> SelectedOverlay_Changed;
        public event EventHandler<SisValidateGeomModelChangeEventArgs> OverlayList_Changed;
        public event EventHandler<SisValidateGeomSuccessEventArgs> Validation_Success;
        public event EventHandler<SisValidateGeomFailureEventArgs> Validation_Failure;

        /// <summary>
        /// Attaches the given view to this model
        /// </summary>
        /// <param name="observer"> The view to attach</param>
        public void AttachObserver(ISisValidateGeomModelObserver observer)
        {
            // Calling this twice subscribes the observer twice, so each event reaches it twice.
            Validation_Failure += observer.OnValidationFailure;
            Validation_Success += observer.OnValidationSuccess;
            OverlayList_Changed += observer.OnOverlayListChanged;
            SelectedOverlay_Changed += observer.OnSelectedOverlayChanged;
        }
    }
}

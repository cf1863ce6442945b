/*
 * Mediates between a geometry validation view, its model and a logic object. Calls change the
 * model, and the model's events, attached to the view in the constructor, carry the results back.
 * The view asks for the overlay list, reports the chosen index, then calls Validate, which
 * validates that index.
 */
using System;
using Talbenor.GisLink.Common.UI.WizardPageControls.GenericProgress;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.SisValidateGeom
{
    /// <summary>
    /// The Erros Sis Validate Geometry Controller Class.
    /// </summary>
    public class SisValidateGeomController : ISisValidateGeomController
    {
        #region - Variables -
        private ISisValidateGeomView View;
        private ISisValidateGeomModel Model;
        private ISisValidateGeomLogic Logic;
        #endregion

        #region - Public Methods -
        public SisValidateGeomController(ISisValidateGeomView view, ISisValidateGeomModel model, ISisValidateGeomLogic logic)
        {
            View = view;
            Model = model;
            Logic = logic;
            View.AttachController(this);
            Model.AttachObserver(View);
        }

        public void GetOverlayList()
        {
            // Assigning the list raises OverlayList_Changed, which reaches the view.
            Model.OverlayList = Logic.GetOverlayNames();
        }

        public void SetSelectedOverlayIndex(int overlayIndex)
        {
            Model.SelectedOverlayIndex = overlayIndex;
        }

        public void Validate()
        {
            try
            {
                // Uses the stored index, so SetSelectedOverlayIndex must come first; with
                // SisValidateGeomModel the index is 0 until set.
                int featureCount = Logic.ValidateItems(Model.SelectedOverlayIndex);
                Model.FeaturesValidated = featureCount;
            }
            catch (Exception ex)
            {
                // The exception is not rethrown; only its message reaches the view, through the
                // model's failure event.
                Model.ErrorMessage = ex.Message;
            }
        }
        #endregion
    }
}

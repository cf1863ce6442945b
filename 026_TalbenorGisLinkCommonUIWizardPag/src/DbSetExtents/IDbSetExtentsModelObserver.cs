using System;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbSetExtents
{
    /// <summary>
    /// Each handler here pairs with one event on IDbSetExtentsModel.
    /// </summary>
    public interface IDbSetExtentsModelObserver
    {
        #region Event Handlers

        void OnCalculateExtentsBegin(object sender, EventArgs e);

        void OnCalculateExtentsSuccess(object sender, EventArgs e);

        void OnCalculateExtentsFailure(object sender, EventArgs e);

        void OnValidateExtentsSuccess(object sender, EventArgs e);

        void OnValidateExtentsFailure(object sender, EventArgs e);

        #endregion
    }
}

using System;
using Talbenor.GisLink.Common.UI.WizardPageControls.DbTable;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbSetExtents
{
    /// <summary>
    /// Each handler here pairs with one event on IDbSetExtentsModel. The extents model is also a
    /// table model, so its observer observes the table list and selection too.
    /// </summary>
    public interface IDbSetExtentsModelObserver : IDbSpatialTableModelObserver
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

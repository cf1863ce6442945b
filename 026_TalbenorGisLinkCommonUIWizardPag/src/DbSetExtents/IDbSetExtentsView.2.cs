using Talbenor.GisLink.Common.UI.WizardPageControls.DbTable;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbSetExtents
{
    /// <summary>
    /// Defines a common interface for <see cref="DbSetExtentsView"/>.
    /// </summary>
    public interface IDbSetExtentsView : IDbSetExtentsModelObserver, IDbSpatialTableModelObserver, IWizardControlRegisterable
    {
        /// <summary>
        /// This takes the concrete DbSetExtentsController rather than IDbSetExtentsController, so
        /// no other controller type can be attached.
        /// </summary>
        void AttachController(DbSetExtentsController Controller);
    }
}

using Talbenor.GisLink.Common.UI.WizardPageControls.DbTable;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.WarehouseConfig
{
    /// <summary>
    /// Defines a common interface for <see cref="WarehouseConfigView"/>.
    /// </summary>
    public interface IWarehouseConfigView : IWarehouseConfigModelObserver, IWizardControlRegisterable, IDbSpatialTableModelObserver
    {
        /// <summary>
        /// The view also observes the spatial table model, because it inherits
        /// IDbSpatialTableModelObserver.
        /// </summary>
        void AttachController(IWarehouseConfigController Controller);
    }
}

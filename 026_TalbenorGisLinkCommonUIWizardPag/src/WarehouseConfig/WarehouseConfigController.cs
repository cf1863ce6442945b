namespace Talbenor.GisLink.Common.UI.WizardPageControls.WarehouseConfig
{
    using Talbenor.GisLink.Common.Data.Db;
    using Talbenor.GisLink.Common.UI.WizardPageControls.DbTable;

    /// <summary>
    /// Controls communication between spatial warehouse config view and its model.
    /// </summary>
    public class WarehouseConfigController : SpatialTableController, IWarehouseConfigController
    {
        /// <summary>
        /// Reference to the associated view.
        /// </summary>
        public IWarehouseConfigView View;

        /// <summary>
        /// Reference to the associated model.
        /// </summary>
        public IWarehouseConfigModel ConfigModel;

        /// <summary>
        /// Initializes a new instance of the <see cref="WarehouseConfigController"/> class.
        /// </summary>
        /// <param name="view">view this controller is associated with</param>
        /// <param name="configModel">the configuration model containing warehouse configuration data</param>
        /// <param name="tableModel">the database table model containing information about db tables</param>
        /// <param name="dbContainer">database connection and general information</param>
        public WarehouseConfigController(IWarehouseConfigView view, IWarehouseConfigModel configModel, IDbSpatialTableModel tableModel, ISpatialDbContainer dbContainer)
            : base(view, tableModel, dbContainer)
        {
            // Stored before AttachController, so the view can reach this controller's View and
            // ConfigModel during attachment.
            View = view;
            ConfigModel = configModel;
            View.AttachController(this);
            // The view observes the config model directly, so a change to ConfigCommands reaches
            // it without passing through this controller.
            ConfigModel.AttachObserver(View);
        }

        /// <summary>
        /// Configure required database commands for warehouse.
        /// Ensures the warehouse database contains all the tables and other functionality the user requires.
        /// </summary>
        /// <param name="esri">include Esri commands</param>
        /// <param name="esriMaterialised">include Esri materlialised view commands</param>
        /// <param name="mapInfo">include MapInfo commands</param>
        /// <param name="mapInfoMasterMapStyles">include MapInfo MasterMap styles commands</param>
        public void SetConfigCommands(bool esri, bool esriMaterialised, bool mapInfo, bool mapInfoMasterMapStyles)
        {
            // Starts from None and ORs in each chosen flag, so any mix of the four can be
            // requested. With all four false, None is stored.
            var wc = WarehouseConfigTableCommands.None;
            if (esri)
            {
                wc |= WarehouseConfigTableCommands.Esri;
            }

            // Materialised views are added independently of the Esri flag. The change event args
            // enable that option only when Esri is set, but nothing here enforces it.
            if (esriMaterialised)
            {
                wc |= WarehouseConfigTableCommands.EsriMaterialised;
            }

            if (mapInfo)
            {
                wc |= WarehouseConfigTableCommands.MapInfo;
            }

            if (mapInfoMasterMapStyles)
            {
                wc |= WarehouseConfigTableCommands.MapInfoMasterMapStyles;
            }

            // Assigned once as a whole, so the model sees the final combination rather than a
            // series of partial ones.
            ConfigModel.ConfigCommands = wc;
        }
    }
}

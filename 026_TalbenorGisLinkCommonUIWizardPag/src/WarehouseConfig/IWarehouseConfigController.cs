namespace Talbenor.GisLink.Common.UI.WizardPageControls.WarehouseConfig
{
    /// <summary>
    /// Defines a common interface for <see cref="WarehouseConfigController"/>.
    /// </summary>
    public interface IWarehouseConfigController
    {
        /// <summary>
        /// Sets the configuration commands available to this warehouse.
        /// </summary>
        /// <param name="esri"> Send the ESRI configure command? </param>
        /// <param name="esriMaterialised"> Send the ESRI materialised configure command? </param>
        /// <param name="mapInfo"> Send the MapInfo configure command? </param>
        /// <param name="mapInfoMasterMapStyles"> Send the MapInfo Master Map configure command? </param>
        void SetConfigCommands(bool esri, bool esriMaterialised, bool mapInfo, bool mapInfoMasterMapStyles);
    }
}

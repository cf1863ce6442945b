namespace Talbenor.GisLink.Common.UI.WizardPageControls.WarehouseConfig
{
    using System;

    /// <summary>
    /// Besides the commands, tells the view which dependent options to enable.
    /// </summary>
    public class WarehouseConfigModelChangeEventArgs : EventArgs
    {
        public WarehouseConfigTableCommands ConfigCommands;
        public bool MapInfoMasterMapEnabled;
        public bool EsriMaterialisedEnabled;

        public WarehouseConfigModelChangeEventArgs(WarehouseConfigTableCommands configCommands)
        {
            ConfigCommands = configCommands;
            //Set the MapInfoMMBespoke styles to true if the MapInfo table is also true.
            MapInfoMasterMapEnabled = ConfigCommands.HasFlag(WarehouseConfigTableCommands.MapInfo);

            // Set the Esri materalised setting to true if the Esri table is also true.
            EsriMaterialisedEnabled = ConfigCommands.HasFlag(WarehouseConfigTableCommands.Esri);
        }
    }
}

using System;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.WarehouseConfig
{
    /// <summary>
    /// Defines the states that a warehouse table's config commands can be in.
    /// </summary>
    [FlagsAttribute]
    public enum WarehouseConfigTableCommands
    {
        /// <summary>
        /// Powers of two, so the flags can be combined. For example, Esri and MapInfo together give
        /// 5.
        /// </summary>
        None = 0,
        Esri = 1,
        EsriMaterialised = 2,
        MapInfo = 4,
        MapInfoMasterMapStyles = 8,

        /// <summary>
        /// The names the progress controller reads the same four flags by.
        /// </summary>
        IsCompatible = Esri,
        EsriFileStyle = EsriMaterialised,
        IsMapinfoStyled = MapInfo,
        UseStyleSheet = MapInfoMasterMapStyles,
    }
}

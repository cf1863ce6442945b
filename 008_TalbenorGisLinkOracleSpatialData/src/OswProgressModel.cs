/*
 * Progress model that also holds the selected table and the requested command flags; the
 * controller's callbacks set them and the controller reads them when building commands.
 */
using Talbenor.GisLink.Common.UI.WizardPageControls.GenericProgress;
using Talbenor.GisLink.Common.UI.WizardPageControls.WarehouseConfig;

namespace Talbenor.GisLink.OracleSpatialDataWarehouse
{
  internal class OswProgressModel : GenericProgressModel, IWarehouseProgressConfig
  {
    public string Table { get; set; }

    public WarehouseConfigTableCommands ConfigCommands { get; set; }
  }
}

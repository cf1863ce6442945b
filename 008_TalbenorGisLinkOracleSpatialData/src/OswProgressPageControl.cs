/*
 * Assembles the configure wizard's progress page, wiring the progress controller to the options
 * page's models and to the shared database container.
 */
using Talbenor.GisLink.Common.UI.WizardPageControls.GenericProgress;
using Talbenor.GisLink.Common.UI.WizardPageControls.WarehouseConfig;
using Talbenor.GisLink.Common.UI.WizardPageControls.DbTable;
using Talbenor.GisLink.Common.Data.Db;
using System.IO;

namespace Talbenor.GisLink.OracleSpatialDataWarehouse
{
  internal class OswProgressPageControl
  {
    public IGenericProgressView View;
    public IGenericProgressModel Model;
    public IGenericProgressController Controller;

    public OswProgressPageControl(IWarehouseConfigModel configureModel, IDbSpatialTableModel tableModel, ISpatialDbContainer dbContainer, string ResourceFileLocation)
    {
      // Both style sheets are expected in the resource folder under these names; they are read
      // only when MapInfo styling with UseStyleSheet is chosen.
      string masterMapResource = Path.Combine(ResourceFileLocation, "MapInfoMasterMapStyle.xml");
      string landLineResource = Path.Combine(ResourceFileLocation, "MapInfoLandlineStyle.xml");

      View = new GenericProgressWizardPage("Update in progress:", "Update Complete");
      Model = new OswProgressModel();
      // The model must be the OswProgressModel, because the controller casts it to
      // IWarehouseProgressConfig.
      Controller = new OswConfigProgressController(View, Model, dbContainer, configureModel, tableModel, masterMapResource, landLineResource);
    }
  }
}

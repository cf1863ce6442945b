/*
 * Assembles the table-and-options wizard page from a view, a configuration model, a table model
 * and a controller that share the given database container. The two models are public so the
 * progress page can observe the selected table and the chosen commands.
 */
using Talbenor.GisLink.Common.UI.WizardPageControls.WarehouseConfig;
using Talbenor.GisLink.Common.UI.WizardPageControls.DbTable;
using Talbenor.GisLink.Common.Data.Db;
using System.Windows.Forms;

namespace Talbenor.GisLink.OracleSpatialDataWarehouse
{
  internal class OswConfigureOptionsPageControl
  {
    public IWarehouseConfigView View;
    public IWarehouseConfigModel ConfigModel;
    public IDbSpatialTableModel TableModel;
    public IWarehouseConfigController Controller;

    public OswConfigureOptionsPageControl(ISpatialDbContainer dbContainer)
    {
      View = new WarehouseConfigWizardPage("Select a table:");
      ConfigModel = new WarehouseConfigModel();
      TableModel = new SpatialTableModel();
      Controller = new WarehouseConfigController(View, ConfigModel, TableModel, dbContainer);
    }
  }
}

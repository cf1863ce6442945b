/*
 * Assembles the set-extent wizard page from a view, an extents model, its own spatial table model
 * and a controller that uses the shared database container.
 */
using Talbenor.GisLink.Common.UI.WizardPageControls.DbSetExtents;
using Talbenor.GisLink.Common.Data.Db;
using Talbenor.GisLink.Common.UI.WizardPageControls.DbTable;

namespace Talbenor.GisLink.OracleSpatialDataWarehouse
{
  internal class OswSetExtentsPageControl
  {
    public IDbSetExtentsView View;
    public IDbSetExtentsModel SetExtentsModel;
    public IDbSpatialTableModel TableModel;
    public IDbSetExtentsController Controller;

    public OswSetExtentsPageControl(ISpatialDbContainer dbContainer)
    {
      View = new DbSetExtentWizardPage("Select a Table to set the extents of:", 25);
      SetExtentsModel = new DbSetExtentsModel();
      // This table model is separate from the configure wizard's, because each wizard builds its
      // own pages.
      TableModel = new SpatialTableModel();

      Controller = new DbSetExtentsController(View, SetExtentsModel, TableModel, dbContainer);
    }
  }
}

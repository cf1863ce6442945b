using Talbenor.GisLink.Common.Data.Db;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbTable
{
    /// <summary>
    /// Lists spatial tables and tracks the selected one; Db stays unset until SetInitialState runs.
    /// </summary>
    public class SpatialTableController : IDbSpatialTableController
    {
        protected ISpatialDbContainer DbContainer;
        public IDbSpatialTableModel TableModel { get; set; }
        protected SpatialDatabase Db { get; set; }

        public SpatialTableController(IDbSpatialTableModelObserver observer, IDbSpatialTableModel tableModel, ISpatialDbContainer dbContainer)
        {
            DbContainer = dbContainer;
            TableModel = tableModel;
            TableModel.AttachObserver(observer);
        }

        public virtual void GetTableList()
        {
            TableModel.TableList = Db.GetSpatialTables();
        }

        public virtual void SetSelectedTable(SpatialTableMetaData table)
        {
            TableModel.SelectedTableData = table;
        }

        protected SpatialDatabase GetCurrentDatabase()
        {
            return (SpatialDatabase)DbContainer.Db;
        }

        /// <summary>
        /// Call after a successful login, because Db comes from the shared container that TestLogin
        /// fills.
        /// </summary>
        public virtual void SetInitialState()
        {
            Db = GetCurrentDatabase();
        }

        public void ClearTableList()
        {
            TableModel.TableList = null;
        }

        public void RemoveSelectedTable()
        {
            // Selected table must be set; it is dropped from the database metadata before the
            // list, then selection is cleared.
            Db.RemoveTableFromSpatialMetaData(TableModel.SelectedTableData.TableName, TableModel.SelectedTableData.GeometryColumn);
            TableModel.TableList.Remove(TableModel.SelectedTableData);
            TableModel.SelectedTableData = null;
        }
    }
}

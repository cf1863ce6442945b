using Talbenor.GisLink.Common.Data.Db;
using Talbenor.GisLink.Common.UI.WizardPageControls.DbTable;
using Talbenor.GisLink.Common.Utility.Geo;
using System;
using Talbenor.GisLink.Common.Utility.Misc;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbSetExtents
{
    /// <summary>
    /// Adds extent calculation, validation and saving for the selected table.
    /// </summary>
    public class DbSetExtentsController : SpatialTableController, IDbSetExtentsController
    {
        public IDbSetExtentsModel SetExtentsModel;
        public IDbSetExtentsView View;

        public DbSetExtentsController(IDbSetExtentsView view, IDbSetExtentsModel setExtentsModel, IDbSpatialTableModel tableModel, ISpatialDbContainer dbContainer) :
            base(view, tableModel, dbContainer)
        {
            View = view;
            SetExtentsModel = setExtentsModel;
            View.AttachController(this);
            SetExtentsModel.AttachObserver(View);
        }

        public override void SetInitialState()
        {
            base.SetInitialState();
        }

        /// <summary>
        /// Reloads metadata only when the cached copy lacks spatial data.
        /// </summary>
        public void UpdateTableSpatialMetadata()
        {
            if (TableModel.SelectedTableData.Cache != CacheStatus.SPATIAL)
            {
                TableModel.SelectedTableData = Db.GetSpatialMetaData(TableModel.SelectedTableData.TableName, TableModel.SelectedTableData.GeometryColumn);
            }
        }
        public void RemoveSelectedTableFromMetadata()
        {
            // Unlike the base method, this one removes from the list first and leaves the
            // selection as it is.
            var revisedTable = TableModel.SelectedTableData;
            TableModel.TableList.Remove(revisedTable);
            Db.RemoveTableFromSpatialMetaData(revisedTable.TableName, revisedTable.GeometryColumn);            
        }

        /// <summary>
        /// async void: callers cannot await it, and any exception that escapes the catch is raised
        /// on the synchronization context.
        /// </summary>
        public async void CalculateSpatialExtents()
        {
            var selectedTable = TableModel.SelectedTableData;
            // Changes go to a clone, so observers see only the finished table when
            // SelectedTableData is replaced.
            var revisedTable = selectedTable.Clone();
            SetExtentsModel.CalculateExtentsProgress = ProgressStatus.ONGOING;
            try
            {
                Db.Connection.Open();
                var srid = Db.GetSridFromGeom(selectedTable.TableName, selectedTable.GeometryColumn);
                // Falls back to the stored SRID when the geometry reports none.
                if (string.IsNullOrEmpty(srid))
                {
                    srid = revisedTable.SRID;
                }
                var extents = await Db.CalculateTableMbrFromGeometry(selectedTable.TableName, selectedTable.GeometryColumn);
                revisedTable.Extents = extents;
                revisedTable.SRID = srid;
                revisedTable.InvalidateCache();
                TableModel.SelectedTableData = revisedTable;
                SetExtentsModel.CalculateExtentsProgress = ProgressStatus.COMPLETE;
            }
            catch (Exception e)
            {
                // Every failure sets ERROR. A missing table also closes the connection here and
                // leaves no message, so the view offers to remove it from the metadata; any other
                // failure carries its message.
                if (e.Message.ToUpper().Contains("TABLE OR VIEW DOES NOT EXIST"))
                {
                    Db.Connection.Close();
                    SetExtentsModel.CalculateExtentsError = null;
                    SetExtentsModel.CalculateExtentsProgress = ProgressStatus.ERROR;
                }
                else
                {
                    SetExtentsModel.CalculateExtentsError = e.Message;
                    SetExtentsModel.CalculateExtentsProgress = ProgressStatus.ERROR;
                }
            }
            finally
            {
                // The connection is closed after every outcome, and this check avoids a second
                // close.
                if (Db.Connection.State != System.Data.ConnectionState.Closed)
                {
                    Db.Connection.Close();
                }
            }
        }

        public void SaveExtents(double lowerX, double lowerY, double upperX, double upperY)
        {
            // Works on a clone so an invalid box leaves the selection unchanged.
            var table = TableModel.SelectedTableData.Clone();
            var extents = new SpatialExtents(lowerX, lowerY, upperX, upperY);
            if (!extents.IsValid())
            {
                SetExtentsModel.ExtentsValid = false;
                
            } else
            {
                SetExtentsModel.ExtentsValid = true;
                table.Extents = extents;
                // The model is updated only after the database write returns.
                Db.UpdateTableExtents(table.TableName, table.GeometryColumn, table.SRID, table.Extents);
                TableModel.SelectedTableData = table;
                
            }
        }

        public void GetSelectedTableSpatialMetadata()
        {
            if (TableModel.SelectedTableData.Cache != CacheStatus.SPATIAL)
            {
                TableModel.SelectedTableData = Db.GetSpatialMetaData(TableModel.SelectedTableData.TableName, TableModel.SelectedTableData.GeometryColumn);
            }
        }

        /// <summary>
        /// Stops async commands in progress, such as an extent calculation.
        /// </summary>
        public void Cancel()
        {
            Db.CancelAsyncCommands();
        }    
    }
}

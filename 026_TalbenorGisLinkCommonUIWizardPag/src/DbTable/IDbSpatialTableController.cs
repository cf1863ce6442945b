using Talbenor.GisLink.Common.Data.Db;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbTable
{
    /// <summary>
    /// A Controller for the <see cref="DbSpatialTableView"/>
    /// </summary>
    public interface IDbSpatialTableController
    {
        /// <summary>
        /// Populates the table list
        /// </summary>
        void GetTableList();

        /// <summary>
        /// Attempts to set the selected table
        /// </summary>
        /// <param name="tableName"> The name of the table to be selected </param>
        void SetSelectedTable(SpatialTableMetaData tableName);

        /// <summary>
        /// Clears the table list
        /// </summary>
        void ClearTableList();

        /// <summary>
        /// Removes the selected table from the warehouse
        /// </summary>
        void RemoveSelectedTable();
    }
}

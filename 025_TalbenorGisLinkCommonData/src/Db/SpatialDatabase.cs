using Talbenor.GisLink.Common.Data.Db;
using Talbenor.GisLink.Common.Utility.Geo;
using System.Collections.Generic;
using System.Data.Common;
using System.Threading;
using System.Threading.Tasks;

namespace Talbenor.GisLink.Common.Data.Db
{
    /// <summary>
    /// Adds spatial metadata, extent and SRID operations, plus cancellation of running async
    /// commands.
    /// </summary>
    public abstract class SpatialDatabase : Database
    {
        #region protected members
        /// <summary>
        /// Tracks the sources of async work so CancelAsyncCommands can signal them all.
        /// </summary>
        protected List<CancellationTokenSource> TokenSources;
        #endregion

        #region Abstract Functions

        /// <summary>
        /// This function returns the metadata of the spatial tables
        /// </summary>
        /// <returns></returns>
        public abstract List<SpatialTableMetaData> GetSpatialTables();
        /// <summary>
        /// This function removes the specified table from the metadata.
        /// </summary>
        /// <param name="table"></param>
        public abstract void RemoveTableFromSpatialMetaData(string table, string geomColumn);
        /// <summary>
        /// This function returns the meta data for a specific table.
        /// </summary>
        /// <param name="table"></param>
        /// <returns></returns>
        public abstract SpatialTableMetaData GetSpatialMetaData(string table, string geomColumn);

        /// <summary>
        /// This function returns the spatial extents for a specific table.
        /// </summary>
        /// <param name="table"></param>
        /// <returns></returns>
        public abstract Task<SpatialExtents> CalculateTableMbrFromGeometry( string table, string geomColumn);

        /// <summary>
        /// This function updates the spatial extents for a specific table.
        /// </summary>
        /// <param name="table"></param>
        public abstract void UpdateTableExtents(string table, string geomColumn, string srid, SpatialExtents extents);

        /// <summary>
        /// This function returns the srid for a specific table.
        /// </summary>
        /// <param name="table"></param>
        /// <returns></returns>
        public abstract string GetSridFromGeom(string table, string geomColumn);
        #endregion

        /// <summary>
        /// Constructor
        /// </summary>
        public SpatialDatabase()
        {
            TokenSources = new List<CancellationTokenSource>();
        }

        /// <summary>
        /// This function stops any running asychronous commands.
        /// </summary>
        public void CancelAsyncCommands()
        {
            // Cancel only signals; each task must watch its token to stop. Sources stay in the
            // list after cancelling.
            foreach (var t in TokenSources)
            {
                t.Cancel();
            }
        }
    }
}

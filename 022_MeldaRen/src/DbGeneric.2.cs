using Talbenor.SIS.GisLink.Library;
using System;
using System.Data;

namespace MeldaRen
{
    /// <summary>
    /// Base class for the AVLS data databases.
    /// </summary>
    public abstract class DbGeneric
    {
        public virtual string DatabaseType {
            get
            {
                return _DbType;
            }
            set
            {
                _DbType = value;
            }
        }
        /// <summary>
        /// A value of -1 means no transaction size has been set.
        /// </summary>
        public int TransactionSize = -1;
        #region Methods

        private string _DbType;

        #region Connectivity
        public abstract bool CanConnectToDatabase();
        public abstract void CloseConnection();
        public abstract string ExceptionMessage { get; }
        public abstract string DatabaseName { get;}
        public abstract string Description { get; }
        public abstract DataTable GetData();
        public abstract bool CreateTemporaryTable(out string TableName);
        public string GetTableNumber()
        {
            // "M", "d" and "hh" are not zero-padded and "hh" is a 12-hour clock, so names are
            // unique only through the random suffix and not through time order.
            return string.Format("{0:yyyyMMdhhmmss}_{1}", DateTime.Now, _random.Next());
        }
        /// <summary>
        /// This per-instance generator is seeded from the clock, so two instances created at the
        /// same moment can produce the same sequence.
        /// </summary>
        protected Random _random = new Random();
        #endregion Connectivity

        #region Transactions
        public abstract void TransactionStart();
        public abstract void TransactionCommit();
        public abstract void TransactionRollBack();
        public abstract bool TransactionInsertPoint(string tablename, double x, double y, double speed, string toid, string callsign, double bearing, DateTime dateStamp);
        #endregion Transactions

        /// <summary>
        /// Removes all records from the AVLS data table where a record exists in a supplied temporary table
        /// </summary>
        /// <param name="TableName">Name of the temporary table</param>
        /// <returns>Number of rows removed</returns>
        public abstract int RemoveExistingById(string TableName);
        /// <summary>
        /// Deletes a database table
        /// </summary>
        /// <param name="TableName">The table name to delete</param>
        public abstract void DropTable(string TableName);
        /// <summary>
        /// Adds all records from a supplied database table to the AVLS data table
        /// </summary>
        /// <param name="TableName">the table from which to add records</param>
        /// <returns>The number of rows added to the AVLS data table</returns>
        public abstract int AddNewRecordsFromTemp(string TableName);
        public abstract bool LoadTableAsOverlay(Desktop Sis, string TableName);
        /// <summary>
        /// Counts the number of distinct RoadIDs (TOIDs) in the AVLS data table
        /// </summary>
        /// <returns>A count</returns>
        public abstract int CountRoadIds();

        /// <summary>
        /// Gets data for FME output
        /// </summary>
        public abstract DataTable GetSpeedDataTable();
        #endregion Methods
    }
}

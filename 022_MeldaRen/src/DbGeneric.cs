/*
 * Defines the contract a database back end must fulfil: connecting, reading point data, loading
 * points through temporary tables inside a transaction, merging them into the main table and
 * showing a table as an overlay. It also supplies a per-instance generator of unique suffixes for
 * temporary table names.
 */
using Talbenor.SIS.GisLink.Library;
using System;
using System.Data;


namespace MeldaRen
{
    public abstract class DbGeneric
    {
        private string _DatabaseType;

        protected Random _random = new Random();
        public int TransactionSize = -1;

        protected DbGeneric()
        {
        }

        public virtual string DatabaseType
        {
            get { return _DatabaseType; }
            set { _DatabaseType = value; }
        }

        public string GetTableNumber()
        {
            // Combines the current time with a random non-negative int, e.g.
            // 14:03:27.512_183920471, so two tables created in the same millisecond still get
            // different names.
            return string.Format("{0:HH:mm:ss.fff}_{1}", DateTime.Now, _random.Next());
        }

        public abstract bool CanConnectToDatabase();

        public abstract void CloseConnection();

        public abstract string ExceptionMessage { get; }
        public abstract string DatabaseName { get; }
        public abstract string Description { get; }
        public abstract DataTable GetData();
        public abstract bool CreateTemporaryTable(out string TableName);
        public abstract void TransactionStart();
        public abstract void TransactionCommit();
        public abstract void TransactionRollBack();
        public abstract bool TransactionInsertPoint(string tablename, double x, double y, double speed, string toid, string callsign, double bearing, DateTime dateStamp);
        public abstract int RemoveExistingById(string TableName);
        public abstract void DropTable(string TableName);
        public abstract int AddNewRecordsFromTemp(string TableName);
        public abstract bool LoadTableAsOverlay(Desktop Sis, string TableName);
        public abstract int CountRoadIds();
        public abstract DataTable GetSpeedDataTable();
    }
}

using System;
using System.Data;
using System.Data.Common;
using System.Data.SQLite;
using System.IO;

namespace Talbenor.WorkloadModeller.Database
{
    /// <summary>
    /// A database in a SQLite file: the route-cost database (.rcd) that RcDb works on.
    /// </summary>
    public class DbSQLite : DbGeneric
    {
        /// <summary>
        /// The kinds of SQLite database this class creates.
        /// </summary>
        public enum DbType
        {
            RouteCostDatabase
        }

        /// <summary>
        /// Loads the native SQLite library now, so a missing library shows at start-up rather than
        /// at the first query.
        /// </summary>
        public static void LoadInterop()
        {
            using (SQLiteConnection test = new SQLiteConnection("Data Source=:memory:"))
            {
                test.Open();
            }
        }

        public override string DatabaseType
        {
            get { return DatabaseTypeSQLite; }
        }

        public override string Description
        {
            get { return "SQLite " + databaseName; }
        }

        public override string JsonConnection
        {
            get { return new JsConnection { DatabaseType = DatabaseTypeSQLite, Database = databaseName }.Serialize(); }
        }

        /// <summary>
        /// The name the database is known by: its file name without the folder and extension.
        /// </summary>
        public string Project
        {
            get { return Path.GetFileNameWithoutExtension((databaseName ?? string.Empty).Replace('\\', Path.DirectorySeparatorChar)); }
        }

        private string ConnectionString()
        {
            return new SQLiteConnectionStringBuilder { DataSource = databaseName, FailIfMissing = true }.ConnectionString;
        }

        public override DbConnection NewConnection()
        {
            return new SQLiteConnection(ConnectionString());
        }

        public override string QualifiedName(string tableName)
        {
            return "[" + tableName + "]";
        }

        /// <summary>
        /// Creates the file and the tables of its kind; false, with the reason in
        /// ExceptionMessage, when either fails.
        /// </summary>
        public bool CreateDatabase(DbType type, string fileName)
        {
            lastError = null;
            try
            {
                SQLiteConnection.CreateFile(fileName);
            }
            catch (Exception ex)
            {
                lastError = ex.Message;
                return false;
            }
            databaseName = fileName;
            RcDb routeCosts = new RcDb(this);
            if (!routeCosts.CreateTables())
            {
                lastError = routeCosts.ExceptionMessage;
                return false;
            }
            return true;
        }

        /// <summary>
        /// Opens the file as this database; false, with the reason in ExceptionMessage, when it
        /// does not open.
        /// </summary>
        public bool CanConnectToDatabase(string fileName)
        {
            databaseName = fileName;
            return CanConnectToDatabase();
        }

        public override void CloseConnection()
        {
        }

        public override DataTable GetData(Select Select, string Parameter1 = "", string Parameter2 = "")
        {
            throw NotSupported();
        }
    }
}

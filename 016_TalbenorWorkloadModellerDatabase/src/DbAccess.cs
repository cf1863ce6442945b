using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.OleDb;
using System.Linq;

namespace Talbenor.WorkloadModeller.Database
{
    /// <summary>
    /// A Workload Modeller database in an Access file, read through OleDb. Its tables carry the
    /// names of the SQL Server ones, so an import copies them across table by table.
    /// </summary>
    public class DbAccess : DbGeneric
    {
        /// <summary>
        /// Which Access provider to use: 0 the newest installed, 32 or 64 the one of that bitness.
        /// </summary>
        public int Force32Or64Bit;

        public DbAccess(string FileName)
        {
            databaseName = FileName;
        }

        public override string DatabaseType
        {
            get { return DatabaseTypeAccess; }
        }

        public override string Description
        {
            get { return "Access " + databaseName; }
        }

        public override string JsonConnection
        {
            get { return new JsConnection { DatabaseType = DatabaseTypeAccess, Database = databaseName }.Serialize(); }
        }

        private string ConnectionString()
        {
            string provider = Force32Or64Bit == 32 ? "Microsoft.Jet.OLEDB.4.0" : "Microsoft.ACE.OLEDB.12.0";
            return new OleDbConnectionStringBuilder { Provider = provider, DataSource = databaseName }.ConnectionString;
        }

        /// <summary>
        /// A connection to the file, for the SIS record sets that read it directly.
        /// </summary>
        public OleDbConnection OleDbConnection
        {
            get { return new OleDbConnection(ConnectionString()); }
        }

        public override DbConnection NewConnection()
        {
            return new OleDbConnection(ConnectionString());
        }

        public override string QualifiedName(string tableName)
        {
            return "[" + tableName + "]";
        }

        public override void CloseConnection()
        {
        }

        /// <summary>
        /// The rows of the table a statement names; a set statement with a table name reads that
        /// table of the set.
        /// </summary>
        public override DataTable GetData(Select Select, string Parameter1 = "", string Parameter2 = "")
        {
            string table = string.IsNullOrWhiteSpace(Parameter1) ? Select.ToString() : Parameter1;
            lastError = null;
            try
            {
                using (DbConnection connection = NewConnection())
                using (DbDataAdapter adapter = new OleDbDataAdapter("SELECT * FROM " + QualifiedName(table.Replace("]", "]]")), (OleDbConnection)connection))
                {
                    DataTable rows = new DataTable();
                    adapter.Fill(rows);
                    return rows;
                }
            }
            catch (Exception ex)
            {
                lastError = ex.Message;
                return null;
            }
        }

        public override List<string> TableList(TableType tableType, bool RemovePrefix = false)
        {
            string prefix = TablePrefix(tableType);
            using (OleDbConnection connection = (OleDbConnection)NewConnection())
            {
                connection.Open();
                return connection.GetSchema("Tables").Rows.Cast<DataRow>().Select(r => r["TABLE_NAME"].ToString())
                    .Where(n => n.StartsWith(prefix, StringComparison.OrdinalIgnoreCase))
                    .Select(n => RemovePrefix ? n.Substring(prefix.Length) : n).ToList();
            }
        }
    }
}

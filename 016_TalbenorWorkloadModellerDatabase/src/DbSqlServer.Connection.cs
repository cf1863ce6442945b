/*
 * Holds the connection settings for one SQL Server database and schema, builds connection strings
 * from them, and runs statements and queries against that database. The constructors store the
 * server, authentication mode, credentials and database, and create the shared connection.
 * ExecuteNonQuery opens that connection only when it is closed and closes it again after every
 * statement, keeping any failure text in lastError. The other statement runners in this class
 * forward to it unchanged. Query helpers wrap table names in Schema, which starts as dbo and can
 * be reassigned at any time. The static ServerList needs no instance, while the database and
 * schema lists run against whatever catalog the connection names.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Linq;
using System.Text;
using Talbenor.WorkloadModeller.Utilities;

namespace Talbenor.WorkloadModeller.Database
{
    /// <summary>
    /// The connection piece of DbSqlServer: constructors, connection and command fields, the
    /// statement runners, and the server, database and schema lists.
    /// </summary>
    public partial class DbSqlServer : DbGeneric
    {
        /// <summary>
        /// These settings are fixed at construction. ConnectionString and JsonConnection read them
        /// on every call, so each new connection string reflects them unchanged.
        /// </summary>
        private readonly string server;
        private readonly bool windowsAuthentication;
        private readonly string user;
        private readonly string password;

        /// <summary>
        /// The shared connection that ExecuteNonQuery uses. CanConnectToDatabase replaces it and
        /// CloseAndOpenConnection reopens it.
        /// </summary>
        private SqlConnection connection;
        private SqlConnection commandConnection;
        private SqlCommand command;
        /// <summary>
        /// sqlConnection, sqlTransaction and nonQueryCommand belong to the transaction that
        /// OpenConnection starts. Commit and rollback reset nonQueryCommand to null, and
        /// TransactionUpdate tests it to decide whether a transaction is open.
        /// </summary>
        private SqlConnection sqlConnection;
        private SqlTransaction sqlTransaction;
        private SqlCommand nonQueryCommand;

        private static readonly string[] reservedTableNames = { "Bases", "Incidents", "Shifts", "ResourceSets", "StationSets", "ApplianceRequestSets", "Database_Structure" };

        /// <summary>
        /// MODELMETA_CREATE uses these two values: the table has one column named after itself, and
        /// it receives a single row holding the version text "3".
        /// </summary>
        private const string TS_TABLE_NAME = "a_modelmeta_ProjVersionInfo";
        private const string TS_SCHEMA_VERSION = "3";
        private const string COL_ResourceSetVehicleId = "Id";
        private const string OVERLAY_NAME_MEMORY = "WmDbOverlayList";
        private const string MSG_CantPopTable = "Cannot populate a table of type {0}";
        private const string MSG_DeleteThing = "Unknown Delete statement '{0}'";
        /// <summary>
        /// {0} is the schema and {1} is the table. The N'U' object type limits the test to user
        /// tables, so an object of another kind with the same name is not dropped.
        /// </summary>
        private const string QueryTableExists = "IF OBJECT_ID(N'[{0}].[{1}]', N'U') IS NOT NULL DROP TABLE [{0}].[{1}]";
        private const string DualStaffingText = "Dual Staffing";
        private const string DualStaffingComment = "Crews staffing two vehicles";
        private const string PredictTableId = "art";
        private const string InsertReplaceId = "rst";

        /// <summary>
        /// Day names as the filters write them, indexed 1 (Sunday) to 7 (Saturday); the entries
        /// either side wrap round the week.
        /// </summary>
        private static readonly string[] Days = { "Saturday", "Sunday", "Monday", "Tuesday", "Wednesday", "Thursday", "Friday", "Saturday", "Sunday" };

        /// <summary>
        /// Connects to a server only: for the database and schema lists.
        /// </summary>
        public DbSqlServer(string Server, bool WindowsAuthentication, string User, string Password)
            : this(Server, WindowsAuthentication, User, Password, null)
        {
        }

        /// <summary>
        /// A null or blank Database leaves the catalog unset in ConnectionString, so the
        /// server-only constructor reaches the server without choosing a database. Schema starts as
        /// dbo for both constructors.
        /// </summary>
        public DbSqlServer(string Server, bool WindowsAuthentication, string User, string Password, string Database)
        {
            server = Server;
            windowsAuthentication = WindowsAuthentication;
            user = User;
            password = Password;
            databaseName = Database;
            Schema = "dbo";
            // The connection is built here from the settings just stored, so it exists before any
            // statement or query runs.
            connection = new SqlConnection(ConnectionString());
        }

        /// <summary>
        /// The schema that holds the Workload Modeller tables.
        /// </summary>
        public string Schema { get; set; }

        public override string DatabaseType
        {
            get { return DatabaseTypeSqlServer; }
        }

        public override string Description
        {
            get { return string.Format("SQL Server {0}, database {1}, schema {2}", server, databaseName, Schema); }
        }

        public override string JsonConnection
        {
            get
            {
                JsConnection json = new JsConnection { DatabaseType = DatabaseTypeSqlServer, Server = server, WindowsAuthentication = windowsAuthentication, User = user, Database = databaseName, Schema = Schema };
                json.SetPassword(password);
                return json.Serialize();
            }
        }

        private string Data_Source
        {
            get { return GEOM_FIELD_NAME; }
        }

        private string MODELMETA_CREATE
        {
            // This builds one batch of two statements: a create of a one-column varchar(10) table
            // named TS_TABLE_NAME, followed by an insert of TS_SCHEMA_VERSION into it.
            get { return string.Format("create table [{0}].[dbo].[{1}] ([{1}] varchar(10)); insert into [{0}].[dbo].[{1}] values ('{2}')", Schema, TS_TABLE_NAME, TS_SCHEMA_VERSION); }
        }

        private string ConnectionString()
        {
            // Null settings are passed to the builder as empty strings. With Windows
            // authentication the user ID and password are not set at all.
            SqlConnectionStringBuilder builder = new SqlConnectionStringBuilder { DataSource = server ?? string.Empty, IntegratedSecurity = windowsAuthentication };
            if (!windowsAuthentication)
            {
                builder.UserID = user ?? string.Empty;
                builder.Password = password ?? string.Empty;
            }
            // Only a non-blank database name sets InitialCatalog, which is how the server-only
            // constructor and CanConnectToServer avoid naming a catalog.
            if (!string.IsNullOrWhiteSpace(databaseName))
            {
                builder.InitialCatalog = databaseName;
            }
            return builder.ConnectionString;
        }

        private string DBString()
        {
            return ConnectionString();
        }

        /// <summary>
        /// The connection part of a SIS data-source overlay definition.
        /// </summary>
        private string SisConnectionString()
        {
            // Double quotes inside the connection string become single quotes so that the whole
            // string fits inside the outer double quotes, after the C: prefix.
            return string.Format("\"C:{0}\"", ConnectionString().Replace("\"", "'"));
        }

        public override DbConnection NewConnection()
        {
            // Each call returns a new connection that has not been opened; the caller opens it and
            // disposes of it.
            return new SqlConnection(ConnectionString());
        }

        public override string QualifiedName(string tableName)
        {
            // Example: with Schema dbo and table Incidents the result is [dbo].[Incidents].
            return string.Format("[{0}].[{1}]", Schema, tableName);
        }

        #region Connecting
        /// <summary>
        /// True when the server answers; the reason it does not is in ExceptionMessage.
        /// </summary>
        public bool CanConnectToServer()
        {
            // The catalog is cleared, so the test can succeed even when the named database is
            // missing. Success therefore shows only that the server accepts the login.
            SqlConnectionStringBuilder builder = new SqlConnectionStringBuilder(ConnectionString());
            builder.InitialCatalog = string.Empty;
            return TryOpen(builder.ConnectionString);
        }

        public override bool CanConnectToDatabase()
        {
            // A blank name fails straight away with a fixed message, without contacting the
            // server.
            if (string.IsNullOrWhiteSpace(databaseName))
            {
                lastError = "No database named";
                return false;
            }
            // The shared connection is replaced by a fresh one built from the current settings.
            // The test itself opens a separate connection on the same string and then throws it
            // away.
            connection = new SqlConnection(ConnectionString());
            return TryOpen(connection.ConnectionString);
        }

        private bool TryOpen(string connectionString)
        {
            // lastError is cleared first, so a success never leaves an earlier message behind.
            lastError = null;
            try
            {
                using (SqlConnection test = new SqlConnection(connectionString))
                {
                    // The test connection is disposed when the using block ends, so TryOpen leaves
                    // no connection open whether it passes or fails.
                    test.Open();
                }
                return true;
            }
            catch (Exception ex)
            {
                lastError = ex.Message;
                return false;
            }
        }

        public override void CloseAndOpenConnection()
        {
            // The connection opened here stays open only until the next ExecuteNonQuery, whose
            // finally block closes it.
            CloseConnection();
            connection.Open();
        }
        #endregion

        #region Statements
        /// <summary>
        /// Runs one statement; on failure the error is kept in ExceptionMessage and, when asked,
        /// written to the log.
        /// </summary>
        private bool ExecuteNonQuery(string sql, bool logError, out int rowsAffected)
        {
            // The out count and lastError are reset first, so a failure reports 0 rows and only
            // its own message.
            rowsAffected = 0;
            lastError = null;
            try
            {
                // The connection is opened only when it is Closed; a connection that is already
                // open is used as it is.
                if (connection.State == ConnectionState.Closed)
                {
                    connection.Open();
                }
                using (SqlCommand cmd = new SqlCommand(sql, connection))
                {
                    // A timeout of 0 lets the statement run with no time limit.
                    cmd.CommandTimeout = 0;
                    rowsAffected = cmd.ExecuteNonQuery();
                }
                return true;
            }
            catch (Exception ex)
            {
                // The stored message combines the SQL text and the exception, through
                // DescribeException.
                lastError = DescribeError(sql, ex);
                if (logError)
                {
                    Common.LogFileWrite(LogFileName, lastError, true);
                }
                return false;
            }
            finally
            {
                // The shared connection is closed after every statement, on success and on
                // failure, so each call starts again from Closed.
                connection.Close();
            }
        }

        /// <summary>
        /// Execute, XAction, ExecuteSingleSQL and DbExecuteCommand all forward unchanged to
        /// ExecuteNonQuery and share its open-run-close behaviour.
        /// </summary>
        private bool Execute(string sql, bool logError, out int rowsAffected)
        {
            return ExecuteNonQuery(sql, logError, out rowsAffected);
        }

        private bool XAction(string sql, bool logError, out int rowsAffected)
        {
            return ExecuteNonQuery(sql, logError, out rowsAffected);
        }

        private bool ExecuteSingleSQL(string sql, bool logError, out int rowsAffected)
        {
            return ExecuteNonQuery(sql, logError, out rowsAffected);
        }

        private bool DbExecuteCommand(string sql, bool logError, out int rowsAffected)
        {
            return ExecuteNonQuery(sql, logError, out rowsAffected);
        }

        /// <summary>
        /// DescribeError, GetExceptionInfo and GenerateExceptionMessage all return
        /// DescribeException's text unchanged.
        /// </summary>
        private static string DescribeError(string sql, Exception ex)
        {
            return DescribeException(sql, ex);
        }

        private static string GetExceptionInfo(string sql, Exception ex)
        {
            return DescribeException(sql, ex);
        }

        private static string GenerateExceptionMessage(string sql, Exception ex)
        {
            return DescribeException(sql, ex);
        }

        public override DataTable GetData(Select Select, string Parameter1 = "", string Parameter2 = "")
        {
            // BuildSelectQuery builds the text for both GetData and SelectQuery, so the two give
            // the same SQL for the same arguments.
            return ExecuteQuery(BuildSelectQuery(Select, Parameter1, Parameter2));
        }

        protected override string SelectQuery(Select Select, string Parameter1, string Parameter2)
        {
            return BuildSelectQuery(Select, Parameter1, Parameter2);
        }

        /// <summary>
        /// The columns of the tables of a type, with no rows.
        /// </summary>
        public override DataTable GetEmptyDataTable(TableType tableType)
        {
            // TOP 0 returns the column layout with no rows. The table name comes from
            // PrefixedTableName for the type.
            return ExecuteQuery(string.Format("SELECT TOP 0 * FROM [{0}].[{1}]", Schema, PrefixedTableName(tableType)));
        }

        /// <summary>
        /// The number of rows of a table of the schema, followed by any condition ("T WHERE ...").
        /// </summary>
        public override int XCountRecords(string FromClause)
        {
            // FromClause follows the schema exactly as written, so it must bring its own bracketed
            // table name and any WHERE. Example: "[Incidents] WHERE Hour=5" gives SELECT COUNT(*)
            // FROM [dbo].[Incidents] WHERE Hour=5.
            return Convert.ToInt32(ExecuteScalarQuery(string.Format("SELECT COUNT(*) FROM [{0}].{1}", Schema, FromClause)));
        }

        private string StatisticsSource(string TableName, string Filter)
        {
            // Example: schema dbo, table Calls and filter "Hour=5" give [dbo].[Calls] WHERE
            // Hour=5. A blank or whitespace-only filter adds nothing.
            return string.Format("[{0}].[{1}]{2}", Schema, TableName, string.IsNullOrWhiteSpace(Filter) ? string.Empty : " WHERE " + Filter);
        }

        /// <summary>
        /// The count, mean, standard deviation, least and greatest of a column over the rows that
        /// meet the filter (all rows when it is empty).
        /// </summary>
        public override int XCountRecordsEx(string TableName, string ColumnName, string Filter, out double Average, out double Deviation, out double Minimum, out double Maximum)
        {
            // All outputs are set to zero first, so an empty or null result still leaves them
            // defined.
            Average = Deviation = Minimum = Maximum = 0.0;
            // COUNT of a column counts only non-null values. AVG casts the column to float, so an
            // integer column gives a fractional mean instead of an integer one.
            DataTable stats = ExecuteQuery(string.Format("SELECT COUNT([{0}]), AVG(CAST([{0}] AS float)), STDEV([{0}]), MIN([{0}]), MAX([{0}]) FROM {1}", ColumnName, StatisticsSource(TableName, Filter)));
            if (stats == null || stats.Rows.Count == 0)
            {
                return 0;
            }
            DataRow row = stats.Rows[0];
            // Aggregates over no rows come back as DBNull, as does STDEV over a single row, and
            // each of these is read as 0.0.
            Func<int, double> value = i => row[i] == DBNull.Value ? 0.0 : Convert.ToDouble(row[i]);
            Average = value(1);
            Deviation = value(2);
            Minimum = value(3);
            Maximum = value(4);
            return Convert.ToInt32(row[0]);
        }

        /// <summary>
        /// The median of a column over the rows that meet the filter, of which there are Count.
        /// </summary>
        public override double XGetMedian(string TableName, string ColumnName, string Filter, int Count)
        {
            // A count of zero or less returns 0.0 without running a query.
            if (Count <= 0)
            {
                return 0.0;
            }
            // The offset (Count-1)/2 skips to the middle. An even count fetches two rows and an
            // odd count one. Example: Count 5 gives offset 2 and one row, the third; Count 6 gives
            // offset 2 and two rows, the third and fourth.
            DataTable middle = ExecuteQuery(string.Format("SELECT CAST([{0}] AS float) FROM {1} ORDER BY [{0}] OFFSET {2} ROWS FETCH NEXT {3} ROWS ONLY",
                ColumnName, StatisticsSource(TableName, Filter), (Count - 1) / 2, Count % 2 == 0 ? 2 : 1));
            // Averaging the rows fetched gives the single middle value, or the mean of the two
            // middle values.
            return middle == null || middle.Rows.Count == 0 ? 0.0 : middle.Rows.Cast<DataRow>().Average(r => Convert.ToDouble(r[0]));
        }

        /// <summary>
        /// The column and value lists of a deployment-rule element; the optional texts are written
        /// only when given.
        /// </summary>
        private void SqlStringConstructInsert(int NamePk, string IncidentType, string PropertyType, string NamedPeriod, int ApplianceClass, int NumAppliances, out string Columns, out string Values)
        {
            // The three numeric parts are always written, without quotes, in this fixed order.
            StringBuilder columns = new StringBuilder("[NamePk],[ApplianceClass],[NumAppliances]");
            StringBuilder values = new StringBuilder(string.Format("{0},{1},{2}", NamePk, ApplianceClass, NumAppliances));
            foreach (KeyValuePair<string, string> optional in new[] { new KeyValuePair<string, string>("IncidentType", IncidentType), new KeyValuePair<string, string>("PropertyType", PropertyType), new KeyValuePair<string, string>("NamedPeriod", NamedPeriod) })
            {
                // Example: NamePk 4, ApplianceClass 2, NumAppliances 1 and only PropertyType
                // "House" give the columns
                // [NamePk],[ApplianceClass],[NumAppliances],[PropertyType] and the values
                // 4,2,1,'House'.
                if (!string.IsNullOrWhiteSpace(optional.Value))
                {
                    columns.AppendFormat(",[{0}]", optional.Key);
                    // The text goes through EscapeLiteral before it is wrapped in single quotes.
                    values.AppendFormat(",'{0}'", EscapeLiteral(optional.Value));
                }
            }
            Columns = columns.ToString();
            Values = values.ToString();
        }

        /// <summary>
        /// The key of a vehicle class, matched without regard to case; -999 when there is none.
        /// </summary>
        public override int GetVehicleClassPk(string VehicleClass)
        {
            // Applying upper on both sides makes the name match ignore case, whatever the column's
            // collation is.
            object key = ExecuteScalarQuery(string.Format("select VehicleClassId from [{0}].[dbo].[VehicleClass] where upper(Name) = upper('{1}')", Schema, EscapeLiteral(VehicleClass)));
            // A null scalar becomes -999; any other value is converted to int.
            return key == null ? -999 : Convert.ToInt32(key);
        }
        #endregion

        #region Server, database and schema lists
        /// <summary>
        /// The SQL Server instances the network announces.
        /// </summary>
        public static List<string> ServerList()
        {
            List<string> servers = new List<string>();
            try
            {
                // Rows with an empty InstanceName are default instances and are listed by server
                // name alone. Named instances are listed as server\instance, for example DB1\WM.
                DataTable table = SqlClientFactory.Instance.CreateDataSourceEnumerator().GetDataSources();
                foreach (DataRow row in table.Rows)
                {
                    string instance = row["InstanceName"] as string;
                    servers.Add(string.IsNullOrEmpty(instance) ? row["ServerName"].ToString() : row["ServerName"] + "\\" + instance);
                }
            }
            catch (Exception)
            {
                // No instance answered or the enumerator is not available: the list stays empty.
            }
            return servers;
        }

        private List<string> ListOf(string sql)
        {
            // Only the first column of each row is kept, as text. A null table gives an empty
            // list.
            DataTable table = ExecuteQuery(sql);
            return table == null ? new List<string>() : table.Rows.Cast<DataRow>().Select(r => r[0].ToString()).ToList();
        }

        public List<string> DatabaseList()
        {
            // database_id above 4 leaves out the four system databases.
            return ListOf("SELECT name FROM sys.databases WHERE database_id > 4 ORDER BY name");
        }

        public List<string> SchemaList()
        {
            // schema_id below 16384 leaves out the fixed database-role schemas, whose ids start at
            // 16384.
            return ListOf("SELECT name FROM sys.schemas WHERE schema_id < 16384 ORDER BY name");
        }

        /// <summary>
        /// The schemas that hold the Workload Modeller tables (their Incidents table).
        /// </summary>
        public List<string> SchemaWithWMTables()
        {
            // A schema qualifies only by having a table named Incidents; no other table is
            // checked.
            return ListOf("SELECT DISTINCT TABLE_SCHEMA FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'Incidents' ORDER BY TABLE_SCHEMA");
        }

        /// <summary>
        /// The schemas that hold route-cost tables.
        /// </summary>
        public List<string> SchemaWithRouteCosts()
        {
            // This is the same test as SchemaWithWMTables, but on the table name
            // RcDb.RouteCostTable.
            return ListOf(string.Format("SELECT DISTINCT TABLE_SCHEMA FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = '{0}' ORDER BY TABLE_SCHEMA", RcDb.RouteCostTable));
        }

        /// <summary>
        /// Creates the route-cost tables in the schema.
        /// </summary>
        public bool CreateRouteCostTables()
        {
            int rows;
            // The schema is created first if it does not exist. CREATE SCHEMA goes through EXEC
            // because it must be the only statement in its batch, and any single quotes in the
            // quoted name are doubled for the N'...' literal.
            if (!ExecuteNonQuery(string.Format("IF NOT EXISTS (SELECT * FROM sys.schemas WHERE name = '{0}') EXEC(N'CREATE SCHEMA {1}')", EscapeLiteral(Schema), QuoteIdentifier(Schema).Replace("'", "''")), true, out rows))
            {
                return false;
            }
            RcDb routeCosts = new RcDb(this);
            // On failure the route-cost error text replaces lastError and is also sent to
            // listeners with progress -1.
            if (!routeCosts.CreateTables())
            {
                lastError = routeCosts.ExceptionMessage;
                OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                return false;
            }
            return true;
        }
        #endregion
    }
}

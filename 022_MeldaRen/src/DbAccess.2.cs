using ADOX;
using Talbenor.SIS.GisLink.Library;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.IO;
using System.Text;
using System.Windows;

namespace MeldaRen
{
    /// <summary>
    /// Class for connecting to, and using, an Access database
    /// </summary>
    public class DbAccess : DbGeneric
    {

        #region MemberVariables
    string _database;

        OleDbConnection _connection;
        OleDbCommand _command;
        OleDbTransaction _transaction;

        string _exceptionMessage;
        public string TableName { get; } = "tblAVLSDATA";
        public string SchemaAndTable { get; } = "tblAVLSDATA";
        #endregion MemberVariables

        #region Constructor
        /// <summary>
        /// Empty constructor
        /// </summary>
        public DbAccess()
        {
        }

        /// <summary>
        /// Constructor that takes the database file as a parameter
        /// </summary>
        /// <param name="FilePath">The relative or absolute path of the database file.</param>
        public DbAccess(string FilePath)
        {
            _database = FilePath;
        }
        #endregion Constructor

        #region Overrides
        /// <summary>
        /// Return the type of database
        /// </summary>
        public override string DatabaseType => "Access";

        /// <summary>
        /// Returns any exception messages
        /// </summary>
        public override string ExceptionMessage => _exceptionMessage;

        /// <summary>
        /// To comply with base class
        /// </summary>
        public override string DatabaseName => _database;

        /// <summary>
        /// To comply with base class
        /// </summary>
        public override string Description => string.Format("Database: {0}", _database);

        public string Schema { get; }

        /// <summary>
        /// Tries to connect to the database.  First tries a 64-bit connection (for later versions of Access), and if that fails tries a 32-bit
        /// connection string
        /// </summary>
        /// <returns>False indicates a failure to connect.  Some exception information may be returned from the ExceptionMessage property</returns>
        public override bool CanConnectToDatabase()
        {
            bool success = false;

            // Only an open connection is disposed here; a closed earlier connection is simply
            // replaced when a new test succeeds.
            if (_connection != null && _connection.State == ConnectionState.Open)
            {
                _connection.Close();
                _connection.Dispose();
                _connection = null;
            }

            // A blank path returns false without setting ExceptionMessage.
            if (!string.IsNullOrWhiteSpace(_database))
            {
                if (File.Exists(_database))
                {
                    try
                    {
                        // The ACE provider is tried first and JET only if ACE fails; on success
                        // the tested connection is kept closed and reopened on demand.
                        OleDbConnection connection = new OleDbConnection
                        {
                            ConnectionString = ConString64()
                        };
                        connection.Open();
                        connection.Close();

                        _connection = connection;
                        success = true;
                    }
                    catch (Exception e)
                    {
                        string message1 = e.Message;
                        try
                        {
                            OleDbConnection connection = new OleDbConnection
                            {
                                ConnectionString = ConString32()
                            };
                            connection.Open();
                            connection.Close();

                            _connection = connection;
                            success = true;
                        }
                        catch (Exception e2)
                        {
                            // When both providers fail, _connection stays null, so later calls
                            // that use it will throw.
                            _exceptionMessage = string.Format("64-bit connection failed:\n{0}\n32-bit connection failed:\n{1}", message1, e2.Message);
                        }
                    }
                }
                else
                {
                    _exceptionMessage = "Database file does not exist";
                }
            }
            return success;
        }

        string ConString32() =>
            string.Format("Provider=Microsoft.JET.OLEDB.4.0;Data Source={0}", _database);

        string ConString64() =>
            string.Format("Provider=Microsoft.ACE.OLEDB.12.0;Data Source={0}", _database);

        /// <summary>
        /// Closes the database connection if one exists
        /// </summary>
        public override void CloseConnection()
        {
            if (_connection != null && _connection.State == ConnectionState.Open)
            {
                _connection.Close();
            }
        }

        /// <summary>
        /// Gets a DataTable from the database
        /// </summary>
        /// <returns>A reference to the DataTable that has been created from an SQL statement.</returns>
        public override DataTable GetData()
        {
            string sql = "SELECT * FROM " + SchemaAndTable;

            return GetDataTable(sql);
        }

        private DataTable GetDataTable(string SqlStatement)
        {
            DataTable results = new DataTable();
            _exceptionMessage = null;
            OleDbCommand command = null;
            try
            {
                command = _connection.CreateCommand();
                command.CommandText = SqlStatement;
                command.CommandType = CommandType.Text;
                command.CommandTimeout = 0;
            }
            catch (Exception e)
            {
                _exceptionMessage = e.Message;
                MessageBox.Show(string.Format("Error executing SQL\n{0}\n{1}", SqlStatement, e.Message), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Hand);
                results = null;
            }
            if (command != null)
            {
                OleDbDataAdapter adapter = new OleDbDataAdapter
                {
                    SelectCommand = command
                };
                try
                {
                    // GetDataTable always closes the connection afterwards, so it must not be
                    // called while a transaction is open.
                    if (_connection.State == ConnectionState.Closed)
                    {
                        _connection.Open();
                    }
                    adapter.Fill(results);
                }
                catch (Exception e)
                {
                    _exceptionMessage = e.Message;
                    MessageBox.Show(string.Format("Error filling adapter\n{0}\n{1}", SqlStatement, e.Message), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Hand);
                    // Callers receive null on failure.
                    results = null;
                }
                finally
                {
                    _connection.Close();
                }
            }
            return results;
        }

        /// <summary>
        /// Private method to execute non-query SQL
        /// </summary>
        /// <param name="SqlStatement">SQL to execute</param>
        /// <param name="OutputErrorMessage">Print error message</param>
        /// <returns>False indicates the command could not be executed. Exception information may be available in the ExceptionMessage property</returns>
        private bool ExecuteSql(string SqlStatement, bool OutputErrorMessage, out int RowsAffected)
        {
            RowsAffected = 0;
            bool success = false;
            _exceptionMessage = null;

            // ExecuteSql opens the connection if needed and always closes it in the finally block,
            // so each statement runs on its own outside any transaction.
            if (_connection.State == ConnectionState.Closed)
            {
                _connection.Open();
            }

            OleDbCommand CommandObject = new OleDbCommand(SqlStatement, _connection)
            {
                CommandTimeout = 0
            };
            try
            {
                RowsAffected = CommandObject.ExecuteNonQuery();
                success = true;
            }
            catch (Exception e)
            {
                _exceptionMessage = e.Message;
                if (OutputErrorMessage)
                {
                    MessageBox.Show(string.Format("Error executing SQL\n{0}\n{1}", SqlStatement, e.Message), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Hand);
                }
            }
            finally
            {
                CommandObject.Dispose();
                if (_connection.State == ConnectionState.Open)
                {
                    _connection.Close();
                }
            }
            return success;
        }

        /// <summary>
        /// Creates an Access database file and AVLS database table - if the database file already exists it will be deleted first
        /// </summary>
        /// <returns>False indicates an exception has occurred that prevents creation of the database file. Exception information is available in the ExceptionMessage property</returns>
        public bool CreateDatabase()
        {
            bool success = false;

            bool MDBcreated = false;
            bool errorOccurred = false;
            // Any existing file at the path is deleted, which removes all stored recordings.
            if (File.Exists(_database))
            {
                try
                {
                    File.Delete(_database);
                }
                catch (Exception e)
                {
                    errorOccurred = true;
                    _exceptionMessage = e.Message;
                }
            }
            if (!errorOccurred)
            {

                // We should all be using the appropriate runtime now, MS Access 2016
                // However, to cover people still using Access 2007/Office 2013, and MDBs we will try to create with the A64 engine, and if
                // that fails use the A32.  We could have used DAO maybe, or to save that extra effort we could just have the user create the
                // MDB and put that on the machine, but this is a bit more flexible.
                Catalog ADOXCatalog = new Catalog();

                try
                {
                    ADOXCatalog.Create(ConString64());
                    MDBcreated = true;
                }
                catch (Exception c64)
                {
                    try
                    {
                        ADOXCatalog.Create(ConString32());
                        MDBcreated = true;
                    }
                    catch (Exception c32)
                    {
                        _exceptionMessage = string.Format("64-bit creation failed:\n{0}\n32-bit creation failed:\n{1}", c64.Message, c32.Message);
                    }
                }

                int RowsAffected;

                // Each step runs only if the step before it succeeded; errors in the table and
                // index steps are not shown to the user, and their message is left in
                // ExceptionMessage.
                if (MDBcreated && CanConnectToDatabase() && ExecuteSql(CreateAvlsTableSql(TableName), false, out RowsAffected)
                        && ExecuteSql("CREATE INDEX tblAVLSDATA_TOID_IDX ON tblAVLSDATA(TOID)", false, out RowsAffected))
                {
                    success = true;
                    // View might fail
                    ExecuteSql("CREATE VIEW qryAVLSDATA AS SELECT tblAVLSDATA.TOID, Min(tblAVLSDATA.SPEED) AS MinOfSPEED, Max(tblAVLSDATA.SPEED) AS MaxOfSPEED, Avg(tblAVLSDATA.SPEED) AS AvgOfSPEED, StDev(tblAVLSDATA.SPEED) AS StDevOfSPEED, Count(tblAVLSDATA.SPEED) AS CountOfSPEED FROM tblAVLSDATA GROUP BY tblAVLSDATA.TOID", true, out RowsAffected);
                }
            }
            return success;
        }

        private string CreateAvlsTableSql(string tableName) =>
            string.Format("CREATE TABLE {0} (ID AUTOINCREMENT NOT NULL, X DOUBLE NOT NULL, Y DOUBLE NOT NULL, SPEED DOUBLE NOT NULL, TOID TEXT(255) NOT NULL, BEARING DOUBLE, CALLSIGN TEXT(255), DATESTAMP DATE, DAYNAME TEXT(10), DAYTIME DATE, CONSTRAINT {0}_PK PRIMARY KEY (ID))", tableName);

        /// <summary>
        /// Creates a temporary table in the database, with a random numeric suffix
        /// </summary>
        /// <param name="TableName">The String that will be sen the name of the temporary table</param>
        /// <returns>False indicates a failure to create the database table.  Exception information can be obtained from the ExceptionMessage property</returns>
        /// <remarks>This method is intended to allow for multiple users of the same network database.  if temporary tables all had the same name a clash could occur</remarks>
        public override bool CreateTemporaryTable(out string TableName)
        {
            bool success = false;
            // The table name comes from a timestamp and a random number, so two sessions sharing
            // one database file are unlikely to get the same staging table name.
            TableName = "tblTemp_" + GetTableNumber();
            int RowsAffected;

            // For whatever reason, CREATE TEMPORARY TABLE doesn't work with OLEDB, just use normal tables and delete them (DROP TABLE) afterwards

            if (ExecuteSql(CreateAvlsTableSql(TableName), false, out RowsAffected))
            {
                success = true;
            }
            return success;
        }

        #region Transactions
        /// <summary>
        /// Start of a database transaction.  Using transactions speeds up the process of adding many recordsets.
        /// </summary>
        public override void TransactionStart()
        {
            if (_connection.State == ConnectionState.Closed)
            {
                _connection.Open();
            }
            // The connection stays open until TransactionCommit or TransactionRollBack closes it,
            // and ExecuteSql must not be called in between because it would close the connection.
            _transaction = _connection.BeginTransaction(IsolationLevel.ReadCommitted);
            _command = new OleDbCommand
            {
                Transaction = _transaction,
                Connection = _connection,
                CommandTimeout = 0
            };
        }

        /// <summary>
        /// Commits pending transactions
        /// </summary>
        public override void TransactionCommit()
        {
            _transaction.Commit();
            _transaction.Dispose();
            _command.Dispose();
            _connection.Close();
        }

        /// <summary>
        /// Roll back the transaction if an error did occur before committing
        /// </summary>
        public override void TransactionRollBack()
        {
            _transaction.Rollback();
            _transaction.Dispose();
            _command.Dispose();
            _connection.Close();
        }

        /// <summary>
        /// Transactional insert of a point XY with corresponding Speed
        /// </summary>
        /// <param name="tablename">The table name to insert into</param>
        /// <param name="x">Point X</param>
        /// <param name="y">Point Y</param>
        /// <param name="speed">Speed</param>
        /// <param name="toid">The TOID/road ID</param>
        /// <param name="callsign">The Callsign (can be nullOrEmpty)</param>
        /// <param name="bearing">The Bearing (can be -1)</param>
        /// <param name="dateStamp">The DateTime of the recording (can be DateTime.MinValue)</param>
        /// <returns>Success Boolean value - failure exception information is available in the ExceptionMessage property</returns>
        public override bool TransactionInsertPoint(string tablename, double x, double y, double speed, string toid, string callsign, double bearing, DateTime dateStamp)
        {
            bool OK = true;
            StringBuilder InsertSql = new StringBuilder(string.Format("INSERT INTO {0} ( X, Y, SPEED, TOID", tablename));
            StringBuilder ValuesSql = new StringBuilder("?, ?, ?, ?");
            // Positional OLE DB parameters are bound in list order, so Values must stay in the
            // same order as the column names appended to InsertSql.
            List<object> Values = new List<object> { x, y, speed, toid ?? "" };
            if (!string.IsNullOrEmpty(callsign))
            {
                InsertSql.Append(", CALLSIGN");
                ValuesSql.Append(", ?");
                Values.Add(callsign);
            }
            // A bearing of exactly -1 means none was recorded, and the column is then left null.
            if (bearing != -1)
            {
                InsertSql.Append(", BEARING");
                ValuesSql.Append(", ?");
                Values.Add(bearing);
            }
            // DateTime.MinValue means no timestamp, and the three date columns are then left null.
            if (dateStamp > System.DateTime.MinValue)
            {
                InsertSql.Append(", DATESTAMP, DAYNAME, DAYTIME");
                // Date values are written into the SQL text as Access date literals rather than
                // passed as parameters, so they add no entries to Values; the day name is quoted
                // text and DAYTIME holds only the time of day.
                ValuesSql.Append(string.Format(", #{0:yyyy-MM-dd HH:mm:ss}#,'{0:dddd}',#{0:HH:mm:ss}#", dateStamp));
            }
            string Sql = InsertSql.ToString() + ") VALUES (" + ValuesSql.ToString() + ")";
            try
            {
                // This uses the command created by TransactionStart, so TransactionStart must be
                // called before any insert, and the insert is undone if the caller later rolls
                // back.
                _command.CommandText = Sql;
                _command.Parameters.Clear();
                foreach (object value in Values)
                {
                    _command.Parameters.AddWithValue("?", value);
                }
                // A failure here does not end the transaction; the caller decides between commit
                // and rollback.
                _command.ExecuteNonQuery();
                OK = true;
            }
            catch (Exception e)
            {
                _exceptionMessage = e.Message;
                OK = false;
            }
            return OK;
        }
        #endregion Transactions

        /// <summary>
        /// Removes all records from the AVLS data table where a record exists in a supplied temporary table
        /// </summary>
        /// <param name="TableName">Name of the temporary table</param>
        /// <returns>Number of rows removed</returns>
        public override int RemoveExistingById(string TableName)
        {
            int RowsRemoved;
            // Rows are removed for every road that appears in the staged table, so that
            // AddNewRecordsFromTemp then replaces those roads instead of adding duplicates. Call
            // this before adding the new records.
            ExecuteSql(string.Format("DELETE FROM tblAVLSDATA WHERE TOID IN ( SELECT TOID FROM {0} )", TableName), true, out RowsRemoved);
            return RowsRemoved;
        }

        /// <summary>
        /// Deletes a database table
        /// </summary>
        /// <param name="TableName">The table name to delete</param>
        public override void DropTable(string TableName)
        {
            int RowsAffected;
            ExecuteSql(string.Format("DROP TABLE {0}", TableName), false, out RowsAffected);
        }

        /// <summary>
        /// Adds all records from a supplied database table to the AVLS data table
        /// </summary>
        /// <param name="TableName">the table from which to add records</param>
        /// <returns>The number of rows added to the AVLS data table</returns>
        public override int AddNewRecordsFromTemp(string TableName)
        {
            int RowsAdded;

            // The ID column is left out so the main table assigns fresh autoincrement values.
            ExecuteSql(string.Format("INSERT INTO tblAVLSDATA (X, Y, SPEED, TOID, CALLSIGN, BEARING, DATESTAMP, DAYNAME, DAYTIME) SELECT X, Y, SPEED, TOID, CALLSIGN, BEARING, DATESTAMP, DAYNAME, DAYTIME FROM {0}", TableName), true, out RowsAdded);

            return RowsAdded;
        }

        /// <summary>
        /// Load a SIS overlay of points from the database
        /// </summary>
        /// <param name="Sis">SIS Object</param>
        /// <param name="TableName">The AVLS database table name containing AVLS point recordings</param>
        /// <returns>True indicates success and displays points overlay.  Exception information is available in the ExceptionMessage property in the event of a failure</returns>
        public override bool LoadTableAsOverlay(Desktop Sis, string TableName)
        { 
            // SIS expects one table entry per field, so the table name is repeated nine times to
            // pair with the nine entries in Fields and Names.
            string Select = string.Format("{0},{0},{0},{0},{0},{0},{0},{0},{0}", TableName);
            string Fields = "X,Y,SPEED,TOID,CALLSIGN,BEARING,DATESTAMP,DAYNAME,DAYTIME";
            // The suffixes give the SIS type of each field, and the order must match Fields; SPEED
            // is exposed as SPEED_MPH so the derived km/h column below can be built from it.
            string Names = "X#,Y#,SPEED_MPH#,TOID$,CALLSIGN$,BEARING#,DATESTAMP@,DAYNAME$,DAYTIME@";

            int OverlayNumber = -1;
            try
            {
                Sis.DefineRecordset("sisRs", "ADO;" + _connection.ConnectionString, Select, Fields, Names, "");

                OverlayNumber = Sis.GetInt(4, 0, "_nOverlay&");
                Sis.CreateDbPointOverlay(OverlayNumber, "*APrjNatGrid", "sisRs", "Point", 0, 1, -1, -1, -1, -1, 2000000);
                Sis.RefreshDataset(Sis.GetInt(5, OverlayNumber, "_nDataset&"));
                // When the scan finds no points, no internal overlay or km/h column is created,
                // yet the method still returns true.
                if (Sis.ScanOverlay("points", OverlayNumber, "", "") > 0)
                {
                    // The database overlay is copied into a new internal overlay one number
                    // higher, and the database overlay is then removed, so the schema calls below
                    // act on the overlay number that is freed by that removal.
                    Sis.CreateInternalOverlay("AVLS data points", OverlayNumber + 1);
                    Sis.SetInt(4, 0, "_nDefaultOverlay&", OverlayNumber + 1);
                    Sis.CopyListItems("points");
                    Sis.EmptyList("points");
                    Sis.RemoveOverlay(OverlayNumber);

                    Sis.GetOverlaySchema(OverlayNumber, "AVLS_data_points");
                    Sis.LoadSchema("AVLS_data_points");
                    int ColumnIndex = Sis.GetInt(11, 0, "_nColumns&");
                    // The added column is computed from the mph value, for example 30 mph times
                    // 1.60934 gives about 48.28 km/h.
                    Sis.InsertSchemaColumn("SPEED_MPH# * 1.60934", ColumnIndex);
                    Sis.SetStr(12, ColumnIndex, "_description$", "SPEED_KPH");
                    Sis.StoreSchema("AVLS_data_points");
                    Sis.SetOverlaySchema(OverlayNumber, "AVLS_data_points");
                }
                return true;
            }
            catch (Exception e)
            {
                _exceptionMessage = e.Message;
                return false;
            }
        }

        /// <summary>
        /// Counts the number of distinct RoadIDs (TOIDs) in the AVLS data table
        /// </summary>
        /// <returns>A count</returns>
        public override int CountRoadIds()
        {
            DataTable results = GetDataTable("SELECT Count(*) AS NumRows FROM (SELECT DISTINCT TOID FROM tblAVLSDATA)");
            // The Access count comes back as a 32-bit integer, which is why the direct cast to int
            // works.
            if (results == null)
            {
                return 0;
            }
            return (int)results.Rows[0][0];
        }

        /// <summary>
        /// Gets data for FME output
        /// </summary>
        public override DataTable GetSpeedDataTable() =>
            GetDataTable("SELECT tblAVLSDATA.TOID AS RoadId, Avg(tblAVLSDATA.SPEED) AS AvgOfSpeed, Min(tblAVLSDATA.SPEED) AS MinOfSpeed, Max(tblAVLSDATA.SPEED) AS MaxOfSpeed, StDev(tblAVLSDATA.SPEED) AS StDevOfSpeed, Count(tblAVLSDATA.SPEED) AS CountOfSpeed FROM tblAVLSDATA GROUP BY tblAVLSDATA.TOID ORDER BY tblAVLSDATA.TOID");

        #endregion Overrides
    }
}

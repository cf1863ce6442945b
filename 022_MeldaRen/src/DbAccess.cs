/*
 * Stores and reads point records (position, speed, road id, and optionally vehicle, bearing and
 * time) in a Microsoft Access file over OleDb, as the Access implementation of DbGeneric.
 * CanConnectToDatabase, or CreateDatabase, which calls it, must succeed first, because it alone
 * sets _dbConnection, which the query, command and transaction methods use. CanConnectToDatabase
 * and CreateDatabase try the Jet 4.0 provider first and fall back to ACE 12.0. The connection is
 * kept closed between calls and opened on demand, and GetDataTable and ExecuteCommand close it
 * again when done. Bulk loading runs TransactionStart, then repeated TransactionInsertPoint, then
 * TransactionCommit or TransactionRollBack, and failures are recorded in _Exception for
 * ExceptionMessage.
 */
using Talbenor.SIS.GisLink.Library;
using System.Windows;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;

namespace MeldaRen
{

    public class DbAccess : DbGeneric
    {
        private string _dbFilePath;
        private OleDbConnection _dbConnection;
        private OleDbCommand _dbCommand;
        private OleDbTransaction _dbTransaction;
        /// <summary>
        /// Last error text. GetDataTable and ExecuteCommand clear it at the start, most failure
        /// paths set it, and ExceptionMessage returns it.
        /// </summary>
        private string _Exception;
        private readonly string _schema;
        private readonly string _tableName = "AVL_MONITOR";
        /// <summary>
        /// Used by GetData; LoadTableAsOverlay and CreateDatabase repeat the same name as literals.
        /// </summary>
        private readonly string _schemaAndTable = "AVL_MONITOR";

        public DbAccess() : base()
        {  
        }

        public DbAccess(string FilePath):this()
        {
            _dbFilePath = FilePath;
        }

        public override string DatabaseType
        {
            get { return "ACCESSDB"; }
        }

        public override string ExceptionMessage
        {
            get { return _Exception; }
        }

        public override string DatabaseName
        {
            get { return _dbFilePath; }
        }

        public override string Description
        {
            get { return string.Format("Microsoft Access Database '{0}'", _dbFilePath); }
        }

        public string Schema
        {
            get { return _schema; }
        }

        public string TableName
        {
            get { return _tableName; }
        }

        public string SchemaAndTable
        {
            get { return _schemaAndTable; }
        }

        /// <summary>
        /// Any open connection is closed and disposed first, so a retry starts clean. The file path
        /// must be non-blank and must exist; a blank path returns false without setting _Exception.
        /// The test connection is opened, closed and then kept, closed, in _dbConnection for later
        /// calls to reopen.
        /// </summary>
        public override bool CanConnectToDatabase()
        {
            bool success = false;
            if (_dbConnection != null && _dbConnection.State == ConnectionState.Open)
            {
                _dbConnection.Close();
                _dbConnection.Dispose();
                _dbConnection = null;
            }
            if (!string.IsNullOrWhiteSpace(_dbFilePath))
            {
                if (System.IO.File.Exists(_dbFilePath))
                {

                    try
                    {
                        // Jet is tried first. ACE is tried only if opening Jet throws, and the Jet
                        // message is kept in msg1 so both errors can be reported together.
                        OleDbConnection localConnection = new OleDbConnection() { ConnectionString = GetConnectionStringJet() };
                        localConnection.Open();
                        localConnection.Close();
                        _dbConnection = localConnection;
                        success = true;

                    }
                    catch (Exception ex1)
                    {
                        string msg1 = ex1.Message;

                        try
                        {
                            OleDbConnection localConnection = new OleDbConnection() { ConnectionString = GetConnectionStringACE() };
                            localConnection.Open();
                            localConnection.Close();
                            _dbConnection = localConnection;
                            success = true;
                        }
                        catch (Exception ex2)
                        {
                            _Exception = string.Format("Failed to connect to Microsoft Access Database, using either 'Microsoft.Jet.OLEDB.4.0'\n or the newer driver, Microsoft Access Connectivity Engine ('Microsoft.ACE.OLEDB.12.0').\nMicrosoft.Jet.OLEDB.4.0 : '{0}'.\nMicrosoft.ACE.OLEDB.12.0 : '{1}'.", msg1, ex2.Message);
                        }

                    }
                }
                else
                {
                    _Exception = "The access database that you are trying to connect to does not exist.";
                }
            }
            return success;

        }

        private string GetConnectionStringACE()
        {
            return string.Format(@"Provider=Microsoft.ACE.OLEDB.12.0; Data Source={0}", _dbFilePath);
        }

        private string GetConnectionStringJet()
        {
            return string.Format(@"Provider=Microsoft.Jet.OLEDB.4.0; Data Source={0}", _dbFilePath);
        }

        /// <summary>
        /// Only closes the connection; _dbConnection stays set so later calls can reopen it.
        /// </summary>
        public override void CloseConnection()
        {
            if (_dbConnection != null && _dbConnection.State == ConnectionState.Open)
            {
                _dbConnection.Close();
            }
        }

        /// <summary>
        /// Reads every row of the AVLS data table.
        /// </summary>
        public override DataTable GetData()
        {
            return GetDataTable(string.Format("select * from {0}", SchemaAndTable));
        }

        /// <summary>
        /// Returns a filled table, an empty one when the query matches no rows, or null after any
        /// failure, which is also shown in a message box. A null _dbConnection makes CreateCommand
        /// throw inside the try, so it is reported the same way. CommandTimeout 0 means wait
        /// without limit. The finally closes the connection whenever the fill was attempted, even
        /// if it had been open before.
        /// </summary>
        private DataTable GetDataTable(string sqlText)
        {
            OleDbCommand cmd;
            DataTable dt = new DataTable();
            _Exception = null;

            cmd = null;

                        try
            {
                cmd = _dbConnection.CreateCommand();
                cmd.CommandText = sqlText;
                cmd.CommandType = CommandType.Text;
                cmd.CommandTimeout = 0;
            }
            catch (Exception e)
            {
                _Exception = e.Message;
                System.Windows.MessageBox.Show(string.Format(" ExecuteCommand() : sqlText='{0}'\n Error='{1}' ", sqlText, e.Message), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Stop);
                dt = null;
            }

            if (cmd != null)
            {
                OleDbDataAdapter dataAdapter = new OleDbDataAdapter() { SelectCommand = cmd };
                try
                {
                    if (_dbConnection.State == ConnectionState.Closed)
                    {
                        _dbConnection.Open();
                    }
                    dataAdapter.Fill(dt);
                }
                catch (Exception e)
                {
                    _Exception = e.Message;
                    System.Windows.MessageBox.Show(string.Format(" GetDataTable() : sqlText='{0}'\n Error='{1}' ", sqlText, e.Message), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Stop);
                    dt = null;

                }
                finally
                {
                    _dbConnection.Close();
                }
            }

            return dt;
        }

        /// <summary>
        /// The connection is opened outside the try, so an Open failure propagates to the caller
        /// instead of returning false. On a failed statement rowsAffected stays 0 and _Exception
        /// holds the message, and a message box appears only when notifyOnFailure is true. After
        /// the try, every path disposes the command and closes the connection.
        /// </summary>
        private bool ExecuteCommand(string sqlText, bool notifyOnFailure, out int rowsAffected)
        {
            rowsAffected = 0;
            bool success = false;
            _Exception = null;

            if (_dbConnection.State == ConnectionState.Closed)
            {
                _dbConnection.Open();
            }

            OleDbCommand command = new OleDbCommand(sqlText, _dbConnection) { CommandTimeout = 0 };

            try
            {
                rowsAffected = command.ExecuteNonQuery();
                success = true;
            }
            catch (Exception e)
            {
                _Exception = e.Message;
                if (notifyOnFailure)
                {
                    System.Windows.MessageBox.Show(string.Format(" ExecuteCommand() : sqlText='{0}'\n Error='{1}' ", sqlText, e.Message), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Stop);
                }
            }
            finally
            {
                command.Dispose();
                if (_dbConnection.State == ConnectionState.Open)
                {
                    _dbConnection.Close();
                }

            }

            return success;
        }

        /// <summary>
        /// Overwrites any existing file; if deleting it fails, the method returns false with the
        /// delete error in _Exception.
        /// </summary>
        public bool CreateDatabase()
        {
            bool startCommandSuccessful;
            bool success = false;
            startCommandSuccessful = false;
            bool abort = false;

            if (System.IO.File.Exists(_dbFilePath))
            {
                try
                {
                    System.IO.File.Delete(_dbFilePath);
                }
                catch (Exception ex)
                {
                    abort = true;
                    _Exception = ex.Message;
                }
            }

            if (!abort)
            {
                // Creates the COM object registered under this CLSID and uses it as an ADOX
                // catalog. Create builds the new file from the Jet connection string, or from ACE
                // if Jet throws.
                Type adoxType = Type.GetTypeFromCLSID(new Guid("00000805-0000-0010-8000-00AA006D2EA4"));
                ADOX.Catalog catalog = (ADOX.Catalog)Activator.CreateInstance(adoxType);

                try
                {
                    catalog.Create(GetConnectionStringJet());
                    startCommandSuccessful = true;
                }
                catch (Exception ex1)

                {
                    try
                    {
                        catalog.Create(GetConnectionStringACE());
                        startCommandSuccessful = true;
                    }
                    catch (Exception ex2)
                    {
                        _Exception = string.Format("Failed to create Access Database using Microsoft.Jet.OLEDB or Microsoft.ACE.OLEDB - Error 1 = '{0}' - Error 2 = '{1}'", ex1.Message, ex2.Message);

                    }
                }

                int rowsAffected;
                // Short-circuit order matters: the catalog must exist before CanConnectToDatabase
                // can open it and set _dbConnection, and the table must exist before its road-id
                // index. These steps run without message boxes. The time index runs only after
                // success is set, so its failure shows a message but the method still returns
                // true.
                if (startCommandSuccessful && CanConnectToDatabase() && ExecuteCommand(CreateTableCommand("AVL_MONITOR"), false, out rowsAffected) && ExecuteCommand(Sql.CreateROADIDIndesCommand, false, out rowsAffected))
                {
                    success = true;
                    ExecuteCommand(Sql.CreateTIMEIndesCommand, true, out rowsAffected);
                }
            }

            return success;
        }



        /// <summary>
        /// The table name fills placeholder {0} of Sql.CreateTableText.
        /// </summary>
        private string CreateTableCommand(string TableName)
        {
            return string.Format(Sql.CreateTableText, TableName);
        }

        /// <summary>
        /// The name is Sql.TemporaryTablePrefix followed by GetTableNumber, e.g. the prefix then
        /// 14:03:27.512_183920471. TableName is set even when creation fails and false is returned.
        /// </summary>
        public override bool CreateTemporaryTable(out string TableName)
        {
            bool success = false;
            TableName = Sql.TemporaryTablePrefix + GetTableNumber();
            int rowsAffected;
            if (ExecuteCommand(CreateTableCommand(TableName), false, out rowsAffected))
            {
                success = true;
            }
            return success;
        }

        /// <summary>
        /// Opens the connection and binds one reusable command to a ReadCommitted transaction.
        /// TransactionInsertPoint runs on that command, so this must come first, and
        /// TransactionCommit or TransactionRollBack must end it to dispose both and close the
        /// connection.
        /// </summary>
        public override void TransactionStart()
        {
            if (_dbConnection.State == ConnectionState.Closed)
            {
                _dbConnection.Open();
            }
            _dbTransaction = _dbConnection.BeginTransaction(IsolationLevel.ReadCommitted);
            _dbCommand = new OleDbCommand() { Transaction = _dbTransaction, Connection = _dbConnection, CommandTimeout = 0 };

        }

        /// <summary>
        /// Called without a preceding TransactionStart, _dbTransaction is null and this throws.
        /// </summary>
        public override void TransactionCommit()
        {
            _dbTransaction.Commit();
            _dbTransaction.Dispose();
            _dbCommand.Dispose();
            _dbConnection.Close();
        }

        public override void TransactionRollBack()
        {
            _dbTransaction.Rollback();
            _dbTransaction.Dispose();
            _dbCommand.Dispose();
            _dbConnection.Close();
        }

        /// <summary>
        /// OleDb placeholders are positional, so parameters are added in the same order as the
        /// columns appended to sql; their names are only labels. VEHICLE is added only for a
        /// non-empty callsign, BEARING only when bearing is not -1, and TIME only when dateStamp is
        /// later than DateTime.MinValue. Example: callsign "A1", bearing -1 and a set date give
        /// INSERT INTO t ( [X],[Y],[SPEED],[ROADID] ,[VEHICLE] ,[TIME])  VALUES (? , ? , ? , ? ,?
        /// ,? ) with six parameters.
        /// </summary>
        public override bool TransactionInsertPoint(string tablename, double x, double y, double speed, string toid, string callsign, double bearing, DateTime dateStamp)
        {
            bool success = true;

            List<OleDbParameter> parameters = new List<OleDbParameter>();
            System.Text.StringBuilder sql = new System.Text.StringBuilder(string.Format("INSERT INTO {0} ( [X],[Y],[SPEED],[ROADID] ", tablename));
            System.Text.StringBuilder values = new System.Text.StringBuilder("VALUES (? , ? , ? , ? ");
            parameters.Add(new OleDbParameter("@X", OleDbType.Double) { Value = x });
            parameters.Add(new OleDbParameter("@Y", OleDbType.Double) { Value = y });
            parameters.Add(new OleDbParameter("@SPEED", OleDbType.Double) { Value = speed });
            // A null road id is sent as DBNull.Value, the value ADO.NET passes as SQL NULL.
            parameters.Add(new OleDbParameter("@ROADID", OleDbType.VarWChar) { Value = (object)toid ?? DBNull.Value });
            if (!string.IsNullOrEmpty(callsign))
            {
                sql.Append(",[VEHICLE] ");
                values.Append(",? ");
                parameters.Add(new OleDbParameter("@VEHICLE", OleDbType.VarWChar) { Value = callsign });

            }


            if (bearing != -1)
            {
                sql.Append(",[BEARING] ");
                values.Append(",? ");
                parameters.Add(new OleDbParameter("@BEARING", OleDbType.Double) { Value = bearing });
            }

            if (dateStamp > DateTime.MinValue)
            {
                sql.Append(",[TIME]");
                values.Append(",? ");
                parameters.Add(new OleDbParameter("@TIME", OleDbType.Date) { Value = dateStamp });
            }


            string sqlInsert = sql.ToString() + ")  " + values.ToString() +")";



            try
            {
                _dbCommand.CommandText = sqlInsert;
                // The command is shared by every insert in the transaction, so the previous row's
                // parameters must be cleared.
                _dbCommand.Parameters.Clear();
                _dbCommand.Parameters.AddRange(parameters.ToArray());
                _dbCommand.ExecuteNonQuery();
                success = true;


            }
            catch (Exception e)
            {
                // A failed row neither rolls back the transaction nor closes the connection; the
                // caller decides, using the false result and ExceptionMessage.
                _Exception = e.Message;
                success = false;
            }

            return success;

        }

        /// <summary>
        /// Formats Sql.RemoveExisingTextById with the table name and returns the rows affected. If
        /// the statement fails it returns 0 and shows the error to the user.
        /// </summary>
        public override int RemoveExistingById(string TableName)
        {
            int rowsAffected;
            ExecuteCommand(string.Format(Sql.RemoveExisingTextById, TableName), true, out rowsAffected);
            return rowsAffected;
        }

        /// <summary>
        /// Failures are silent apart from _Exception.
        /// </summary>
        public override void DropTable(string TableName)
        {
            int rowsAffected;

            ExecuteCommand(string.Format(Sql.DropTable, TableName), false, out rowsAffected);
        }


        /// <summary>
        /// Same pattern as RemoveExistingById, using Sql.CopyTemporaryTableText: returns the rows
        /// affected, or 0 with a message box on failure.
        /// </summary>
        public override int AddNewRecordsFromTemp(string TableName)
        {
            int rowsAffected;
            ExecuteCommand(string.Format(Sql.CopyTemporaryTableText, TableName), true, out rowsAffected);
            return rowsAffected;

        }

        /// <summary>
        /// Links the Access file through the ACE provider only, as RECORDSET0 selecting every row
        /// of TableName, with AVL_MONITOR as the table name and AUTOID as the id column. The linked
        /// point overlay is placed at the index read from MaxIndex. When the scan finds items, they
        /// are copied into a new internal overlay at the next index, MaxIndex is advanced, and the
        /// linked overlay is removed. Returns true whenever no call throws, including when the scan
        /// finds nothing.
        /// </summary>
        public override bool LoadTableAsOverlay(Desktop Sis, string TableName)
        {
            int err;
            bool success;

            string dataSource = string.Format("select * from {0}", TableName);
            string tableName = "AVL_MONITOR";
            string idCol = "AUTOID";
            int overlay = -1;
            try
            {
                Sis.DefineRecordset("RECORDSET0", "PROVIDER=Microsoft.ACE.OLEDB.12.0;Data Source="+_dbFilePath, dataSource, tableName, idCol, string.Empty);

                overlay = Sis.GetInt(Section.SystemSession, Item.None, "MaxIndex");

                Sis.CreateDbPointOverlay(overlay, "SELECTED_POINTS", "RECORDSET0", "GEOMETRY", 0, 1, -1, -1, -1, -1, 2000000);
 
                Sis.RefreshDataset(Sis.GetInt(Section.Overlay, overlay, "DataSetIdx"));
                int count = Sis.ScanOverlay("DB_QUERY_LIST", overlay, string.Empty, string.Empty);

                if (count > 0)
                {
                    // create an internal overlay
                    Sis.CreateInternalOverlay("DB_OVERLAY_LIST", overlay + 1);
                    Sis.SetInt(Section.SystemSession, Item.None, "MaxIndex", overlay + 1);

                    // copy/display the points from the linked database
                    Sis.CopyListItems("DB_QUERY_LIST");

                    // empty the query list
                    Sis.EmptyList("DB_QUERY_LIST");

                    // remove the original overlay
                    Sis.RemoveOverlay(overlay);

                 

                    // err holds the column count, so inserting at that index appends one column;
                    // e.g. NColumns 5 inserts at 5 and then renames column 5.
                    Sis.GetOverlaySchema(overlay, "_SCHEMA");
                    Sis.LoadSchema("_SCHEMA");
                    err = Sis.GetInt(Section.Schema, Item.None, "NColumns");
                    Sis.InsertSchemaColumn("New Field 1", err);
                    Sis.SetStr(Section.SchemaColumn, err, "Column Name", "new column");
                    Sis.StoreSchema("_SCHEMA");
                    Sis.SetOverlaySchema(overlay, "_SCHEMA");

                }

                success = true;


            }
            catch (Exception e)
            {
                _Exception = e.Message;
                success = false;
            }


            return success;

        }


        /// <summary>
        /// Assumes the query returns one row whose first column is an Int32; a failed query gives
        /// 0, and a different type throws.
        /// </summary>
        public override int CountRoadIds()
        {
            // Runs Sql.SelectRecordCountForJoin through GetDataTable, which has already shown any
            // failure.
            DataTable results = GetDataTable(Sql.SelectRecordCountForJoin);
            if (results == null)
            {
                return 0;
            }
            return (int)results.Rows[0][0];

        }

        /// <summary>
        /// Runs Sql.SelectDistinctRoadIdTable and returns null after a failure, which GetDataTable
        /// has already shown.
        /// </summary>
        public override DataTable GetSpeedDataTable()
        {
            return GetDataTable(Sql.SelectDistinctRoadIdTable);
        }

    
    }



}

/*
 * Builds a throwaway SQLite file under the user's roaming application data folder and keeps one
 * connection to it. Most caught errors are shown in a topmost message box rather than thrown.
 * ClassSQLiteDatabase holds the connection, a shared command reused by ExecuteNonQuery and
 * GetDataTable, and one transaction. DensityReportDatabase adds a schema for per-class event
 * counts and lengths, inserts rows, and sums them with no grouping, by main class, or by main and
 * sub class. It writes those totals to a grid or a CSV file. Calls open the connection when needed
 * and leave it open until Close or DeleteDatabase.
 */
using System;
using System.IO;
using System.Data;
using System.Data.SQLite;
using System.Globalization;
using System.Windows.Forms;

namespace riskModeller
{

    /// <summary>
    /// class for creating and managing an embedded SQLite database 
    /// </summary>
    public class ClassSQLiteDatabase
    {
        /// <summary>
        /// Stays null when the constructor cannot open the file, and DeleteDatabase sets it back to
        /// null.
        /// </summary>
        private SQLiteConnection _connection = null;
        private string _filename;
        /// <summary>
        /// Shared command reused by the plain ExecuteNonQuery and GetDataTable; readData disposes
        /// it and sets it to null, so the next caller builds a fresh one.
        /// </summary>
        private SQLiteCommand _command = null;
        /// <summary>
        /// Set by BeginTransaction and never cleared, so CommitTransaction and RollbackTransaction
        /// act on the most recent one.
        /// </summary>
        private SQLiteTransaction _transaction = null;

        /// <summary>
        /// creates a database with the given name in a subdirectory of the users roaming settings folder
        /// </summary>
        /// <param name="name"></param>
        public ClassSQLiteDatabase(string name)
        {
            // Create the data folder
            try
            {
                // The folder is the roaming ApplicationData path joined to the add-in's company
                // and title, separated by a space; CreateDirectory does nothing if the folder
                // already exists.
                string dataDirPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\\" + GisLinkAddIn.AssemblyInfo.Company + " " + GisLinkAddIn.AssemblyInfo.Title;
                System.IO.Directory.CreateDirectory(dataDirPath);
                _filename = dataDirPath + "\\" + name + ".sqlite";
                // A leftover file with the same name is removed so each instance starts with an
                // empty database.
                if (File.Exists(_filename))
                {
                    File.Delete(_filename);
                }

                SQLiteConnection conn = new SQLiteConnection();
                conn.ConnectionString = connectionString;
                try
                {
                    // SQLite creates the file on first open, so opening and closing once proves
                    // the file can be made; the connection is kept only when this succeeds, and it
                    // is left closed.
                    conn.Open();
                    conn.Close();
                    _connection = conn;
                }
                catch (Exception e)
                {
                    MessageBox.Show(new Form { TopMost = true }, string.Format("SQLite error encountered:\n{0}", _filename, e.Message), GisLinkAddIn.AssemblyInfo.Title,
                        MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
            catch (Exception e)
            {
                MessageBox.Show(new Form { TopMost = true }, string.Format("Unable to create data file {0}\n because\n{1}", _filename, e.Message), GisLinkAddIn.AssemblyInfo.Title,
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Open the connection to the database
        /// </summary>
        public void Open()
        {
            try
            {
                // Opens only when not already open, so repeated calls do nothing.
                if (_connection.State != ConnectionState.Open)
                {
                    _connection.Open();
                }
            }
            catch (Exception e)
            {
                MessageBox.Show(new Form { TopMost = true }, string.Format("Error opening connection:\n{0}", e.Message), GisLinkAddIn.AssemblyInfo.Title,
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Close the connection to the database
        /// </summary>
        public void Close()
        {
            try
            {
                if (_connection.State == ConnectionState.Open)
                {
                    _connection.Close();
                }
            }
            catch (Exception e)
            {
                MessageBox.Show(new Form { TopMost = true }, string.Format("Error closing connection:\n{0}", e.Message), GisLinkAddIn.AssemblyInfo.Title,
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Runs a statement through the shared command, opening the connection first if needed; the
        /// connection stays open afterwards, and a failure is shown rather than thrown, so the
        /// caller is not told whether it ran.
        /// </summary>
        public void ExecuteNonQuery(string sqlStatement)
        {
            try
            {
                if (_connection.State != ConnectionState.Open)
                {
                    _connection.Open();
                }
                // Created on first use and kept, so consecutive calls reuse one command object.
                if(_command == null)
                {
                    _command = new SQLiteCommand(_connection);
                }
                _command.CommandText = sqlStatement;
                _command.ExecuteNonQuery();
            }
            catch (Exception e)
            {
                MessageBox.Show(new Form { TopMost = true }, string.Format("Error executing statement:\n{0}\n{1}", e.Message, sqlStatement), GisLinkAddIn.AssemblyInfo.Title,
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Executes a statement with the given parameter values
        /// </summary>
        public void ExecuteNonQuery(string sqlStatement, params SQLiteParameter[] parameters)
        {
            try
            {
                if (_connection.State != ConnectionState.Open)
                {
                    _connection.Open();
                }
                // A separate command for each call keeps these parameters off the shared command;
                // it is disposed here while the connection stays open.
                using (SQLiteCommand command = new SQLiteCommand(sqlStatement, _connection))
                {
                    command.Parameters.AddRange(parameters);
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception e)
            {
                MessageBox.Show(new Form { TopMost = true }, string.Format("Error executing statement:\n{0}\n{1}", e.Message, sqlStatement), GisLinkAddIn.AssemblyInfo.Title,
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Deletes the contents of the database and the file from the user folder
        /// </summary>
        public void DeleteDatabase()
        {
            try
            {
                // The command and connection are released before the file is deleted, since an
                // open connection can keep the file in use and make the delete fail.
                if (_command != null) { _command.Dispose(); }
                if (_connection.State == ConnectionState.Open)
                {
                    _connection.Close();
                }
                _connection.Dispose();
                _command = null;
                _connection = null;
                // A failed delete is ignored and leaves _filename set; a successful one clears it.
                try
                {
                    File.Delete(_filename);
                    _filename = null;
                }
                catch (Exception ) { }
            }
            catch (Exception e)
            {
                MessageBox.Show(new Form { TopMost = true }, string.Format("Error deleteing database:\n{0}", e.Message), GisLinkAddIn.AssemblyInfo.Title,
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

        }

        /// <summary>
        /// string to use to open a connection to the database
        /// </summary>
        public string connectionString
        {
            // Built from _filename on each read, so after a successful DeleteDatabase the data
            // source is empty.
            get { return string.Format("Data Source = {0};", _filename); }
        }

        /// <summary>
        /// the connection object used by this instance of the ClassSQLiteDatabase to connect to the database
        /// </summary>
        public SQLiteConnection Connection
        {
            get { return _connection; }
            set { _connection = value; }
        }

        /// <summary>
        /// the command object used when working with the database if used
        /// </summary>
        public SQLiteCommand Command
        {
            get { return _command; }
            set { _command = value; }
        }

        /// <summary>
        /// The filename of the database
        /// </summary>
        public string Filename
        {
            get { return _filename; }
        }

        /// <summary>
        /// Begin a new transaction
        /// </summary>
        public void BeginTransaction()
        {
            // Needs Connection to exist and already be open, for example after Open or any method
            // that opens it.
            _transaction = Connection.BeginTransaction(IsolationLevel.ReadCommitted);
        }

        /// <summary>
        /// Commit the current transaction
        /// </summary>
        public void CommitTransaction()
        {
            _transaction.Commit();
        }

        /// <summary>
        /// Cancel the current transaction
        /// </summary>
        public void RollbackTransaction()
        {
            _transaction.Rollback();
        }

        /// <summary>
        /// Gets a DataTable which can then be used as a DataSource
        /// </summary>
        public DataTable GetDataTable(string sqlStatement)
        {
            // Returns the loaded table, or null after showing the error when opening or the query
            // fails.
            DataTable dt = new DataTable();
            try
            {
                if (_connection.State != ConnectionState.Open)
                {
                    _connection.Open();
                }
                if (_command == null)
                {
                    _command = new SQLiteCommand(_connection);
                }
                _command.CommandText = sqlStatement;
                _command.CommandType = CommandType.Text;
                // Zero removes the time limit, so long queries are not cut off.
                _command.CommandTimeout = 0;

                SQLiteDataReader reader = _command.ExecuteReader();
                // Load copies every row and column from the reader into the table before the
                // reader is closed.
                dt.Load(reader);
                reader.Close();
            }
            catch (Exception e)
            {
                dt = null;
                MessageBox.Show(new Form { TopMost = true }, string.Format("Error executing statement:\n{0}\n{1}", e.Message, sqlStatement), GisLinkAddIn.AssemblyInfo.Title, 
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            return dt;
        }
    }

    /// <summary>
    /// Adds the event-density schema to the base database, whose constructor has already deleted
    /// and recreated the file.
    /// </summary>
    public class DensityReportDatabase : ClassSQLiteDatabase
    {

        public DensityReportDatabase(string name) : base(name)
        {
            try
            {
                // Opens through Connection directly; if the base constructor could not keep a
                // connection, the failure lands in the catch below.
                Connection.Open();
                SQLiteCommand command = new SQLiteCommand(Connection);
                // tblLinkSnaps gets one row per inserted record; MainClass and SubClass may be
                // NULL, while Snaps and Length may not.
                command.CommandText = "CREATE TABLE tblLinkSnaps (MainClass TEXT, SubClass TEXT, Snaps INTEGER NOT NULL, Length DOUBLE NOT NULL);";
                command.ExecuteNonQuery();
                // tblParameters is keyed by ParameterName, so each name can appear only once.
                command.CommandText = "CREATE TABLE tblParameters (ParameterName TEXT, ParameterValue TEXT, PRIMARY KEY (ParameterName));";
                command.ExecuteNonQuery();
                command.CommandText = "CREATE INDEX tblLinkSnaps_MainClass ON tblLinkSnaps (MainClass);";
                command.ExecuteNonQuery();
                command.CommandText = "CREATE INDEX tblLinkSnaps_SubClass ON tblLinkSnaps (SubClass);";
                command.ExecuteNonQuery();
                command.CommandText = "CREATE INDEX tblLinkSnaps_Snaps ON tblLinkSnaps (Snaps);";
                command.ExecuteNonQuery();
                command.CommandText = "CREATE INDEX tblLinkSnaps_Length ON tblLinkSnaps (Length);";
                command.ExecuteNonQuery();
                command.CommandText = "INSERT INTO tblParameters VALUES ( 'Version', '1');";
                command.ExecuteNonQuery();
                command.Dispose();
                // Turning syncing off and keeping the journal in memory speed up the inserts that
                // follow, at the cost of durability. Both run through the base ExecuteNonQuery,
                // which creates the shared command.
                ExecuteNonQuery("PRAGMA synchronous=OFF;");
                ExecuteNonQuery("PRAGMA  journal_mode = MEMORY;");
            }
            catch (Exception e)
            {
                MessageBox.Show(new Form { TopMost = true }, string.Format("SQLite error encountered:\n{0}", Filename, e.Message), GisLinkAddIn.AssemblyInfo.Title,
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

        }

        /// <summary>
        /// Picks one of three inserts. A blank MainClass stores only Snaps and Length and leaves
        /// both classes NULL, even when SubClass is given. A blank SubClass stores MainClass
        /// without SubClass. Values go in as parameters, so class names are never spliced into the
        /// SQL.
        /// </summary>
        public void InsertLinkSnapRecord(string MainClass, string SubClass, int Snaps, double Length) 
        {
            if (string.IsNullOrWhiteSpace(MainClass))
                ExecuteNonQuery("INSERT INTO tblLinkSnaps (Snaps, Length) VALUES (@Snaps,@Length);",
                    new SQLiteParameter("@Snaps", Snaps), new SQLiteParameter("@Length", Length)); 
            else if (string.IsNullOrWhiteSpace(SubClass))
                ExecuteNonQuery("INSERT INTO tblLinkSnaps (MainClass, Snaps, Length) VALUES (@MainClass,@Snaps,@Length);",
                    new SQLiteParameter("@MainClass", MainClass), new SQLiteParameter("@Snaps", Snaps), new SQLiteParameter("@Length", Length));
            else
                ExecuteNonQuery("INSERT INTO tblLinkSnaps (MainClass, SubClass, Snaps, Length) VALUES (@MainClass,@SubClass,@Snaps,@Length);", 
                    new SQLiteParameter("@MainClass", MainClass), new SQLiteParameter("@SubClass", SubClass),
                    new SQLiteParameter("@Snaps", Snaps), new SQLiteParameter("@Length", Length));
        }

        public void PopulateDataGridView(DataGridView dgv, string MainClass, string Subclass, string Units)
        {
            readData(dgv, null, MainClass, Subclass, Units);
        }

        public void ExportCsv(string CsvFilename, string MainClass, string Subclass, string Units)
        {
            readData(null, CsvFilename, MainClass, Subclass, Units);
        }

        /// <summary>
        /// Shared worker for both outputs: a non-null grid gets rows and a non-null file name gets
        /// CSV lines. Grid columns are used by position: 0 main class, 1 sub class, 2 length, 3
        /// events, 4 per unit.
        /// </summary>
        private void readData(DataGridView dgv, string CsvFilename, string MainClass, string Subclass, string Units)
        {
            StreamWriter csvWriter = null;

            if (CsvFilename != null )
            {
                // If the file cannot be created, the error is shown and the grid, if any, is still
                // filled.
                try { csvWriter = new StreamWriter(CsvFilename); }
                catch (Exception e)
                {
                    MessageBox.Show(new Form { TopMost = true }, string.Format("Error exporting to csv:\n{0}", e.Message), GisLinkAddIn.AssemblyInfo.Title,
            MessageBoxButtons.OK, MessageBoxIcon.Error);
                    csvWriter = null;
                }
            }

            // Factor applied to the summed Length: 0.001 by default, or 0.000621371 when Units
            // starts with MILE in any case. With factor 0.001, lengths summing to 5000 and 20
            // snaps give Length 5 and 4 per unit.
            double Convert = 0.001;
            // Units must not be null, since ToUpper is called on it.
            if (Units.ToUpper().StartsWith("MILE")) Convert = 0.000621371;

            if (dgv != null) dgv.Columns[4].HeaderText = "Per " + Units;
            string sql = null;
            // The grouping depends on which names are given. With no MainClass, everything is
            // summed into one row; with no Subclass, rows are grouped by MainClass; with both, by
            // MainClass and SubClass. The names only label headers and are not used as filters.
            if (string.IsNullOrWhiteSpace(MainClass))
            {
                // InvariantCulture keeps a period as the factor's decimal point in the SQL. The
                // division is done in real arithmetic, and a zero total length gives NULL. On an
                // empty table this ungrouped query still returns one row of NULLs.
                sql =string.Format(CultureInfo.InvariantCulture, "SELECT Sum(Snaps) As Snaps, Sum(Length)*{0} As Length, Sum(Snaps)/(Sum(Length)*{0}) as SnapsPerUnit, '' As MainClass, '' As SubClass  FROM tblLinkSnaps", Convert);
                if (csvWriter != null) { csvWriter.WriteLine("Length,Events,Events per " + Units); }
                if (dgv != null)
                {
                    dgv.Columns[0].Visible = false;
                    dgv.Columns[1].Visible = false;
                }
            }
            else if (string.IsNullOrWhiteSpace(Subclass))
            {
                sql = string.Format(CultureInfo.InvariantCulture, "SELECT Sum(Snaps) As Snaps, Sum(Length)*{0} As Length, Sum(Snaps)/(Sum(Length)*{0}) as SnapsPerUnit, MainClass, '' As SubClass  FROM tblLinkSnaps group by MainClass", 
                    Convert);
                if (csvWriter != null) { csvWriter.WriteLine(MainClass + ",Length,Events,Events per " + Units); }
                if (dgv != null)
                {
                    dgv.Columns[0].HeaderText = MainClass;
                    dgv.Columns[1].Visible = false;
                }
            }
            else
            {
                sql = string.Format(CultureInfo.InvariantCulture, "SELECT Sum(Snaps) As Snaps, Sum(Length)*{0} As Length, Sum(Snaps)/(Sum(Length)*{0}) as SnapsPerUnit, MainClass, SubClass  FROM tblLinkSnaps group by MainClass, SubClass", 
                    Convert);
                if (csvWriter != null) { csvWriter.WriteLine(MainClass + "," + Subclass + ",Length,Events,Events per " + Units); }
                if (dgv != null)
                {
                    dgv.Columns[0].HeaderText = MainClass;
                    dgv.Columns[1].HeaderText = Subclass;
                }
            }

            // This open is not inside a try, so a failure here reaches the caller.
            if (Connection.State != ConnectionState.Open)
            {
                Connection.Open();
            }
            if (Command == null)
            {
                Command = new SQLiteCommand(Connection);
            }
            Command.CommandText = sql;

            SQLiteDataReader r = null;
            // On failure, the CSV file, if any, is closed and nothing is written to either output.
            try { r = Command.ExecuteReader(); }
            catch (Exception e)
            {
                MessageBox.Show(new Form { TopMost = true }, string.Format("Error executing statement:\n{0}\n{1}", e.Message, sql), GisLinkAddIn.AssemblyInfo.Title,
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
                if (csvWriter != null) csvWriter.Close();
                return;
            }


            // Reader columns are 0 Snaps, 1 Length, 2 SnapsPerUnit, 3 MainClass and 4 SubClass;
            // they fill grid cells 3, 2, 4, 0 and 1.
            if (r.HasRows)
            {
                while (r.Read())
                {
                    if (dgv != null)
                    {
                        // The index is read before Add, so it points at the row about to be added.
                        int index = dgv.Rows.Count;
                        DataGridViewRow row = new DataGridViewRow();
                        dgv.Rows.Add(row);
                        if (!string.IsNullOrWhiteSpace(MainClass)) dgv.Rows[index].Cells[0].Value = r[3];
                        if (!string.IsNullOrWhiteSpace(Subclass)) dgv.Rows[index].Cells[1].Value = r[4];
                        dgv.Rows[index].Cells[2].Value = r[1];
                        dgv.Rows[index].Cells[3].Value = r[0];
                        dgv.Rows[index].Cells[4].Value = r[2];
                    }
                    if (csvWriter != null)
                    {
                        // Each CSV row puts the class columns first, then Length, events and per
                        // unit, matching the header written above; values are written unquoted.
                        if (string.IsNullOrWhiteSpace(MainClass))
                            csvWriter.WriteLine(string.Format(CultureInfo.InvariantCulture, "{0},{1},{2}",r[1],r[0],r[2]));
                        else if (string.IsNullOrWhiteSpace(Subclass))
                            csvWriter.WriteLine(string.Format(CultureInfo.InvariantCulture, "{3},{0},{1},{2}", r[1], r[0], r[2], r[3]));
                        else
                            csvWriter.WriteLine(string.Format(CultureInfo.InvariantCulture, "{3},{4},{0},{1},{2}", r[1], r[0], r[2], r[3], r[4]));
                    }

                }
            }
            r.Close();
            // The shared command is disposed and cleared so later base calls create a new one; the
            // connection is left open.
            Command.Dispose();
            Command = null;

            if (csvWriter != null)
            {
                csvWriter.Close();
                csvWriter.Dispose();
            }
        }
    }
}

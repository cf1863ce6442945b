using System;
using System.Data;
using System.Data.SQLite;
using System.Security.Permissions;
using System.IO;
using System.Windows.Forms;
using System.Reflection;
using Talbenor.SIS.GisLink.Library;
using GisLinkAddIn;
using System.Runtime.InteropServices;
using System.Globalization;

namespace Talbenor.RiskModeller
{
    /// <summary>
    /// SQLite database class
    /// </summary>
    public class ClassSQLiteDatabase
    {
        /// <summary>
        /// The database SQLite Connection object
        /// </summary>
        private SQLiteConnection dc;

        /// <summary>
        /// Database filename
        /// </summary>
        private string dd;

        /// <summary>
        /// Database Command object
        /// </summary>
        private SQLiteCommand de;

        /// <summary>
        /// Database Transaction object
        /// </summary>
        private SQLiteTransaction df;

        /// <summary>
        /// Helper function to load native Dlls. Note that a custom is needed rather than
        /// using Talbenor.SIS.GisLink.Library.Desktop.LoadDll() because an additional native
        /// DLL (SQLite.Interop.DLL) needs to be loaded as a dependency of the SQLite ADO.NET
        /// DLL (System.Data.SQLite.DLL). Calling AddDllDirectory() to add the GisLink bin
        /// manually doesn't work for some reason.
        /// </summary>
        [DllImport("kernel32.dll", CharSet = CharSet.Auto, SetLastError = true)]
        static extern IntPtr LoadLibrary(string lpFileName);

        /// <summary>
        /// Basic constructor
        /// </summary>
        /// <param name="name">Name of the database</param>
        /// <param name="_sis">GisLink Desktop interface</param>
        public ClassSQLiteDatabase(string name, Talbenor.SIS.GisLink.Library.Desktop _sis)
        {
            // The database lives in a per-window, per-process folder under the user's application
            // data, so each open GIS window gets its own file, and a second instance does not
            // clash with the first.
            try
            {
                int window_id, process_id;

                window_id = _sis.GetInt(TalbenorSISValueType.RuntimeGetGISData, 0, "WindowID");
                process_id = _sis.GetInt(TalbenorSISValueType.RuntimeGetGISData, 0, "ProcessID");

                string directory = string.Format(@"{0}\Talbenor\RiskModeller\{1}\{2}", Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), window_id, process_id);

                //Try and create the directory if it doesnt exist
                Directory.CreateDirectory(directory);

                // The file is always recreated empty. Any earlier contents under the same name in
                // this folder are deleted before the connection is built.
                dd = directory + @"\" + name + ".sqlite";

                //Delete the file if it exists and create a new one
                if (File.Exists(dd))
                    File.Delete(dd);

                //Load the SQLite Interop DLL depending on x86 or x64 architecture             
                LoadSqliteInteropDLL();

                // The connection is opened and closed once as a probe, so that a bad path or a
                // missing native library shows up here rather than on the first query. The
                // connection is only kept if the probe succeeds, so dc stays null after a failure
                // and every later method that touches dc will throw.
                SQLiteConnection DatabaseConnection = new SQLiteConnection();
                DatabaseConnection.ConnectionString = this.connectionString;

                try
                {
                    DatabaseConnection.Open();
                    DatabaseConnection.Close();

                    dc = DatabaseConnection;
                }
                catch (Exception ex)
                {
                    // Show message to user so that active dialogs can be closed to
                    // allow focus to return to Gis.exe main window.
                    MessageBox.Show(new Form() { TopMost = true }, string.Format(Messages.DatabaseCreationFailed, dd, ex.Message), AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
            catch (Exception ex)
            {
                // Show message to user so that active dialogs can be closed to
                // allow focus to return to Gis.exe main window.
                MessageBox.Show(new Form() { TopMost = true }, string.Format(Messages.DatabaseAccessFailed, dd, ex.Message), AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Load the SQLite Interop DLL depending on x86 or x64 architecture
        /// </summary>
        private void LoadSqliteInteropDLL()
        {
            // DLL relative path based upon package structure (AddInHost copies dependencies to a sub folder with the same name as the add-in).
            string folderPath = Utils.GetFolderFromFileName(Assembly.GetExecutingAssembly().Location);

            // folderPath is used as it stands and the names are appended directly, so it must
            // already end with a directory separator. The architecture-specific sub folder and
            // "SQLite.Interop.dll" are appended to form the path, and the library is loaded
            // only if that file exists.
            string sqliteInteropPath = folderPath;
            if (Environment.Is64BitProcess)
            {
                sqliteInteropPath += @"x64\";
            }
            else
            {
                sqliteInteropPath += @"x86\";
            }

            sqliteInteropPath += @"SQLite.Interop.dll";

            if (File.Exists(sqliteInteropPath))
            {
                // The return value is ignored. A failed load is silent here and only surfaces when
                // the connection is first opened.
                LoadLibrary(sqliteInteropPath);
            }
        }


        /// <summary>
        /// Opening is idempotent, so callers can call Open before every use without tracking state.
        /// </summary>
        public void Open()
        {
            try
            {
                //already open so do nothing if tryint to open agiain
                if (dc.State != System.Data.ConnectionState.Open)
                    dc.Open();
            }
            catch (Exception ex)
            {
                // Show message to user so that active dialogs can be closed to
                // allow focus to return to Gis.exe main window.
                MessageBox.Show(new Form() { TopMost = true }, string.Format(Messages.DatabaseConnectionFailed, ex.Message), AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }


        /// <summary>
        /// Close the database
        /// </summary>
        public void Close()
        {
            try
            {
                if (dc.State == System.Data.ConnectionState.Open)
                    dc.Close();
            }
            catch (Exception ex)
            {
                // Show message to user so that active dialogs can be closed to
                // allow focus to return to Gis.exe main window.
                MessageBox.Show(new Form() { TopMost = true }, string.Format(Messages.DatabaseCloseFailed, ex.Message), AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }


        /// <summary>
        /// Function to execute a SQL statement
        /// </summary>
        /// <param name="sqlStatement">SQL statement text</param>
        public void ExecuteNonQuery(string sqlStatement)
        {
            // Errors are reported to the user and swallowed, so callers get no indication that the
            // statement failed.
            try
            {
                //if already open then do nothing
                if (dc.State != System.Data.ConnectionState.Open)
                    dc.Open();

                //Create SQL command if it doesn't already exist                
                if (de == null)
                    de = new SQLiteCommand(dc);

                //Execute the SQL script
                de.CommandText = sqlStatement;
                // One shared command object is reused for every statement, so calls must not
                // overlap with a reader still open on it.
                de.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                // Show message to user so that active dialogs can be closed to
                // allow focus to return to Gis.exe main window.
                MessageBox.Show(new Form() { TopMost = true }, string.Format(Messages.DatabaseExecuteFailed, ex.Message, sqlStatement), AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }


        /// <summary>
        /// Function to close and delete the database
        /// </summary>
        public void DeleteDatabase()
        {
            // The command is disposed before the connection is closed. dc must not be null here,
            // otherwise the null dereference is reported through the outer message box.
            try
            {
                if (de != null)
                    de.Dispose();

                if (dc.State == System.Data.ConnectionState.Open)
                    dc.Close();

                dc.Dispose();

                de = null;
                dc = null;

                // A failure to delete the file is ignored, and dd then keeps the old path.
                try
                {
                    File.Delete(dd);

                    dd = null;
                }
                catch (Exception) { }
            }
            catch (Exception ex)
            {
                // Show message to user so that active dialogs can be closed to
                // allow focus to return to Gis.exe main window.
                MessageBox.Show(new Form() { TopMost = true }, string.Format(Messages.DatabaseDeleteFailed, ex.Message), AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }


        /// <summary>
        /// Public string value for the connection string
        /// </summary>
        public string connectionString
        {
            get
            {
                // This reads dd at call time, so it must be read after dd is set in the
                // constructor.
                return string.Format(@"data source={0}", dd);
            }
        }


        /// <summary>
        /// Public SQLiteConnection object
        /// </summary>
        public SQLiteConnection Connection
        {
            get { return dc; }
            set { dc = value; }
        }


        /// <summary>
        /// Public SQLiteCommand object
        /// </summary>
        public SQLiteCommand Command
        {
            get { return de; }
            set { de = value; }
        }


        /// <summary>
        /// Public database filename
        /// </summary>
        public string Filename
        {
            get { return dd; }
        }


        /// <summary>
        /// Function to begin a DB transaction
        /// </summary>
        public void BeginTransaction()
        {
            // This needs an open connection and leaves df set. Commit and Rollback throw if no
            // transaction was begun.
            df = Connection.BeginTransaction(IsolationLevel.ReadCommitted);
        }


        /// <summary>
        /// Function to commit a DB transaction
        /// </summary>
        public void CommitTransaction()
        {
            df.Commit();
        }


        /// <summary>  
        /// Function to roll back a DB transaction
        /// </summary>
        public void RollbackTransaction()
        {
            df.Rollback();
        }


        /// <summary>
        /// Function to get a DataTable of results from a SQL query
        /// </summary>
        /// <param name="sqlStatement">SQL statement</param>
        /// <returns>Data table object</returns>
        public DataTable GetDataTable(string sqlStatement)
        {
            DataTable dt = new DataTable();

            try
            {
                if (dc.State != System.Data.ConnectionState.Open)
                    dc.Open();

                //Create SQL command if it doesn't already exist                
                if (de == null)
                    de = new SQLiteCommand(dc);

                //Execute the SQL script
                de.CommandText = sqlStatement;

                de.CommandType = CommandType.Text;
                // A timeout of zero lets a long query run without a time limit.
                de.CommandTimeout = 0;

                SQLiteDataReader dr = de.ExecuteReader();
                dt.Load(dr);

                dr.Close();
            }
            catch (Exception ex)
            {
                // On failure the method returns null rather than an empty table, so callers must
                // check for null.
                dt = null;

                // Show message to user so that active dialogs can be closed to
                // allow focus to return to Gis.exe main window.
                MessageBox.Show(new Form() { TopMost = true }, string.Format(Messages.DatabaseExecuteFailed, ex.Message, sqlStatement), AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

            return dt;
        }
    }

    /// <summary>
    /// Class DensityReportDatabase holds the data for the network density report
    /// </summary>
    public class DensityReportDatabase : ClassSQLiteDatabase
    {
        /// <summary>
        /// Default constructor
        /// </summary>
        /// <param name="name">Name of the database</param>
        /// <param name="_sis">GisLink Desktop interface</param>
        public DensityReportDatabase(string name, Talbenor.SIS.GisLink.Library.Desktop _sis) : base(name, _sis)
        {
            // The connection is opened directly rather than through Open, so a null connection
            // from a failed base constructor throws here and is reported as a creation failure.
            try
            {
                //Create the tables if they don't already exist
                Connection.Open();

                SQLiteCommand command = new SQLiteCommand(Connection);

                command.CommandText = "CREATE TABLE IF NOT EXISTS LINKSNAP<T>=TABLE";
                command.ExecuteNonQuery();
                command.CommandText = "CREATE TABLE IF NOT EXISTS LINKSNAP<S>=ATTRIBUTE";
                command.ExecuteNonQuery();
                command.CommandText = "CREATE TABLE IF NOT EXISTS LINKSNAP<S>=DENSITY";
                command.ExecuteNonQuery();
                command.CommandText = "CREATE TABLE IF NOT EXISTS LINKSNAP<S>=LENGTH";
                command.ExecuteNonQuery();
                command.CommandText = "CREATE INDEX IF NOT EXISTS IDX1 ON LINKSNAP<P>ATTRIBUTE<E> <L>ATTRIBUTE<C> <M>ATTRIBUTE<W>";
                command.ExecuteNonQuery();
                command.CommandText = "CREATE INDEX IF NOT EXISTS IDX2 ON LINKSNAP<P>DENSITY<E> <L>DENSITY<C> <M>DENSITY<W>";
                command.ExecuteNonQuery();
                command.CommandText = "CREATE INDEX IF NOT EXISTS IDX3 ON LINKSNAP<P>LENGTH<E> <L>LENGTH<C> <M>LENGTH<W>";
                command.ExecuteNonQuery();

                command.Dispose();

                //Insert 2 records for network data
                this.ExecuteNonQuery(@"INSERT INTO LINKSNAP(ATTRIBUTE,DENSITY,LENGTH) VALUES('NETWORK','0','0')");
                this.ExecuteNonQuery(@"INSERT INTO LINKSNAP(ATTRIBUTE,DENSITY,LENGTH) VALUES('NETWORK','0','0')");
            }
            catch (Exception ex)
            {
                // Show message to user so that active dialogs can be closed to
                // allow focus to return to Gis.exe main window.
                MessageBox.Show(new Form() { TopMost = true }, string.Format(Messages.DatabaseCreationFailed, Filename, ex.Message), AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

            return;
        }



        /// <summary>
        /// Function to insert a link snap record
        /// </summary>
        /// <param name="MainClass">Link attribute main class</param>
        /// <param name="SubClass">Link attribute sub class</param>
        /// <param name="Snaps">Number of snaps (=network density count)</param>
        /// <param name="Length">Length of links</param>
        public void InsertLinkSnapRecord(string MainClass, string SubClass, int Snaps, double Length)
        {
            // With no main class the row is stored under 'NETWORK'. Single quotes in class names
            // are doubled so that they stay inside the SQL string literal. For example, O'Hare
            // becomes O''Hare.
            if (string.IsNullOrWhiteSpace(MainClass))
                this.ExecuteNonQuery(string.Format(CultureInfo.InvariantCulture, @"INSERT INTO LINKSNAP(ATTRIBUTE,DENSITY,LENGTH) VALUES('NETWORK','{0}','{1}')", Snaps, Length));
            else if (string.IsNullOrWhiteSpace(SubClass))
                this.ExecuteNonQuery(string.Format(CultureInfo.InvariantCulture, @"INSERT INTO LINKSNAP(ATTRIBUTE,DENSITY,LENGTH) VALUES('{0}','{1}','{2}')", MainClass.Replace(@"'", @"''"), Snaps, Length));
            else
                this.ExecuteNonQuery(string.Format(CultureInfo.InvariantCulture, @"INSERT INTO LINKSNAP(ATTRIBUTE,SUBATTRIBUTE,DENSITY,LENGTH) VALUES('{0}','{1}','{2}','{3}')", MainClass.Replace(@"'", @"''"), SubClass.Replace(@"'", @"''"), Snaps, Length));
            return;
        }

        /// <summary>
        /// Populate a DataGridView with DB results
        /// </summary>
        /// <param name="dgv">DataGridView</param>
        /// <param name="MainClass">Attribute main class</param>
        /// <param name="Units">Distance units (metres or miles)</param>
        public void PopulateDataGridView(DataGridView dgv, string MainClass, string Subclass, string Units)
        {
            populateDataGridView_impl(dgv, null, MainClass, Subclass, Units);

            return;
        }

        /// <summary>
        /// Export network density report to a CSV file
        /// </summary>
        /// <param name="CsvFilename">Output csv filename</param>
        /// <param name="MainClass">Attribute main class</param>
        /// <param name="Units">Distance units (metres or miles)</param>
        public void ExportCsv(string CsvFilename, string MainClass, string Subclass, string Units)
        {
            populateDataGridView_impl(null, CsvFilename, MainClass, Subclass, Units);

            return;
        }

        void populateDataGridView_impl(DataGridView dgv, string CsvFilename, string MainClass, string Subclass, string Units)
        {
            SQLiteDataReader dataReader;
            StreamWriter sw = null;
            int rowIndex;
            double multiplier;
            string query;

            if (CsvFilename != null)
            {
                //Try and open a file for writing
                try
                {
                    sw = new StreamWriter(CsvFilename);
                }
                catch (Exception ex)
                {
                    // Show message to user so that active dialogs can be closed to
                    // allow focus to return to Gis.exe main window.
                    MessageBox.Show(new Form() { TopMost = true }, string.Format(Messages.ReportExportFailed, ex.Message), AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    sw = null;
                }
            }

            // This is the factor applied on top of LENGTH/1000. Any Units text not starting with
            // "MILES" (case-insensitive) uses 0.001.
            multiplier = 0.001;

            if (Units.ToUpper().StartsWith(@"MILES"))
                multiplier = 0.000621371;

            //Rename the length column header, eg "Length (m)"                
            if (dgv != null)
                dgv.Columns[4].HeaderText = Messages.ColumnLengthOf + Units;

            query = null;
            if (string.IsNullOrWhiteSpace(MainClass))
            {
                // Every query reads the whole table and sorts it by DENSITY. The selected columns
                // differ in each branch, so the reader indexes used below depend on which branch
                // ran.
                query = string.Format(CultureInfo.InvariantCulture, @"SELECT DENSITY, LENGTH/1000 *{0} AS LEN FROM LINKSNAP ORDER BY DENSITY ASC", multiplier);

                if (sw != null)
                    sw.WriteLine(string.Format("GisRiskLINK network density report;;;\nLink attribute;{0}", Units));

                if (dgv != null)
                {
                    //Hide the first two columns
                    dgv.Columns[0].Visible = false;
                    dgv.Columns[1].Visible = false;
                }
            }
            else if (string.IsNullOrWhiteSpace(Subclass))
            {
                query = string.Format(CultureInfo.InvariantCulture, @"SELECT DENSITY, LENGTH/1000 *{0} AS LEN, ATTRIBUTE FROM LINKSNAP ORDER BY DENSITY ASC", multiplier);

                if (sw != null)
                    sw.WriteLine(string.Format("GisRiskLINK network density report;;;\nLink attribute;{0}\n{1}", Units, MainClass));

                if (dgv != null)
                {
                    //Name the attribute column and hide the sub-attribute column
                    dgv.Columns[0].HeaderText = MainClass;
                    dgv.Columns[1].Visible = false;
                }
            }
            else
            {
                query = string.Format(CultureInfo.InvariantCulture, @"SELECT DENSITY, SUBATTRIBUTE, LENGTH/1000 *{0} AS LEN, ATTRIBUTE FROM LINKSNAP ORDER BY DENSITY ASC", multiplier);

                if (sw != null)
                    sw.WriteLine(string.Format("GisRiskLINK network density report;;;\nLink Attribute;{0}\n{1};{2}", Units, MainClass, Subclass));

                if (dgv != null)
                {
                    //Name the attribute and sub-attribute columns
                    dgv.Columns[0].HeaderText = MainClass;
                    dgv.Columns[1].HeaderText = Subclass;
                }
            }

            // Uses the shared Command, which is disposed and cleared at the end of this method, so
            // the next call creates a new one.
            if (Connection.State != System.Data.ConnectionState.Open)
                Connection.Open();

            //Create SQL command if it doesn't already exist                
            if (Command == null)
                Command = new SQLiteCommand(Connection);

            //Execute the SQL script
            Command.CommandText = query;
            dataReader = null;
            // An exception here is reported to the user, the writer is closed and the method returns.
            try
            {
                dataReader = Command.ExecuteReader();
            }
            catch (Exception ex)
            {
                // Show message to user so that active dialogs can be closed to
                // allow focus to return to Gis.exe main window.
                MessageBox.Show(new Form() { TopMost = true }, string.Format(Messages.DatabaseExecuteFailed, ex.Message, query), AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Error);
                if (sw != null)
                    sw.Close();
                return;
            }

            if (dataReader.HasRows == true)
            {
                while (dataReader.Read() == true)
                {
                    if (dgv != null)
                    {
                        //Create a new row in the table
                        rowIndex = dgv.Rows.Count;

                        // rowIndex is taken from the row count before the add, so it is the index
                        // of the newly added row.
                        DataGridViewRow dr = new DataGridViewRow();
                        dgv.Rows.Add(dr);

                        if (string.IsNullOrWhiteSpace(MainClass) == false)
                            dgv.Rows[rowIndex].Cells[0].Value = dataReader[3];

                        if (string.IsNullOrWhiteSpace(Subclass) == false)
                            dgv.Rows[rowIndex].Cells[1].Value = dataReader[4];

                        dgv.Rows[rowIndex].Cells[2].Value = dataReader[1];
                        dgv.Rows[rowIndex].Cells[3].Value = dataReader[0];
                        dgv.Rows[rowIndex].Cells[4].Value = dataReader[2];
                    }

                    if (sw != null)
                    {
                        if (string.IsNullOrWhiteSpace(MainClass))
                            sw.WriteLine(string.Format("{0};{1};{2}", dataReader[1], dataReader[0], dataReader[2]));
                        else if (string.IsNullOrWhiteSpace(Subclass))
                            sw.WriteLine(string.Format("{0};{1};{2};{3}", dataReader[1], dataReader[0], dataReader[2], dataReader[3]));
                        else
                            sw.WriteLine(string.Format("{0};{1};{2};{3};{4}", dataReader[1], dataReader[0], dataReader[2], dataReader[3], dataReader[4]));
                    }
                }
            }

            dataReader.Close();
            Command.Dispose();
            Command = null;

            if (sw != null)
            {
                sw.Close();
                sw.Dispose();
            }
        }
    }
}

/*
 * Connects to an Access database file over OLE DB, probing the ACE provider first and the JET
 * provider second by opening and closing the connection. Whichever succeeds is kept for
 * ClassDatabase.RunQuery; if the file is missing or both fail, a message is shown and Connection
 * is left null.
 */
using System.Data.Common;
using System.Data.OleDb;
using System.IO;
using System.Windows.Forms;
using Talbenor.SIS.GisLink.Library;

namespace Talbenor.RoutesToSchool
{
    public class ClassDbAccess : ClassDatabase
    {
        #region Private variables

        private string strFileName;
        private string strConnection;
        private OleDbConnection cnn;

        #endregion

        #region Public Properties

        public override DbConnection Connection
        {
            get { return this.cnn; }
        }

        public override bool CaseSensitive
        {
            get { return false; }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Callers should check Connection for null after construction, because RunQuery creates
        /// its command on it.
        /// </summary>
        public ClassDbAccess(string fileName, Desktop Sis)
        {
            this.strFileName = fileName;
            if (File.Exists(this.strFileName))
            {
                this.strConnection = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + this.strFileName;      //  ACE driver
                this.cnn = new OleDbConnection(this.strConnection);
                try
                {
                    // Open then Close only tests the provider; RunQuery opens the connection again
                    // for each query.
                    this.cnn.Open();
                    this.cnn.Close();
                }
                catch
                {
                    // Any failure with ACE, not only a missing provider, falls through to JET.
                    this.strConnection = "Provider=Microsoft.JET.OLEDB.4.0;Data Source=" + this.strFileName;  //  JET Driver
                    // The same connection object is reused by changing its string, which is
                    // allowed while it is closed.
                    cnn.ConnectionString = this.strConnection;
                    try
                    {
                        this.cnn.Open();
                        this.cnn.Close();
                    }
                    catch
                    {
                        // Nulling both leaves Connection null, the only sign callers get apart
                        // from the message.
                        this.strConnection = null;
                        this.cnn = null;
                        MapUtilities.ShowMessageDialog(Sis, string.Format(
                            "Connection to database using {0} failed.\nMay be due to an incompatibility between Windows 32-bit and Access 64-bit.\nTry saving the file in a different format or, as a last resort, over-ride the " +
                            "security checks and run it...", this.strFileName), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    }
                }
            }
            else
            {
                MapUtilities.ShowMessageDialog(Sis, string.Format("File {0} not found.", this.strFileName), MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Each call returns a new adapter, so every RunQuery gets its own.
        /// </summary>
        public override DbDataAdapter DataAdapter() { return new OleDbDataAdapter(); }

        #endregion
    }
}

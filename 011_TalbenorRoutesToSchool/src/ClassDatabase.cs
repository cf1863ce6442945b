/*
 * Abstract base for database access: a subclass supplies the connection, a fresh data adapter and
 * whether comparisons are case sensitive, and RunQuery uses them to fill a DataTable.
 */
using System;
using System.Data.Common;
using System.Data;
using System.Windows.Forms;
using Talbenor.SIS.GisLink.Library;

namespace Talbenor.RoutesToSchool
{
    public abstract class ClassDatabase
    {
        #region Abstract Methods and Properties

        public abstract DbDataAdapter DataAdapter();
        public abstract bool CaseSensitive { get; }
        public abstract DbConnection Connection { get; }

        #endregion

        #region Public Methods

        public ClassDatabase()
        {
        }

        /// <summary>
        /// Runs a SELECT and returns its rows. Any failure is passed on to the caller,
        /// so callers can tell an error from no results.
        /// </summary>
        public DataTable RunQuery(string sqlStmt)
        {
            DataTable table = new DataTable();
            // Connection must be non-null and closed when RunQuery starts, since the command is
            // created on it and Open is called on it below.
            DbCommand myCmd = this.Connection.CreateCommand();
            // Allows each query up to 120 seconds.
            myCmd.CommandTimeout = 120;
            myCmd.CommandText = sqlStmt;
            DbDataAdapter da = this.DataAdapter();
            da.SelectCommand = myCmd;
            try
            {
                this.Connection.Open();
                da.Fill(table);
                this.Connection.Close();
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                // If Fill throws, the connection is still open here, so it is closed before the
                // exception reaches the caller.
                if (this.Connection.State == ConnectionState.Open)
                {
                    this.Connection.Close();
                }
            }
            return table;

        }
        #endregion
    }
}

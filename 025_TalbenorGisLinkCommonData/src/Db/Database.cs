using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;

namespace Talbenor.GisLink.Common.Data.Db
{
    /// <summary>
    /// Result of a login attempt; LoginException holds the failure when Valid is false.
    /// </summary>
    public struct DbConnectionStatus
    {
        public bool Valid;
        public Exception LoginException;
        public DbConnectionStatus(bool isValid, Exception loginException)
        {
            Valid = isValid;
            LoginException = loginException;
        }
    }

    public abstract class Database : IDisposable
    {
        #region Protected Members
        protected DbConnection _connection;
        protected string _password;
        protected string _providerMask;
        protected string _databaseTypeDescription;
        protected string _dataSource;
		protected string _toUpperFunction;
        protected string _wildcardCharacter;
        #endregion
        #region Abstract Functions

        /// <summary>
        /// Gets the connection object for the given database
        /// </summary>
        public abstract DbConnection Connection { get; }
        /// <summary>
        /// Returns a SQL command object from the given string
        /// </summary>
        /// <param name="sql">The SQL with which to create the command object</param>
        /// <returns>The SQL command object</returns>
        public abstract DbCommand GetCommand(string sql);
        /// <summary>
        /// Returns an empty SQL command object
        /// </summary>
        /// <returns>An empty SQL command object</returns>
        public abstract DbCommand GetCommand();
        /// <summary>
        /// Gets an adapter from the given connection object and SQL
        /// </summary>
        /// <param name="cmd">The command object on which to base the adapters statement</param>
        /// <returns>An adapter</returns>
        public abstract DbDataAdapter GetAdapter(DbCommand cmd);
		
        /// <summary>
        /// Returns the provider-specific placeholder for a named parameter, so shared SQL can be
        /// written without knowing the prefix syntax.
        /// </summary>
        public abstract string GetParameterString(string param);

        /// <summary>
        /// Returns the names of the tables owned by the current user
        /// </summary>
        public abstract List<string> GetUserTables();

        #endregion

        #region Public Properties
        /// <summary>
        /// Gets the provider mask for the given database. Used by the static class DatabaseFactory to create
        /// appropriate databases when calling DatabaseFactory.CreateDatabase
        /// </summary>
        public string ProviderMask => _providerMask;

        /// <summary>
        /// Get the database type description - for presentation purposes
        /// </summary>
        public string DatabaseTypeDescription => _databaseTypeDescription;

        /// <summary>
        /// Specifies the datasource name (e.g. 'c:\Temp\gdb' or 'host:port:sid').
        /// </summary>
        public string DataSource { get { return _dataSource; } set { _dataSource = value; } }

        /// <summary>
        /// Specifies the table to read/delete
        /// </summary>
        public string TableName { get; set; }
        public string TableOwner { get; set; }
        public string Password { get { return _password; } set { _password = value; } }
		
		/// <summary>
        ///Returns the name of the 'toUpper' function for this database type
        /// </summary>
        public string ToUpperFunction { get { return _toUpperFunction; } }
        public string UserName { get; set; }

        public string WildcardCharacter => _wildcardCharacter;

        #endregion

        #region Constructor
        #endregion

        #region Functions

        /// <summary>
        /// A simple function that opens and closes connection with the specified connection string
        /// </summary>
        /// <returns>True if connection was able to be opened, false otherwise</returns>
        public bool TestConnection()
        {
            try
            {

                // Opening and closing at once proves the credentials and data source work; any
                // failure is rethrown to the caller rather than turned into false.
                Connection.Open();
                Connection.Close();
            }
            catch (Exception)
            {
                throw;
            }

            return true;
        }

        /// <summary>
        /// Runs the given SQL query with no return data
        /// </summary>
        /// <param name="cmd">The command transaction with query text to run</param>
        public virtual void RunNonQueryCommand(DbCommand cmd)
        {
            try
            {
                // Each run opens and closes the shared connection, so the connection must be
                // closed on entry or Open will throw.
                Connection.Open();
                cmd.ExecuteNonQuery();
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                // Closing here keeps the connection ready for the next call, even when the command
                // throws.
                Connection.Close();
            }
        }

        /// <summary>
        /// Runs the given SQL along with any associated transaction
        /// </summary>
        /// <param name="cmd">The command transaction with query text to run</param>
        public virtual object RunScalarQueryCommand(DbCommand cmd)
        {
            try
            {
                Connection.Open();
                // The finally block still runs after the return value is taken, so the connection
                // closes before the caller sees the result.
                return cmd.ExecuteScalar();
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                Connection.Close();
            }
        }

        /// <summary>
        /// Runs the given SQL returning an IDataReader object
        /// </summary>
        /// <param name="cmd">The command transaction with query text to run</param>
        /// <returns>The resulting data set of the query given bound to an IDataReader</returns>
        public virtual DbDataReader RunQueryReaderCommand(DbCommand cmd)
        {
            {
                try
                {
                    Connection.Open();
                    // The connection stays open after return; CloseConnection ties its closing to
                    // the reader, so the caller must dispose the reader.
                    return cmd.ExecuteReader(CommandBehavior.CloseConnection);
                }
                catch (Exception)
                {
                    // No reader exists to close the connection on failure, so it is closed here
                    // before rethrowing.
                    Connection.Close();
                    throw;
                }
            }
        }

        /// <summary>
        /// Runs the given SQL returning a DataTable object
        /// </summary>
        /// <param name="cmd">The command transaction with query text to run</param>
        /// <returns>The resulting data set of the query given bound to a DataTable</returns>
        public virtual DataTable RunQueryDataTableCommand(DbCommand cmd)
        {
            var ret = new DataTable();
            var adapter = GetAdapter(cmd);
            try
            {
                Connection.Open();
                // Fill would open and close a closed connection itself; opening first keeps the
                // open-close pattern the same as the other Run methods.
                adapter.Fill(ret);
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                Connection.Close();
            }
            return ret;
        }

        /// <summary>
        /// Disposes of the connection object, if it exists
        /// </summary>
        public virtual void Dispose()
        {
            // Safe to call when no connection was ever created.
            if (_connection != null)
            {
                _connection.Close();
                _connection.Dispose();
            }
        }

        /// <summary>
        /// Runs the given SQL and places result in an IList
        /// </summary>
        /// <typeparam name="T">The type to return in the IList</typeparam>
        /// <param name="cmd">The command transaction with query text to run</param>
        /// <returns>A strongly typed IList containing type T data elements</returns>
        public List<T> GetResultList<T>(DbCommand cmd)
        {
            DataTable ret = new DataTable();
			var adapter = GetAdapter(cmd);
			// Fill opens and closes the connection itself when it is closed, so this method does
			// not open it.
			adapter.Fill(ret);

            List<T> retVal = new List<T>(ret.Rows.Count);
            foreach (DataRow row in ret.Rows)
                retVal.Add(row.IsNull(0) ? default(T) : (T)row[0]);
            return retVal;

        }

		/// <summary>
		/// Returns every column, unlike GetResultList; the connection is handled by the adapter's
		/// Fill.
		/// </summary>
		public DataTable FillTable(DbCommand cmd)
		{
			var ret = new DataTable();
			var adapter = GetAdapter(cmd);
			adapter.Fill(ret);
			return ret;
		}
        #endregion
    }
}

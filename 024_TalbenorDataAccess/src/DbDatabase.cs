using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Text.RegularExpressions;
using System.Web;

namespace Talbenor.DataAccess
{
    /// <summary>
    /// Base class for provider-neutral data access: every operation takes a provider invariant name
    /// and resolves its ADO.NET types through DbProviderFactories, so one subclass can talk to any
    /// registered provider.
    /// </summary>
    public abstract class DbDatabase
    {
        private static object m_dbParamsLock;

        protected static Dictionary<string, DataSourceInformation> m_dbParams;

        /// <summary>
        /// constructor for DbDatabase
        /// </summary>
        public DbDatabase()
        {
            // The lock object is static and made once, so every instance locks the same object.
            if (m_dbParamsLock == null)
                m_dbParamsLock = new object();
            // The provider metadata cache is created once and shared by all instances; later
            // constructors keep the entries already stored.
            if (m_dbParams == null)
                {
                m_dbParams = new Dictionary<string, DataSourceInformation>();
                }
        }

        /// <summary>
        /// Returns a connection object of the appropriate type
        /// </summary>
        /// <param name="connectionString">the string used to make the
        /// connection</param>
        /// <param name="provider">the name of the entity implementing the ADO.NET provider intended to make the
        /// connection</param>
        /// <returns>A DbConnection object connected to the specified datasource</returns>
        public DbConnection GetDbConnection(string connectionString, string provider)
        {
            //get a db factory object
            DbProviderFactory dbFactory = DbProviderFactories.GetFactory(provider);
            // Stays null only if GetFactory returns null; callers that Open the result straight
            // away assume a factory was found.
            DbConnection conn = null;
            if (dbFactory != null)
            {
                //create an instance of DbConnection
                conn = dbFactory.CreateConnection();
                conn.ConnectionString = connectionString; //set the connection string
            }
            return conn; //return the connection object
        }

        /// <summary>
        ///Create an instance of DbDataAdaptor based on the type of the parameter
        /// provider.
        /// </summary>
        /// <param name="connectionString">the string used to connect to the
        /// datasource</param>
        /// <param name="provider">the name of the entity implementing the ADO.NET provider intended to make the
        /// connection</param>
        /// <returns>an instance of DbDataAdaptor based on the type of the parameter
        /// provider</returns>
        protected DbDataAdapter GetDbDataAdapter(string connectionString, string provider)
        {
            //get a db factory object
            DbProviderFactory dbFactory = DbProviderFactories.GetFactory(provider);
            DbDataAdapter dataAdapter = null;
            if (dbFactory != null)
            {
                dataAdapter = dbFactory.CreateDataAdapter();
            }
            return dataAdapter; //return the reference to the adapter
        }

        /// <summary>
        /// Create an instance of DbCommand with the provided connection and
        /// command text
        /// </summary>
        /// <param name="sqlCommandText">the command to be executed</param>
        /// <param name="connection">the connection used to execute the command</param>
        /// <returns>an instance of DbCommand</returns>
        protected DbCommand GetDbCommand(string sqlCommandText, DbConnection connection)
        {
            // CreateCommand already ties the command to this connection; the following assignment
            // repeats it so the command and connection always match.
            DbCommand command = connection.CreateCommand();
            command.Connection = connection; //set the connection
            command.CommandText = sqlCommandText;
            command.CommandType = CommandType.Text;
            return command;
        }

        /// <summary>
        ///Create an instance of DbConnectionStringBuilder based on the type of the parameter
        /// provider.
        /// </summary>
        /// <param name="provider">the name of the entity implementing the ADO.NET provider</param>
        /// <returns>an instance of DbConnectionStringBuilder based on the type of the parameter
        /// provider</returns>
        public DbConnectionStringBuilder GetDbConnectionStringBuilder(string provider)
        {
            //get a db factory object
            DbConnectionStringBuilder connStringBuilder = null;
            DbProviderFactory dbFactory = DbProviderFactories.GetFactory(provider);
            if (dbFactory != null)
            {
                connStringBuilder = dbFactory.CreateConnectionStringBuilder();
            }
            return connStringBuilder; //return the connection string builder object
        }

        /// <summary>
        /// Creates a return parameter that can be used to test the success of a
        /// procedure
        /// </summary>
        /// <param name="connectionString">the string used to connect to the
        /// datasource</param>
        /// <param name="provider">the name of the entity implementing the ADO.NET provider intended to make the
        /// connection</param>
        /// <returns>an instance of DbParameter with all properties set to handle a
        /// return parameter</returns>
        protected DbParameter CreateReturnParameter(string connectionString, string provider)
        {
            //get a db factory object
            DbProviderFactory dbFactory = DbProviderFactories.GetFactory(provider);
            DbParameter param = null;
            if (dbFactory != null)
            {
                //get instance of of DbParameter by calling DBFactory.CreateParameter
                param = dbFactory.CreateParameter();
                // A stored procedure's return code is a four-byte integer, so the parameter is
                // typed Int32 with Size 4; RunProcedure later casts its Value to int.
                param.DbType = DbType.Int32; //set param's return type
                param.Direction = ParameterDirection.ReturnValue; //set param's direction to return value
                param.ParameterName = "ReturnValue"; //the name RunProcedure reads the return code by
                param.Size = 4; //set the size
                param.SourceVersion = DataRowVersion.Default; //manually set the rows version
                param.Value = null; //set the value to null
            }
            return param; //return the parameter
        }

        /// <summary>
        /// Creates a DBParameter object of the correct type with the supplied
        /// name/value pair
        /// </summary>
        /// <param name="parameterName">the name associated with the parameter</param>
        /// <param name="parameterValue">the value of the parameter</param>
        /// <param name="provider">the name of the entity implementing the ADO.NET provider intended to make the
        /// connection</param>
        /// <returns>an instance of DbParameter</returns>
        public DbParameter GetParameter(string parameterName, object parameterValue, string provider)
        {
            //get a db factory object
            DbProviderFactory dbFactory = DbProviderFactories.GetFactory(provider);
            DbParameter param = null;
            if (dbFactory != null)
            {
                param = dbFactory.CreateParameter(); //get a the correct DbParameter type param from the factory
                // The DbType is taken from the runtime type of the value, so a null value throws
                // here and cannot be used to pass a database NULL; types not listed in
                // TypeToDbType fall back to DbType.Object.
                param.DbType = TypeToDbType(parameterValue.GetType()); //set the type
                param.Value = parameterValue; //set the value
                param.ParameterName = parameterName; //set the value
            }
            return param; //return the parameter
        }

        /// <summary>
        /// Creates a DBParameter object of the correct type with the supplied
        /// name/value pair
        /// </summary>
        /// <param name="parameterName">the name associated with the parameter</param>
        /// <param name="parameterValue">the value of the parameter</param>
        /// <param name="provider">the name of the entity implementing the ADO.NET provider intended to make the
        /// connection</param>
        /// <param name="ignoreScript">flag indicating whether to ignore scripts or
        /// encode the value</param>
        /// <returns>an instance of DbParameter</returns>
        public DbParameter GetParameter(string parameterName, object parameterValue, string provider, bool ignoreScript)
        {
            //get a db factory object
            DbParameter param = GetParameter(parameterName, parameterValue, provider);
            // Only string parameters are examined; when the value contains "<script" in any letter
            // case, the whole value is HTML-encoded before it is stored, so the database receives
            // the encoded text, not the original.
            if (!ignoreScript)
            {
                if (param.DbType == DbType.String)
                {
                    Regex scriptRegex = new Regex("<script", RegexOptions.IgnoreCase);
                    // The cast is valid because DbType.String is produced only for System.String
                    // values in TypeToDbType.
                    string dbParamString = (String)parameterValue;
                    if (scriptRegex.IsMatch(dbParamString))
                    {
                        dbParamString = HttpUtility.HtmlEncode(dbParamString);
                        param.Value = dbParamString;
                    }
                }
            }
            return param; //return the parameter
        }

        /// <summary>
        /// Tests a connection to the database
        /// </summary>
        /// <param name="connectionString">the string used to connect to the
        /// datasource</param>
        /// <param name="provider">the name of the entity implementing the ADO.NET provider intended to make the
        /// connection</param>
        /// <param name="errorMessage">any error message that occurred within the function (null if everything went well)</param>
        /// <returns>a boolean indicating whether or not the connection was
        /// successful</returns>
        public bool TestConnection(string connectionString, string provider, out string errorMessage)
        {
            // A null connection (unknown provider) makes Open throw inside the try, so the method
            // reports false with the error message and does not throw to the caller.
            DbConnection conn = GetDbConnection(connectionString, provider);
            bool success;
            string errMsg = null;
            try
            {
                conn.Open();
                conn.Close();
                success = true;
            }
            catch (Exception e)
            {
                success = false;
                errMsg = e.Message;
            }
            finally
            {
                // Only a connection left open by a failure after Open is closed and disposed here;
                // after a successful test the connection has been closed but is not disposed.
                if (conn != null)
                {
                    if (conn.State == ConnectionState.Open)
                    {
                        conn.Close();
                        conn.Dispose();
                        conn = null;
                    }
                }
            }
            errorMessage = errMsg;
            return success;
        }

        /// <summary>
        /// Truncates a string to the specified length
        /// </summary>
        /// <param name="stringToTruncate">the string to be truncated</param>
        /// <param name="length">the new length of the string</param>
        /// <returns>the string truncated just after the specified length</returns>
        public string TruncateString(string stringToTruncate, int length)
        {
            string result = stringToTruncate;
            // Strings no longer than length are returned as they are; for example "abcdef" with
            // length 4 gives "abcd", while "abc" with length 4 gives "abc". A null string throws.
            if (stringToTruncate.Length > length)
            {
                result = stringToTruncate.Substring(0, length);
            }
            return result;
        }

        /// <summary>
        /// Maps the System.Type of a value to a System.Data.DbType
        /// </summary>
        /// <param name="T">the type being mapped</param>
        /// <returns>the equivilent DbType</returns>
        public DbType TypeToDbType(Type T)
        {
            // Matching is on the full type name, so nullable wrappers, unsigned integers, Single,
            // Guid and byte arrays all map to DbType.Object.
            switch (T.FullName)
            {
                case "System.Int64":
                    return DbType.Int64;
                case "System.Int32":
                    return DbType.Int32;
                case "System.Int16":
                    return DbType.Int16;
                case "System.Decimal":
                    return DbType.Decimal;
                case "System.Double":
                    return DbType.Double;
                case "System.Boolean":
                    return DbType.Boolean;
                case "System.String":
                    return DbType.String;
                case "System.DateTime":
                    return DbType.DateTime;
                default:
                    return DbType.Object;
            }
        }

        /// <summary>
        /// Returns information about the underlying data source (see http://msdn2.microsoft.com/en-us/library/ms254969.aspx )
        /// </summary>
        /// <param name="connectionString">the string used to connect to the
        /// datasource</param>
        /// <param name="provider">the name of the entity implementing the ADO.NET provider intended to make the
        /// connection</param>
        /// <returns>Data source information object that is populated using the dsiRow DataTable</returns>
        protected DataSourceInformation GetDSI(string connectionString, string provider)
        {
            DbConnection conn1 = null;
            DataSourceInformation dsi = null;

            try
            {
                // A cached entry is returned without opening a connection, so only the first call
                // for each provider queries the server schema.
                if (m_dbParams.ContainsKey(provider))
                {
                    dsi = (DataSourceInformation)m_dbParams[provider];
                }
                else
                {
                    conn1 = GetDbConnection(connectionString, provider);
                    conn1.Open();
                    // The DataSourceInformation schema collection holds one row describing the
                    // server; an empty or missing table leaves dsi null, and the caller then does
                    // not cache anything.
                    DataTable dsiTable = conn1.GetSchema(DbMetaDataCollectionNames.DataSourceInformation);
                    if (dsiTable != null && dsiTable.Rows.Count > 0)
                        dsi = new DataSourceInformation(dsiTable.Rows[0]);
                }
            }
            finally
            {
                if (null != conn1)
                {
                    if (conn1.State == ConnectionState.Open)
                    {
                      conn1.Close();
                    }
                }
            }
            return dsi;
        }

        /// <summary>
        ///Retrieves a preformated parameter string for the proper provider
        /// </summary>
        /// <param name="Identifier">the name of the cell</param>
        /// <param name="provider">the name of the entity implementing the ADO.NET provider intended to make the
        /// connection</param>
        /// <param name="connectionString">the connection string</param>
        /// <returns>a properly preformatted parameter identifier</returns>
        public string GetDBParameterString(string Identifier, string provider, string connectionString)
        {
            string returnString = null;
            // The check, the Add and the read all sit inside the lock, so the cache is loaded once
            // per provider and never read while another thread writes to it.
            DataSourceInformation dsi;
            lock (m_dbParamsLock)
            {
                if (!m_dbParams.ContainsKey(provider))
                {
                    DataSourceInformation dsi1 = GetDSI(connectionString, provider);
                    if (dsi1 != null)
                        m_dbParams.Add(provider, dsi1);
                }
                dsi = m_dbParams[provider];
            }
            // If the metadata could not be loaded, no entry was added and the indexer above throws
            // KeyNotFoundException. A provider that reports no usable parameter names gets the
            // positional marker "?".
            if (dsi.ParameterNameMaxLength < 1)
            {
                returnString = "?";
            }
            else
            {
                // Only the first character of ParameterMarkerPattern is used as the prefix; for
                // example a pattern beginning with "@" and Identifier "id" gives "@id". An empty
                // pattern throws IndexOutOfRangeException.
                returnString = string.Format("{0}{1}", dsi.ParameterMarkerPattern[0], Identifier);
            }
            return returnString;
        }

        /// <summary>
        ///Retrieves a preformated parameter string for the proper provider
        /// </summary>
        /// <param name="Identifier">the name of the cell</param>
        /// <param name="provider">the name of the entity implementing the ADO.NET provider intended to make the
        /// connection</param>
        /// <returns>a properly preformatted parameter identifier</returns>
        public string GetDBParameterString(string Identifier, string provider)
        {
            string returnString = null;

            // This overload needs no connection: the prefix is chosen from the provider name
            // alone, and it must be kept in step with the provider cases in
            // DbProviderFactoryExtensions.GetDbObject.
            switch (provider.ToLower())
            {
                case "sqloledb":
                case "msdasql":
                case "system.data.sqlclient":
                    returnString = string.Format("@{0}", Identifier);
                    break;
                case "oracle.manageddataaccess.client":
                case "system.data.oracleclient":
                    returnString = string.Format(":{0}", Identifier);
                    break;
                case "npgsql":
                    returnString = string.Format(":{0}", Identifier);
                    break;
                case "system.data.sqlite":
                case "mysql.data.mysqlclient":
                    returnString = string.Format("@{0}", Identifier);
                    break;
                case "system.data.oledb": // access
                // OLE DB and unknown providers bind parameters by position, so the name is dropped
                // and only "?" is returned; parameters must then be added in the order they appear
                // in the SQL.
                default:
                    returnString = "?";
                    break;
            }

            return returnString;
        }

        /// <summary>
        ///Retrieves the appropriate wildcard parameter string for the proper provider
        /// </summary>
        /// <param name="provider">the name of the entity implementing the ADO.NET provider intended to make the
        /// connection</param>
        /// <returns>a properly preformatted wildcard identifier</returns>
        public string GetDBWildcardString(string provider)
        {
            string returnString = null;
            // The Jet and ACE names are OLE DB provider names found in connection strings, not
            // ADO.NET invariant names, so an invariant such as System.Data.OleDb still gets "%".
            switch (provider.ToLower())
            {
                case "microsoft.ace.oledb.12.0":
                case "microsoft.jet.oledb.4.0": //access wildcard is an asterisk
                    returnString = "*";
                    break;
                default:
                    returnString = "%";
                    break;
            }
            return returnString;
        }

        /// <summary>
        ///Retrieves the exception interpreter for the proper provider
        /// </summary>
        /// <param name="provider">the name of the entity implementing the ADO.NET provider intended to make the
        /// connection</param>
        public DbExceptionInterpreter GetExceptionInterpreter(string provider)
        {
            DbExceptionInterpreter returnInterpreter = null;
            DbProviderFactory dbFactory = DbProviderFactories.GetFactory(provider);

            if (dbFactory != null)
            {
                returnInterpreter = dbFactory.CreateDbExceptionInterpreter();
            }
            return returnInterpreter;
        }

        public string GetDBUppercaseFunction(string connectionString)
        {
            string returnValue = null;

            // The database is detected from the connection string text, not from a provider name,
            // because the Jet and ACE OLE DB providers appear only in the connection string.
            if (connectionString.ToLower().Contains("microsoft.jet.oledb.4.0") || connectionString.ToLower().Contains("microsoft.ace.oledb.12.0")) //test for access
            {
                returnValue = "UCase";
            }
            else
            {
                returnValue = "UPPER";
            }
            return returnValue;
        }

        /// <summary>
        /// Opens its own connection and always closes it, even on failure; the result is the
        /// procedure's integer return code, while rowsAffected carries the ExecuteNonQuery count.
        /// </summary>
        protected int RunProcedure(string connectionString, string storedProcName, IDataParameter[] parameters, out int rowsAffected, string provider)
        {
            DbConnection conn = GetDbConnection(connectionString, provider);
            int numRows = 0;
            try
            {
                conn.Open();
                numRows = RunProcedure(conn, storedProcName, parameters, out rowsAffected, provider);
            }
            finally
            {
                if (null != conn)
                {
                    if (conn.State == ConnectionState.Open)
                    {
                      conn.Close();
                    }
                }
            }            
            return numRows;
        }

        protected int RunProcedure(DbConnection connection, string storedProcName, IDataParameter[] parameters, out int rowsAffected, string provider)
        {
            if (connection.State != ConnectionState.Open)
            {
                connection.Open();
            }
            rowsAffected = 0;
            DbCommand command = BuildIntCommand(storedProcName, parameters, connection, false, provider);
            rowsAffected = command.ExecuteNonQuery();
            // CreateReturnParameter names the return parameter "ReturnValue".
            return (int)command.Parameters["ReturnValue"].Value;
        }

        protected void RunQuery(string connectionString, string query, IDataParameter[] parameters, out int rowsAffected, string provider)
        {
            DbConnection conn = GetDbConnection(connectionString, provider);
            rowsAffected = 0;
            try
            {
                conn.Open();
                RunQuery(conn, query, parameters, out rowsAffected, provider);
            }
            finally
            {
                if (null != conn)
                {
                    if (conn.State == ConnectionState.Open)
                    {
                      conn.Close();
                    }
                }
            }            
        }

        /// <summary>
        /// Any numeric result is converted to long; a null result gives 0 and a DBNull result throws
        /// InvalidCastException.
        /// </summary>
        protected long RunScalarQuery(DbConnection connection, string query, IDataParameter[] parameters)
        {
            //if the connection isn't open, open it
            if (connection.State != ConnectionState.Open)
            {
                connection.Open();
            }

            //build the command object
            DbCommand command = BuildIntCommand(query, parameters, connection);

            //execute the query
            return Convert.ToInt64(command.ExecuteScalar());
        }

        protected void RunQuery(DbConnection connection, string query, IDataParameter[] parameters, out int rowsAffected, string provider)
        {
            //if the connection isn't open, open it
            if (connection.State != ConnectionState.Open)
            {
                connection.Open();
            }
            rowsAffected = 0;
            //build the command object
            DbCommand command = BuildIntCommand(query, parameters, connection);
            //execute the query
            rowsAffected = command.ExecuteNonQuery();
        }

        /// <summary>
        /// On success the connection stays open and belongs to the returned reader, so the caller
        /// must close the result set; the connection is closed here only when an error occurs.
        /// </summary>
        protected DbResultSet RunProcedure(string connectionString, string storedProcName, IDataParameter[] parameters, string provider)
        {
            DbConnection conn = null;
            DbResultSet dbRs = null;
            try
            {
                conn = GetDbConnection(connectionString, provider);
                conn.Open();
                // CloseConnection ties the private connection to the reader, so closing the
                // returned DbResultSet also closes the connection opened here.
                dbRs = new DbResultSet(BuildQueryCommand(storedProcName, parameters, conn, false).ExecuteReader(CommandBehavior.CloseConnection));
            }
            catch (Exception e)
            {
                if (conn != null)
                {
                    if (conn.State == ConnectionState.Open)
                    {
                        conn.Close();
                    }
                }
                // Rethrowing with "throw e" resets the stack trace to this method.
                throw e;
            }
            return dbRs;
        }

        protected DbResultSet RunProcedure(DbConnection connection, string connectionString, string storedProcName, IDataParameter[] parameters, string provider)
        {
            //if the connection isn't open, open it
            if (connection.State != ConnectionState.Open)
            {
                connection.Open();
            }
            //run the query
            DbCommand command = BuildQueryCommand(storedProcName, parameters, connection, false);
            // The reader is opened without CommandBehavior.CloseConnection, so closing the result
            // set leaves the connection open; the caller that passed the connection must close it.
            return new DbResultSet(command.ExecuteReader());//creates new DbResult set based on the execution of the DBCommand.
        }

        protected DbResultSet RunQuery(string connectionString, string query, IDataParameter[] parameters, string provider)
        {
            DbConnection conn = null;
             DbDataReader dr = null;
            try
            {
                conn = GetDbConnection(connectionString, provider);
                conn.Open();
                // CloseConnection ties the private connection to the reader, so closing the
                // returned DbResultSet also closes the connection opened here.
                dr = BuildQueryCommand(query, parameters, conn, true).ExecuteReader(CommandBehavior.CloseConnection);
            }
            catch (Exception e)
            {
                if (conn != null)
                {
                    if (conn.State == ConnectionState.Open)
                    {
                        conn.Close();
                    }
                }
                throw e;
            }
            // create new DbResultSet
            // calls the constructor and returns a new object
            return new DbResultSet(dr);
        }

        protected DbResultSet RunQuery(DbConnection connection, string connectionString, string query, IDataParameter[] parameters, string provider)
        {
            //if the connection isn't open, open it
            if (connection.State != ConnectionState.Open)
            {
                connection.Open();
            }

            return new DbResultSet(BuildQueryCommand(query, parameters, connection, true).ExecuteReader());
        }

        protected System.Collections.ArrayList RunProcedure(string connectionString, string storedProcName, IDataParameter[] parameters, string[] fieldnames, string provider)
        {
            ResultSet rs = RunProcedure(connectionString, storedProcName, parameters, provider);
            System.Collections.ArrayList data = new System.Collections.ArrayList();
            while (rs.Next())
            {
                System.Collections.ArrayList record = new System.Collections.ArrayList();

                // Each record keeps the field order given in fieldnames; a DBNull column becomes
                // null and an unknown field name throws from the reader.
                for (int i = 0; i < fieldnames.Length; ++i)
                {
                    record.Add(rs.Get(fieldnames[i]));
                }

                data.Add(record);
            }
            // Closing the result set closes the reader and, with it, the connection it opened.
            rs.Close();
            return data;
        }

        protected System.Collections.ArrayList RunProcedure(DbConnection connection, string connectionString, string storedProcName, IDataParameter[] parameters, string[] fieldnames, string provider)
        {
            ResultSet rs = RunProcedure(connection, connectionString, storedProcName, parameters, provider);
            System.Collections.ArrayList data = new System.Collections.ArrayList();
            while (rs.Next())
            {
                System.Collections.ArrayList record = new System.Collections.ArrayList();

                for (int i = 0; i < fieldnames.Length; ++i)
                {
                    record.Add(rs.Get(fieldnames[i]));
                }

                data.Add(record);
            }
            rs.Close();
            return data;
        }

        protected System.Collections.ArrayList RunQuery(string connectionString, string query, IDataParameter[] parameters, string[] fieldnames, string provider)
        {
            ResultSet rs = RunQuery(connectionString, query, parameters, provider);
            System.Collections.ArrayList data = new System.Collections.ArrayList();
            while (rs.Next())
            {
                System.Collections.ArrayList record = new System.Collections.ArrayList();

                for (int i = 0; i < fieldnames.Length; ++i)
                {
                    record.Add(rs.Get(fieldnames[i]));
                }

                data.Add(record);
            }
            rs.Close();
            return data;
        }

        protected System.Collections.ArrayList RunQuery(DbConnection connection, string connectionString, string query, IDataParameter[] parameters, string[] fieldnames, string provider)
        {
            ResultSet rs = RunQuery(connection, connectionString, query, parameters, provider);
            System.Collections.ArrayList data = new System.Collections.ArrayList();
            while (rs.Next())
            {
                System.Collections.ArrayList record = new System.Collections.ArrayList();

                for (int i = 0; i < fieldnames.Length; ++i)
                {
                    record.Add(rs.Get(fieldnames[i]));
                }

                data.Add(record);
            }
            rs.Close();
            return data;
        }

        protected DataSet RunProcedure(string connectionString, string storedProcName, IDataParameter[] parameters, string tableName, string provider)
        {
            DbConnection conn = null;
            DataSet ds = null;
            try
            {
                conn = GetDbConnection(connectionString, provider);
                conn.Open();
                ds = RunProcedure(conn, connectionString, storedProcName, parameters, tableName, provider);
            }
            finally
            {
                if (null != conn)
                {
                    if (conn.State == ConnectionState.Open)
                    {
                      conn.Close();
                    }
                }
            }            
            return ds;
        }

        protected DataSet RunProcedure(DbConnection connection, string connectionString, string storedProcName, IDataParameter[] parameters, string tableName, string provider)
        {
            //if the connection isn't open, open it
            if (connection.State != ConnectionState.Open)
            {
                connection.Open();
            }

            DataSet ds = null;
            DbDataAdapter da;
            ds = new DataSet();
            // A new adapter is created on every call and is not disposed; the connection string is
            // used only to pick the provider, not to open a second connection.
            da = GetDbDataAdapter(connectionString, provider); //Database of type dbType instantiated with ConnString connection string.
            da.SelectCommand = BuildQueryCommand(storedProcName, parameters, connection, false);
            da.Fill(ds, tableName);
            
            return ds;
        }

        protected DataSet RunQuery(string connectionString, string query, IDataParameter[] parameters, string tableName, string provider)
        {
            DbConnection conn = null;
            DataSet ds = null;
            try
            {
                ds = new DataSet();
                conn = GetDbConnection(connectionString, provider);
                conn.Open();
                ds = RunQuery(conn, connectionString, query, parameters, tableName, provider);
            }
            finally
            {
                if (null != conn)
                {
                    if (conn.State == ConnectionState.Open)
                    {
                      conn.Close();
                    }
                }
            }           
            return ds;
        }

        protected DataSet RunQuery(DbConnection connection, string connectionString, string query, IDataParameter[] parameters, string tableName, string provider)
        {
            //if the connection isn't open, open it
            if (connection.State != ConnectionState.Open)
            {
                connection.Open();
            }
            DataSet ds = new DataSet();

            DbDataAdapter da = GetDbDataAdapter(connectionString, provider);//Database of type dbType instantiated with ConnString connection string.
            da.SelectCommand = BuildQueryCommand(query, parameters, connection, true);
            da.Fill(ds, tableName);
            return ds;
        }

        protected DataView RunProcedure(string connectionString, string storedProcName, IDataParameter[] parameters, string tableName, string sortOrder, string provider)
        {
            // Tables[0] is the first table Fill created, named tableName; a procedure that returns
            // no result set leaves no table and this index throws.
            return new DataView(RunProcedure(connectionString, storedProcName, parameters, tableName, provider).Tables[0])
                                {
                                    Sort = sortOrder
                                    };
        }

        protected DataView RunProcedure(DbConnection connection, string connectionString, string storedProcName, IDataParameter[] parameters, string tableName, string sortOrder, string provider)
        {
            return new DataView(RunProcedure(connection, connectionString, storedProcName, parameters, tableName, provider).Tables[0])
                                {
                                    Sort = sortOrder
                                    };
        }

        protected DataView RunQuery(string connectionString, string query, IDataParameter[] parameters, string tableName, string sortOrder, string provider)
        {
            return new DataView(RunQuery(connectionString, query, parameters, tableName, provider).Tables[0])
                                {
                                    Sort = sortOrder
                                    };
        }

        protected DataView RunQuery(DbConnection connection, string connectionString, string query, IDataParameter[] parameters, string tableName, string sortOrder, string provider)
        {
            return new DataView(RunQuery(connection, connectionString, query, parameters, tableName, provider).Tables[0])
                                {
                                    Sort = sortOrder
                                    };
        }
        
        protected void RunProcedure(string connectionString, string storedProcName, IDataParameter[] parameters, DataSet dataSet, string tableName, string provider)
        {
            DbConnection conn = null;
            try
            {
                conn = GetDbConnection(connectionString, provider);
                conn.Open();
                RunProcedure(conn, connectionString, storedProcName, parameters, dataSet, tableName, provider);
            }
            finally
            {
                if (null != conn)
                {
                    if (conn.State == ConnectionState.Open)
                    {
                      conn.Close();
                    }
                }
            }
        }

        protected void RunProcedure(DbConnection connection, string connectionString, string storedProcName, IDataParameter[] parameters, DataSet dataSet, string tableName, string provider)
        {
            //if the connection isn't open, open it
            if (connection.State != ConnectionState.Open)
            {
                connection.Open();
            }

            //run the query
            DbDataAdapter da = GetDbDataAdapter(connectionString, provider);//Database of type dbType instantiated with ConnString connection string.
            da.SelectCommand = BuildQueryCommand(storedProcName, parameters, connection, false);
            da.Fill(dataSet, tableName);
        }

        protected void RunQuery(string connectionString, string query, IDataParameter[] parameters, DataSet dataSet, string tableName, string provider)
        {
            DbConnection conn = null;
            try
            {
                conn = GetDbConnection(connectionString, provider);
                conn.Open();
                RunQuery(conn, connectionString, query, parameters, dataSet, tableName, provider);
            }
            finally
            {
                if (null != conn)
                {
                    if (conn.State == ConnectionState.Open)
                    {
                      conn.Close();
                    }
                }
            }
        }

        protected void RunQuery(DbConnection connection, string connectionString, string query, IDataParameter[] parameters, DataSet dataSet, string tableName, string provider)
        {
            //if the connection isn't open, open it
            if (connection.State != ConnectionState.Open)
            {
                connection.Open();
            }

            DbDataAdapter da = GetDbDataAdapter(connectionString, provider);//Database of type dbType instantiated with ConnString connection string.
            da.SelectCommand = BuildQueryCommand(query, parameters, connection, true);
            da.Fill(dataSet, tableName);
        }

        protected void RunQuery(string connectionString, string query, IDataParameter[] parameters, DataTable dataTable, string provider)
        {
            DbConnection conn = null;
            try
            {
                conn = GetDbConnection(connectionString, provider);
                conn.Open();
                RunQuery(conn, connectionString, query, parameters, dataTable, provider);
            }
            finally
            {
                if (null != conn)
                {
                    if (conn.State == ConnectionState.Open)
                    {
                      conn.Close();
                    }
                }
            }
        }

        protected void RunQuery(DbConnection connection, string connectionString, string query, IDataParameter[] parameters, DataTable dataTable, string provider)
        {
            //if the connection isn't open, open it
            if (connection.State != ConnectionState.Open)
            {
                connection.Open();
            }

            DbDataAdapter da = GetDbDataAdapter(connectionString, provider);//Database of type dbType instantiated with ConnString connection string.
            da.SelectCommand = BuildQueryCommand(query, parameters, connection, true);
            da.Fill(dataTable);
        }

        protected DataTable RunProcedure(string connectionString, string storedProcName, IDataParameter[] parameters, out int rowCount, out int columnCount, string provider)
        {
            DbConnection conn = null;
            DataTable dt = null;
            try
            {
                conn = GetDbConnection(connectionString, provider);
                conn.Open();
                dt = RunProcedure(conn, connectionString, storedProcName, parameters, out rowCount, out columnCount, provider);
            }
            finally
            {
                if (null != conn)
                {
                    if (conn.State == ConnectionState.Open)
                    {
                      conn.Close();
                    }
                }
            }            
            return dt;
        }

        protected DataTable RunProcedure(DbConnection connection, string connectionString, string storedProcName, IDataParameter[] parameters, out int rowCount, out int columnCount, string provider)
        {
            //if the connection isn't open, open it
            if (connection.State != ConnectionState.Open)
            {
                connection.Open();
            }
            DataTable dt = null;
            DbDataAdapter da = GetDbDataAdapter(connectionString, provider);//Database of type dbType instantiated with ConnString connection string.
            da.SelectCommand = BuildQueryCommand(storedProcName, parameters, connection, false);
            dt = new DataTable();
            da.Fill(dt);

            rowCount = dt.Rows.Count;
            columnCount = dt.Columns.Count;
            return dt;
        }

        protected DataTable RunQuery(string connectionString, string query, IDataParameter[] parameters, out int rowCount, out int columnCount, string provider)
        {
            DbConnection conn = null;
            DataTable dt = null;
            try
            {
                conn = GetDbConnection(connectionString, provider);
                conn.Open();
                dt = RunQuery(conn, connectionString, query, parameters, out rowCount, out columnCount, provider);
                // The connection is closed explicitly on success; the finally block still closes
                // it if an exception happens before this line.
                conn.Close();
            }
            finally
            {
                if (null != conn)
                {
                    if (conn.State == ConnectionState.Open)
                    {
                      conn.Close();
                    }
                }
            }
            return dt;
        }

        protected DataTable RunQuery(DbConnection connection, string connectionString, string query, IDataParameter[] parameters, out int rowCount, out int columnCount, string provider)
        {
            //if the connection isn't open, open it
            if (connection.State != ConnectionState.Open)
            {
                connection.Open();
            }
            
            DbDataAdapter da = GetDbDataAdapter(connectionString, provider);//Database of type dbType instantiated with ConnString connection string.
            da.SelectCommand = BuildQueryCommand(query, parameters, connection, true);
            DataTable dt = new DataTable();
            da.Fill(dt);

            rowCount = dt.Rows.Count;
            columnCount = dt.Columns.Count;

            return dt;
        }

        /// <summary>
        /// The adapter's select command holds an open connection that this method never closes; it
        /// stays open until the caller closes or disposes it.
        /// </summary>
        protected DbDataAdapter GetAdapter(string connectionString, string query, IDataParameter[] parameters, string provider)
        {
            DbConnection conn = GetDbConnection(connectionString, provider);
            conn.Open();

            //Database of type dbType instantiated with ConnString connection string.
            DbDataAdapter da = GetDbDataAdapter(connectionString, provider);
            da.SelectCommand = BuildQueryCommand(query, parameters, conn, true);
            return da;
        }

        /// <summary>
        /// Adds a return-value parameter after the caller's parameters so the procedure's return
        /// code can be read after execution.
        /// </summary>
        private DbCommand BuildIntCommand(string storedProcName, IEnumerable<IDataParameter> parameters, DbConnection connection, bool isQuery, string provider)
        {
            DbCommand command = BuildQueryCommand(storedProcName, parameters, connection, isQuery);

            command.Parameters.Add(CreateReturnParameter(connection.ConnectionString, provider));

            return command;
        }

        /// <summary>
        /// Despite the name, this overload adds no return parameter and always runs the text as a
        /// plain query.
        /// </summary>
        private DbCommand BuildIntCommand(string storedProcName, IEnumerable<IDataParameter> parameters, DbConnection connection)
        {
            return BuildQueryCommand(storedProcName, parameters, connection, true);
        }

        private DbCommand BuildQueryCommand(string storedProcName, IEnumerable<IDataParameter> parameters, DbConnection connection, bool isQuery)
        {
            DbCommand command = GetDbCommand(storedProcName, connection);
            //set the command to a stored proc
            command.CommandType = isQuery ? CommandType.Text : CommandType.StoredProcedure; //set the command type
            command.CommandText = storedProcName;
            //add the parameters, if there are any
            if (parameters != null)
            {
                // Each item is cast to DbParameter, so an IDataParameter that is not a DbParameter
                // throws InvalidCastException. A parameter already attached to another command is
                // usually rejected by the provider, so parameter arrays should not be reused.
                foreach (DbParameter parameter in parameters)
                {
                    command.Parameters.Add(parameter);
                }
            }
         
            return command;
        }
    }
}

using Talbenor.DataAccess;
using System.Collections.Generic;
using System.Data.Common;

namespace Talbenor.GisLink.Common.Data.Db
{
    /// <summary> A <see cref="DbDatabase"/> that creates <see cref="DbCommand"/>s with an attached <see cref="IDbConnectionInformation"/> instance. </summary>
    public class ConnectionInfoDbDatabase : DbDatabase, IDbConnectionInformation
    {
        /// <summary> Initialise with an <see cref="IDbConnectionInformation"/>. </summary>
        /// <param name="connectionInformation"> The <see cref="IDbConnectionInformation"/> to attach to this instance. </param>
        public ConnectionInfoDbDatabase(IDbConnectionInformation connectionInformation)
        {
            // The information object is kept by reference rather than copied, so later edits to it
            // change the strings used by new commands.
            m_ConnectionInformation = connectionInformation;
        }

        /// <summary> Initialise with a connection string and provider. </summary>
        /// <param name="connectionString"> The connection string. </param>
        /// <param name="provider"> The database provider. </param>
        public ConnectionInfoDbDatabase(string connectionString, string provider)
        {
            m_ConnectionInformation = new DbConnectionInformation(connectionString, provider);
        }

        /// <summary> The attached <see cref="IDbConnectionInformation"/>>.</summary>
        private IDbConnectionInformation m_ConnectionInformation { get; set; }

        /// <summary> The connection string to the database. </summary>
        public string ConnectionString
        {
            get { return m_ConnectionInformation.ConnectionString; }
        }

        /// <summary> The database provider. </summary>
        public string Provider
        {
            get { return m_ConnectionInformation.Provider; }
        }

        /// <summary> Get a <see cref="DbCommand"/> composed with a <see cref="ConnectionString"/> and <see cref="Provider"/>. </summary>
        /// <param name="sql"> The SQL query to populate the command with. </param>
        /// <returns> A <see cref="DbCommand"/> capable of opening connections to our database. </returns>
        public DbCommand GetDbCommand(string sql)
        {
            // Each call creates a fresh connection, which the executor then closes and disposes
            // once it has finished.
            return base.GetDbCommand(sql, base.GetDbConnection(ConnectionString, Provider));
        }

        /// <summary> Initialise a <see cref="DbCommand"/> with a set of <see cref="DbParameter"/> parameters. </summary>
        /// <param name="sql"> The SQL query to populate the command with. </param>
        /// <param name="parameters"> The parameters to add to the query. </param>
        /// <returns></returns>
        public DbCommand GetDbCommand(string sql, IEnumerable<DbParameter> parameters)
        {
            // This goes through GetDbConnection and is equivalent to the overload without
            // parameters, plus the parameters added below.
            DbCommand dbCommand = base.GetDbCommand(sql, GetDbConnection());
            // A null parameters argument throws here, so pass an empty sequence to add no
            // parameters.
            foreach (var param in parameters)
                dbCommand.Parameters.Add(param);
            return dbCommand;
        }

        /// <summary> Get a <see cref="DbExceptionInterpreter"/> for use with database operations. </summary>
        /// <returns> The <see cref="DbExceptionInterpreter"/> to use. </returns>
        public DbExceptionInterpreter GetDbExceptionInterpreter()
        {
            return base.GetExceptionInterpreter(Provider);
        }

        /// <summary>Get a <see cref="DbDataAdapter"/> to the database. </summary>
        /// <returns>The <see cref="DbDataAdapter"/> to use.</returns>
        public DbDataAdapter GetDbDataAdapter()
        {
            // The adapter gets its own connection details, but each fill executor replaces its
            // SelectCommand with the executor's command.
            return base.GetDbDataAdapter(ConnectionString, Provider);
        }

        /// <summary> Get a <see cref="DbConnection"/> to the database. </summary>
        /// <returns> The <see cref="DbConnection"/> to use. </returns>
        public DbConnection GetDbConnection()
        {
            return base.GetDbConnection(ConnectionString, Provider);
        }

        /// <summary> Get a <see cref="DbConnectionStringBuilder"/> to build connection strings. </summary>
        /// <returns> The <see cref="DbConnectionStringBuilder"/> to use. </returns>
        public DbConnectionStringBuilder GetDbConnectionStringBuilder()
        {
            return base.GetDbConnectionStringBuilder(Provider);
        }

        /// <summary> Get a <see cref="DbParameter"/> that's bound to the database provider by type. </summary>
        /// <param name="name"> The name of the parameter. </param>
        /// <param name="value"> The value of the parameter </param>
        /// <returns> The <see cref="DbParameter"/> to use. </returns>
        public DbParameter GetDbParameter(string name, object value)
        {
            return base.GetParameter(name, value, Provider);
        }

        /// <summary> Depending on the database provider type, get the bind parameter for sql queries. </summary>
        /// <param name="identifier"> The name of the bind parameter. </param>
        /// <returns> The bind parameter as a string. </returns>
        /// <exception cref="TalbenorDbException"> Could not detect database type from provider string (' + Provider + ') </exception>
        public string GetDbParameterString(string identifier)
        {
            return base.GetDBParameterString(identifier, Provider);
        }

        /// <summary> Test the connection to the database. </summary>
        /// <param name="errorMessage"> The error message if the connection fails. </param>
        /// <returns>True if the connection succeeds and false otherwise.</returns>
        public bool TestConnection(out string errorMessage)
        {
            string error;
            // The base method reports failure through its out string, which is null on success.
            var connectionSuccessful = base.TestConnection(ConnectionString, Provider, out error);

            errorMessage = error;

            return connectionSuccessful;
        }
    }
}

namespace Talbenor.GisLink.Common.Data.Db
{
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Linq;

    using Talbenor.DataAccess;

    /// <summary>
    /// Class to calculate Sql Server metadata.
    /// </summary>
    public class SqlServerMetadata
    {
        private string m_catalogColumnName;


        public DbConnectionInformation ConnectionInformation;

        private string m_SQLGetUserCatalogs;

        /// <summary>
        /// Initializes a new instance of the <see cref="SqlServerMetadata"/> class. 
        /// </summary>
        /// <param name="connectionInfo">
        /// The connection info.
        /// </param>
        public SqlServerMetadata(DbConnectionInformation connectionInfo)
        {
            ConnectionInformation = connectionInfo;
            m_catalogColumnName = "CATALOG_NAME";
            // It lists only the databases the login can access and leaves out the four system
            // databases, with the result column aliased so ConvertTableToCatalogList can read it
            // by name.
            m_SQLGetUserCatalogs = "SELECT name AS " + m_catalogColumnName + " FROM sys.databases\r\n                WHERE (HAS_DBACCESS(name) = 1)\r\n                AND (name <> 'master')\r\n                AND (name <> 'model')\r\n                AND (name <> 'msdb')\r\n                AND (name <> 'tempdb');";
        }


        /// <summary>
        /// Get the list of User Catalogs for the Database.
        /// </summary>
        /// <param name="timeOut">The timeout in seconds.</param>
        /// <returns>
        /// The List of Catalogs.
        /// </returns>
        public List<string> GetUserCatalogs(int timeOut = 15)
        {
            var table = this.BuildUserCatalogExecutor(timeOut).Execute();

            return this.ConvertTableToCatalogList(table);
        }

        /// <summary>
        /// Convert a DataTable into a list of catalogs
        /// </summary>
        /// <param name="table">The DataTable to convert.</param>
        /// <returns>The List of Catalogs.</returns>
        private List<string> ConvertTableToCatalogList(DataTable table)
        {
            // Field<string> maps DBNull to null, so a null name would appear as a null entry
            // rather than throwing.
            return table.Rows.OfType<DataRow>().Select(row => row.Field<string>(m_catalogColumnName)).ToList();
        }

        /// <summary>
        /// Build the Executor to run the curent query against the Sql Server.
        /// </summary>
        /// <param name="timeOut">The timeout in seconds.</param>
        /// <returns>The Commad Executor.</returns>
        private IDbCommandExecutor<DataTable> BuildUserCatalogExecutor(int timeOut)
        {
            var connection = new ConnectionInfoDbDatabase(ConnectionInformation);
            var sqlCommand = connection.GetDbCommand(m_SQLGetUserCatalogs);
            // CommandTimeout is in seconds, and zero means the command waits indefinitely.
            sqlCommand.CommandTimeout = timeOut;
            var dataTable = new DataTable();
            // A new database wrapper per call means each execution opens, and then closes, its own
            // connection.
            return new DataTableFillExecutor(sqlCommand, connection.GetDbExceptionInterpreter(), connection.GetDbDataAdapter(), dataTable);
        }
    }
}

/*
 * Loads the constraint service settings from a database table and returns them as a
 * ConstraintServiceConfig. Execute reads the whole table through the ConstraintsDb helpers with
 * the connection string and provider given at construction. It hands the filled DataTable to
 * GetConfigFromDataTable, which maps the first row, and then attaches the matching connection
 * entry from ConfigurationManager. Any exception on that path is logged through the injected
 * logger and rethrown.
 */
using System;
using System.Linq;
using System.Data;
using System.Data.Common;
using Talbenor.Configuration;
using Talbenor.Configuration.ConnectionStrings;
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Logging;

namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.Configuration.Commands
{
    public class SqliteBuildConfigCommand : IBuildConfigCommand
    {
        #region Properties

        public ILogger Logger { get; set; }

        public string ConnectionString { get; set; }

        public string Provider { get; set; }

        #endregion

        #region Constructors

        /// <summary>
        /// Only stores the values; nothing is checked or opened until Execute runs.
        /// </summary>
        public SqliteBuildConfigCommand(string connectionString, string provider, ILogger logger)
        {
            Provider = provider;
            ConnectionString = connectionString;
            Logger = logger;
        }

        #endregion

        #region Methods

        /// <summary>
        /// gets the configuration from the database
        /// </summary>
        public ConstraintServiceConfig Execute()
        {
            ConstraintServiceConfig config;

            ConstraintsDb db = new ConstraintsDb();
            string sql = "SELECT * FROM ConstraintServiceConfig";

            try
            {
                DataTable configTable = new DataTable();

                // The connection and the adapter are disposed when these blocks end, after Fill
                // has loaded every row into configTable.
                using (DbConnection conn = db.GetDbConnection(ConnectionString, Provider))
                {
                    DbCommand cmd = db.GetCommand(sql, conn);
                    using (DbDataAdapter da = db.GetDbDataAdapter(cmd))
                    {
                        // Opens the connection only when the helper did not return it already
                        // open.
                        if (conn.State != ConnectionState.Open)
                        {
                            conn.Open();
                        }

                        da.SelectCommand = cmd;
                        da.Fill(configTable);
                    }
                }

                config = GetConfigFromDataTable(configTable);

                DBConnectionBase[] connections = ConfigurationManager.GetConnectionStrings();

                // Matches the row's ConnectionStringId against the configured entries; if no entry
                // has that ID, DatabaseConnection is set to null.
                var dbConnection = connections.FirstOrDefault(x => x.ID == config.ConnectionStringId);

                config.DatabaseConnection = dbConnection;

            }
            catch (System.Exception err)
            {
                Logger.LogException("GetConstraintServiceConfig", err);
                // After logging under the name GetConstraintServiceConfig, a bare throw rethrows
                // the same exception with its original stack trace.
                throw;

            }

            return config;
        }

        /// <summary>
        /// creates a ConstraintServiceConfig instance from the data passed in
        /// </summary>
        /// <returns>A constraintServicceConfig instance</returns>
        private ConstraintServiceConfig GetConfigFromDataTable(DataTable table)
        {
            ConstraintServiceConfig config = null;
            // An empty table makes this method return null; when there are several rows, only the
            // first is read.
            if (table.Rows.Count > 0)
            {
                DataRow row = table.Rows[0];

                // Field<T> throws when a column is missing or its value cannot be cast, and for
                // int, double, long and bool it also throws on a database null. MasterMapProperty
                // is filled from the MasterMapPropertyToDisplay column.
                config = new ConstraintServiceConfig
                {
                    TimeoutMilliseconds = row.Field<int>("TimeoutMilliseconds"),
                    MinimumSearchResolution = row.Field<double>("MinimumSearchResolution"),
                    SearchesTable = row.Field<string>("SearchesTable"),
                    ConstraintsTable = row.Field<string>("ConstraintsTable"),
                    ConnectionStringId = row.Field<long>("ConnectionStringId"),
                    ConstraintSearchEnabledProperty = row.Field<string>("ConstraintSearchEnabledProperty"),
                    GeognosisUrl = row.Field<string>("GeognosisUrl"),
                    ConstraintsSwdPath = row.Field<string>("ConstraintsSwdPath"),
                    GeognosisPingInterval = row.Field<int>("GeognosisPingInterval"),
                    TableTemplateFile = row.Field<string>("TableTemplateFile"),
                    FrontTemplateFile = row.Field<string>("FrontTemplateFile"),
                    BackTemplateFile = row.Field<string>("BackTemplateFile"),
                    RowHeightCoefficient = row.Field<double>("RowHeightCoefficient"),
                    PageHeight = row.Field<int>("PageHeight"),
                    MasterMapProperty = row.Field<string>("MasterMapPropertyToDisplay"),
                    SaveToDB = row.Field<bool>("SaveToDB")
                };
            }

            return config;

        }

        #endregion
    }
}

/*
 * Reads the service configuration and the per-map configuration from the configuration database,
 * creating a new ConstraintsDb on each call. For the service configuration it also finds the
 * connection string whose ID equals the row's ConnectionStringId and attaches it as
 * DatabaseConnection.
 */
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Logging;
using System.Linq;
using System.Data.Common;
using Talbenor.Configuration;

namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.Configuration.Commands
{
    public class SqliteBuildServiceConfigCommand : IBuildConfigCommand
    {
        public ILogger Logger { get; set; }
        public string ConnectionString { get; set; }
        public string Provider { get; set; }

        public SqliteBuildServiceConfigCommand(string connectionString, string provider, ILogger logger)
        {
            Provider = provider;
            ConnectionString = connectionString;
            Logger = logger;
        }
        public ConstraintServiceConfig GetServiceConfig()
        {
            ConstraintsDb constraintsDb = new ConstraintsDb(ConnectionString, Provider);                
            ConstraintServiceConfig result = constraintsDb.GetConstraintServiceConfig();
            if (result != null)
            {                    
                var connectionStrings = ConfigurationManager.GetConnectionStrings();
                var connectionString = connectionStrings
                    .FirstOrDefault(x => x.ID == result.ConnectionStringId);
                result.DatabaseConnection = connectionString;
            }
            return result;
        }

        public MapSearchConfig GetMapSearchConfig(string mapName)
        {
            ConstraintsDb constraintsDb = new ConstraintsDb(ConnectionString, Provider);
            // Returns null when no row has this map name.
            return constraintsDb.GetMapSearchConfiguration(mapName);
        }
        
    }

}

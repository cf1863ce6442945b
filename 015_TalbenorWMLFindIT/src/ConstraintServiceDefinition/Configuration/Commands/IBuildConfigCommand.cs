/*
 * Supplies the overall service configuration and, for a given map name, its map search
 * configuration.
 */
using System.Configuration;
using System.Data.OracleClient;

namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.Configuration.Commands
{
    public interface IBuildConfigCommand
    {
        ConstraintServiceConfig GetServiceConfig();
        MapSearchConfig GetMapSearchConfig(string mapName);
    }
}

// Stand-in for the site's configuration library (Talbenor.Configuration): its database
// connections and its maps, read from the site's web.config. The connections are the
// <connectionStrings> entries (listed after a <clear/>), numbered from 1 in their order; the maps
// are the appSettings "DefaultMapName" and "<map name>.Resolutions" (a comma-separated list).
using System.Configuration;
using System.Globalization;
using System.Linq;
using Talbenor.Configuration.Configuration.Exceptions;
using Talbenor.Configuration.ConnectionStrings;

namespace Talbenor.Configuration
{
    public static class ConfigurationManager
    {
        public static DBConnectionBase[] GetConnectionStrings() =>
            System.Configuration.ConfigurationManager.ConnectionStrings.Cast<ConnectionStringSettings>()
                .Select((c, i) => new DBConnectionBase { ID = i + 1, Name = c.Name, ConnectionString = c.ConnectionString, ProviderName = c.ProviderName })
                .ToArray();

        public static string GetDefaultMapName() =>
            System.Configuration.ConfigurationManager.AppSettings["DefaultMapName"] ?? throw new NoMapsException("The site has no maps.");

        public static MapConfiguration GetMapConfiguration(string mapName)
        {
            string resolutions = System.Configuration.ConfigurationManager.AppSettings[mapName + ".Resolutions"]
                ?? throw new NoMapsException($"The site has no map '{mapName}'.");
            return new MapConfiguration
            {
                Name = mapName,
                Resolutions = resolutions.Split(',').Select(r => decimal.Parse(r, CultureInfo.InvariantCulture)).ToArray()
            };
        }
    }

    public class MapConfiguration
    {
        public string Name { get; set; }
        public decimal[] Resolutions { get; set; } = new decimal[0];
    }
}

namespace Talbenor.Configuration.ConnectionStrings
{
    public class DBConnectionBase
    {
        public long ID { get; set; }
        public string Name { get; set; }
        public string ConnectionString { get; set; }
        public string ProviderName { get; set; }
    }
}

namespace Talbenor.Configuration.Configuration.Exceptions
{
    public class NoMapsException : System.Exception
    {
        public NoMapsException(string message) : base(message)
        {
        }
    }
}

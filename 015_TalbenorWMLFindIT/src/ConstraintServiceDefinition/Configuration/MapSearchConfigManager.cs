/*
 * Returns the search configuration for one map from a cache, reading it from the configuration
 * database on a miss and caching non-null results. Each map has its own key: the base key joined
 * to the map name with an underscore. GetConfig and SetConfig build this key the same way, so a
 * value set for a map is found by a later GetConfig for that map. Database reads and cache saves
 * run under one lock.
 */
using System;
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Configuration.Commands;
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Logging;

namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.Configuration
{
    public class MapSearchConfigManager : IConfigManager<MapSearchConfig>
    {                
        private object m_getConfigLock = new object();
        private string m_cacheKey = "MapSearcheConfiguration";

        public string ConnectionString { get; set; }
        public string Provider { get; set; }

        private ICache<MapSearchConfig> m_cache;
        public ICache<MapSearchConfig> Cache
        {
            get => m_cache ?? GetCache();
            set => m_cache = value;
        }

        public virtual ICache<MapSearchConfig> GetCache()
        {
            return new HttpContextMapSearchConfigCache();
        }

        #region IConfigManager

        public MapSearchConfig GetConfig(string MapName)
        {
            // For example, the map name Roads gives the key MapSearcheConfiguration_Roads.
            string cacheKey = $"{m_cacheKey}_{MapName}";
            MapSearchConfig config = Cache.Retrieve(cacheKey);
            if (config != null)
                return config;
            lock (m_getConfigLock)
            {
                var buildServiceConfigCommand = GetBuildConfigCommand();
                try
                {
                    config = buildServiceConfigCommand.GetMapSearchConfig(MapName);
                }
                catch (Exception exception)
                {
                    // Exceptions from the read are wrapped, and the original is kept as the inner
                    // exception.
                    throw new ConstraintServiceConfigException("Unable to read configuration.", exception);

                }
                // A map with no row gives null, which is returned but not cached, so a later call
                // reads the database again.
                if (config != null)
                {
                    Cache.Save(cacheKey, config);
                }
            }
            return config;
        }

        public void SetConfig(MapSearchConfig config)
        {
            lock (m_getConfigLock)
            {
                // The key comes from config.MapName, so config must not be null.
                string cacheKey = $"{m_cacheKey}_{config.MapName}";
                Cache.Save(cacheKey, config);
            }
        }
        #endregion

        public virtual IBuildConfigCommand GetBuildConfigCommand()
        {
            return new Commands.SqliteBuildServiceConfigCommand(ConnectionString, Provider, new ErrorReporterLogger());
        }
    }
}

/*
 * Returns the constraint service configuration from a cache, loading it from the configuration
 * database on a miss and caching the result. The cache key is fixed, so one stored configuration
 * answers every call whatever map name is passed. Loading and SetConfig share one lock, so only
 * one thread at a time runs the database read or writes the cache.
 */
using System;
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Configuration.Commands;
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Logging;

namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.Configuration
{
    public class ConstraintsServiceConfigManager : IConfigManager<ConstraintServiceConfig>
    {
        private object m_getConfigLock = new object();
        private string m_cacheKey = "ConstraintsServiceConfiguration";

        public string ConnectionString { get; set; }
        public string Provider { get; set; }

        private ICache<ConstraintServiceConfig> m_cache;
        public ICache<ConstraintServiceConfig> Cache
        { 
            // With no cache assigned, a new cache object is created on each access. The
            // HttpContext cache holds no state of its own, so saved entries still persist.
            get => m_cache ?? GetCache();
            set => m_cache = value;
        }

        public virtual ICache<ConstraintServiceConfig> GetCache()
        {
            return new HttpContextConstraintConfigCache();
        }

        #region IConfigManager

        public ConstraintServiceConfig GetConfig(string MapName)
        {
            ConstraintServiceConfig config = Cache.Retrieve(m_cacheKey);
            if (config != null)
                return config;
            // Callers that missed the cache before reaching the lock still each run their own
            // database read once they acquire it.
            lock (m_getConfigLock)
            {
                var buildServiceConfigCommand = GetBuildConfigCommand();
                try
                {
                    config = buildServiceConfigCommand.GetServiceConfig();
                }
                catch (Exception exception)
                {
                    // Any exception from the read is wrapped, and the original is kept as the
                    // inner exception.
                    throw new ConstraintServiceConfigException("Unable to read configuration.", exception);

                }
                // A null result is not cached, so the next call queries the database again.
                if (config != null)
                {
                    Cache.Save(m_cacheKey, config);
                }
            }
            return config;
        }

        public void SetConfig(ConstraintServiceConfig config)
        {
            lock (m_getConfigLock)
            {
                Cache.Save(m_cacheKey, config);
            }
        }
        #endregion

        public virtual IBuildConfigCommand GetBuildConfigCommand()
        {
            return new Commands.SqliteBuildServiceConfigCommand(ConnectionString, Provider, new ErrorReporterLogger());
        }
    }
}

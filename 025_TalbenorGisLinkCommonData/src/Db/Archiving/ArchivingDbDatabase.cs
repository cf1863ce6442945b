/*
 * Supplies a DbTableArchiver for the provider and connection string this database was built with,
 * using the CreateDbTableArchiver factory extension.
 */
using System.Data.Common;

namespace Talbenor.GisLink.Common.Data.Db.Archiving
{
    public class ArchivingDbDatabase : ConnectionInfoDbDatabase
    {
        public ArchivingDbDatabase(IDbConnectionInformation connectionInformation) : base(connectionInformation)
        {

        }

        public ArchivingDbDatabase(string connectionString, string provider) : base(connectionString, provider)
        {

        }

        /// <summary>
        /// Returns null when no provider factory is found. Otherwise the archiver receives a new
        /// DbConnectionInformation built from this database's connection string and provider.
        /// </summary>
        public DbTableArchiver GetTableArchiver()
        {
            DbTableArchiver dbArchiver = null;
            DbProviderFactory providerFactory = DbProviderFactories.GetFactory(Provider);

            if (providerFactory != null)
            {
                dbArchiver = providerFactory.CreateDbTableArchiver();
                dbArchiver.ConnectionInformation = new DbConnectionInformation(ConnectionString, Provider);
            }

            return dbArchiver;
        }
    }
}

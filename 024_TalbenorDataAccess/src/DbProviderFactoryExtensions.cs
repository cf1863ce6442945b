using System;
using System.Data.Common;

namespace Talbenor.DataAccess
{
    public static class DbProviderFactoryExtensions
    {
        /// <summary>
        /// Returns database object of the corresponding database object type and specialization
        /// </summary>
        /// <typeparam name="TBaseClass">The base class</typeparam>
        /// <typeparam name="TDefault">The default implementation class</typeparam>
        /// <typeparam name="TOracle">The oracle implementation of the base class</typeparam>
        /// <typeparam name="TSqlServer">The SQL Server implementation of the base class</typeparam>
        /// <typeparam name="TPostgres">The Postgres implementation of the base class</typeparam>
        /// <typeparam name="TSqlite">The Sqlite implementation of the base class</typeparam>
        /// <typeparam name="TMySql">The MySQL implementation of the base class</typeparam>
        /// <param name="factory">The database provider factory being used</param>
        /// <param name="provider">The provider invariant</param>
        /// <returns>An instance of the implementation matching the provider</returns>
        public static TBaseClass GetDbObject<TBaseClass, TDefault, TOracle, TSqlServer, TPostgres, TSqlite, TMySql>(this DbProviderFactory factory, string provider)
            where TDefault : TBaseClass, new()
            where TOracle : TBaseClass, new()
            where TSqlServer : TBaseClass, new()
            where TPostgres : TBaseClass, new()
            where TSqlite : TBaseClass, new()
            where TMySql : TBaseClass, new()
        {
            TBaseClass result;

            // Only the known provider names pick a specialised type; OLE DB, a null-safe miss and
            // any unlisted provider get TDefault. A null provider throws NullReferenceException.
            switch (provider.ToLower())
            {
                //for sql server
                case "sqloledb":
                case "msdasql":
                case "system.data.sqlclient":
                    result = new TSqlServer();
                    break;
                //for oracle
                case "oracle.manageddataaccess.client":
                case "system.data.oracleclient":
                    result = new TOracle();
                    break;
                case "npgsql":
                    result = new TPostgres();
                    break;
                case "system.data.sqlite":
                    result = new TSqlite();
                    break;
                case "mysql.data.mysqlclient":
                    result = new TMySql();
                    break;
                //default it back
                case "system.data.oledb": // access
                default:
                    result = new TDefault();
                    break;
            }

            return result;
        }

        /// <summary>
        /// Retrieves the provider invariant from the DbProviderFactory
        /// </summary>
        /// <param name="factory">The DbProviderFactory</param>
        /// <returns>A string containing the provider invariant</returns>
        public static string GetProviderInvariant(this DbProviderFactory factory)
        {
            string providerInvariant = null;
            // Column 2 of the GetFactoryClasses table is the InvariantName column.
            int counter = 2;
            //get the ProviderInvariantColumnIndex
            var providers = DbProviderFactories.GetFactoryClasses();
            foreach (System.Data.DataRow dr in providers.Rows)
            {
                //initialize the type; a listed provider that doesn't load (as Mono lists OleDb) is skipped
                Type type;
                try { type = DbProviderFactories.GetFactory(dr[counter].ToString()).GetType(); }
                catch (Exception) { continue; }
                if (factory.GetType() == type)
                {
                    providerInvariant = dr[counter].ToString();
                    break;
                }
            }
            // Null when the factory's type is not registered; CreateDbExceptionInterpreter then
            // passes null to GetDbObject, which throws on ToLower.
            return providerInvariant;
        }

        public static DbExceptionInterpreter CreateDbExceptionInterpreter(this DbProviderFactory factory)
        {
            var providerInvariant = factory.GetProviderInvariant();
            // Only Oracle and SQL Server get their own interpreters; Postgres, SQLite, MySQL and
            // all other providers use the generic DbExceptionInterpreter.
            return factory.GetDbObject<DbExceptionInterpreter, DbExceptionInterpreter, OracleExceptionInterpreter, SqlServerExceptionInterpreter, DbExceptionInterpreter, DbExceptionInterpreter, DbExceptionInterpreter>(providerInvariant);
        }
    }
}

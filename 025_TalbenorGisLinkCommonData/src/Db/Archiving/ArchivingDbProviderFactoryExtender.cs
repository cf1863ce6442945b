/*
 * Chooses a database-specific implementation from a DbProviderFactory's provider name. GetDbObject
 * maps known provider names onto one of six type arguments and constructs that type.
 * CreateDbTableArchiver calls it so that only the SQL Server provider names produce a
 * SqlServerTableArchiver. Every other name, known or not, gets the private
 * UnimplementedDbTableArchiver, whose members all throw NotSupportedException.
 */
using System;
using System.Data.Common;
using System.Data.OleDb;
using Talbenor.DataAccess;

namespace Talbenor.GisLink.Common.Data.Db.Archiving
{
    public static class ArchivingDbProviderFactoryExtender
    {
        /// <summary>
        /// Matching ignores case because the name is lower-cased first. For example,
        /// "System.Data.SqlClient" becomes "system.data.sqlclient" and constructs TSqlServer. The
        /// new() constraints let each branch construct its type directly, and the base-type
        /// constraints let the result be returned as TBaseClass.
        /// </summary>
        public static TBaseClass GetDbObject<TBaseClass, TDefault, TOracle, TSqlServer, TPostgres, TSqlite, TMySql>( this DbProviderFactory factory, string provider ) 
            where TDefault : TBaseClass, new() where TOracle : TBaseClass, new()  
            where TSqlServer : TBaseClass, new()
            where TPostgres : TBaseClass, new()
            where TSqlite : TBaseClass, new() 
            where TMySql : TBaseClass, new()
        {
            //Declarations
            TBaseClass dbObject;

            //Initializations
            switch ( provider.ToLower() )
            {
                // These three names, which include the OLE DB and ODBC providers, all map to the
                // SQL Server implementation.
                case "sqloledb":
                case "msdasql":
                case "system.data.sqlclient":
                    dbObject    = new TSqlServer();
                    break;
                case "oracle.manageddataaccess.client":
                case "system.data.oracleclient":
                    dbObject    = new TOracle();
                    break;
                case "npgsql":
                    dbObject    = new TPostgres();
                    break;
                case "system.data.sqlite":
                    dbObject    = new TSqlite();
                    break;
                case "mysql.data.mysqlclient":
                    dbObject    = new TMySql();
                    break;
#pragma warning disable CC0021	// "Use nameof"
                // The OLE DB provider name has no branch of its own. It falls through to the
                // default branch together with every unrecognized name.
                case "system.data.oledb":
#pragma warning restore CC0021	
                default:
                    dbObject    = new TDefault();
                    break;
            }

            //Return
            return dbObject;
        }

        public static DbTableArchiver CreateDbTableArchiver( this DbProviderFactory factory )
        {
            // Only the SQL Server slot holds a working type. The default, Oracle, Postgres, SQLite
            // and MySQL slots all resolve to UnimplementedDbTableArchiver.
            string provider     = factory.GetProviderInvariant();
            DbTableArchiver archiver    = GetDbObject
            <
                DbTableArchiver,
                ArchivingDbProviderFactoryExtender.UnimplementedDbTableArchiver,
                ArchivingDbProviderFactoryExtender.UnimplementedDbTableArchiver,
                SqlServerTableArchiver,
                ArchivingDbProviderFactoryExtender.UnimplementedDbTableArchiver,
                ArchivingDbProviderFactoryExtender.UnimplementedDbTableArchiver,
                ArchivingDbProviderFactoryExtender.UnimplementedDbTableArchiver
            >(factory, provider);

            return archiver;
        }

        //Private Classes
        private class UnimplementedDbTableArchiver : DbTableArchiver
        {
            /// <summary>
            /// Every member of this class throws NotSupportedException, including Dispose, the
            /// ConnectionInformation setter and event subscription. As a result,
            /// ArchivingDbDatabase.GetTableArchiver throws when it assigns ConnectionInformation
            /// for any provider other than the SQL Server ones.
            /// </summary>
            public override void Archive( string table )
            {
                throw new NotSupportedException();
            }

            public override bool ArchiveEnvironmentExists()
            {
                throw new NotSupportedException();
            }

            public override void DeArchive( string table )
            {
                throw new NotSupportedException();
            }

            public override void Dispose()
            {
                throw new NotSupportedException();
            }

            public override ArchiveState GetCurrentState( string table )
            {
                throw new NotSupportedException();
            }

            public override void RemoveArchivingEnvironment()
            {
                throw new NotSupportedException();
            }

            public override void SendMessage( string message )
            {
                throw new NotSupportedException();
            }

            public override void SetUpArchivingEnvironment()
            {
                throw new NotSupportedException();
            }

            public override IDbConnectionInformation ConnectionInformation
            {
                get
                {
                    throw new NotSupportedException();
                }
                set
                {
                    throw new NotSupportedException();
                }
            }

            public override bool MessagingEnabled
            {
                get
                {
                    throw new NotSupportedException();
                }
                set
                {
                    throw new NotSupportedException();
                }
            }

            /// <summary>
            /// Even adding a handler throws, so ArchiveTable's subscription to Message cannot
            /// succeed on this type.
            /// </summary>
            public override event EventHandler<string> Message
            {
                add
                {
                    throw new NotSupportedException();
                }

                remove
                {
                    throw new NotSupportedException();
                }
            }
        }
    }
}

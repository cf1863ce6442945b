/*
 * Saves a constraint search inside a database transaction by passing it to the provider-specific
 * IConstraintResultsInsert that subclasses create. When no Connection has been set, Save gets its
 * own connection from GetConnection, begins a transaction, runs the insert, commits, and then
 * clears both properties. When a caller has set Connection and Transaction beforehand, Save reuses
 * them and leaves committing to that caller.
 */
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Results;
using System.Data.Common;

namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.Commands
{
    public abstract class SaveResultsBase : ISaveResultsCommand
    {
        protected abstract DbConnection GetConnection();
        protected abstract IConstraintResultsInsert GetConstraintResultsInsert(DbConnection conn, DbTransaction transaction);
        public string ConnectionString { get; set; }
        public string SearchesTable { get; set; }
        public string ConstraintsTable { get; set; }
        public DbConnection Connection { get; set; }
        public DbTransaction Transaction { get; set; }

        protected SaveResultsBase(string connectionString, string searchesTable, string constraintsTable)
        {
            ConnectionString = connectionString;            
            SearchesTable = searchesTable;
            ConstraintsTable = constraintsTable;
        }

        /// <summary>
        /// An existing Transaction is returned as is, without opening the connection. Otherwise the
        /// connection is opened and a transaction begun; a null connection yields a null
        /// transaction.
        /// </summary>
        protected virtual DbTransaction GetTransaction(DbConnection connection)
        {
            if (Transaction == null)
            {
                connection?.Open();
                Transaction = connection?.BeginTransaction();
            }

            return Transaction;
        }

        public virtual string Save(ConstraintSearchResults searchResults)
        {
            string polygonId;

            if (Connection == null)
            {
                // Connection is assigned before disposal and cleared afterwards, so a second Save on
                // the same instance opens its own connection again.
                try
                {
                    using (var connection = Connection = GetConnection())
                    {
                        using (var transaction = GetTransaction(Connection))
                        {
                            var constraintResultsInsert = GetConstraintResultsInsert(Connection, transaction);
                                polygonId = constraintResultsInsert.Insert(searchResults);
                                // Commit is reached only after every row has been written. If
                                // Insert throws, the transaction is disposed without this commit.
                                Transaction.Commit();                        
                        }
                    }
                }
                finally
                {
                    Connection = null;
                    Transaction = null;
                }
            }
            else { 
                // The caller's connection and transaction are used here without being committed or
                // disposed, so several saves can join one unit of work.
                IConstraintResultsInsert constraintResultsInsert = GetConstraintResultsInsert(Connection,
                Transaction);
                polygonId = constraintResultsInsert.Insert(searchResults);
            }                
            return polygonId.ToString();
        }
    }
}

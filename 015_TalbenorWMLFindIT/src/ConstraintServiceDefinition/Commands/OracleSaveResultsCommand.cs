/*
 * Supplies the Oracle-specific parts of a SaveResultsBase command: the connection it works on and
 * the inserter that writes to the searches and constraints tables.
 */
using System.Data.Common;
using System.Data.OracleClient;

namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.Commands
{
    public class OracleSaveResultsCommand : SaveResultsBase
    {
        public OracleSaveResultsCommand(string connectionString, string searchesTable, string constraintsTable)
            : base(connectionString, searchesTable, constraintsTable)
        {
        }

        /// <summary>
        /// Reuses the Connection already held when it is not null; only otherwise is a new
        /// OracleConnection built from ConnectionString.
        /// </summary>
        protected override DbConnection GetConnection() => Connection ?? new OracleConnection(ConnectionString);

        protected override IConstraintResultsInsert GetConstraintResultsInsert(DbConnection conn, DbTransaction transaction)
        {
            // Setting Transaction makes the inserts join the caller's transaction on the same
            // connection.
            return new OracleConstraintResultsInsert(conn, SearchesTable, ConstraintsTable)
            {
                Transaction = transaction
            };
        }
    }
}

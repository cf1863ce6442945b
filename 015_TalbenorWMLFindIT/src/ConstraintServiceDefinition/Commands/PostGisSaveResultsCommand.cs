/*
 * Supplies the Npgsql-based parts of a SaveResultsBase command: the connection it works on and the
 * inserter that writes to the searches and constraints tables.
 */
using System.Data.Common;

using Npgsql;

namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.Commands
{
    public class PostGisSaveResultsCommand : SaveResultsBase
    {
        public PostGisSaveResultsCommand(string connectionString, string searchesTable, string constraintsTable)
            : base(connectionString, searchesTable, constraintsTable)
        {
        }

        /// <summary>
        /// Reuses the Connection already held when it is not null; only otherwise is a new
        /// NpgsqlConnection built from ConnectionString.
        /// </summary>
        protected override DbConnection GetConnection() => Connection ?? new NpgsqlConnection(ConnectionString);

        protected override IConstraintResultsInsert GetConstraintResultsInsert(DbConnection conn, DbTransaction transaction)
        {
            // Setting Transaction makes the inserts join the caller's transaction on the same
            // connection.
            return new PostGisConstraintResultsInsert(conn, SearchesTable, ConstraintsTable)
            {
                Transaction = transaction
            };
        }
    }
}

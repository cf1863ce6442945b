/*
 * Supplies the SQL Server parts of a SaveResultsBase command: the connection it works on and the
 * inserter that writes to the searches and constraints tables.
 */
using System.Data.Common;
using System.Data.SqlClient;

namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.Commands
{
    public class SqlServerSaveResultsCommand : SaveResultsBase
    {
        public SqlServerSaveResultsCommand(string connectionString, string searchesTable, string constraintsTable)
            : base(connectionString, searchesTable, constraintsTable)
        {

        }

        /// <summary>
        /// Reuses the Connection already held when it is not null; only otherwise is a new
        /// SqlConnection built from ConnectionString.
        /// </summary>
        protected override DbConnection GetConnection() => Connection ?? new SqlConnection(ConnectionString);

        protected override IConstraintResultsInsert GetConstraintResultsInsert(DbConnection conn, DbTransaction transaction)
        {
            // Setting Transaction makes the inserts join the caller's transaction on the same
            // connection.
            return new SqlServerConstraintResultsInsert(conn, SearchesTable, ConstraintsTable)
            {
                Transaction = transaction
            };
        }
    }
}

/*
 * Builds an ISaveResultsCommand from a connection string, provider name, and the searches and
 * constraints table names.
 */
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Configuration;

namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.Commands
{
    public interface ISaveResultsFactory
    {
        ISaveResultsCommand CreateCommand(string connectionString, string provider, string searchesTable, string constraintsTable);
    }
}

/*
 * Chooses the save-results command for a provider name and passes the connection string and table
 * names through unchanged.
 */
using System;

namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.Commands
{
    public class SaveResultsFactory : ISaveResultsFactory
    {
        public ISaveResultsCommand CreateCommand(string connectionString, string provider, string searchesTable, string constraintsTable)
        {
            // Lowercasing makes the match case-insensitive, so "Npgsql" selects the PostGIS
            // command. The provider must not be null.
            provider = provider.ToLower();
            ISaveResultsCommand command = null;
            switch (provider)
            {
                case "system.data.sqlclient":
                    command = new SqlServerSaveResultsCommand(connectionString, searchesTable, constraintsTable);
                    break;
                case "system.data.oracleclient":
                    command = new OracleSaveResultsCommand(connectionString, searchesTable, constraintsTable);
                    break;
                case "npgsql":
                    command = new PostGisSaveResultsCommand(connectionString, searchesTable, constraintsTable);
                    break;
            }
            // The result is null when the provider matches none of the three cases.
            return command;
        }
    }
}

/*
 * Persists constraint search results through one Save call that returns a string.
 */
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Results;

namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.Commands
{
    public interface ISaveResultsCommand
    {
        string Save(ConstraintSearchResults searchResults);
    }
}

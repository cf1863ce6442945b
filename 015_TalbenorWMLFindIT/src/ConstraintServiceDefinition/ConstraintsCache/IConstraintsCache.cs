/*
 * Stores constraint search results and lets callers fetch or remove an entry by string id.
 */
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Results;

namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.ConstraintsCache
{
    public interface IConstraintsCache
    {
        void SaveResults(ConstraintSearchResults results);
        ConstraintSearchResults GetResults(string id);
        void Remove(string id);
    }
}

using Talbenor.WML.FindIT.ConstraintServiceDefinition.Results;

namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.Commands
{
    /// <summary>
    /// Stores a whole ConstraintSearchResults in one call, covering both the search parameters and
    /// the per-layer tabulated rows.
    /// </summary>
    public interface IConstraintResultsInsert
    {
        /// <summary>
        /// Save search parameters (the <see cref="Results.SearchArea" /> combined with configuration) and
        /// capture the tabulate data in a <see cref="Results.LayerAttributes" />
        /// combined with <see cref="Results.LayerDescription" />
        /// </summary>
        /// <returns>the inserted search Id</returns>
        string Insert(ConstraintSearchResults searchResults);
    }
}

namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.ConstraintsCache
{
    using Results;
    using System.Web;

    /// <summary>
    /// A constraints cache using the session object to persist the ConstraintsResults objects.
    /// </summary>
    public class SessionConstraintsCache : IConstraintsCache
    {
        /// <summary>
        /// Saves a search results to the session under the given key.
        /// </summary>
        /// <param name="results">The <see cref="ConstraintSearchResults"/> to save .</param>
        public void SaveResults(ConstraintSearchResults results)
        {
            if (HttpContext.Current.Session != null)
            {
                HttpContext.Current.Session[results.SearchID] = results;
            }
        }

        /// <summary>
        /// Retrieves a search results from the session. The key is the ID of the constraints search.
        /// </summary>
        /// <param name="id">The ID of the constraints search.</param>
        /// <returns>The <see cref="ConstraintSearchResults"/> for the given search.</returns>
        public ConstraintSearchResults GetResults(string id)
        {
            ConstraintSearchResults results = (ConstraintSearchResults)HttpContext.Current.Session?[id];

            return results;
        }

        /// <summary>
        /// Remove the results with the given key.
        /// </summary>
        /// <param name="id">The ID of the constraints search results to remove.</param>
        public void Remove(string id)
        {
            HttpContext.Current.Session?.Remove(id);
        }
    }
}

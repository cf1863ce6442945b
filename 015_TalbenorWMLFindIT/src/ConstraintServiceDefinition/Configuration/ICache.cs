using Talbenor.WML.FindIT.ConstraintServiceDefinition.Configuration;

namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.Configuration
{
    /// <summary>
    /// generic cache keyed by id
    /// </summary>
    public interface ICache<T>
    {
        /// <summary>
        /// add to the cache
        /// </summary>
        void Save(string id, T input);

        /// <summary>
        /// Retrieve from the cache
        /// </summary>
        T Retrieve(string id);
    }
}

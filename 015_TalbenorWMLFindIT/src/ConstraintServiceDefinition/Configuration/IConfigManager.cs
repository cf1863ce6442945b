namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.Configuration
{
    /// <summary>
    /// Retrieve config class of T
    /// </summary>
    public interface IConfigManager<out T>
    {
        /// <summary>
        /// T is covariant, so a manager of a derived config can serve as a manager of its base
        /// type.
        /// </summary>
        T GetConfig(string MapName);
    }
}

namespace Talbenor.GisLink.Common.Data.Db
{
    // tag::definition[]
    /// <summary>
    /// Represents a provider specific connection string/provider name combination.
    /// </summary>
    public interface IDbConnectionInformation
    {
        /// <summary>
        /// Gets the connection string to access the database.
        /// </summary>
        string ConnectionString { get; }

        /// <summary>
        /// Gets the provider identifier for the database connection.
        /// </summary>
        string Provider { get; }
    }
    // end::definition[]
}

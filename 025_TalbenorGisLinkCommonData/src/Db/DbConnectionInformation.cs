using System.Collections.Generic;
using System.Data.Common;

namespace Talbenor.GisLink.Common.Data.Db
{
    /// <summary> Builds a custom connection string based on incoming parameters. </summary>
    public class DbConnectionInformation : IDbConnectionInformation
    {
        /// <summary> The <see cref="DbConnectionStringBuilder"/> used to build the connection string. </summary>
        private DbConnectionStringBuilder ConnectionStringBuilder;

        /// <summary> Get the database provider. </summary>
        public string Provider { get; private set; }

        /// <summary> The connection string provided by the <see cref="DbConnectionStringBuilder"/>. </summary>
        public string ConnectionString
        {
            get { return ConnectionStringBuilder.ConnectionString; }
        }

        /// <summary> Initialise the connection string. </summary>
        /// <param name="provider"> The database provider to target. </param>
        public DbConnectionInformation(string provider)
        {
            Provider = provider;
            // Provider must be set first because GetConnectionStringBuilder reads it, and an
            // unregistered provider name makes GetFactory throw.
            ConnectionStringBuilder = GetConnectionStringBuilder();
        }

        /// <summary> Initialise with an existing connection string. </summary>
        /// <param name="connectionString"> The existing connection string. </param>
        /// <param name="provider"> The database provider to target. </param>
        public DbConnectionInformation(string connectionString, string provider)
            : this(provider)
        {
            // Assigning the whole string replaces anything the builder held and parses it using
            // the provider's own keyword rules.
            ConnectionStringBuilder.ConnectionString = connectionString;
        }

        /// <summary> Initialise with a collection of key-value attributes. </summary>
        /// <param name="collection"> The collection of key-value attributes. </param>
        /// <param name="provider"> The database provider to target. </param>
        public DbConnectionInformation(ICollection<KeyValuePair<string, string>> collection, string provider)
            : this(provider)
        {
            // Add overwrites an existing key, so when the collection repeats a key the last pair
            // wins.
            foreach (var pair in collection)
                AddToConnectionString(pair.Key, pair.Value);
        }
        /// <summary> Get a capable <see cref="DbConnectionStringBuilder"/> for the current Provider. </summary>
        /// <returns> The <see cref="DbConnectionStringBuilder"/> implementation for the current <see cref="Provider"/>. </returns>
        protected virtual DbConnectionStringBuilder GetConnectionStringBuilder()
        {
            // This is virtual so a subclass can supply a builder without going through
            // DbProviderFactories.
            return DbProviderFactories.GetFactory(Provider).CreateConnectionStringBuilder();
        }


        /// <summary> Add a key-value to the connection string. </summary>
        /// <param name="key"> The key, e.g. 'Data Source' </param>
        /// <param name="value"> The value, e.g. the name of a machine. </param>
        public void AddToConnectionString(string key, string value)
        {
            ConnectionStringBuilder.Add(key, value);
        }

        /// <summary> Remove a key-value from the connection string. </summary>
        /// <param name="key"> The key to remove. </param>
        /// <returns> The value associated with the key. </returns>
        public string RemoveFromConnectionString(string key)
        {
            // The value is read before removal, and a missing key returns an empty string because
            // Remove on a missing key does not throw.
            string value = GetValueFromKey(key);
            ConnectionStringBuilder.Remove(key);

            return value;
        }

        /// <summary> Given a connection string attribute name, retreive it's value. </summary>
        /// <param name="key"> The connection string attribute name to find. </param>
        /// <returns> The associated value if found. </returns>
        public string GetValueFromKey(string key)
        {
            // An empty string means either that the key is missing or that its value really is
            // empty, and callers cannot tell the two apart.
            string value = string.Empty;

            object objectValue;
            if (ConnectionStringBuilder.TryGetValue(key, out objectValue))
                value = objectValue.ToString();

            return value;
        }
    }
}

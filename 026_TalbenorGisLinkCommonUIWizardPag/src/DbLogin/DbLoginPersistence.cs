using System.Collections.Generic;
using Talbenor.GisLink.Common.Data.Db;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
    /// <summary>
    /// Stores the save flag and the details under the keys "Username" and "Server"; the
    /// persistence interface reads them as the Data Source and User Id of a connection.
    /// </summary>
    public abstract class DbLoginPersistence : IDbLoginPersistence
    {
        public abstract bool PersistingConnectionDetails { get; set; }
        public abstract Dictionary<string, string> ConnectionDetails { get; set; }

        public bool PersistingConnectionString
        {
            get { return PersistingConnectionDetails; }
            set { PersistingConnectionDetails = value; }
        }

        public DbConnectionInformation ConnectionString
        {
            get
            {
                var details = ConnectionDetails;
                return new DbLoginDetails(details["Server"], details["Username"]);
            }
            set
            {
                ConnectionDetails = new Dictionary<string, string>
                {
                    { "Username", value.GetValueFromKey("User Id") },
                    { "Server", value.GetValueFromKey("Data Source") }
                };
            }
        }

        /// <summary>
        /// Writes empty strings for both keys.
        /// </summary>
        public void ClearConnectionString()
        {
            ConnectionDetails = new Dictionary<string, string> { { "Username", "" }, { "Server", "" } };
        }
    }
}

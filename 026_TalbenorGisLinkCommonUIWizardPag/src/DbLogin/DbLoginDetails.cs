using System.Data.Common;
using Talbenor.GisLink.Common.Data.Db;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
    /// <summary>
    /// The server and user name of a login that opens its database directly (Oracle), kept as the
    /// Data Source and User Id of a connection string without a provider factory.
    /// </summary>
    public class DbLoginDetails : DbConnectionInformation
    {
        public DbLoginDetails(string server, string username) : base(null)
        {
            AddToConnectionString("Data Source", server);
            AddToConnectionString("User Id", username);
        }

        protected override DbConnectionStringBuilder GetConnectionStringBuilder()
        {
            return new DbConnectionStringBuilder();
        }
    }
}

using Talbenor.GisLink.Common.Data.Db;
using Talbenor.GisLink.Common.Utility.Misc;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
    /// <summary>
    /// Holds login state and raises an event whenever the details or the connection status are
    /// replaced.
    /// </summary>
    public class DbLoginModel : IDbLoginModel
    {
        protected DbConnectionInformation m_connectionDetails;
        /// <summary>
        /// Replacing the details raises the event; changing entries in place does not.
        /// </summary>
        public DbConnectionInformation ConnectionDetails
        {
            set
            {
                m_connectionDetails = value;
                // The event carries the current PersistConnectionDetails, so set that flag before
                // the details.
                Connection_DetailsChanged.SafeInvoke(this, new DbLoginDetailsChangedEventArgs(value, PersistConnectionDetails));
            }
            get
            {
                return m_connectionDetails;
            }
        }
        public bool PersistConnectionDetails { get; set; }
        private DbConnectionStatus _connectionIsValid;
        public DbConnectionStatus ConnectionStatus
        {
            set
            {
                _connectionIsValid = value;
                Connection_Validate.SafeInvoke(this, new DbLoginValidityEventArgs(value));
            }
            get
            {
                return _connectionIsValid;
            }
        }

        public DbLoginModel()
        {
            // Empty details exist from the start so observers can read "User Id" and "Data Source"
            // before any are loaded.
            m_connectionDetails = new DbLoginDetails(null, null);
            // A fresh status is created without raising an event, so Valid starts at its default.
            _connectionIsValid = new DbConnectionStatus();
        }

        /// <summary>
        /// Details that build connection strings for the given provider.
        /// </summary>
        public DbLoginModel(string provider)
        {
            m_connectionDetails = new DbConnectionInformation(provider);
            _connectionIsValid = new DbConnectionStatus();
        }

        public void AttachObserver(IDbLoginModelObserver Observer)
        {
            Connection_Validate += Observer.OnConnectionValidate;
            Connection_DetailsChanged += Observer.OnConnectionDetailsChanged;
        }

        public event System.EventHandler<DbLoginValidityEventArgs> Connection_Validate;
        public event System.EventHandler<DbLoginDetailsChangedEventArgs> Connection_DetailsChanged;
    }
}

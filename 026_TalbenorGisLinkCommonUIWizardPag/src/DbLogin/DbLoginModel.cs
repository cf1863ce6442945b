using System.Collections.Generic;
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
        private Dictionary<string, string> _connectionDetails;
        /// <summary>
        /// Replacing the dictionary raises the event; changing entries in place does not.
        /// </summary>
        public Dictionary<string, string> ConnectionDetails
        {
            set
            {
                _connectionDetails = value;
                // The event carries the current PersistConnectionDetails, so set that flag before
                // the details.
                Connection_DetailsChanged.SafeInvoke(this, new DbLoginDetailsChangedEventArgs(value, PersistConnectionDetails));
            }
            get
            {
                return _connectionDetails;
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
            // Both keys exist from the start so observers can index "Username" and "Server"
            // without a missing-key error.
            _connectionDetails = new Dictionary<string, string>();
            _connectionDetails.Add("Username", null);
            _connectionDetails.Add("Server", null);                        
            // A fresh status is created without raising an event, so Valid starts at its default.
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

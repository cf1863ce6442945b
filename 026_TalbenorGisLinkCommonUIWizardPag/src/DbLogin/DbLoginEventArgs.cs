using Talbenor.GisLink.Common.Data.Db;
using System;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
    /// <summary>
    /// Passes the details object itself, not a copy, along with the save flag.
    /// </summary>
    public class DbLoginDetailsChangedEventArgs : EventArgs
    {
        public DbConnectionInformation ConnectionDetails;
        public bool PersistConnectionDetails;

        public DbLoginDetailsChangedEventArgs(DbConnectionInformation connectionDetails, bool persistConnectionDetails)
        {
            ConnectionDetails = connectionDetails;
            PersistConnectionDetails = persistConnectionDetails;
        }
    }

    /// <summary>
    /// Flattens a DbConnectionStatus; LoginException is null when the connection is valid.
    /// </summary>
    public class DbLoginValidityEventArgs : EventArgs
    {
        public bool ConnectionIsValid;
        public Exception LoginException;

        public DbLoginValidityEventArgs(DbConnectionStatus validityInfo)
        {
            ConnectionIsValid = validityInfo.Valid;
            LoginException = validityInfo.LoginException;
        }
    }
}

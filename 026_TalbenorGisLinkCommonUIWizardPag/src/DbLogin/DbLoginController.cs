using System;
using System.Collections.Generic;
using Talbenor.GisLink.Common.Data.Db;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
    /// <summary>
    /// Coordinates the login page: tests a connection, publishes the outcome through the model, and
    /// mirrors the save choice and details into persistence.
    /// </summary>
    public abstract class DbLoginController : IDbLoginController
    {
        private IDbLoginView View;
        private IDbLoginModel Model;
        private IDbLoginPersistence Persistence;
        private ISpatialDbContainer DatabaseContainer;
        public Database Db;

        public DbLoginController(IDbLoginView view, IDbLoginModel model, IDbLoginPersistence persistence, ISpatialDbContainer dbContainer)
        {
            DatabaseContainer = dbContainer;
            View = view;
            Model = model;
            Persistence = persistence;

            // The view must hold this controller and observe the model before any model setter
            // fires, or the first events reach no one.
            View.AttachController(this);
            Model.AttachObserver(View);
        }

        /// <summary>
        /// Subclasses supply the concrete database type; TestLogin casts the result to
        /// SpatialDatabase.
        /// </summary>
        protected abstract Database GetDbConn(string dataSource, string userName, string password);

        public void TestLogin(string DataSource, string Username, string Password)
        {
            // Db is replaced on every test, even a failed one, but the shared container is only
            // updated after a successful test.
            Db = GetDbConn(DataSource, Username, Password);
            var DBstatus = new DbConnectionStatus();
            try
            {
                Db.TestConnection();
                DatabaseContainer.Db = (SpatialDatabase)Db;
                DBstatus.Valid = true;
            }
            catch (Exception e)
            {
                DBstatus.LoginException = e;
                DBstatus.Valid = false;
            }
            // Setting the status raises the model's validity event, so the view shows the result
            // and gates Next only here.
            Model.ConnectionStatus = DBstatus;
        }

        public void SetPersisting(bool persistingConnectionInfo)
        {
            Model.PersistConnectionDetails = persistingConnectionInfo;
            Persistence.PersistingConnectionDetails = persistingConnectionInfo;
        }

        private void SetDetails(string Username, string Server)
        {
            var ConnectionDetails = new Dictionary<string, string>();
            ConnectionDetails.Add("Username", Username);
            ConnectionDetails.Add("Server", Server);
            Model.ConnectionDetails = ConnectionDetails;
            Persistence.ConnectionDetails = ConnectionDetails;
        }

        /// <summary>
        /// Does nothing unless the last test succeeded, so saved details always come from a working
        /// login.
        /// </summary>
        public void SetLoginDetails(bool Persisting, string Username, string Server)
        {
            if (!Model.ConnectionStatus.Valid)
            {
                return;
            }
            SetPersisting(Persisting);
            if (Persisting)
            {
                SetDetails(Username, Server);
                return;
            }
            // Clearing the save option blanks the stored details instead of leaving the old ones
            // in place.
            DeleteSavedDetails();
        }

        /// <summary>
        /// Writes empty strings for both keys; the model's details are left as they are.
        /// </summary>
        public void DeleteSavedDetails()
        {
            var ConnectionDetails = new Dictionary<string, string>();
            ConnectionDetails.Add("Username", "");
            ConnectionDetails.Add("Server", "");
            Persistence.ConnectionDetails = ConnectionDetails;
        }

        public void GetLoginDetails()
        {
            Model.ConnectionDetails = Persistence.ConnectionDetails;
        }

        /// <summary>
        /// Loads stored details only when the saved flag is set, so an unchecked box never fills
        /// the fields.
        /// </summary>
        public void SetInitialState()
        {
            var SavedDetailsPresent = Persistence.PersistingConnectionDetails;
            Model.PersistConnectionDetails = SavedDetailsPresent;
            if (SavedDetailsPresent)
            {
                GetLoginDetails();
            }
        }
    }
}

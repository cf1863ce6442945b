using System;
using Talbenor.DataAccess;
using Talbenor.GisLink.Common.Data.Db;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
    /// <summary>
    /// Coordinates the login page: tests a connection, publishes the outcome through the model, and
    /// mirrors the save choice and details into persistence. A login that opens a spatial database
    /// (Oracle) hands it to an <see cref="ISpatialDbContainer"/>; a login tested through its
    /// connection details (SQL Server) hands them to an <see cref="IDbConnectionInformationSource"/>.
    /// </summary>
    public abstract class DbLoginController : IDbLoginController
    {
        protected IDbLoginView m_View;
        protected IDbLoginModel m_Model;
        protected IDbLoginPersistence m_Persistence;
        protected IDbConnectionInformationSource m_ConnectionInformationParent;
        private ISpatialDbContainer DatabaseContainer;
        public Database Db;

        /// <summary>
        /// Seconds a connection test waits for the server.
        /// </summary>
        protected int ConnectionTimeout = 15;

        public DbLoginController(IDbLoginView view, IDbLoginModel model, IDbLoginPersistence persistence, ISpatialDbContainer dbContainer)
            : this(view, model, persistence)
        {
            DatabaseContainer = dbContainer;
        }

        public DbLoginController(IDbLoginView view, IDbLoginModel model, IDbLoginPersistence persistence, IDbConnectionInformationSource connectionInfoSource)
            : this(view, model, persistence)
        {
            m_ConnectionInformationParent = connectionInfoSource;
        }

        private DbLoginController(IDbLoginView view, IDbLoginModel model, IDbLoginPersistence persistence)
        {
            m_View = view;
            m_Model = model;
            m_Persistence = persistence;

            // The view must hold this controller and observe the model before any model setter
            // fires, or the first events reach no one.
            m_View.AttachController(this);
            m_Model.AttachObserver(m_View);
        }

        /// <summary>
        /// Subclasses that open a spatial database supply its concrete type; TestLogin casts the
        /// result to SpatialDatabase. A login tested through its connection details has none.
        /// </summary>
        protected virtual Database GetDbConn(string dataSource, string userName, string password)
        {
            throw new NotSupportedException("This login is tested through its connection details.");
        }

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
            m_Model.ConnectionStatus = DBstatus;
        }

        /// <summary>
        /// Tests the model's connection details. On success they become the connection of the
        /// pages that follow and are saved, or the saved ones cleared, as the save flag says; a
        /// failure is published through the model and thrown as a <see cref="TalbenorDbException"/>.
        /// </summary>
        public bool TestLogin()
        {
            string errorMessage;
            bool valid = new ConnectionInfoDbDatabase(m_Model.ConnectionDetails).TestConnection(out errorMessage);
            m_Model.ConnectionStatus = new DbConnectionStatus(valid, valid ? null : new TalbenorDbException(errorMessage));
            if (!valid)
            {
                throw new TalbenorDbException(errorMessage);
            }

            m_ConnectionInformationParent.ConnectionInformation = m_Model.ConnectionDetails;
            if (m_Model.PersistConnectionDetails)
            {
                m_Persistence.ConnectionString = m_Model.ConnectionDetails;
            }
            else
            {
                DeleteSavedDetails();
            }
            return valid;
        }

        public void SetPersisting(bool persistingConnectionInfo)
        {
            m_Model.PersistConnectionDetails = persistingConnectionInfo;
            m_Persistence.PersistingConnectionString = persistingConnectionInfo;
        }

        private void SetDetails(string Username, string Server)
        {
            var ConnectionDetails = new DbLoginDetails(Server, Username);
            m_Model.ConnectionDetails = ConnectionDetails;
            m_Persistence.ConnectionString = ConnectionDetails;
        }

        /// <summary>
        /// Does nothing unless the last test succeeded, so saved details always come from a working
        /// login.
        /// </summary>
        public void SetLoginDetails(bool Persisting, string Username, string Server)
        {
            if (!m_Model.ConnectionStatus.Valid)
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
        /// Puts the details from the page into the model, ready for <see cref="TestLogin()"/>,
        /// which saves them.
        /// </summary>
        public void SetLoginDetails(bool Persisting, DbConnectionInformation connectionInformation)
        {
            m_Model.PersistConnectionDetails = Persisting;
            m_Model.ConnectionDetails = connectionInformation;
        }

        /// <summary>
        /// Clears the stored details; the model's details are left as they are.
        /// </summary>
        public void DeleteSavedDetails()
        {
            m_Persistence.ClearConnectionString();
        }

        public void GetLoginDetails()
        {
            m_Model.ConnectionDetails = m_Persistence.ConnectionString;
        }

        /// <summary>
        /// The details a login starts from when none are saved; the fields then stay empty.
        /// </summary>
        public virtual void GetLoginDefaults()
        {
        }

        /// <summary>
        /// Reads what a login offers beyond the connection, such as its databases, into the model.
        /// </summary>
        public virtual void GetExtraInformation()
        {
        }

        public string GetProvider()
        {
            return m_Model.ConnectionDetails.Provider;
        }

        /// <summary>
        /// Loads stored details only when the saved flag is set, so an unchecked box never fills
        /// the fields.
        /// </summary>
        public virtual void SetInitialState()
        {
            var SavedDetailsPresent = m_Persistence.PersistingConnectionString;
            m_Model.PersistConnectionDetails = SavedDetailsPresent;
            if (SavedDetailsPresent)
            {
                GetLoginDetails();
            }
        }
    }
}

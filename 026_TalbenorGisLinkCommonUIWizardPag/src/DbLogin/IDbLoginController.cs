using Talbenor.GisLink.Common.Data.Db;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
    /// <summary>
    /// Actions the login view calls; SetLoginDetails acts only after a successful TestLogin.
    /// </summary>
    public interface IDbLoginController
    {
        void TestLogin(string DataSource, string Username, string Password);
        void SetPersisting(bool persistingConnectionInfo);
        void SetLoginDetails(bool Persisting, string Username, string Server);
        void DeleteSavedDetails();
        void GetLoginDetails();
        void SetInitialState();

        /// <summary>
        /// The provider of the model's connection details.
        /// </summary>
        string GetProvider();

        /// <summary>
        /// Puts the details from the page into the model, ready for <see cref="TestLogin()"/>.
        /// </summary>
        void SetLoginDetails(bool Persisting, DbConnectionInformation connectionInformation);

        /// <summary>
        /// Tests the model's connection details; a failure throws.
        /// </summary>
        bool TestLogin();

        /// <summary>
        /// Reads what the login offers beyond the connection, such as its databases.
        /// </summary>
        void GetExtraInformation();
    }
}

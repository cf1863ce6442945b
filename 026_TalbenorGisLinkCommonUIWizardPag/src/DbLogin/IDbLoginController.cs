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
    }
}

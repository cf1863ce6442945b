namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
    /// <summary>
    /// Provides methods for the <see cref="DbLoginView" /> to interact with its <see cref="DbLoginModel" />.
    /// </summary>
    public interface IDbLoginController
    {
        /// <summary>
        /// Tests the database connection details.
        /// </summary>
        /// <param name="DataSource">The Data Source</param>
        /// <param name="Username">The Username</param>
        /// <param name="Password">The Password</param>
        void TestLogin(string DataSource, string Username, string Password);

        /// <summary>
        /// Sets the connection details in the <see cref="DbLoginModel" />.
        /// </summary>
        /// <param name="Persisting">Whether these details are to be persisted or not</param>
        /// <param name="Username">The Username</param>
        /// <param name="Server">The Server name</param>
        void SetLoginDetails(bool Persisting, string Username, string Server);

        /// <summary>
        /// Deletes the saved connection details.
        /// </summary>
        /// <remarks>
        /// This will wipe out the stored namespaces together with any stored Instances, Databases and Dsns.
        /// <para>
        /// The stored entries 'GisLinkCommon/LastConnectionDetails/username' and 'GisLinkCommon/LastConnectionDetails/server'
        /// are then set to string.Empty. 
        /// </para>
        /// </remarks>
        void DeleteSavedDetails();

        /// <summary>
        /// Gets or Sets the connections details to be persisted
        /// </summary>
        void GetLoginDetails();

        /// <summary>
        /// Sets the <see cref="IWizardPage"/> to its initial state.
        /// </summary>
        void SetInitialState();
    }
}

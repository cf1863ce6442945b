namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
    /// <summary>
    /// Defines the methods for a class to attach to the <see cref="DbLoginModel"/> as an Observer
    /// </summary>
    public interface IDbLoginModelObserver
    {
        /// <summary>
        /// Method called when the model's <see cref="DbLoginModel.ConnectionDetails">connection details</see>
        /// has changed.
        /// </summary>
        /// <param name="sender"> The object that raised the event (In this case the model) </param>
        /// <param name="e"> Contains data relating to the state of the <see cref="DbLoginModel.ConnectionDetails">connection details</see> dictionary </param>
        void OnConnectionDetailsChanged(object sender, DbLoginDetailsChangedEventArgs e);

        /// <summary>
        /// Called after a test connection is made with the details supplied by the controller.
        /// </summary>
        void OnConnectionValidate(object sender, DbLoginValidityEventArgs e);
    }
}

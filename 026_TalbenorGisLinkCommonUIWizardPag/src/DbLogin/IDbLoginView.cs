namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
    /// <summary>
    /// Defines an interface that the view must implement
    /// </summary>
    public interface IDbLoginView : IDbLoginModelObserver, IWizardControlRegisterable
    {
        /// <summary>
        /// Attaches a <see cref="IDbLoginController"/> to this view
        /// </summary>
        /// <param name="Controller"> The Controller to attach </param>
        void AttachController(IDbLoginController Controller);
    }
}

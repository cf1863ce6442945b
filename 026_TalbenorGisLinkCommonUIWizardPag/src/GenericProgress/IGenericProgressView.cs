namespace Talbenor.GisLink.Common.UI.WizardPageControls.GenericProgress
{
    /// <summary>
    /// Interface for the <see cref="GenericProgressView" />
    /// </summary>
    public interface IGenericProgressView : IGenericProgressModelObserver, IWizardControlRegisterable
    {
        /// <summary>
        /// Publically exposes the controller of this view
        /// </summary>
        IGenericProgressController Controller { get; set; }

        /// <summary>
        /// Attaches a controller to this view
        /// </summary>
        /// <param name="Controller"> The controller to attach </param>
        void AttachController(IGenericProgressController Controller);
    }
}

namespace Talbenor.GisLink.Common.UI.WizardPageControls.GenericProgress
{
    /// <summary>
    /// A class defining a controller for the <see cref="GenericProgressView" /> to use
    /// </summary>
    public interface IGenericProgressController
    {
        /// <summary>
        /// Sets the controller back to its initial state
        /// </summary>
        void SetInitialState();

        /// <summary>
        /// Calls the Begin method of the associated model
        /// </summary>
        void BeginProgress();
    }
}

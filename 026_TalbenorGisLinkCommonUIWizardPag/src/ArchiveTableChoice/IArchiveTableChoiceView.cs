/*
 * A view is a model observer that is also IWizardControlRegisterable and receives its controller
 * through AttachController.
 */
namespace Talbenor.GisLink.Common.UI.WizardPageControls.ArchiveTableChoice
{
    public interface IArchiveTableChoiceView : IArchiveTableChoiceModelObserver, IWizardControlRegisterable
    {
        void AttachController(IArchiveTableChoiceController controller);
    }
}

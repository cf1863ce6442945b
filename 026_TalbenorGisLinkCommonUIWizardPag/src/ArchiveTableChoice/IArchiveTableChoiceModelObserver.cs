/*
 * Callbacks a model observer receives when the table collection is refreshed or the to-be-synced
 * set changes.
 */
namespace Talbenor.GisLink.Common.UI.WizardPageControls.ArchiveTableChoice
{
    public interface IArchiveTableChoiceModelObserver
    {
        void OnArchiveTableCollectionRefresh(object sender, ArchiveTableCollectionChangeEventArgs e);
        void OnArchiveTablesToBeSyncedChange(object sender, ArchiveTableCollectionChangeEventArgs e);
    }
}

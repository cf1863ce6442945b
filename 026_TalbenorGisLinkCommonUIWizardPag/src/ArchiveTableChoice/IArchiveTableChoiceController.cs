/*
 * Operations the archive table page asks of its controller: loading and clearing the table
 * collection, setting one table's desired archive state, and refreshing states.
 */
using Talbenor.GisLink.Common.Data.Db.Archiving;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.ArchiveTableChoice
{
    public interface IArchiveTableChoiceController
    {
        void RefreshArchiveTableStateAll();
        void RefreshArchiveTableState(string table);
        void SetDesiredState(string table, ArchiveState desiredState);
        void GetArchiveTableCollection();
        void ClearArchiveTableCollection();
    }
}

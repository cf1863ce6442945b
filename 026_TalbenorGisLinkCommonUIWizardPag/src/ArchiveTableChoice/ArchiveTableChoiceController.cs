/*
 * Loads archive tables from the repository into the choice model and refreshes each table's state
 * against the current connection information. It also keeps a second dictionary of tables whose
 * desired state differs from their current state. The constructor links the view to this
 * controller and subscribes the view to the model, so the view hears about changes through the
 * model's events. Those events fire only when a dictionary property is assigned, so every change
 * here ends with an assignment, even when the same dictionary instance is reused.
 */
using Talbenor.GisLink.Common.Data.Db;
using Talbenor.GisLink.Common.Data.Db.Archiving;
using Talbenor.GisLink.Common.Data.Db.Repository;
using System.Collections.Generic;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.ArchiveTableChoice
{
    public class ArchiveTableChoiceController : IArchiveTableChoiceController
    {
        private IArchiveTableChoiceModel m_ChoiceModel;
        private IDbConnectionInformationSource m_ConnectionInformationSource;
        private IArchiveTableChoiceView m_View;
        private IRepository<ArchiveTable> m_Repository;

        public ArchiveTableChoiceController(IArchiveTableChoiceView view, IArchiveTableChoiceModel model, IDbConnectionInformationSource connectionSource, IRepository<ArchiveTable> repository)
        {
            this.m_Repository = repository;
            this.m_View = view;
            this.m_ChoiceModel = model;
            this.m_ConnectionInformationSource = connectionSource;

            // The order does not matter for these two calls, but both must run before any model
            // property is set, or the view misses the change events.
            this.m_View.AttachController(this);
            this.m_ChoiceModel.AttachObserver(this.m_View);
        }

        public void RefreshArchiveTableStateAll()
        {
            foreach (KeyValuePair<string, ArchiveTable> item in m_ChoiceModel.ArchiveTableCollection)
            {
                item.Value.RefreshState(this.m_ConnectionInformationSource.ConnectionInformation);
            }
        }

        public void RefreshArchiveTableState(string table)
        {
            // The dictionary indexer throws KeyNotFoundException when the table name is not in the
            // current collection, for example after ClearArchiveTableCollection.
            m_ChoiceModel.ArchiveTableCollection[table].RefreshState(this.m_ConnectionInformationSource.ConnectionInformation);
        }

        public void SetDesiredState(string table, ArchiveState desiredState)
        {
            ArchiveTable item = m_ChoiceModel.ArchiveTableCollection[table];

            item.DesiredState = desiredState;

            // This is the model's own dictionary instance, so it is changed in place and then
            // assigned back.
            Dictionary<string, ArchiveTable> syncTables = this.m_ChoiceModel.ArchiveTablesToBeSynced;
            
            // Choosing a state different from the current one puts the table in the sync set.
            // Choosing the current state again takes it out, so toggling away and back leaves
            // nothing to sync.
            if (item.DesiredState != item.CurrentState)
            {
                syncTables[table] = item;
            }
            else
            {
                syncTables.Remove(table);
            }

            // Assigning the same instance again is what raises ArchiveTablesToBeSyncedChange.
            // Without this line the view would not see the change.
            this.m_ChoiceModel.ArchiveTablesToBeSynced = syncTables;
           
        }

        public void GetArchiveTableCollection()
        {
            IEnumerable<ArchiveTable> tables = m_Repository.GetAll();
            this.m_ChoiceModel.ArchiveTableCollection = this.ConvertEnumerableToDictionary(tables);
            // A freshly loaded collection starts with nothing pending, so the sync set is replaced
            // rather than carried over.
            this.m_ChoiceModel.ArchiveTablesToBeSynced = new Dictionary<string, ArchiveTable>();
        }

        private Dictionary<string, ArchiveTable> ConvertEnumerableToDictionary(IEnumerable<ArchiveTable> tables)
        {
            Dictionary<string, ArchiveTable> output = new Dictionary<string, ArchiveTable>();

            foreach (ArchiveTable table in tables)
            {
                // Table names become the keys, and Dictionary.Add throws ArgumentException if the
                // repository returns two tables with the same name.
                output.Add(table.Table, table);
            }

            return output;
        }

        public void ClearArchiveTableCollection()
        {
            this.m_ChoiceModel.ArchiveTableCollection = new Dictionary<string, ArchiveTable>();
            this.m_ChoiceModel.ArchiveTablesToBeSynced = new Dictionary<string, ArchiveTable>();
        }
    }
}

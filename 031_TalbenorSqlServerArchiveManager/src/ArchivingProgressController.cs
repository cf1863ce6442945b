using System;
using System.Linq;
using System.Threading.Tasks;

using Talbenor.GisLink.Common.Utility.Misc;
using Talbenor.GisLink.Common.Data.Db;
using Talbenor.GisLink.Common.Data.Db.Archiving;
using Talbenor.GisLink.Common.UI.WizardPageControls.GenericProgress;
using Talbenor.GisLink.Common.UI.WizardPageControls.ArchiveTableChoice;

using Talbenor.SqlServerArchiveManager.Properties;

namespace Talbenor.SqlServerArchiveManager
{
    /// <summary>
    /// Runs table synchronisation off the UI thread and takes its table list from change
    /// notifications of the table choice model.
    /// </summary>
    public class ArchivingProgressController : GenericProgressController, IArchiveTableChoiceModelObserver
    {
        private IDbConnectionInformationSource m_ConnectionInformationSource;
        private IDbConnectionInformation m_ConnectionInformation;
        private ArchiveTable[] m_Tables;

        public ArchivingProgressController(IGenericProgressView view, IGenericProgressModel model, IDbConnectionInformationSource connectionInfoSource, IArchiveTableChoiceModel observedModel)
            : base(view, model)
        {
            m_ConnectionInformationSource = connectionInfoSource;
            observedModel.AttachObserver(this);
        }

        /// <summary>
        /// Expects the table list to have been set by OnArchiveTablesToBeSyncedChange before this
        /// runs; a null list throws. Steps are the table count plus two, so three tables give five
        /// steps.
        /// </summary>
        public override void SetInitialState()
        {
            Model.Steps = m_Tables.Length + 2;
            // The connection is read here rather than in the constructor, so it reflects the login
            // entered on earlier pages.
            m_ConnectionInformation = m_ConnectionInformationSource.ConnectionInformation;
        }

        private void HandleMessage(object sender, string e)
        {
            //report the message
            m_progress.Report(e);
        }

        protected override void DoProgress()
        {
            SetStatus(ProgressStatus.ProgressInProgress);

            //Archiving will take a while for each table, so create a task to do the work and free up the UI thread
            // A failure on this thread does not reach BeginProgress's catch, so it is recorded and
            // reported here for FinishProgress.
            Task task = new Task(() => { 
                try
                {
                    SyncTables();
                }
                catch (Exception e)
                {
                    _progressFailure = true;
                    this.HandleMessage(this, e.Message);
                }
                FinishProgress();
            });
            task.Start();
        }

        private void FinishProgress()
        {
            //Change the message and progress bar depending on success of process
            if (m_progressFailure)
            {
                SetStatus(ProgressStatus.ProgressFailure);
            }
            else
            {
                SetStatus(ProgressStatus.ProgressSuccess);
            }
        }

        private void SyncTables()
        {
            // An empty selection reports a message and still finishes with a status.
            if (m_Tables.Length == 0)
            {
                this.HandleMessage(this, FormText.NoTablesSelected);
            }

            //For each table syncronise
            foreach (ArchiveTable table in m_Tables)
            {
                // Tables already synced are skipped, so rerunning does not process them again.
                if (!table.IsSynced())
                {
                    // Attach message event
                    table.MessagingEnabled = true;
                    // The handler is attached only for the duration of this table's sync so
                    // messages are not duplicated across tables.
                    table.Message += this.HandleMessage;

                    table.Sync(m_ConnectionInformation);

                    // Detach message event
                    table.Message -= this.HandleMessage;
                    table.MessagingEnabled = false;

                    //Write a blank line for readability between tables.
                    this.HandleMessage(table, string.Empty);
                }
                
            }
        }

        #region IArchiveTableChoiceModelObserver Members

        public void OnArchiveTableCollectionRefresh(object sender, ArchiveTableCollectionChangeEventArgs e)
        {
            // Nothing to do here
        }

        /// <summary>
        /// Replaces the whole table list with a snapshot of the selected tables at the time of the
        /// change.
        /// </summary>
        public void OnArchiveTablesToBeSyncedChange(object sender, ArchiveTableCollectionChangeEventArgs e)
        {
            //Cast the changed result to the internal collection so we can operate on the changed collection
            m_Tables = e.Tables.Values.ToArray();
        }

        #endregion
    }
}

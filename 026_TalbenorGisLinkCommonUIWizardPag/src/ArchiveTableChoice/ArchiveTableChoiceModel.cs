/*
 * Holds the full archive table collection and the subset that is pending sync, each keyed by table
 * name. Each setter stores the new dictionary and then raises its own event, passing that same
 * dictionary. Changing a dictionary's contents without reassigning it raises nothing.
 * AttachObserver subscribes the observer's two handlers, one to each event. Both properties are
 * null until they are first assigned.
 */
using Talbenor.GisLink.Common.Data.Db.Archiving;
using Talbenor.GisLink.Common.Utility.Misc;
using System;
using System.Collections.Generic;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.ArchiveTableChoice
{
    public class ArchiveTableChoiceModel : IArchiveTableChoiceModel
    {
        private Dictionary<string, ArchiveTable> m_ArchiveTableCollection;
        private Dictionary<string, ArchiveTable> m_ArchiveTablesToBeSynced;

        public Dictionary<string, ArchiveTable> ArchiveTableCollection
        {
            get
            {
                return m_ArchiveTableCollection;
            }
            set
            {
                this.m_ArchiveTableCollection = value;
                // The null-conditional invoke skips the event when no observer is attached yet.
                this.ArchiveTablesCollectionChanged?.Invoke(this, new ArchiveTableCollectionChangeEventArgs(value));
            }
        }

        public Dictionary<string, ArchiveTable> ArchiveTablesToBeSynced
        {
            get
            {
                return m_ArchiveTablesToBeSynced;
            }
            set
            {
                this.m_ArchiveTablesToBeSynced = value;
                this.ArchiveTablesToBeSyncedChange?.Invoke(this, new ArchiveTableCollectionChangeEventArgs(value));
            }
        }


        public event EventHandler<ArchiveTableCollectionChangeEventArgs> ArchiveTablesCollectionChanged;

        public event EventHandler<ArchiveTableCollectionChangeEventArgs> ArchiveTablesToBeSyncedChange;

        /// <summary>
        /// Each call adds another subscription, so attaching the same observer twice runs its
        /// handlers twice per change.
        /// </summary>
        public void AttachObserver(IArchiveTableChoiceModelObserver observer)
        {
            this.ArchiveTablesCollectionChanged += observer.OnArchiveTableCollectionRefresh;
            this.ArchiveTablesToBeSyncedChange += observer.OnArchiveTablesToBeSyncedChange;
        }
    }
}

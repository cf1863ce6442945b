/*
 * Model holding two dictionaries of tables keyed by name, the full collection and the tables to be
 * synced. It raises events when either changes and lets observers be attached.
 */
using System;
using System.Collections.Generic;
using Talbenor.GisLink.Common.Data.Db.Archiving;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.ArchiveTableChoice
{
    public interface IArchiveTableChoiceModel
    {
        Dictionary<string, ArchiveTable> ArchiveTableCollection { get; set; }
        void AttachObserver(IArchiveTableChoiceModelObserver observer);
        event EventHandler<ArchiveTableCollectionChangeEventArgs> ArchiveTablesCollectionChanged;
        event EventHandler<ArchiveTableCollectionChangeEventArgs> ArchiveTablesToBeSyncedChange;
        Dictionary<string, ArchiveTable> ArchiveTablesToBeSynced { get; set; }
    }
}

/*
 * Event data that carries a reference to the dictionary of archive tables that was just assigned
 * on the model.
 */
using Talbenor.GisLink.Common.Data.Db.Archiving;
using System;
using System.Collections.Generic;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.ArchiveTableChoice
{
    // details on the type of event
    public class ArchiveTableCollectionChangeEventArgs : EventArgs
    {
        public Dictionary<string, ArchiveTable> Tables { get; set; }

        public ArchiveTableCollectionChangeEventArgs(Dictionary<string, ArchiveTable> tables)
        {
            // Stores the caller's reference, so a handler sees later changes to that same
            // dictionary.
            this.Tables = tables;
        }
    }
}

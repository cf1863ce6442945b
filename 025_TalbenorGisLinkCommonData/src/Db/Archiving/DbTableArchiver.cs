/*
 * Abstract contract that each provider-specific table archiver fulfils: archive or de-archive a
 * named table, report its ArchiveState, and check, create or remove the archiving environment.
 * ArchiveTable drives it by subscribing to Message before each operation and disposing the
 * archiver afterwards. Instances are created per provider by CreateDbTableArchiver.
 */
using System;
using System.Data.Common;
using Talbenor.GisLink.Common.Utility.Misc;

namespace Talbenor.GisLink.Common.Data.Db.Archiving
{
    public abstract class DbTableArchiver : IMessenger, IDisposable
    {
        public abstract event EventHandler<string> Message;
        public abstract IDbConnectionInformation ConnectionInformation { get; set; }
        public abstract bool MessagingEnabled { get; set; }

        public abstract void Archive(string table);
        public abstract bool ArchiveEnvironmentExists();
        public abstract void DeArchive(string table);
        public abstract void Dispose();
        public abstract ArchiveState GetCurrentState(string table);
        public abstract void RemoveArchivingEnvironment();
        public abstract void SendMessage(string message);
        public abstract void SetUpArchivingEnvironment();

    }
}

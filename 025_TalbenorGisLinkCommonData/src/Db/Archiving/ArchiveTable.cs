/*
 * Tracks one database table's archiving state as a pair of current and desired values, and drives
 * a provider-specific DbTableArchiver to move the current state to the desired one. Each operation
 * builds a new archiver from connection information through ArchivingDbDatabase, subscribes to its
 * messages and disposes it at the end of the using block. Archiver messages are passed on through
 * this object's Message event only while MessagingEnabled is true. Sync compares the two states
 * and calls Archive or DeArchive. RefreshState reads the real state again, and on an instance's
 * first refresh it checks for the archiving environment first.
 */
using Talbenor.GisLink.Common.Data.Db.Repository;
using Talbenor.GisLink.Common.Utility.Misc;
using System;
using System.ComponentModel;
using System.Linq;

namespace Talbenor.GisLink.Common.Data.Db.Archiving
{
    public class ArchiveTable : IUniqueId, IMessenger
    {
        public ArchiveTable(string table)
        {
            Table = table;
            CurrentState = ArchiveState.Unknown;
            DesiredState = ArchiveState.Unknown;
        }

        /// <summary>
        /// Queries the database for the current state during construction, so this overload needs a
        /// reachable database; DesiredState starts as Unknown.
        /// </summary>
        public ArchiveTable(string table, DbConnectionInformation connectionInformation)
        {
            Table = table;
            CurrentState = GetArchiver(connectionInformation).GetCurrentState(table);
            DesiredState = ArchiveState.Unknown;
        }

        /// <summary>
        /// Reads the current state from the database as the previous overload does, and also takes
        /// the desired state, so the object may already be out of sync on return.
        /// </summary>
        public ArchiveTable(string table, ArchiveState desired, DbConnectionInformation connectionInformation)
        {
            Table = table;
            CurrentState = GetArchiver(connectionInformation).GetCurrentState(table);
            DesiredState = desired;
        }

        public ArchiveTable(string table, ArchiveState current)
        {
            Table = table;
            CurrentState = current;
            DesiredState = ArchiveState.Unknown;
        }

        public ArchiveTable(string table, ArchiveState current, ArchiveState desired)
        {
            Table = table;
            CurrentState = current;
            DesiredState = desired;
        }

        public string Table { get; set; }
        public ArchiveState CurrentState { get; set; }
        public ArchiveState DesiredState { get; set; }
        /// <summary>
        /// The table name doubles as the unique id, so two instances for the same table have the
        /// same Id.
        /// </summary>
        public string Id
        {
            get { return Table; }
        }
        /// <summary>
        /// Defaults to false, so archiver messages are dropped unless a caller turns this on.
        /// </summary>
        public bool MessagingEnabled { get; set; }
        /// <summary>
        /// Set to true by SetUpEnvironment, so later RefreshState calls on this instance skip the
        /// environment check.
        /// </summary>
        public bool ArchiveEnvironmentDetected { get; set; }

        // Inherited from IMessenger
        public event EventHandler<string> Message;

        /// <summary>
        /// Trusts CurrentState and does not read it again, so call RefreshState first if the
        /// database may have changed. Example: CurrentState NotArchived and DesiredState Archived
        /// runs Archive, which sets CurrentState to Archived, so IsSynced then returns true. A
        /// DesiredState of Unknown leaves the table untouched, and any value outside the three
        /// handled cases throws InvalidEnumArgumentException.
        /// </summary>
        public void Sync(IDbConnectionInformation connectionInformation)
        {
            if (IsSynced()) { return; }

            switch (DesiredState)
            {
                case ArchiveState.Archived:
                    Archive(connectionInformation);
                    break;
                case ArchiveState.NotArchived:
                    DeArchive(connectionInformation);
                    break;
                case ArchiveState.Unknown:
                    break;
                default:
                    throw new InvalidEnumArgumentException("Unimplemented handling of ArchiveState: " + DesiredState.ToString());
            }
        }

        public bool IsSynced()
        {
            return CurrentState == DesiredState;
        }

        public void RefreshState(IDbConnectionInformation connectionInformation)
        {
            using (var archiver = GetArchiver(connectionInformation))
            {
                // The handler is subscribed before any work, so messages from the environment
                // setup and from the state lookup reach this object's Message event.
                archiver.Message += Archiver_Message;
                // The environment is checked and created if missing before GetCurrentState runs,
                // at most once per instance.
                if (!ArchiveEnvironmentDetected) { SetUpEnvironment(archiver); }
                CurrentState = archiver.GetCurrentState(Table);
            }
        }

        private void SetUpEnvironment(DbTableArchiver archiver)
        {
            if (!archiver.ArchiveEnvironmentExists())
            {
                archiver.SetUpArchivingEnvironment();
            }

            ArchiveEnvironmentDetected = true;
        }

        /// <summary>
        /// Skips the database call when CurrentState already says NotArchived, then records the new
        /// state without reading it back. Unlike RefreshState, it never checks or sets up the
        /// archiving environment.
        /// </summary>
        public void DeArchive(IDbConnectionInformation connectionInformation)
        {
            using (var archiver = GetArchiver(connectionInformation))
            {
                archiver.Message += Archiver_Message;
                if (CurrentState != ArchiveState.NotArchived)
                {
                    archiver.DeArchive(Table);
                    CurrentState = ArchiveState.NotArchived;
                }
            }
        }

        /// <summary>
        /// Mirrors DeArchive: no archiver call is made when CurrentState is already Archived, and
        /// CurrentState is then set without querying the database.
        /// </summary>
        public void Archive(IDbConnectionInformation connectionInformation)
        {
            using(var archiver = GetArchiver(connectionInformation))
            {
                archiver.Message += Archiver_Message;
                if (CurrentState != ArchiveState.Archived)
                {
                    archiver.Archive(Table);
                    CurrentState = ArchiveState.Archived;
                }
            }
        }

        /// <summary>
        /// Each call creates a new ArchivingDbDatabase, and the archiver type is chosen from the
        /// provider named in the connection information.
        /// </summary>
        private DbTableArchiver GetArchiver(IDbConnectionInformation connectionInformation)
        {
            var archivingDb = new ArchivingDbDatabase(connectionInformation);
            return archivingDb.GetTableArchiver();
        }

        private void Archiver_Message(object sender, string e)
        {
            SendMessage(e);
        }

        /// <summary>
        /// The event's sender is this ArchiveTable, not the archiver, so subscribers can tell which
        /// table a relayed message concerns.
        /// </summary>
        public void SendMessage(string message)
        {
            if (MessagingEnabled)
            {
                Message?.Invoke(this, message);
            }
        }
    }
}

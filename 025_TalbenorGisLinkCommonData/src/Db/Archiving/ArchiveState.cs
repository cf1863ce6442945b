namespace Talbenor.GisLink.Common.Data.Db.Archiving
{
    // tag::definition[]
    /// <summary>
    /// Describes the _View is archived_ property
    /// </summary>
    public enum ArchiveState
    {
        /// <summary>
        /// Zero is the default value, so an uninitialized state reads as Unknown.
        /// </summary>
        Unknown = 0,
        Archived = 1,
        NotArchived = 2,
        /// <summary>
        /// The names the table choice page uses for the two states a tick box can show.
        /// </summary>
        ArchiveableOrArchived = Archived,
        NotArchiveable = NotArchived
    }
    // end::definition[]
}

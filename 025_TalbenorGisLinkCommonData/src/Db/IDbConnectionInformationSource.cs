namespace Talbenor.GisLink.Common.Data.Db
{
    // tag::definition[]
    /// <summary>
    /// A source of a database connection info
    /// </summary>
    public interface IDbConnectionInformationSource
    {
        /// <summary>
        /// DB connection info
        /// </summary>
        IDbConnectionInformation ConnectionInformation { get; set; }
    }
    // end::definition[]
}

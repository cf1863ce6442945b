namespace Talbenor.GisLink.Common.Data.Db
{
    /// <summary>
    /// A table of a database, the non-spatial counterpart of <see cref="SpatialTableMetaData"/>.
    /// </summary>
    public class TableMetaData
    {
        public string TableName { get; set; }
    }
}

namespace Talbenor.GisLink.Common.Data.Db
{
    /// <summary>
    /// SPATIAL names the Valid state: the metadata holds the table's spatial values.
    /// </summary>
    public enum CacheStatus { Unpopulated, Valid, Invalid, SPATIAL = Valid }
}

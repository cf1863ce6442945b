namespace MeldaRen
{
    /// <summary>
    /// The NOL classes and the keywords of the data-source overlay definition with which
    /// DbSqlServer puts a SQL Server table on the map as
    /// {connection",Table="[schema].[table]",Schema="",Columns="a,b",Flags=0,Spatial="column"}.
    /// Written from that caller.
    /// </summary>
    internal static class Constants
    {
        // NOL class of a schema, whose implicit object lists the schema's columns
        public const string OT_SCHEMA = "Schema";
        // data-source class of an overlay read from SQL Server
        public const string OT_SQLSERVER = "SqlServer";

        public const string OH_SRC_TABLE = "Table=\"";
        public const string OH_SCHEMA = "Schema=\"";
        public const string OH_ATTCOLS = "Columns=\"";
        public const string OH_ATTFLAGS = "Flags=";
        public const string OH_SPATCOLS = "Spatial=";

        // columns are tab-separated in a schema object and comma-separated in the definition
        public const string COL_SEP = "\t";
        public const string COL_SEP_CH = ",";

        // attribute flags: every item of the table
        public const string ANY_ITEMS = "0";
    }
}

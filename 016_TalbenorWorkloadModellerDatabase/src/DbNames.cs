namespace Talbenor.WorkloadModeller.Database
{
    /// <summary>
    /// Names of the fixed Workload Modeller tables and the stems of generated ones.
    /// </summary>
    public static class TableName
    {
        public const string IncidentTable = "Incidents";
        public const string CalloutsTable = "Callouts";
        public const string ResourceInfoTable = "ResourceSets";
        public const string QuerySourceTable = "QuerySource";
        public const string UnionTempTable = "UnionTemp";
        public const string PredictIncidentsTable = "PredictIncidents";
    }

    /// <summary>
    /// Values shared with the forms.
    /// </summary>
    public static class Constants
    {
        /// <summary>
        /// The entry that stands for "every value" in a filter or a lookup.
        /// </summary>
        public const string FilterAll = "(All)";
        public const string VehicleClass = "VehicleClass";
        /// <summary>
        /// Column headings of a data sheet: the data source, and the numbered schema columns.
        /// </summary>
        public const string DEFAULT_DATASOURCE_COLUMN_NAME = "Data_Source";
        public const string SCHEMA_COLUMN_NAME_FORMAT = "Column{0}";
    }

    /// <summary>
    /// The SQL Server formats of dates and times.
    /// </summary>
    public static class DbSql
    {
        public const string DT_FMT = "yyyy-MM-dd HH:mm:ss";
        public const string D_FMT = "yyyy-MM-dd";
        public const string TM_FMT = "HH:mm:ss";
    }

    /// <summary>
    /// Defaults of the modeller's own tables and overlays.
    /// </summary>
    public static class modeller_defaults
    {
        public const string INCIDENT_TABLE_NAME = TableName.IncidentTable;
        /// <summary>
        /// The SIS data-source plug-in that shows a SQL Server table as an overlay.
        /// </summary>
        public const string SQL_PROVIDER = "SQL Server";
    }
}

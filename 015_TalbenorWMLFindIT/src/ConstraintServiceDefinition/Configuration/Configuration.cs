/*
 * Holds the values read from the configuration database. ConstraintServiceConfig comes from the
 * ServiceConfig row, and MapSearchConfig comes from the MapSearchConfig row of one map.
 */
using Talbenor.Configuration.ConnectionStrings;

namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.Configuration
{    
    public class ConstraintServiceConfig
    {
        public double MinimumSearchResolution { get; set; }
        public string SearchesTable { get; set; }
        public string ConstraintsTable { get; set; }
        /// <summary>
        /// This is matched against connection string IDs to fill DatabaseConnection, which the
        /// database row itself does not contain.
        /// </summary>
        public long ConnectionStringId { get; set; }
        public string ConstraintSearchEnabledProperty { get; set; }
        /// <summary>
        /// This is filled after the row is read, from the connection string list rather than the
        /// ServiceConfig table.
        /// </summary>
        public DBConnectionBase DatabaseConnection { get; set; }
        /// <summary>
        /// This is read from the MasterMapPropertyToDisplay column.
        /// </summary>
        public string MasterMapProperty { get; set; }
        public int GeognoSisPingInterval { get; set; }
    }

    public class MapSearchConfig
    {
        public string MapName { get; set; }
        public string GeognosisUrl { get; set; }
        public string ConstraintsSwdPath { get; set; }
        public string TableTemplateFile { get; set; }
        public string FrontTemplateFile { get; set; }
        public string BackTemplateFile { get; set; }
        public double RowHeightCoefficient { get; set; }
        public int PageHeight { get; set; }
        public bool SaveToDB { get; set; }
        public bool ShowAttributesDialog { get; set; }
        public bool ReturnFirstAttributeOnly { get; set; }
        public int TimeoutMilliseconds { get; set; }
    }

}

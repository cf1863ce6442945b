namespace Talbenor.WorkloadModeller.Database
{
    #region Count enumeration 
    /// <summary>
    /// Enumeration class for count statements.
    /// </summary>
    public enum Count
    {
        /// <summary>
        /// Members have no explicit values, so each takes its declaration position from zero.
        /// Inserting or reordering a member changes the numbers of every member after it.
        /// </summary>
        Bases_ForModelling,
        Incidents,
        Incidents_LifeRiskCategory_NotNull,
        Incidents_LifeRiskCategory_Null,
        NamedTable,
        RST_VehicleClasses_FilteredView,
        SST_CoveredStations,
        // Used by the Workload Modeller add-in and its pages; added after the first members so their values keep.
        AddMatchingTriggers,
        Display_count,
        NumberOfTriggers,
        Rows,
        RowsByAttendanceIncidentClearanceEx,
        RowsEx,
        TABLE_ROWS,
        Table,
        TableRows,
        Table_filtered_incident_site,
        ctTable,
        ju,
        jy
    }
    #endregion
}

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
        SST_CoveredStations
    }
    #endregion
}

namespace Talbenor.WorkloadModeller.Database
{
    #region Update enumeration 
    /// <summary>
    /// Enumeration class for update statements.
    /// </summary>
    public enum Update
    {
        /// <summary>
        /// The Insert and Update members for the coalesced attendance table are listed separately.
        /// Each names its own statement.
        /// </summary>
        AttendanceCoalesced_Insert,
        AttendanceCoalesced_Update,
        AttendanceResponse,
        BaseCapacity,
        Bases_Values,
        Callout,
        Incident,
        Incidents_SpatialInclusion,
        Incidents_LifeRiskCategory_Null,
        Incidents_LifeRiskCategory_Value,
        OriginalIncidentNumber,
        /// <summary>
        /// MO and MR match TableType members by name only. Their integer values differ between the
        /// two enums.
        /// </summary>
        MO,
        MR,
        PrioritisationRules,
        ShiftComment,
        TurnoutTable,
        VehicleIds_InResults,
        VehicleClassResourcedBy,
        // Used by the Workload Modeller add-in and its pages; added after the first members so their values keep.
        LifeRiskCategory,
        // Names the add-in uses for members above.
        AVL_REACT_SHIFT_COMMENT = ShiftComment,
        AttendanceCoalescedInsert = AttendanceCoalesced_Insert,
        AttendanceCoalescedResult = AttendanceCoalesced_Update,
        Capacity = BaseCapacity,
        DispatchIncidents = Callout,
        ES_CurrentSimulation = MO,
        HashOriginalIncidentNumber = OriginalIncidentNumber,
        Incidents = Incident,
        InsertIncidentAttendanceResponse = AttendanceResponse,
        MR_Parameters = MR,
        SpatialMask = Incidents_SpatialInclusion,
        SqlUpdateParameters = Bases_Values,
        TURNOUT_PARAMETERS = TurnoutTable,
        UpdatePrioritisationRuleDetails = PrioritisationRules,
        VehicleClassSharing = VehicleClassResourcedBy
    }
    #endregion
}

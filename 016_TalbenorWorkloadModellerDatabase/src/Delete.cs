namespace Talbenor.WorkloadModeller.Database
{
    #region Delete enumeration 
    //Delete statements enumeration class
    public enum Delete
    {
        /// <summary>
        /// Values are implicit and follow declaration order. Add new members at the end if any
        /// stored or cast number must keep its meaning.
        /// </summary>
        BaseCapacity,
        Callouts,
        CoverRequests,
        DeploymentRule,
        Incidents,
        NamedPeriod,
        Predict_Status,
        PrioritisationRule,
        PrioritisationRuleElements,
        Shift_By_Id,
        ShiftElements,
        VehicleClassResourcedBy,
        VehicleIncidentAssociationTable,
        // Used by the Workload Modeller add-in and its pages; added after the first members so their values keep.
        AVL_REACT_SHIFTNAMES_BY_ID,
        AVL_REACT_SHIFTS_BY_ID,
        Attendance,
        NamedShift,
        PrioritisationUrl,
        ProcessedRecords,
        Table_deployment_rule_deployment_rule,
        VehicleClassSharing,
        bb,
        // Names the add-in uses for members above.
        Capacity = BaseCapacity,
        DRule = DeploymentRule,
        DeletePrioritisationElementsForPrioritisation = PrioritisationRuleElements,
        Prioritisation = PrioritisationRule
    }
    #endregion
}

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
        VehicleIncidentAssociationTable
    }
    #endregion
}

namespace Talbenor.WorkloadModeller.Database
{
    #region Select enumeration 
    /// <summary>
    /// Enumeration class for select statements.
    /// </summary>
    public enum Select
    {
        /// <summary>
        /// Members take implicit integer values from zero in declaration order. Any code that
        /// stores or casts these numbers depends on that order.
        /// </summary>
        All_byAssigned,
        Appliances,
        ApplianceBaseAssociation,
        ApplianceRequestSets,
        ART_VehicleClass_GeneralPurpose,
        ART_VehicleClass_Specialised,
        ART_VehicleClass_SpecialRequest,
        Assigned_MinMax,
        AttendanceResponse,
        AttendanceResponseCoalesced,
        BaseCapacities,
        Bases,
        /// <summary>
        /// Bases_ForModelling also appears in Count. The two enums are separate types, so the
        /// shared name does not tie their values together.
        /// </summary>
        Bases_ForModelling,
        Bases_ForModelling_Full,
        Bases_OverBorder,
        Bases_SupplyingAppliances,
        Bases_WithStaffing,
        BaseVehicleCapacity,
        BaseId_FromAnyTable,
        DeploymentRuleElements,
        DeploymentRules,
        DeploymentRule_IncidentTypes,
        DeploymentRule_PropertyTypes,
        District_FromAnyTable,
        CoverRequests,
        CoverRequests_Unset,
        FilteredView_Incidents,
        FilteredView_IncidentTimes,
        FilteredView_IncidentTimes_Aggregate,
        FilteredView_OwningStations,
        FilteredView_RespondingStations,
        FilteredView_RespondingStations_Spider,
        FilteredView_RST_Response,
        HighestRecordId,
        HistoricAppliances_ForModelling,
        IncidentApplianceAssociation,
        IncidentCategories,
        IncidentCategories_CategoryType,
        IncidentCategories_WithTargets,
        IncidentCategories_WithNoTargets,
        Incidents,
        Incidents_EastingNorthing,
        /// <summary>
        /// This Select member sits alongside the Count entries for null and non-null
        /// LifeRiskCategory. Renaming one without the others can break any lookup that pairs them
        /// by name.
        /// </summary>
        Incidents_LifeRiskCategory_Count,
        IncidentResponseTimes,
        IncidentType_Other,
        IncidentTypeActual,
        IncidentTypeOriginal,
        IncidentTypeOriginal_Star,
        IncidentTypeOriginal_CategoryType,
        IncidentTypeOriginal_FromART,
        IncidentTypeOriginal_WithNoCategory,
        LifeRiskCategory,
        LifeRiskCategories_WithTargets,
        LifeRiskMainTypes,
        LifeRiskResponseTimes,
        LifeRiskSubTypes,
        LifeRisks,
        LifeRiskSpatialDefinition,
        ModelInputs,
        NamedPeriodElements,
        NamedPeriods,
        NamedPeriods_Names,
        OriginalIncidentNumbers,
        PrioritisationRuleElements,
        PrioritisationRules,
        PrioritisationRules_Names,
        ResourceSet_Joined,
        ResourceSet_VehicleClass_GeneralPurpose,
        ResourceSet_VehicleClass_Specialised,
        ResourceSet_VehicleClass_Specialist_NotInART,
        ResourceSets,
        ResponseTimes_IncidentCategory_IncidentType,
        ResponseTimes_IncidentCategory,
        ResponseTimes_LifeRisk,
        RST,
        SST,
        ShiftElements,
        ShiftElements_RollingShift,
        Shift_Names,
        Shift_Names_Without_DualStaffing,
        ShiftRecords,
        Staffing_Names,
        StaffingSystems,
        StationSets,
        VehicleId_FromAnyTable,
        VehicleClass_FromAnyTable,
        VehicleClasses,
        VehicleClasses_full,
        VehicleClasses_GeneralPurpose,
        VehicleClasses_VehicleClass,
        VehicleClassResourcedBy,
        VehicleIncidentAssociationTable,
        VehicleIncidentMapping,
        WmParameters,
        Workbook_BaseIds,
        Workbook_ShiftNames,
        Workbook_VehicleClasses,
        Workbook_VehicleIds
    }
    #endregion
}

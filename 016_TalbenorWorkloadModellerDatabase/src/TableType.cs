namespace Talbenor.WorkloadModeller.Database
{
    #region TableType enumeration
    /// <summary>
    /// Enumeration class for identifying a table type.
    /// </summary>
    public enum TableType
    {
        /// <summary>
        /// All is the first member, so it has the value zero and is the default for an unset
        /// TableType field.
        /// </summary>
        All,
        ART,
        ARTMatches,
        AttendanceResponse,
        AttendanceResponseCoalesced,
        Callouts,
        CoverRequest,
        Export_Historic,
        Export_Model,
        FilteredIncidents,
        /// <summary>
        /// These two-letter members are used as they stand. Keep the names unchanged wherever
        /// statements are looked up by member name.
        /// </summary>
        MA,
        MC,
        MO,
        MR,
        Predict_Output,
        Predict_Status,
        RST,
        SST,
        Temporary,
        ARTSourceName,
        CallSignsSourceName,
        Recqs,
        RareMcQs,
        // Used by the Workload Modeller add-in and its pages; added after the first members so their values keep.
        AnimationGis,
        AnimationGisAggregate,
        AnimationLineRaw,
        Appliance,
        BaseSet,
        Incident_Reports,
        Model,
        NET_LAYER,
        PRED_LAYER,
        PredictWork,
        REF_COVER,
        ScenarioSet,
        Station,
        StationProfileData,
        StationProfileLookup,
        TBL_FUTURE_WORKLOAD,
        TBL_INATTENDANCE_WORKLOAD,
        TURNOUT_EVENTS,
        TURNOUT_LOG,
        TURNOUT_MODEL_OUTPUT,
        Table,
        TableView,
        jx,
        tt_ApplianceSet,
        tt_ReportingSet,
        // Names the add-in uses for members above.
        ApplianceRequestSet = ART,
        Attendance = AttendanceResponse,
        AttendanceCoalesced = AttendanceResponseCoalesced,
        Callout = Callouts,
        MR_Parameters = MR,
        ResourceSet = RST,
        StationSet = SST
    }
    #endregion
}

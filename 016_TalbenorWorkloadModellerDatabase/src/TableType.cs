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
        Temporary
    }
    #endregion
}

namespace Talbenor.WorkloadModeller.Database
{
    #region ViewType enumeration
    /// <summary>
    /// Enumeration class for list view types that can be returned.
    /// </summary>
    public enum ViewType
    {
        All_Callouts,
        Export,
        PassFailOverlay,
        PassFailCoalescedOverlay,
        UnitUtilisationSlot,
        /// <summary>
        /// This is the only lower-case member. Lookups by name are case-sensitive unless the caller
        /// chooses otherwise.
        /// </summary>
        internal_sql,
        // Used by the Workload Modeller add-in and its pages; added after the first members so their values keep.
        AnimationLinesExport,
        CoalescedOverlay,
        ComplianceOverlay,
        // Names the add-in uses for members above.
        UuSlot = UnitUtilisationSlot
    }
    #endregion
}

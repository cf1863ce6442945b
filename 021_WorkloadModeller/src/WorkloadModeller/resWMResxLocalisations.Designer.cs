namespace WorkloadModeller
{
    /// <summary>
    /// Strongly typed access to resWMResxLocalisations.resx.
    /// </summary>
    internal class resWMResxLocalisations
    {
        private static global::System.Resources.ResourceManager resourceMan;
        private static global::System.Globalization.CultureInfo resourceCulture;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new global::System.Resources.ResourceManager("WorkloadModeller.resWMResxLocalisations", typeof(resWMResxLocalisations).Assembly);
                return resourceMan;
            }
        }

        internal static global::System.Globalization.CultureInfo Culture
        {
            get { return resourceCulture; }
            set { resourceCulture = value; }
        }

        internal static string wmWorkbook_RecordTimeStamp_matrix_
        {
            get { return ResourceManager.GetString("wmWorkbook_RecordTimeStamp_matrix_", resourceCulture); }
        }

        internal static string wmWorkbook_GetATCRStatus_Select_Distinct_ATCR_From_V_VWC_WHERE_ROOTUID__0_
        {
            get { return ResourceManager.GetString("wmWorkbook_GetATCRStatus_Select_Distinct_ATCR_From_V_VWC_WHERE_ROOTUID__0_", resourceCulture); }
        }

        internal static string wmWorkbook_CopyTimeSpan___02_00__01_00__02
        {
            get { return ResourceManager.GetString("wmWorkbook_CopyTimeSpan___02_00__01_00__02", resourceCulture); }
        }

        internal static string wmWorkbook_CopyTimeSpan__0__01__0__02__0__23__02_
        {
            get { return ResourceManager.GetString("wmWorkbook_CopyTimeSpan__0__01__0__02__0__23__02_", resourceCulture); }
        }
    }
}

namespace WorkloadModeller.Properties
{
    /// <summary>
    /// Strongly typed access to Resources.resx.
    /// </summary>
    internal class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;
        private static global::System.Globalization.CultureInfo resourceCulture;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new global::System.Resources.ResourceManager("WorkloadModeller.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static global::System.Globalization.CultureInfo Culture
        {
            get { return resourceCulture; }
            set { resourceCulture = value; }
        }

        internal static string StrDRList
        {
            get { return ResourceManager.GetString("StrDRList", resourceCulture); }
        }

        internal static string StrDRMgmtTitle
        {
            get { return ResourceManager.GetString("StrDRMgmtTitle", resourceCulture); }
        }

        internal static string StrDescription
        {
            get { return ResourceManager.GetString("StrDescription", resourceCulture); }
        }

        internal static string StrID
        {
            get { return ResourceManager.GetString("StrID", resourceCulture); }
        }

        internal static string StrIsNamed
        {
            get { return ResourceManager.GetString("StrIsNamed", resourceCulture); }
        }

        internal static string StrListExistingPrioritisations
        {
            get { return ResourceManager.GetString("StrListExistingPrioritisations", resourceCulture); }
        }

        internal static string StrLodSManageSetsCaption
        {
            get { return ResourceManager.GetString("StrLodSManageSetsCaption", resourceCulture); }
        }

        internal static string StrManagePrioritisation
        {
            get { return ResourceManager.GetString("StrManagePrioritisation", resourceCulture); }
        }

        internal static string StrManageSharedDB
        {
            get { return ResourceManager.GetString("StrManageSharedDB", resourceCulture); }
        }

        internal static string StrManagedSharedDBError
        {
            get { return ResourceManager.GetString("StrManagedSharedDBError", resourceCulture); }
        }

        internal static string StrNamedShiftScrambled
        {
            get { return ResourceManager.GetString("StrNamedShiftScrambled", resourceCulture); }
        }

        internal static string StrNoSetSelected
        {
            get { return ResourceManager.GetString("StrNoSetSelected", resourceCulture); }
        }

        internal static string StrNotDefined
        {
            get { return ResourceManager.GetString("StrNotDefined", resourceCulture); }
        }

        internal static string StrNothingToDelete
        {
            get { return ResourceManager.GetString("StrNothingToDelete", resourceCulture); }
        }

        internal static string StrPleaseClickToSelectPosition
        {
            get { return ResourceManager.GetString("StrPleaseClickToSelectPosition", resourceCulture); }
        }

        internal static string StrReallyDelete
        {
            get { return ResourceManager.GetString("StrReallyDelete", resourceCulture); }
        }

        internal static string StrSBDSharedSets
        {
            get { return ResourceManager.GetString("StrSBDSharedSets", resourceCulture); }
        }

        internal static string StrScenarioSetName
        {
            get { return ResourceManager.GetString("StrScenarioSetName", resourceCulture); }
        }

        internal static string StrSetLocationBase
        {
            get { return ResourceManager.GetString("StrSetLocationBase", resourceCulture); }
        }

        internal static string StrShDBBFormList
        {
            get { return ResourceManager.GetString("StrShDBBFormList", resourceCulture); }
        }

        internal static string StrShDBBFormTitle
        {
            get { return ResourceManager.GetString("StrShDBBFormTitle", resourceCulture); }
        }

        internal static string StrShDBSMTitle
        {
            get { return ResourceManager.GetString("StrShDBSMTitle", resourceCulture); }
        }

        internal static string StrShDNPMTitle
        {
            get { return ResourceManager.GetString("StrShDNPMTitle", resourceCulture); }
        }

        internal static string StrShDPLDPeriodList
        {
            get { return ResourceManager.GetString("StrShDPLDPeriodList", resourceCulture); }
        }

        internal static string StrShDSLDShiftList
        {
            get { return ResourceManager.GetString("StrShDSLDShiftList", resourceCulture); }
        }

        internal static string StrStationSetScrambled
        {
            get { return ResourceManager.GetString("StrStationSetScrambled", resourceCulture); }
        }

        internal static string StripFormManageARS
        {
            get { return ResourceManager.GetString("StripFormManageARS", resourceCulture); }
        }

        internal static string strShDBAFormList
        {
            get { return ResourceManager.GetString("strShDBAFormList", resourceCulture); }
        }

        internal static string ComparsionsQuery1
        {
            get { return ResourceManager.GetString("ComparsionsQuery1", resourceCulture); }
        }

        internal static string ComparsionsQuery2
        {
            get { return ResourceManager.GetString("ComparsionsQuery2", resourceCulture); }
        }

        internal static string ComparsionsQuery3
        {
            get { return ResourceManager.GetString("ComparsionsQuery3", resourceCulture); }
        }

        internal static string ComparsionsQuery4
        {
            get { return ResourceManager.GetString("ComparsionsQuery4", resourceCulture); }
        }

        internal static string ComparsionsQuery5
        {
            get { return ResourceManager.GetString("ComparsionsQuery5", resourceCulture); }
        }

        internal static string ComparsionsQuery6
        {
            get { return ResourceManager.GetString("ComparsionsQuery6", resourceCulture); }
        }

        internal static string ComparsionsQuery7
        {
            get { return ResourceManager.GetString("ComparsionsQuery7", resourceCulture); }
        }

        internal static string ComparsionsQuery8
        {
            get { return ResourceManager.GetString("ComparsionsQuery8", resourceCulture); }
        }

        internal static string ComparsionsQuery9
        {
            get { return ResourceManager.GetString("ComparsionsQuery9", resourceCulture); }
        }

        internal static string ComparsionsQuery10
        {
            get { return ResourceManager.GetString("ComparsionsQuery10", resourceCulture); }
        }

        internal static string ComparsionsQuery11
        {
            get { return ResourceManager.GetString("ComparsionsQuery11", resourceCulture); }
        }

        internal static string ComparsionsQuery12
        {
            get { return ResourceManager.GetString("ComparsionsQuery12", resourceCulture); }
        }
    }
}

using Talbenor.WorkloadModeller.Utilities;

namespace Talbenor.WorkloadModeller.UserInterface
{
    /// <summary>
    /// The names the data-file and route-cost pages keep their shared values under: keys of
    /// Application.Current.Properties and of the SIS profile.
    /// </summary>
    public static class gvar
    {
        #region Application properties
        public static readonly string GisLinkDesktop = UserInterfaceConstants.ApplicationPropertySis;
        public static readonly string Window = UserInterfaceConstants.ApplicationPropertyMainWindow;
        public static readonly string ActionRequired = UserInterfaceConstants.ApplicationPropertyDatabaseAction;
        public static readonly string AppRCDdatabase = UserInterfaceConstants.ApplicationPropertyRouteCostDatabase;
        public static readonly string tracefile = UserInterfaceConstants.ApplicationPropertyAuditFile;
        /// <summary>
        /// The folder of the skeleton database: the settings folder the Loader is given.
        /// </summary>
        public static readonly string AppDataLocalFolder = UserInterfaceConstants.ApplicationPropertySettingsFolder;
        /// <summary>
        /// The action a step was reached from and the one it completed.
        /// </summary>
        public const string SrcAction = "SrcAction";
        public const string DstAction = "DstAction";
        public const string Universal_Return_Point = "UniversalReturnPoint";
        public const string RCD_Filename_Open = "RcdFilenameOpen";
        /// <summary>
        /// The network base database chosen for a new route-cost database.
        /// </summary>
        public const string DBfilename = "DBfilename";
        /// <summary>
        /// The names of the bases offered to, and chosen in, the add-bases dialog.
        /// </summary>
        public const string RCD_Select_799_Bases = "RcdSelectBases";
        #endregion

        #region SIS profile
        public const string Profile_Database_Connection = UserInterfaceConstants.UserSettingLastDbConnection;
        /// <summary>
        /// The connection JSON and project name of the primary and secondary route-cost databases.
        /// </summary>
        public const string Profile_Database_Name = Common.Profile_Database_Route_Cost;
        public const string Profile_Database_Project = "WmRouteCostProject";
        public const string Profile_Database_Name_2ndary = "WmRouteCostDatabase2";
        public const string Profile_Database_Project_2ndary = "WmRouteCostProject2";
        #endregion

        public const string RCDQuery_ExeFilename = "RCDQuery.exe";
    }
}

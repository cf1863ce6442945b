namespace Talbenor.WorkloadModeller.UserInterface
{
    /// <summary>
    /// The keys of the values the windows and pages share through Application.Current.Properties,
    /// the SIS profile keys, and the texts of the database pages.
    /// </summary>
    public static class UserInterfaceConstants
    {
        #region Application properties
        /// <summary>
        /// The SIS desktop; AppHelpers.ShowMessage reads it under this name too.
        /// </summary>
        public const string ApplicationPropertySis = "GeoMediaDesktop";
        public const string ApplicationPropertySettingsFolder = "SettingsFolder";
        public const string ApplicationPropertyAuditFile = "AuditFile";
        /// <summary>
        /// The window that hosts the pages, and the action it was opened for: the wizard windows
        /// store them under these names.
        /// </summary>
        public static readonly string ApplicationPropertyMainWindow = ResourceStrings2.bu(1811818015);
        public static readonly string ApplicationPropertyDatabaseAction = ResourceStrings2.bu(1811818295);
        /// <summary>
        /// The route-cost database being built, and the Workload Modeller database the route-cost
        /// wizard works for: the add dialogs read them under these names.
        /// </summary>
        public static readonly string ApplicationPropertyRouteCostDatabase = ResourceStrings2.bu(1811817805);
        public static readonly string ApplicationPropertyWizardDatabase = ResourceStrings2.bu(1811818441);
        #endregion

        #region SIS profile
        /// <summary>
        /// The connection JSON of the Workload Modeller database.
        /// </summary>
        public const string UserSettingLastDbConnection = "WmDatabaseConnection";
        public const string UserSettingLastSaveFilterIndexString = "WmDataFileFilterIndex";
        public const string UserSettingLastSaveFilterIndexValue = "1";
        #endregion

        #region Texts
        public const string TitleCreateNewRouteCost = "Create the Route Cost Tables";
        public const string TitleModifyWmTable = "Create the Workload Modeller Tables";
        public const string HelpCloneDatabase = "Choose the schema in which to create the Workload Modeller tables of the ";
        public const string HelpConnect = "Choose the schema in which to create the Workload Modeller tables of the ";
        public const string HelpExisting = "Choose the schema in which to create the tables of the existing ";
        public const string HelpEndText = " {0}.";
        public const string CaptionForTextNewDatabase = "new database";
        public const string CaptionForTextDatabaseName = "database";
        public const string CaptionForButtonOk = "OK";
        public const string CaptionForButtonBack = "Back";
        public const string CaptionForDdlData = "Select the Workload Modeller Data File to Load";
        public const string FileTypeFolderAsp = "XML Data File (*.xml)|*.xml|JSON Data File (*.json)|*.json";
        public const string TextHelpDatabaseOk = "The Workload Modeller tables are ready.";
        public const string TextHelpRouteCostOk = "The route cost tables are ready.";
        public const string ErrorConnectRouteCost = "Connect to a Workload Modeller database before working on route costs.";
        public const string ErrorDdlSchemaEmpty = "Enter or choose a schema.";
        public const string ErrorOverwriteData = "Schema {0} already holds Workload Modeller tables. Replace them?";
        public const string ErrorOverwriteRouteCost = "Schema {0} already holds route cost tables. Replace them?";
        public const string ErrorDataSelect = "Choose the data file to load, or clear Load data file.";
        /// <summary>
        /// The audit line of a new database: the time, the database type and its description.
        /// </summary>
        public const string FileNewDbStatus = "{0}\t{1} database {2} has been created";
        public const string DateTimeFormatStringConsistent = "HH:mm:ss.fff";
        #endregion
    }
}

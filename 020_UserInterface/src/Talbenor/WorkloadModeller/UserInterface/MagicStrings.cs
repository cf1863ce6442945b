using Talbenor.WorkloadModeller.Database;

namespace Talbenor.WorkloadModeller.UserInterface
{
    /// <summary>
    /// The names the SQL Server page, the filter windows and the add-bases dialog keep their values
    /// under: keys of Application.Current.Properties, of the SIS profile, and the filter sections.
    /// </summary>
    public static class MagicStrings
    {
        public static readonly string prop_desktop = UserInterfaceConstants.ApplicationPropertySis;
        public static readonly string prop_existingDbAction = UserInterfaceConstants.ApplicationPropertyDatabaseAction;
        public const string prop_addBasesDlgOpen = "AddBasesDialog";
        public const string prop_baseList = gvar.RCD_Select_799_Bases;

        public const string rcdSq_servername = "WmSqlServerName";
        public const string rcdSq_authentication = "WmSqlServerWindowsAuthentication";
        public const string rcdSq_username = "WmSqlServerUser";
        public const string rcdSq_database = "WmSqlServerDatabase";

        public const string iniSecFilterMonth = WmFilter.SectionMonth;
        public const string iniSecFilterDayOfWeek = WmFilter.SectionDayOfWeek;
        public const string iniSecFilterHour = WmFilter.SectionHour;
    }
}

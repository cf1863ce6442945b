namespace MeldaRen
{
    /// <summary>
    /// Settings.settings: the SQL with which DbSqlServer lists the tables of a database (schema,
    /// table) and the tables of one schema ({0}, the schema name as a literal).
    /// </summary>
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase
    {
        private static Settings defaultInstance = (Settings)global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings());

        public static Settings Default => defaultInstance;

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("SELECT s.name AS [Schema], t.name AS [Table] FROM sys.tables t INNER JOIN sys.schemas s ON t.schema_id = s.schema_id ORDER BY s.name, t.name")]
        public string SQLStringTable => (string)this["SQLStringTable"];

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("SELECT t.name FROM sys.tables t INNER JOIN sys.schemas s ON t.schema_id = s.schema_id WHERE s.name = '{0}' ORDER BY t.name")]
        public string SQLStringSchemaTable => (string)this["SQLStringSchemaTable"];
    }
}

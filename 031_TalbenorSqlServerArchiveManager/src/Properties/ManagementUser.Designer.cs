namespace Talbenor.SqlServerArchiveManager.Properties {
    
    
    /// <summary>
    ///   The management user's login, kept in the user settings: whether it is saved, and its connection
    ///   string, encrypted (see ManagementUserLoginPersistence). The provider is fixed.
    /// </summary>
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "11.0.0.0")]
    internal sealed partial class ManagementUser : global::System.Configuration.ApplicationSettingsBase {
        
        private static ManagementUser defaultInstance = ((ManagementUser)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new ManagementUser())));
        
        public static ManagementUser Default {
            get {
                return defaultInstance;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool SaveSettings {
            get {
                return ((bool)(this["SaveSettings"]));
            }
            set {
                this["SaveSettings"] = value;
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("System.Data.SqlClient")]
        public string Provider {
            get {
                return ((string)(this["Provider"]));
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string ConnectionString {
            get {
                return ((string)(this["ConnectionString"]));
            }
            set {
                this["ConnectionString"] = value;
            }
        }
    }
}

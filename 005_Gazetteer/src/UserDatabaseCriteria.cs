using Talbenor.SIS.GisLink.Library;

namespace Gazetteer
{
    /// <summary>
    /// The connection details last used in the configuration wizard, per database type, kept in
    /// the SIS profile so the wizard offers them again. Passwords are never kept.
    /// </summary>
    public class UserDatabaseCriteria
    {
        private string _pgServer;
        private string _pgPort;
        private string _pgDatabase;
        private string _pgUser;
        private string _sqlServer;
        private string _sqlDatabase;
        private string _sqlUser;
        private bool _sqlWindowsAuthentication;
        private string _oracleServer;
        private string _oracleUser;
        private string _accessDatabase;

        /// <summary>
        /// Reads every value from the profile of the given desktop, which the caller releases.
        /// </summary>
        public UserDatabaseCriteria(Desktop sis)
        {
            _pgServer = sis.GetProfileStr("PGServer", "localhost");
            _pgPort = sis.GetProfileStr("PGPort", "5432");
            _pgDatabase = sis.GetProfileStr("PGDatabase", string.Empty);
            _pgUser = sis.GetProfileStr("PGUser", string.Empty);
            _sqlServer = sis.GetProfileStr("SQLServer", string.Empty);
            _sqlDatabase = sis.GetProfileStr("SQLDatabase", string.Empty);
            _sqlUser = sis.GetProfileStr("SQLUser", string.Empty);
            _sqlWindowsAuthentication = sis.GetProfileStr("SQLWindowsAuthentication", "Yes") == "Yes";
            _oracleServer = sis.GetProfileStr("OracleServer", string.Empty);
            _oracleUser = sis.GetProfileStr("OracleUser", string.Empty);
            _accessDatabase = sis.GetProfileStr("AccessDatabase", string.Empty);
        }

        public string PGServer { get { return _pgServer; } set { _pgServer = Save("PGServer", value); } }

        public string PGPort { get { return _pgPort; } set { _pgPort = Save("PGPort", value); } }

        public string PGDatabase { get { return _pgDatabase; } set { _pgDatabase = Save("PGDatabase", value); } }

        public string PGUser { get { return _pgUser; } set { _pgUser = Save("PGUser", value); } }

        public string SQLServer { get { return _sqlServer; } set { _sqlServer = Save("SQLServer", value); } }

        public string SQLDatabase { get { return _sqlDatabase; } set { _sqlDatabase = Save("SQLDatabase", value); } }

        public string SQLUser { get { return _sqlUser; } set { _sqlUser = Save("SQLUser", value); } }

        public bool SQLWindowsAuthentication
        {
            get { return _sqlWindowsAuthentication; }
            set { _sqlWindowsAuthentication = Save("SQLWindowsAuthentication", value ? "Yes" : "No") == "Yes"; }
        }

        public string OracleServer { get { return _oracleServer; } set { _oracleServer = Save("OracleServer", value); } }

        public string OracleUser { get { return _oracleUser; } set { _oracleUser = Save("OracleUser", value); } }

        public string AccessDatabase { get { return _accessDatabase; } set { _accessDatabase = Save("AccessDatabase", value); } }

        /// <summary>
        /// Writes one value to the profile and releases the desktop, as the other profile writers
        /// do; without a desktop the value is kept for this session only.
        /// </summary>
        private static string Save(string key, string value)
        {
            if (Loader.SIS != null)
            {
                Loader.SIS.SetProfileStr(key, value ?? string.Empty);
                Loader.SIS.Dispose();
                Loader.SIS = null;
            }
            return value;
        }
    }
}

/*
 * Base class for the modeller's databases: a concrete database supplies NewConnection,
 * QualifiedName, GetData and the descriptive properties, and overrides whichever job statements it
 * supports. CanConnectToDatabase and ReaderOpen both get connections only through NewConnection,
 * so one override decides how every connection is made. Failures are not thrown out of these
 * helpers; they leave the message in lastError, which callers read through ExceptionMessage.
 * FromJson and the nested JsConnection turn a stored connection into a live database object. Each
 * job statement left unoverridden throws a NotSupportedException naming the class and the member.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using System.IO;
using System.Security.Cryptography;
using System.Text;
using Newtonsoft.Json;
using Talbenor.SIS.GisLink.Library;

namespace Talbenor.WorkloadModeller.Database
{
    /// <summary>
    /// Base of the Workload Modeller databases: SQL Server (DbSqlServer), an Access file (DbAccess)
    /// and SQLite (DbSQLite). It holds the connection state shared by all three, the event that
    /// reports progress and the statements of the modelling jobs, which each database implements
    /// in its own SQL.
    /// </summary>
    public abstract partial class DbGeneric
    {
        #region Database types and folders
        /// <summary>
        /// The DatabaseType values of the connection JSON.
        /// </summary>
        public const string DatabaseTypeSqlServer = "SQL Server";
        /// <summary>
        /// FromJson's switch matches these strings exactly (ordinal, case-sensitive), and each
        /// database writes its own value into JsonConnection (DbSQLite writes DatabaseTypeSQLite).
        /// Renaming one would make saved connections come back from FromJson as null.
        /// </summary>
        public const string DatabaseTypeSQLite = "SQLite";
        public const string DatabaseTypeAccess = "Access";

        public const string GEOM_FIELD_NAME = "Geometry";
        public const string ModelMetaTableName = "a_modelmeta_Models";
        public const string ModelMetaTableCol = "StationSet";

        /// <summary>
        /// The per-release local and roaming application-data folders, set by the program once it
        /// knows the host's release.
        /// </summary>
        public static string AppDataLocalFolder { get; set; }
        public static string AppDataRoamingFolder { get; set; }

        /// <summary>
        /// The log of database errors, in the local application-data folder.
        /// </summary>
        public static string LogFileName
        {
            // If AppDataLocalFolder has not been set yet, or is blank, the log goes to the user's
            // temp folder so logging still has a path. For example, with no folder set the result
            // is Path.GetTempPath() joined with WorkloadModellerDatabase.log.
            get { return Path.Combine(string.IsNullOrWhiteSpace(AppDataLocalFolder) ? Path.GetTempPath() : AppDataLocalFolder, "WorkloadModellerDatabase.log"); }
        }
        #endregion

        #region State
        /// <summary>
        /// Shared by every subclass as the single error slot. The methods here clear it to null
        /// before they try and set it to the exception message on failure, so ExceptionMessage
        /// describes only the latest call.
        /// </summary>
        protected string lastError;
        protected string databaseName;
        protected string createdTableOrView;
        protected string addOn;
        protected string dtIncidentsTable;
        protected string predictSourceQuery;
        protected bool schemaValid;
        protected Utilities.StaffingFlags staffingFlags = new Utilities.StaffingFlags();

        /// <summary>
        /// Progress and messages of long jobs: a percentage or -1, and the text.
        /// </summary>
        public event EventHandler<ProgressChangedEventArgs> RaiseWmDbEvent;

        /// <summary>
        /// The null-conditional call makes raising the event a no-op when nothing has subscribed.
        /// Subclasses can override this to act on progress before or instead of notifying
        /// listeners.
        /// </summary>
        protected virtual void OnRaiseWmDbEvent(ProgressChangedEventArgs e)
        {
            RaiseWmDbEvent?.Invoke(this, e);
        }

        /// <summary>
        /// The last error, or null when the last statement succeeded.
        /// </summary>
        public string ExceptionMessage
        {
            get { return lastError; }
        }

        public string DatabaseName
        {
            get { return databaseName; }
        }

        /// <summary>
        /// The name of the table or view the last CreateTable or CreateExportTable made.
        /// </summary>
        public string CreatedTableOrView
        {
            get { return createdTableOrView; }
        }

        /// <summary>
        /// The table the last prediction view or sub-view made.
        /// </summary>
        public string PredictIncidentsTable
        {
            get { return dtIncidentsTable; }
        }

        /// <summary>
        /// A line that names the database for titles and the log.
        /// </summary>
        public abstract string Description { get; }

        /// <summary>
        /// Opens and closes a new connection; a failure is kept in LastError.
        /// </summary>
        public virtual bool CanConnectToDatabase()
        {
            // Cleared before the attempt so that a success leaves ExceptionMessage null rather
            // than showing an earlier failure.
            lastError = null;
            try
            {
                // Opening is the whole test. The using block disposes the connection, and with it
                // closes it, on success and on failure alike, so nothing stays open. Any exception
                // from NewConnection or Open is caught below and turned into false.
                using (System.Data.Common.DbConnection test = NewConnection())
                {
                    test.Open();
                }
                return true;
            }
            catch (Exception ex)
            {
                lastError = ex.Message;
                return false;
            }
        }

        /// <summary>
        /// The JSON that reopens this database, kept in the SIS profile.
        /// </summary>
        public abstract string JsonConnection { get; }

        /// <summary>
        /// One of the DatabaseType values of the connection JSON.
        /// </summary>
        public abstract string DatabaseType { get; }

        /// <summary>
        /// A new, closed connection to the database, for the classes that work through plain
        /// ADO.NET commands (RcDb).
        /// </summary>
        public abstract System.Data.Common.DbConnection NewConnection();

        /// <summary>
        /// A table name as the database's SQL writes it, with the schema where the database has
        /// schemas.
        /// </summary>
        public abstract string QualifiedName(string tableName);

        /// <summary>
        /// Abstract, so every subclass must provide it; a subclass that cannot answer selects this
        /// way can still satisfy the contract by throwing NotSupported, as DbSQLite does.
        /// </summary>
        public abstract DataTable GetData(Select Select, string Parameter1 = "", string Parameter2 = "");

        #region Reading row by row
        /// <summary>
        /// Holds the connection behind Reader. A data reader needs its connection open for as long
        /// as rows are read, so the connection cannot be scoped to ReaderOpen; ReaderClose is the
        /// only place that disposes it.
        /// </summary>
        private System.Data.Common.DbConnection readerConnection;

        /// <summary>
        /// The rows ReaderOpen opened, read one at a time until ReaderClose.
        /// </summary>
        public System.Data.Common.DbDataReader Reader { get; private set; }

        /// <summary>
        /// Opens the rows of a query on a connection of their own; false, with the reason in
        /// ExceptionMessage, when the query fails.
        /// </summary>
        public bool ReaderOpen(Select Select, string Parameter1 = "", string Parameter2 = "")
        {
            // Only one reader is kept at a time: a reader left open by an earlier call is
            // disposed, with its connection, before the new one replaces it.
            ReaderClose();
            lastError = null;
            try
            {
                // Each reader gets a fresh connection from NewConnection, separate from any
                // connection a subclass keeps for its own commands.
                readerConnection = NewConnection();
                readerConnection.Open();
                System.Data.Common.DbCommand command = readerConnection.CreateCommand();
                // The base SelectQuery throws NotSupportedException. In a subclass that does not
                // override it, that exception is caught below, so ReaderOpen returns false with
                // the unsupported message in ExceptionMessage rather than throwing.
                command.CommandText = SelectQuery(Select, Parameter1, Parameter2);
                // In ADO.NET a timeout of 0 means wait without limit, so a long-running select is
                // not cut off.
                command.CommandTimeout = 0;
                Reader = command.ExecuteReader();
                return true;
            }
            catch (Exception ex)
            {
                lastError = ex.Message;
                // Undoes a half-finished open, for example a connection that opened before the
                // query failed, so a failed call leaves Reader and readerConnection null.
                ReaderClose();
                return false;
            }
        }

        public void ReaderClose()
        {
            // The reader is disposed before its connection. Both calls are null-conditional and
            // the fields are nulled afterwards, so ReaderClose can be called any number of times,
            // including when nothing is open.
            Reader?.Dispose();
            Reader = null;
            readerConnection?.Dispose();
            readerConnection = null;
        }

        /// <summary>
        /// The SQL of a select statement, in this database's dialect.
        /// </summary>
        protected virtual string SelectQuery(Select Select, string Parameter1, string Parameter2)
        {
            throw NotSupported();
        }
        #endregion

        /// <summary>
        /// Appends the failing SQL on a new line only when there is some. For example, a message
        /// "Invalid column" with sql "SELECT x FROM t" becomes "Invalid column", a line break, then
        /// "SQL: SELECT x FROM t"; with null or empty sql only the message is returned.
        /// </summary>
        protected static string DescribeException(string sql, Exception ex)
        {
            return string.IsNullOrEmpty(sql) ? ex.Message : string.Format("{0}{1}SQL: {2}", ex.Message, Environment.NewLine, sql);
        }
        #endregion

        #region Connection JSON
        /// <summary>
        /// Reopens the database a connection JSON describes; null when the type is unknown.
        /// </summary>
        public static DbGeneric FromJson(string json)
        {
            // The JSON property names must match the JsConnection properties, since Newtonsoft
            // maps them by name.
            JsConnection connection = JsConnection.Deserialize(json);
            switch (connection.DatabaseType)
            {
                case DatabaseTypeSqlServer:
                    // The stored password is decrypted here for the Windows user running the
                    // program. A JSON saved under another user's account cannot be decrypted this
                    // way, and Unprotect throws. Schema is set after construction, so the
                    // constructor never sees it.
                    DbSqlServer sqlServer = new DbSqlServer(connection.Server, connection.WindowsAuthentication, connection.User, connection.UnencryptedPassword(), connection.Database);
                    sqlServer.Schema = connection.Schema;
                    return sqlServer;
                case DatabaseTypeSQLite:
                    DbSQLite sqlite = new DbSQLite();
                    // For SQLite the file name is taken in through CanConnectToDatabase, which
                    // stores it and tries an open. Its result is not checked here, so the object
                    // is returned whether or not the file opened, with any reason left in its
                    // ExceptionMessage.
                    sqlite.CanConnectToDatabase(connection.Database);
                    return sqlite;
                case DatabaseTypeAccess:
                    return new DbAccess(connection.Database);
                default:
                    // Reached for a DatabaseType that matches none of the three constants. A null
                    // DatabaseType also lands here, because a string switch matches no constant
                    // case for null.
                    return null;
            }
        }

        /// <summary>
        /// The connection details kept in the SIS profile. The password is kept encrypted for the
        /// current user.
        /// </summary>
        public class JsConnection
        {
            public string DatabaseType { get; set; }
            public string Server { get; set; }
            public bool WindowsAuthentication { get; set; }
            public string User { get; set; }
            /// <summary>
            /// Holds the Base64 text that SetPassword produces, not the plain password. Setting it
            /// directly with plain text would make UnencryptedPassword fail to decode it.
            /// </summary>
            public string Password { get; set; }
            public string Database { get; set; }
            public string Schema { get; set; }

            public static JsConnection Deserialize(string json)
            {
                return JsonConvert.DeserializeObject<JsConnection>(json);
            }

            public string Serialize()
            {
                return JsonConvert.SerializeObject(this);
            }

            /// <summary>
            /// A null or empty password is stored as empty so that UnencryptedPassword returns
            /// empty without touching the data protection API. Any other password is encrypted with
            /// DPAPI for the current user and Base64-encoded so it fits in a JSON string.
            /// </summary>
            public void SetPassword(string password)
            {
                Password = string.IsNullOrEmpty(password) ? string.Empty
                    : Convert.ToBase64String(ProtectedData.Protect(Encoding.UTF8.GetBytes(password), null, DataProtectionScope.CurrentUser));
            }

            /// <summary>
            /// The reverse of SetPassword: an empty Password gives an empty string, otherwise it is
            /// Base64-decoded, decrypted for the current user and read as UTF-8. The decryption
            /// works only for the same Windows user who encrypted it.
            /// </summary>
            public string UnencryptedPassword()
            {
                return string.IsNullOrEmpty(Password) ? string.Empty
                    : Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(Password), null, DataProtectionScope.CurrentUser));
            }
        }
        #endregion

        #region Table names
        /// <summary>
        /// The prefix that marks a table of a type; the set tables of a type hold the names of its
        /// tables.
        /// </summary>
        public static string TablePrefix(TableType tableType)
        {
            // Every prefix ends in '~', which TableNameWithNoPrefix relies on to find where the
            // name starts. Any TableType not listed here gets an empty prefix, so its table names
            // are used unchanged.
            switch (tableType)
            {
                case TableType.ART: return "art~";
                case TableType.ARTMatches: return "artm~";
                case TableType.RST: return "rst~";
                case TableType.SST: return "sst~";
                case TableType.MO: return "model~";
                case TableType.MA: return "mdlma~";
                case TableType.MC: return "mdlmc~";
                case TableType.MR: return "mdlmr~";
                case TableType.Callouts: return "callouts~";
                case TableType.FilteredIncidents: return "filtered~";
                case TableType.CoverRequest: return "cover~";
                case TableType.AttendanceResponse: return "attend~";
                case TableType.AttendanceResponseCoalesced: return "attendco~";
                case TableType.Export_Historic: return "exphist~";
                case TableType.Export_Model: return "expmodel~";
                case TableType.Predict_Output: return "predict~";
                case TableType.Predict_Status: return "predstat~";
                default: return string.Empty;
            }
        }

        /// <summary>
        /// This overload returns the prefix on its own, with no name after it; for example,
        /// TableType.SST gives "sst~".
        /// </summary>
        public string PrefixedTableName(TableType tableType)
        {
            return TablePrefix(tableType);
        }

        public string PrefixedTableName(TableType tableType, string TableName)
        {
            string prefix = TablePrefix(tableType);
            // Adding the prefix is idempotent, and the prefix check ignores case. With ART, "Run1"
            // becomes "art~Run1", while "art~Run1" and "ART~Run1" come back unchanged. Null or
            // empty names come back as empty, and a type with an empty prefix always returns the
            // name unchanged, because every string starts with "".
            if (string.IsNullOrEmpty(TableName) || TableName.StartsWith(prefix, StringComparison.OrdinalIgnoreCase))
            {
                return TableName ?? string.Empty;
            }
            return prefix + TableName;
        }

        /// <summary>
        /// A table name without the prefix of its type (everything up to the first '~').
        /// </summary>
        public string TableNameWithNoPrefix(string TableName)
        {
            // Cuts at the first '~' only, so "art~Run1" gives "Run1", "a~b~c" gives "b~c", and a
            // name with no '~' is returned whole. A null name gives an empty string rather than
            // throwing.
            int tilde = (TableName ?? string.Empty).IndexOf('~');
            return tilde < 0 ? TableName ?? string.Empty : TableName.Substring(tilde + 1);
        }

        /// <summary>
        /// The set table that lists the tables of a type.
        /// </summary>
        public string TableTypeName(TableType tableType)
        {
            // Built from the enum member's name, so renaming a TableType member changes the set
            // table it points to. For example, TableType.ART gives "ART_Sets".
            return tableType.ToString() + "_Sets";
        }
        #endregion

        #region Statements of the modelling jobs
        /// <summary>
        /// CallerMemberName fills member with the name of the calling property or method, and
        /// GetType gives the runtime class. For example, GetData on a DbSQLite throws "DbSQLite
        /// does not support GetData".
        /// </summary>
        protected NotSupportedException NotSupported([System.Runtime.CompilerServices.CallerMemberName] string member = "")
        {
            return new NotSupportedException(string.Format("{0} does not support {1}", GetType().Name, member));
        }

        /// <summary>
        /// From here down, each member only throws NotSupported. A database gains a statement by
        /// overriding it, and calling one that its class does not override throws
        /// NotSupportedException. Callers must therefore know which database type they hold, or
        /// catch that exception.
        /// </summary>
        public virtual bool HasIncidentTypeActualCodes { get { throw NotSupported(); } }
        public virtual bool IncidentsHaveOwningStations { get { throw NotSupported(); } }
        public virtual int DualStaffedShiftNo { get { throw NotSupported(); } }
        /// <summary>
        /// Out parameters must be assigned before a normal return, and the base gives no values at
        /// all. An overriding class has to set both counts on every path that does not throw.
        /// </summary>
        public virtual void CountSpatialMask(out int Included, out int Excluded) { throw NotSupported(); }
        public virtual void OpenCommandConnection() { throw NotSupported(); }
        public virtual void CloseCommandConnection() { throw NotSupported(); }
        public virtual void CloseConnection() { throw NotSupported(); }
        public virtual void ReleaseDatabase() { throw NotSupported(); }
        public virtual int UpdateData(Update Update) { throw NotSupported(); }
        public virtual int UpdateData(Update Update, object Parameter1) { throw NotSupported(); }
        public virtual int UpdateData(Update Update, object Parameter1, object Parameter2) { throw NotSupported(); }
        public virtual int UpdateData(Update Update, object Parameter1, object Parameter2, object Parameter3) { throw NotSupported(); }
        public virtual int TableNameOk(string TableName) { throw NotSupported(); }
        public virtual bool TableExists(string TableName) { throw NotSupported(); }
        public virtual int AddOverlay(Desktop Sis, string TableName, string OverlayName, string PointSymbol, double PointScale, bool Cached = false) { throw NotSupported(); }
        public virtual int Count(Count Count, string Parameter1 = "", string Parameter2 = "") { throw NotSupported(); }
        public virtual string CreateFilteredView(Desktop Sis, string Tablename, bool ViewOfCallSigns, string NameOfView) { throw NotSupported(); }
        public virtual void DropView(string ViewName) { throw NotSupported(); }
        public virtual void DropTable(string TableName) { throw NotSupported(); }
        /// <summary>
        /// Nullable out parameters let an override report a missing date as null rather than
        /// inventing one. The base throws before assigning either.
        /// </summary>
        public virtual void GetHistoricIncidentDateRange(out DateTime? Earliest, out DateTime? Latest) { throw NotSupported(); }
        public virtual void TransactionStart() { throw NotSupported(); }
        public virtual bool TransactionUpdate(Update Update, object Parameter1,object Parameter2) { throw NotSupported(); }
        public virtual void TransactionCommit() { throw NotSupported(); }
        public virtual void TransactionRollBack() { throw NotSupported(); }
        public virtual bool UpdateTable(Update Update, object Parameter1, object Parameter2) { throw NotSupported(); }
        public virtual void ModelStart() { throw NotSupported(); }
        public virtual void ModelEnd(bool CompletedNormally) { throw NotSupported(); }
        public virtual bool SetIncidentLifeRiskCategories(Desktop Sis, int LrOverlay, string LrProperty, bool LrValueInOverlay) { throw NotSupported(); }
        public virtual bool AddDualStaffRecord() { throw NotSupported(); }
        public virtual bool CreateTable(Desktop Sis, TableType tableType, string TableName, string TableFrom="" ) { throw NotSupported(); }
        public virtual bool CreateExportTable(TableType tableType, string ViewToExport,string ModelName="") { throw NotSupported(); }
        public virtual int InsertNamedPeriodName(string Name, string Comment) { throw NotSupported(); }
        public virtual bool InsertNamedPeriodElement(int NamePk, double StartTime, double EndTime, string Days, int FromDay, int FromMonth, int FromYear, int ToDay, int ToMonth, int ToYear) { throw NotSupported(); }
        public virtual int InsertDeploymentRuleName(string Name, string Comment, string Parameter1) { throw NotSupported(); }
        public virtual bool InsertDeploymentRuleElement(int NamePk, string IncidentType, string PropertyType, string NamedPeriod, int ApplianceClass, int NumAppliances) { throw NotSupported(); }
        public virtual List<string> IncidentTableTextColumns() { throw NotSupported(); }
        public virtual void InsertArtMatchReportRecord(string MatchReportTable, int IncidentNo, string IndcidentCode = "", string PropertyType = "", string NamedPeriod = "", string PrescribedAppliance = "", int numberOfPrescribedAppliance = 0) { throw NotSupported(); }
        public virtual void UpdateArtMatchReport(string MatchReportTable, int IncidentNo, int NumCallouts, int NumPrescribedCallouts) { throw NotSupported(); }
        public virtual bool InsertPrescribedARTRecord(string ARTTable, int IncidentNo, double Easting, double Northing, string OwningStation, string IncidentTypeOriginal, string LifeRiskCategory, int VehicleClassPk, DateTime Assigned, DateTime Mobilised, DateTime InAttendance, DateTime Released) { throw NotSupported(); }
        public virtual bool InsertBaseRecord(string BaseId, string BaseName, bool OverBorder, int? MaxAppliances, string StaffingSystem, int? CoverSuppliedAfter, double? Easting, double? Northing) { throw NotSupported(); }
        public virtual string MaterialiseView(string ViewName, string OrderBy = "") { throw NotSupported(); }
        public virtual DataTable UuGraphQuery(string TableName, int DayIndex, string StartTime, string EndTime) { throw NotSupported(); }
        public virtual bool CreateTable(string NewTable, string ExistingViewOrTable) { throw NotSupported(); }
        public virtual DataTable UuStationChartQuery(string CalloutsTable, string ResourceInfoTable, int DayIndex, string StartTime, string EndTime) { throw NotSupported(); }
        public virtual string GetVehicleClassForVehicleId(string ResoureTable, string VehicleId) { throw NotSupported(); }
        public virtual DataTable UuDayChartQuery(string Callouts, string ResourceInfoTable, DateTime DayOfInterest, bool IncludeNotMobilised) { throw NotSupported(); }
        public virtual int GetApplianceShiftId(string MrTable, string VehicleId) { throw NotSupported(); }
        public virtual string GetBaseInfo(Select Select, string Parameter1) { throw NotSupported(); }
        public virtual bool GetIncidentStop(long IncidentNo, out string StopDateTime) { throw NotSupported(); }
        public virtual void CreatePredictViews(string ARTtable, string StatusTable, HourSlot Hour, bool CreateHourViewInDb, string ViewPrefix) { throw NotSupported(); }
        public virtual void CreatePredictSubViewVc(string ExistingView, int VehicleClass) { throw NotSupported(); }
        public virtual void CreatePredictSubViewVcAndIncidentType(string ExistingView, int VehicleClass, List<int> ExcludeVehicleClasses) { throw NotSupported(); }
        public virtual void PredictMarkRecordsProcessed(string StatusTable, List<string> RecordIds, string strVc) { throw NotSupported(); }
        public virtual void LimitAttendanceResults(String TableName, bool LimitGreater, int LimitNumber) { throw NotSupported(); }
        public virtual void SpatialRefresh(string TableName) { throw NotSupported(); }
        public virtual bool PopulateTable(Desktop Sis, TableType tableType, string ToTableName, string FromTable) { throw NotSupported(); }
        public virtual bool PopulateTable(TableType tableType, string TableName, System.Data.DataTable Dt) { throw NotSupported(); }
        public virtual System.Collections.Generic.List<string> IaaTableList() { throw NotSupported(); }
        public virtual List<string> TableList(TableType tableType, bool RemovePrefix = false) { throw NotSupported(); }
        public virtual bool TableSetAddEntry(TableType tableType, string TableName, string Comment) { throw NotSupported(); }
        public virtual void TableSetRemoveEntry(TableType tableType, string TableName) { throw NotSupported(); }
        public virtual void TableSetTidy(Select Select) { throw NotSupported(); }
        public virtual bool CopyTable(TableType tableType, string TableInto, string TableFrom) { throw NotSupported(); }
        public virtual bool IsPrescribed(string ARTTable) { throw NotSupported(); }
        /// <summary>
        /// These three are internal, so only code in this assembly can read or change settings
        /// through a database object.
        /// </summary>
        internal virtual string GetSettingValue(string settingName, string defaultValue = "") { throw NotSupported(); }
        internal virtual void DeleteSetting(string settingName) { throw NotSupported(); }
        internal virtual void SetWmSetting(string settingName, string value) { throw NotSupported(); }
        public virtual int GetPrioritisationPk(string PrioritisationRuleName) { throw NotSupported(); }
        public virtual int GetShiftPk(string ShiftName) { throw NotSupported(); }
        public virtual int GetStaffingPk(string StaffingName) { throw NotSupported(); }
        public virtual int GetVehicleClassPkExact(string VehicleClass) { throw NotSupported(); }
        public virtual int GetDeploymentRulesPk(string DeploymentRuleset) { throw NotSupported(); }
        public virtual int GetNamedPeriodPk(string NamedPeriodName) { throw NotSupported(); }
        public virtual bool GetInAttendanceDateTime(string TableName, int IncidentNo, int AppliancePosition, out DateTime InAttendance) { throw NotSupported(); }
        public virtual string DbFormatDateTime(DateTime dateTime) { throw NotSupported(); }
        public virtual string DbFormatDate(DateTime dateTime) { throw NotSupported(); }
        public virtual string DbFormatTime(DateTime dateTime) { throw NotSupported(); }
        public virtual double GetMaxResponseMinutes(string ViewName) { throw NotSupported(); }
        public virtual bool AddVehicleAndBaseInfo(string SourceTable, string ResultsTable) { throw NotSupported(); }
        public virtual bool AddContainerByJoinInfo(Desktop sis, string TableName, string IntPkFieldName, string ContainerFieldName, string ContainerOverlayName, string ContainerIdProperty) { throw NotSupported(); }
        public virtual bool CreateView(ViewType viewType, string ViewName, object Parameter1) { throw NotSupported(); }
        public virtual int Delete(Delete Delete, object Parameter1 = null, object Parameter2 = null) { throw NotSupported(); }
        public virtual bool CommandOnOpen(Update Update, object Parameter1) { throw NotSupported(); }
        public virtual void IncidentTableSpatialIndex(bool MakeIndex) { throw NotSupported(); }
        public virtual void CoverRequestAddSet(string CoverRequestTable, double TimeOfRequest, string BaseToCover, double BaseX, double BaseY, int SupplyAfter) { throw NotSupported(); }
        public virtual void CoverRequestAddUnSet(string CoverRequestTable, double TimeOfRequest, string VehicleId) { throw NotSupported(); }
        public virtual void CoverEventOutputAssign(string MC_table, double TimeOfRequest, string VehicleId, string HomeBase, string BaseToCover, int SupplyAfter) { throw NotSupported(); }
        public virtual void CoverEventOutputReleased(string MC_table, double TimeOfRequest, string VehicleId) { throw NotSupported(); }
        public virtual void CoverEventOutputNoneAvailable(string MC_table, double TimeOfRequest, string BaseToCover, int SupplyAfter) { throw NotSupported(); }
        public virtual void InsertShiftElement(int shiftId, string dayName, int dayNo, DateTime startTime, DateTime endTime, double reactionTime, int availability) { throw NotSupported(); }
        /// <summary>
        /// The default for ShiftDay1 is new DateTime(), which is DateTime.MinValue, because a
        /// default parameter value must be a compile-time constant.
        /// </summary>
        public virtual int InsertShiftName(string ShiftName, string ShiftComment, int ShiftType, int ShiftNumDays = 0, DateTime ShiftDay1 = new DateTime()) { throw NotSupported(); }
        public virtual void InsertOotAvailabilityCheck(string MA_table, string VehicleId, double CheckTime, int VehicleAvailability, int CalculatedAvailability) { throw NotSupported(); }
        public virtual void InsertOotAvailabilityCheck(string MA_table, string VehicleId, double CheckTime, int VehicleAvailability, int CalculatedAvailability, double UnavailableUntilTime) { throw NotSupported(); }
        public virtual void InsertIncidentVehicleMapping(string VehicleClass, string OriginalIncidentType, string MustAccompany, string Qualifier, string Para1, string NamedPeriod, string GenPurpText = "") { throw NotSupported(); }
        public virtual bool InsertPrioritisationRule(string Name, string Comment, double Limit) { throw NotSupported(); }
        public virtual void InsertPrioritisationElement(int RulesetPk, string AppliesScope, string AppliesTo) { throw NotSupported(); }
        public virtual void CloseAndOpenConnection() { throw NotSupported(); }
        public virtual int GetVehicleClassPk(string VehicleClass) { throw NotSupported(); }
        public virtual DataTable GetEmptyDataTable(TableType tableType) { throw NotSupported(); }
        public virtual int XCountRecords(string FromClause) { throw NotSupported(); }
        public virtual int XCountRecordsEx(string TableName, string ColumnName, string Filter, out double Average, out double Deviation, out double Minimum, out double Maximum) { throw NotSupported(); }
        public virtual double XGetMedian(string TableName, string ColumnName, string Filter, int Count) { throw NotSupported(); }
        #endregion
    }
}

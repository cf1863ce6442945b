/*
 * Builds SQL Server T-SQL text for selects, inserts and updates, runs single queries, and creates
 * databases. The builders switch on a Select or Update enum member and splice the shared Schema,
 * table or view names and caller values straight into the statement. String values are quoted
 * through EscapeLiteral, while numbers pass through Convert or the parameter objects' own
 * ToString. The builders only return text. ExecuteQuery then runs a query on the shared
 * connection, returning a DataTable, or null with lastError set. CreateDatabase sends its
 * statement through DbExecuteCommand and then resets databaseName and Schema.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Runtime.InteropServices;
using System.Text;

namespace Talbenor.WorkloadModeller.Database
{
    public partial class DbSqlServer : DbGeneric
    {
        /// <summary>
        /// Declares the Win32 LoadLibrary entry point from kernel32; with SetLastError set, the
        /// Win32 error code of a failed load can be read back through Marshal.GetLastWin32Error.
        /// </summary>
        [DllImport("kernel32.dll", EntryPoint = "LoadLibrary", CharSet = CharSet.Auto, SetLastError = true)]
        private static extern IntPtr LoadLibrary(string lib);

        /// <summary>
        /// Turns a value into text for use inside a single-quoted T-SQL literal: null becomes an
        /// empty string, and each single quote is doubled, so O'Brien becomes O''Brien; callers
        /// still supply the surrounding quotes.
        /// </summary>
        private static string EscapeLiteral(object value)
        {
            return value == null ? string.Empty : value.ToString().Replace("'", "''");
        }

        #region Get SQL

        /// <summary>
        /// Returns the T-SQL for one Select member; viewName plays a different role per case (a
        /// second table or view, a trailing WHERE clause, or a column list), so its content must
        /// match the case being built.
        /// </summary>
        private string BuildSelectQuery(Select type, string tableName, string viewName)
        {
            StringBuilder builder = new StringBuilder();

            switch (type)
            {
                case Select.Bases_SupplyingAppliances:  // Currently only selects a DISTINCT list of Max_Appliances

                    // A blank view name, or a table that is Bases itself, needs no join: only
                    // bases absent from BaseSurge are listed, highest Max_Appliances first.
                    if (string.IsNullOrWhiteSpace(viewName) || string.Equals(tableName, "Bases", StringComparison.OrdinalIgnoreCase))
                    {
                        builder.AppendFormat("SELECT DISTINCT Max_Appliances FROM [{0}].[{1}] WHERE BaseId NOT IN (SELECT BaseId FROM [{0}].[BaseSurge]) ORDER BY Max_Appliances DESC", Schema, tableName);
                    }
                    else
                    {
                        // With a separate view, only rows whose Base_OverBorder is 0 are kept, via
                        // the join on BaseId.
                        builder.AppendFormat("SELECT DISTINCT[Max_Appliances] FROM [{0}].[{1}] INNER JOIN[{0}].[{2}] ON[{1}].[BaseId] = [{2}].[BaseId] WHERE[Base_OverBorder] = 0", Schema, tableName, viewName);
                        // Here placeholder {1} is bound to viewName, so the NOT IN test uses the
                        // view's BaseId column rather than the table's.
                        builder.AppendFormat(" AND [{1}].[BaseId] NOT IN (SELECT BaseId FROM [{0}].[BaseSurge]) ORDER BY[Max_Appliances] DESC", Schema, viewName);
                    }
                    break;
                case Select.CoverRequests:
                    // viewName is pasted between the table and ORDER BY, so it must be empty or a
                    // complete clause such as a WHERE condition.
                    builder.AppendFormat("SELECT * FROM [{0}].[{1}] {2} ORDER BY TimeOfReceipt ASC", Schema, tableName, viewName);
                    break;
                case Select.FilteredView_Incidents:
                    // viewName is used as the select list, for example a comma-separated set of
                    // column names or *.
                    builder.AppendFormat("SELECT {2} FROM [{0}].[{1}] ORDER BY TimeOfReceipt ASC", Schema, tableName, viewName);
                    break;
                case Select.FilteredView_IncidentTimes:
                    builder.AppendFormat("SELECT {2} FROM [{0}].[{1}] ORDER BY TimeOfReceipt ASC", Schema, tableName, viewName);
                    break;
                case Select.FilteredView_IncidentTimes_Aggregate:
                    builder.AppendFormat("SELECT IncidentNo, TimeOfCall, FirstResponseCategoryOriginal, IncidentTypeOriginal FROM [{0}].[{1}] ORDER BY TimeOfReceipt ASC", Schema, tableName, viewName);
                    break;
                case Select.FilteredView_RespondingStations:

                    // From Base_Response

                    builder.AppendFormat("SELECT *,DATEADD(MINUTE, [{0}].[BaseSurge].[DelayMinutes], [{0}].[BaseResponses].[Assigned]) AS AssignedTime FROM [{0}].[BaseResponses]", Schema);
                    // viewName must not be null here because StartsWith is called on it; a name
                    // beginning Adopt_Atb (any case) is joined in place of tableName.
                    if (viewName.StartsWith("Adopt_Atb", System.StringComparison.OrdinalIgnoreCase))
                    {
                        builder.AppendFormat(" INNER JOIN [{0}].[{2}] ON [{0}].[BaseResponses].IncidentNo = [{0}].[{2}].IncidentNo", Schema, tableName, viewName);
                    }
                    else
                    {
                        builder.AppendFormat(" INNER JOIN [{0}].[{1}] ON [{0}].[BaseResponses].IncidentNo = [{0}].[{1}].IncidentNo", Schema, tableName);
                    }
                    // Left-outer join to check against the BaseId in BaseSurge, and nullify AssignedTime if found (as we will ignore it in this case)
                    builder.AppendFormat(" LEFT OUTER JOIN[{0}].[BaseSurge] ON[{0}].[BaseResponses].[BaseId] = [{0}].[BaseSurge].[BaseId]", Schema);
                    // A response is kept when its base has no BaseSurge row or is withdrawn only
                    // after the appliance was assigned; because AND binds tighter than OR, the
                    // ORDER BY applies to the whole filtered result.
                    builder.AppendFormat(" WHERE[{0}].[BaseSurge].[WithdrawTime] IS NULL OR [{0}].[BaseSurge].[WithdrawTime] > [{0}].[BaseResponses].[Assigned] ORDER BY [{0}].[BaseResponses].Assigned ASC", Schema);

                    break;
                case Select.FilteredView_RespondingStations_Spider:

                    // Select all locations                    
                    builder.AppendFormat("SELECT IncidentLocations.IncidentX, IncidentLocations.IncidentY, IncidentLocations.IncidentNo, IncidentLocations.TimeOfReceipt, BaseResponses.BaseName, DATEADD(MINUTE, [{0}].[BaseSurge].[DelayMinutes], [{0}].[BaseResponses].[Assigned]) AS Assigned, AppliancePosition, IsEngine, VehicleId, BaseResponses.BaseX AS BaseX, BaseResponses.BaseY AS BaseY, ActualResponse, DispositionId, DispositionText, Grid_Reference, CrewId FROM [{0}].[BaseResponses]", Schema, viewName);
                    // tableName supplies the incident rows (joined on IncidentNo) and viewName the
                    // vehicle rows (joined on VehicleId); unlike the plain responding-stations
                    // case, no ORDER BY is added.
                    builder.AppendFormat(" INNER JOIN[{0}].[{1}] ON[{0}].[BaseResponses].IncidentNo = [{0}].[{1}].IncidentNo", Schema, tableName);
                    // The spider select list reads vehicle fields such as AppliancePosition and
                    // CrewId without a table prefix, so these names must resolve uniquely across
                    // the joined sources.
                    builder.AppendFormat(" INNER JOIN[{0}].[{1}] ON[{0}].[BaseResponses].VehicleId = [{0}].[{1}].VehicleId", Schema, viewName);

                    // Left-outer join to check against the BaseId in BaseSurge, and nullify AssignedTime if found (as we will ignore it in this case)
                    builder.AppendFormat(" LEFT OUTER JOIN[{0}].[BaseSurge] ON[{0}].[BaseResponses].[BaseId] = [{0}].[BaseSurge].[BaseId]", Schema);
                    builder.AppendFormat(" WHERE[{0}].[BaseSurge].[WithdrawTime] IS NULL OR [{0}].[BaseSurge].[WithdrawTime] > [{0}].[BaseResponses].[Assigned]", Schema);

                    break;
                case Select.FilteredView_RST_Response:

                    // Preferred_Resource is the text '1' when the candidate ranking R equals the
                    // lowest ranking XY found for the incident's rules, else '0'.
                    builder.Append("SELECT CASE WHEN [XY].[Ranking] = R.[Ranking ] THEN '1' ELSE '0' END AS Preferred_Resource,");
                    builder.AppendFormat(" [{0}].[BaseSurge].[BaseId] AS BaseId,", Schema);
                    builder.AppendFormat(" IIF([{0}].[BaseSurge].ClosedTime IS NULL, [{0}].[BaseSurge].[BaseName], [{0}].[BaseSurge].[BaseName] + ' (Closed)') AS Station,", Schema);
                    builder.AppendFormat(" [{0}].[BaseSurge].[VehicleId] AS VehicleId,", Schema);
                    builder.AppendFormat(" [{0}].[BaseSurge].[BaseX] AS BaseX,", Schema);
                    builder.AppendFormat(" [{0}].[BaseSurge].[BaseY] AS BaseY,", Schema);
                    builder.AppendFormat(" DATEADD(MINUTE, [{0}].[BaseSurge].[DelayMinutes], [{0}].[{1}].[TimeOfCall]) AS TimeOfCall,", Schema, tableName);
                    builder.AppendFormat(" [{0}].[BaseSurge].[Ranking] AS ChosenRank,", Schema);
                    builder.AppendFormat(" [{0}].[{1}].[Easting] AS IncidentX,", Schema, tableName);
                    builder.AppendFormat(" [{0}].[{1}].[Northing] AS IncidentY,", Schema, tableName);
                    builder.AppendFormat(" [{0}].[{1}].[IncidentNo] AS IncidentNo", Schema, tableName);
                    builder.Append(" FROM (");
                    builder.Append("SELECT [PriorityRuleParameter] AS [PRP],");
                    // The bracketed name includes a trailing space and must match the alias used
                    // in XY exactly, or the CASE comparison above cannot resolve it.
                    builder.Append(" [Ranking ]");
                    builder.AppendFormat(" FROM [{0}].[{1}]", Schema, viewName);
                    // Only rules marked Default, or matching the incident's original type, count,
                    // and only for the vehicle class that ResourceSets gives for the surge
                    // vehicle.
                    builder.AppendFormat(" WHERE ([PriorityRuleParameter] ='Default' OR [PriorityRuleParameter] =(SELECT Incidents.IncidentTypeOriginal from [{0}].Incidents where IncidentNumber = [{0}].[{1}].IncidentNo)) AND [VehicleClass] = (SELECT VehicleClass From [{0}].[ResourceSets] where VehicleId = [{0}].[BaseSurge].VehicleId)", Schema, tableName);
                    // The derived tables R, XY and Incidents are listed with commas and no join
                    // condition, so SQL Server combines every row of one with every row of the
                    // others.
                    builder.Append(") AS R, (");
                    builder.Append("SELECT MIN(Ranking) AS [Ranking ]");
                    builder.AppendFormat(" FROM [{0}].[{1}]", Schema, viewName);
                    builder.AppendFormat(" WHERE ([PriorityRuleParameter] = 'Default' OR [PriorityRuleParameter] =(SELECT Incidents.IncidentTypeOriginal from [{0}].Incidents where IncidentNumber = [{0}].[{1}].IncidentNo))", Schema, tableName);
                    builder.Append(") AS XY, (");
                    builder.AppendFormat(" SELECT [Easting],[Northing],[IncidentNo]");
                    builder.AppendFormat(" FROM [{0}].[{1}]", Schema, tableName);
                    builder.Append(") AS Incidents");

                    break;
                case Select.HighestRecordId:
                    // Sorting descending and taking TOP 1 yields the largest RecordId; an empty
                    // table gives an empty result rather than an error; viewName may carry a
                    // filter.
                    builder.AppendFormat("SELECT TOP 1 RecordId FROM [{0}].[{1}] {2} ORDER BY RecordId DESC", Schema, tableName, viewName);
                    break;
                case Select.IncidentType_Other:
                    // Despite being a Select member, this is an UPDATE: category and subcategory
                    // are concatenated (Fire + Chimney gives FireChimney) and looked up in
                    // viewName's IncidentType column; under SQL Server's default settings a NULL
                    // part makes the concatenation NULL, and such rows are left unchanged.
                    builder.AppendFormat("UPDATE [{0}].[{1}] SET IncidentCategory = 'Other' WHERE IncidentCategory+IncidentSubCategory NOT IN (SELECT IncidentType FROM [{0}].[{2}])", Schema, tableName, viewName);
                    break;
                case Select.ResourceSet_VehicleClass_Specialised:
                    // The table searched is the name PrefixedTableName returns for the RST type;
                    // it is filtered to vehicle classes that appear in viewName.
                    builder.AppendFormat("SELECT * FROM [{0}].[{1}] WHERE VehicleClass IN (SELECT DISTINCT [{0}].[{2}].VehicleClass FROM [{0}].[{2}])", Schema, PrefixedTableName(TableType.RST, tableName), viewName);
                    break;
                case Select.ResourceSet_VehicleClass_Specialist_NotInART:
                    // Lists RST vehicle classes absent from the ART table; both names pass through
                    // PrefixedTableName, each with its own table type.
                    builder.AppendFormat("SELECT VehicleClass FROM [{0}].[{1}] AS RST WHERE RST.VehicleClass NOT IN (", Schema, PrefixedTableName(TableType.RST, tableName));
                    builder.AppendFormat(" SELECT DISTINCT VehicleClass FROM [{0}].[{1}] AS ART", Schema, PrefixedTableName(TableType.ART, viewName));
                    builder.Append(");");
                    break;
                default:
                    // Any member without a case here throws, so each new Select value needs its
                    // own branch.
                    throw new Exception(string.Format("Unknown Select statement '{0}'", type.ToString()));
            }

            return builder.ToString();
        }

        /// <summary>
        /// Builds updates that take no caller values; an unlisted member throws.
        /// </summary>
        private string BuildSimpleUpdate(Update type)
        {
            StringBuilder builder = new StringBuilder();

            switch (type)
            {
                case Update.Incidents_LifeRiskCategory_Null:
                    // No WHERE clause, so LifeRiskCategoryId is cleared on every Incidents row.
                    builder.AppendFormat("UPDATE [{0}].[Incidents] SET LifeRiskCategoryId = NULL", Schema);
                    break;
                default:
                    throw new Exception(string.Format("Unknown Update statement '{0}'", type.ToString()));
            }

            return builder.ToString();
        }

        /// <summary>
        /// _params must be the exact type each case casts to, otherwise the cast throws
        /// InvalidCastException before any SQL is built.
        /// </summary>
        private string BuildUpdateWithValue(Update type, object _params)
        {
            StringBuilder builder = new StringBuilder();

            switch (type)
            {
                case Update.Bases_Values:
                    {
                        DbGeneric.Base_Parameters p = (DbGeneric.Base_Parameters)_params;
                        // Every value, numeric ones included, is written as a quoted string, which
                        // relies on SQL Server converting the text to each column's type.
                        builder.AppendFormat("INSERT INTO [{0}].[Bases] " +
                            "( BaseId, BaseName, OverBorder, StaffSystem, Max_Appliances, CoverSuppliedAfter_Mins, SelectionOrder)" +
                            " VALUES ( '{1}' , '{2}' , '{3}' , '{4}' , '{5}' , '{6}' , '{7}' )",
                                               Schema, EscapeLiteral(p.BaseId), EscapeLiteral(p.BaseName), EscapeLiteral(p.OverBorder), EscapeLiteral(p.StaffSystem), EscapeLiteral(p.MaxAppliances), EscapeLiteral(p.CoverSuppliedAfterMins), EscapeLiteral(p.SelectionOrder));
                    }
                    break;
                case Update.Callout:
                    {
                        DbGeneric.DI_Callout p = (DbGeneric.DI_Callout)_params;
                        // SqlServerMode is set on the caller's object before ToString, which
                        // supplies the whole VALUES list; with no column list, its order must
                        // match the table's columns.
                        p.SqlServerMode = true;
                        builder.AppendFormat("INSERT INTO [{0}].[CoverRequests] VALUES ({1})",
                            Schema, p.ToString());
                    }
                    break;
                case Update.Incident:
                    {
                        DbGeneric.DI_Incident p = (DbGeneric.DI_Incident)_params;
                        p.SqlServerMode = true;
                        builder.AppendFormat("INSERT INTO [{0}].[Incidents] VALUES ({1})", Schema, p.ToString());
                    }
                    break;
                case Update.Incidents_SpatialInclusion:
                    {
                        // True maps to -1 and false to 0; _params must be a boxed bool, as
                        // unboxing null throws.
                        int val = -1;

                        if ((bool)_params == false)
                        {
                            val = 0;
                        }
                        builder.AppendFormat("UPDATE [{0}].[Incidents] SET SpatiallyIncluded = {1}", Schema, val);
                    }
                    break;
                case Update.OriginalIncidentNumber:
                    DbGeneric.DI_OriginalIncidentNumber origIncidentInfo = (DbGeneric.DI_OriginalIncidentNumber)_params;
                    // The statement sets one incident's OrigIncidentNumber, matched by
                    // IncidentNumber, with both values escaped.
                    builder.AppendFormat("UPDATE [{0}].[Incidents] SET OrigIncidentNumber = '{1}' WHERE IncidentNumber = '{2}'", Schema, EscapeLiteral(origIncidentInfo.OriginalIncidentNumber), EscapeLiteral(origIncidentInfo.WmIncidentNo));
                    break;
                case Update.TurnoutTable:
                    // The turnout object's ToString must yield a complete comma-separated values
                    // list in BaseResponses column order.
                    builder.AppendFormat("INSERT INTO [{0}].[BaseResponses] VALUES ({1})", Schema, ((DbGeneric.Turnout_Parameters)_params).ToString());
                    break;
                case Update.VehicleIds_InResults:

                    string resultsVehicleIdString = ((string)_params);

                    builder.AppendFormat("UPDATE [{0}].[Bases]", Schema);
                    // The string is inserted unescaped inside IN(...), so it must already be a
                    // list of SQL literals such as 'V1','V2'; an empty string gives IN(), which
                    // SQL Server rejects. Every Bases row is set to 1 or 0.
                    builder.Append(" SET VehicleId_InResults = CASE WHEN Bases.VehicleId IN(" + resultsVehicleIdString + ") THEN 1 ELSE 0 END;");

                    break;
                default:
                    throw new Exception(string.Format("Unknown Update statement '{0}'", type.ToString()));
            }

            return builder.ToString();
        }

        /// <summary>
        /// In most cases obj1 is the target table name and obj2 the values;
        /// Incidents_SpatialInclusion and VehicleClassResourcedBy use both objects as values
        /// instead.
        /// </summary>
        private string BuildUpdateWithTwoValues(Update type, object obj1, object obj2)
        {
            StringBuilder builder = new StringBuilder();

            switch (type)
            {
                case Update.AttendanceCoalesced_Insert:
                    {
                        DbGeneric.AttendanceCoalesced_Parameters p = (DbGeneric.AttendanceCoalesced_Parameters)obj2;

                        // The target table comes from obj1 and is only bracketed, not escaped.
                        builder.AppendFormat("INSERT INTO [{0}].[{1}]", Schema, (string)obj1);

                        // Column names and values are built in parallel so that each optional
                        // field adds one column and one value, keeping the two lists the same
                        // length.
                        StringBuilder str1 = new StringBuilder("IncidentNo,TimeOfCall,TimeOfCall_Date,TimeOfCall_Time,TimeOfCall_DayOfWeek,TestResult");
                        StringBuilder str2 = new StringBuilder();
                        // Assigned is an OLE Automation date number: its whole part counts days
                        // and its fraction is the time of day, so a fraction of .5 becomes 12:00.
                        // DayOfWeek is written as its English enum name, such as Monday.
                        str2.AppendFormat("'{0}','{1}','{2}','{3}','{4}','{5}'",
                                          EscapeLiteral(p.IncidentNo),
                                          DbFormatDateTime(DateTime.FromOADate(p.Assigned)),
                                          DbFormatDate(DateTime.FromOADate(p.Assigned)),
                                          DbFormatTime(DateTime.FromOADate(p.Assigned)),
                                          DateTime.FromOADate(p.Assigned).DayOfWeek,
                                          EscapeLiteral(p.TestResult));

                        // The irritating optional fields
                        if (!string.IsNullOrWhiteSpace(p.ResponseCategory))
                        {
                            // Blank or whitespace-only optional values are omitted entirely,
                            // leaving the column to its database default instead of inserting an
                            // empty string.
                            str1.Append(",ResponseCategory");
                            str2.AppendFormat(",'{0}'", EscapeLiteral(p.ResponseCategory));
                        }
                        if (!string.IsNullOrWhiteSpace(p.IncidentTypeOriginal))
                        {
                            str1.Append(",IncidentTypeOriginal");
                            str2.AppendFormat(",'{0}'", EscapeLiteral(p.IncidentTypeOriginal));
                        }
                        if (!string.IsNullOrWhiteSpace(p.LifeRiskCategory))
                        {
                            str1.Append(",LifeRiskCategory");
                            str2.AppendFormat(",'{0}'", EscapeLiteral(p.LifeRiskCategory));
                        }

                        builder.AppendFormat(" ({0}) VALUES ({1});", str1.ToString(), str2.ToString());
                    }
                    break;
                case Update.AttendanceCoalesced_Update:
                    {
                        DbGeneric.AttendanceCoalesced_Parameters p = (DbGeneric.AttendanceCoalesced_Parameters)obj2;
                        builder.AppendFormat("UPDATE [{0}].[{1}] SET TestResult = '{2}' WHERE IncidentNo = '{3}'", Schema, (string)obj1,
                            EscapeLiteral(p.TestResult), EscapeLiteral(p.IncidentNo));
                    }
                    break;
                case Update.AttendanceResponse:
                    {
                        DbGeneric.AttendanceResponse_Parameters p = (DbGeneric.AttendanceResponse_Parameters)obj2;

                        StringBuilder str2 = new StringBuilder();
                        // Nine fixed values are written with no column list, so they must follow
                        // the target table's first nine columns in order.
                        str2.AppendFormat("'{0}','{1}','{2}','{3}','{4}','{5}','{6}','{7}','{8}'",
                                          EscapeLiteral(p.IncidentNo), EscapeLiteral(p.AppliancePosition), EscapeLiteral(p.ActualResponse), EscapeLiteral(p.VehicleId), DbFormatDateTime(p.Assigned), DbFormatDate(p.AssignedDate), DbFormatTime(p.AssignedTime), EscapeLiteral(p.AssignedDayOfWeek), DbFormatDateTime(p.InAttendance));

                        // The irritating optional fields
                        if (p.Target.Category != string.Empty)
                        {
                            // Four target values are appended whenever Target.Category differs
                            // from an empty string (a null Category also passes), making a
                            // 13-value row that the table must accept positionally.
                            str2.AppendFormat(",'{0}','{1}','{2}','{3}'", EscapeLiteral(p.Target.ResponseCategory), EscapeLiteral(p.Target.Position), EscapeLiteral(p.Target.Target), EscapeLiteral(p.Target.TargetType));
                        }

                        builder.AppendFormat("INSERT INTO [{0}].[{1}] VALUES ({2})", Schema, (string)obj1, str2.ToString());
                    }
                    break;
                case Update.Incidents_LifeRiskCategory_Value:
                    // Convert.ToInt32 turns null into 0 and throws FormatException on non-numeric
                    // text; the integer is then written in quotes.
                    builder.AppendFormat("UPDATE [{0}].[{1}] SET LifeRiskCategoryId = '{2}'", Schema, (string)obj1, Convert.ToInt32(obj2));

                    break;
                case Update.MO:
                    {
                        DbGeneric.MO_Parameters p = (DbGeneric.MO_Parameters)obj2;

                        // Make up for the difference between DateTime.MinValue and zero date
                        p.Assigned = p.Assigned - 2;
                        p.Mobilised = p.Mobilised - 2;
                        p.InAttendance = p.InAttendance - 2;
                        p.Released = p.Released - 2;

                        // The four date fields were reduced by 2 directly on the caller's object,
                        // so building this statement twice for the same object shifts them by 4;
                        // for example, 45000.25 becomes 44998.25, two days earlier with the same
                        // time of day.
                        builder.AppendFormat("INSERT INTO [{0}].[{1}] VALUES ({2})", Schema, (string)obj1,
                        p.ToString());

                    }
                    break;
                case Update.MR:
                    builder.AppendFormat("INSERT INTO [{0}].[{1}] VALUES ({2})", Schema, (string)obj1,
                        ((DbGeneric.MR_Parameters)obj2).ToString());
                    break;
                case Update.ShiftComment:
                    // Unlike the life-risk update, this integer is written unquoted, and it
                    // applies to every row of the table.
                    builder.AppendFormat("UPDATE [{0}].[{1}] SET ShiftComment = {2}", Schema, (string)obj1, Convert.ToInt32(obj2));
                    break;
                case Update.Incidents_SpatialInclusion:
                    {
                        int intIncluded = -1;

                        if ((bool)obj1 == false)
                        {
                            intIncluded = 0;
                        }
                        // Here obj1 is the inclusion flag (true gives -1, false gives 0) and obj2
                        // the RecordId of the single row to change.
                        builder.AppendFormat("UPDATE [{0}].[Incidents] SET SpatiallyIncluded = {1} WHERE RecordId = {2}", Schema, intIncluded, Convert.ToInt32(obj2));
                    }
                    break;
                case Update.VehicleClassResourcedBy:
                    // Both values are converted to integers, so VehicleClass is matched against a
                    // number, not a quoted text.
                    builder.AppendFormat("UPDATE [{0}].[ResourceSets] SET ResourcedBy = {1} WHERE VehicleClass = {2}", Schema,
                        Convert.ToInt32(obj1), Convert.ToInt32(obj2));
                    break;
                default:
                    throw new Exception(string.Format("Unknown Update statement '{0}'", type.ToString()));
            }

            return builder.ToString();
        }

        private string BuildUpdateWithThreeValues(Update type, object obj1, object obj2, object obj3)
        {
            StringBuilder builder = new StringBuilder();

            switch (type)
            {
                case Update.BaseCapacity:
                    // The arguments are BaseId, then the two capacity numbers, but {1} (the
                    // BaseId) appears last in the text, in the WHERE clause.
                    builder.AppendFormat("UPDATE [{0}].[Bases] SET Max_Appliances = '{2}', CoverSuppliedAfter_Mins = '{3}' WHERE BaseId = '{1}'", Schema, EscapeLiteral((string)obj1),
                        Convert.ToInt32(obj2), Convert.ToInt32(obj3));

                    break;

                case Update.PrioritisationRules:
                    // obj3 is formatted as a double, so a whole-number id such as 7.0 prints as
                    // '7' and matches as text.
                    builder.AppendFormat("UPDATE [{0}].[PriorityRules] SET Ranking = '{1}', PriorityRuleParameter = '{2}' WHERE BasePriorityRuleId = '{3}'", Schema,

                    Convert.ToInt32(obj1), EscapeLiteral((string)obj2), Convert.ToDouble(obj3));
                    break;
                default:
                    throw new Exception(string.Format("Unknown Update statement '{0}'", type.ToString()));
            }

            return builder.ToString();
        }

        #endregion

        #region Query/Non-Query Processes

        /// <summary>
        /// Executes a simple (single) SELECT command, returning the results as 
        /// a DataTable.
        /// </summary>
        /// <returns>Data</returns>
        private DataTable ExecuteQuery(string sqlCommmand)
        {
            // Returns the filled table on success, an empty table for a query with no rows, and
            // null on failure with lastError describing it, so callers must test for null.
            DataTable dTable = new DataTable();

            // Clearing lastError first means a non-null value after the call always comes from
            // this query.
            lastError = null;

            SqlCommand cmd = null;
            try
            {
                cmd = connection.CreateCommand();
                cmd.CommandText = sqlCommmand;
                cmd.CommandType = CommandType.Text;
                // A timeout of 0 makes ADO.NET wait without limit, so long queries are not cut
                // off.
                cmd.CommandTimeout = 0;
            }
            catch (Exception ex)
            {
                // Use this to stop exceptions in smaller customers
                lastError = GetExceptionInfo(sqlCommmand, ex);

                // Something wrong with SQL!
                dTable = null;
            }

            // A failed command setup leaves cmd null, so the query is skipped and null is
            // returned.
            if (cmd != null)
            {
                try
                {
                    // Ensure open
                    if (connection.State == ConnectionState.Closed)
                    {
                        // The connection is opened only when it is closed; it is then shut in
                        // finally, so after any call that reaches this block the connection is
                        // closed, even if it was open before.
                        connection.Open();
                    }

                    SqlDataAdapter da = new SqlDataAdapter();
                    da.SelectCommand = cmd;
                    // Fill loads every returned row into dTable; a failure in Open or Fill goes to
                    // the catch below.
                    da.Fill(dTable);
                    da.Dispose();
                }
                catch (Exception ex)
                {
                    // Use this to stop exceptions in smaller customers
                    lastError = GetExceptionInfo(sqlCommmand, ex);

                    // Something wrong with SQL!
                    dTable = null;
                }
                finally
                {
                    // Clean-up and close connection always in anticipation of the moving away from persistent connections approach
                    connection.Close();
                }
            }

            return dTable;
        }

        #endregion

        #region Database Operations
        /// <summary>
        /// Creates a database on the connected server, switches databaseName to it and reports the
        /// outcome through OnRaiseWmDbEvent; it returns false, with no event, when the server
        /// cannot be reached.
        /// </summary>
        public bool CreateDatabase(string DatabaseName)
        {
            bool bRtn = false;

            string origSchema = null;

            // A blank Schema is not saved, so only a real schema is put back after switching
            // database.
            if (!string.IsNullOrWhiteSpace(Schema))
            {
                origSchema = Schema;
            }

            // Without a server connection nothing is attempted and the method returns false.
            if (CanConnectToServer())
            {
                int sqlRtn;

                // Doubling each ] keeps the name inside one bracketed identifier, so a]b becomes
                // [a]]b]; a null name becomes [], which SQL Server rejects.
                bRtn = DbExecuteCommand(string.Format("CREATE DATABASE [{0}]", (DatabaseName ?? string.Empty).Replace("]", "]]")), false, out sqlRtn);

                if (bRtn)
                {
                    databaseName = DatabaseName;

                    // The result of CanConnectToDatabase is not checked, so success is still
                    // reported if reconnecting fails.
                    CanConnectToDatabase();

                    if (!string.IsNullOrWhiteSpace(origSchema))
                    {
                        // Restoring the saved schema after reconnecting keeps the caller's schema,
                        // whatever the connect step set.
                        Schema = origSchema;
                    }

                    OnRaiseWmDbEvent(new System.ComponentModel.ProgressChangedEventArgs(1, string.Format("Successfully created database [{0}]", DatabaseName)));
                }
                else
                {
                    // The message embeds lastError, which is expected to have been set when
                    // DbExecuteCommand failed.
                    OnRaiseWmDbEvent(new System.ComponentModel.ProgressChangedEventArgs(1, string.Format("Unable to create database, {0}", lastError)));
                }
            }
            // The return value reflects only the CREATE DATABASE command, not the later reconnect.
            return bRtn;
        }
        #endregion
    }
}

/*
 * Builds and runs SQL Server statements for the modeller's stored data: inserts for named periods,
 * deployment rules, bases, match-report rows and prescribed callout rows; day-and-hour chart
 * queries; prediction views and tables; and removal of temporary tables and views. Most inserts
 * build a column list and a matching value list side by side, adding a column only when its
 * argument is present. The joined text then goes through ExecuteSingleSQL, while reads use
 * ExecuteQuery or ExecuteScalarQuery. Many objects made per call are named with a fixed prefix
 * plus a GUID and are dropped by the caller or later by CleanTemporaryObjects. The prediction
 * calls share state: CreatePredictViews stores its source query in predictSourceQuery for the
 * sub-view methods to reuse, and each sets dtIncidentsTable to the object it made.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.Runtime.InteropServices;

using System.Text;

namespace Talbenor.WorkloadModeller.Database
{
    public partial class DbSqlServer : DbGeneric
    {
        #region Helper functions

        #region DLL
        #endregion DLL

        #endregion Helper Functions

        #region DB Write

        /// <summary>
        /// Append to a named period NAME the comment.
        /// </summary>
        public override int InsertNamedPeriodName(string Name, string Comment)
        {
            // NamePk stays -1 when the insert fails, so callers see -1 as failure. On success the
            // key is looked up by Name through GetNamedPeriodPk rather than taken from the insert.
            int NamePk = -1;

            System.Text.StringBuilder SQLStringLine1 = new System.Text.StringBuilder();
            System.Text.StringBuilder SQLStringLine2 = new System.Text.StringBuilder();

            // The first builder holds only the table, and the second holds the column list and the
            // values; the two are joined with no separator. For Name "O'Neil" and a blank Comment
            // the text becomes INSERT INTO [schema].[NamedPeriod](Name) VALUES ('O''Neil').
            SQLStringLine1.AppendFormat("INSERT INTO [{0}].[NamedPeriod]", Schema);
            SQLStringLine2.AppendFormat("(Name");

            // Comment is written only when it has non-whitespace text. The same test guards both
            // the column name and its value below, so the column and value counts always match.
            if (!String.IsNullOrWhiteSpace(Comment))
            {
                SQLStringLine2.Append(",Comment");
            }

            // Doubling each single quote keeps a quote inside Name from ending the SQL string
            // literal. Name must not be null, since Replace is called on it directly.
            SQLStringLine2.AppendFormat(") VALUES ('{0}'", Name.Replace("'", "''"));
            if (!String.IsNullOrWhiteSpace(Comment))
            {
                SQLStringLine2.AppendFormat(",'{0}'", Comment.Replace("'", "''"));
            }
            SQLStringLine2.Append(')');

            int NumRowsAffected;
            if (ExecuteSingleSQL(SQLStringLine1.ToString() + SQLStringLine2.ToString(), false, out NumRowsAffected))
            {
                NamePk = this.GetNamedPeriodPk(Name);
            }

            return NamePk;
        }

        /// <summary>
        /// Insert a named period element.
        /// </summary>
        public override bool InsertNamedPeriodElement(int NamePk, double StartTime, double EndTime, string Days, int FromDay, int FromMonth, int FromYear, int ToDay, int ToMonth, int ToYear)
        {
            System.Text.StringBuilder SQLStringLine1 = new System.Text.StringBuilder();
            System.Text.StringBuilder SQLStringLine2 = new System.Text.StringBuilder();

            SQLStringLine1.AppendFormat("INSERT INTO [{0}].[NamedPeriodElement]", Schema);
            SQLStringLine1.AppendFormat("([NamePk],[StartTime],[EndTime]");
            // Start and end times are stored reduced by 2 from the arguments; for example,
            // StartTime 10.5 is written as 8.5, so anything reading these columns gets the shifted
            // values.
            SQLStringLine2.AppendFormat(" VALUES ({0},{1},{2}", NamePk, StartTime - 2, EndTime - 2);

            if (!String.IsNullOrWhiteSpace(Days))
            {
                SQLStringLine1.Append(",[Days]");
                SQLStringLine2.AppendFormat(",'{0}'", Days.Replace("'", "''"));
            }

            // Each date part uses -1 to mean "not given", and that column is then left out of the
            // INSERT. For example, FromDay 3 with every other part -1 gives
            // ([NamePk],[StartTime],[EndTime],[FromDay]) VALUES (pk,s,e,3).
            if (FromDay != -1)
            {
                SQLStringLine1.Append(",[FromDay]");
                SQLStringLine2.Append(String.Format(",{0}", FromDay));
            }
            if (FromMonth != -1)
            {
                SQLStringLine1.Append(",[FromMonth]");
                SQLStringLine2.Append(String.Format(",{0}", FromMonth));
            }
            if (FromYear != -1)
            {
                SQLStringLine1.Append(",[FromYear]");
                SQLStringLine2.Append(String.Format(",{0}", FromYear));
            }

            if (ToDay != -1)
            {
                SQLStringLine1.Append(",[ToDay]");
                SQLStringLine2.Append(String.Format(",{0}", ToDay));
            }
            if (ToMonth != -1)
            {
                SQLStringLine1.Append(",[ToMonth]");
                SQLStringLine2.Append(String.Format(",{0}", ToMonth));
            }
            if (ToYear != -1)
            {
                SQLStringLine1.Append(",[ToYear]");
                SQLStringLine2.Append(String.Format(",{0}", ToYear));
            }

            // Both halves are closed here. Unlike the name inserts, the first builder holds the
            // column list and the second starts with " VALUES".
            SQLStringLine1.Append(')');
            SQLStringLine2.Append(')');

            int NumRows;
            return ExecuteSingleSQL(SQLStringLine1.ToString() + SQLStringLine2.ToString(), true, out NumRows);
        }

        /// <summary>
        /// Append to a deployment rule NAME the comment.
        /// </summary>
        public override int InsertDeploymentRuleName(string Name, string Comment, string Parameter1)
        {
            // As for named periods, -1 marks a failed insert, and the key is otherwise fetched by
            // Name via GetDeploymentRulesPk. Comment and Parameter1 are each added only when
            // non-blank, with matching tests on column and value so their order lines up.
            int NamePk = -1;

            System.Text.StringBuilder SQLStringLine1 = new System.Text.StringBuilder();
            System.Text.StringBuilder SQLStringLine2 = new System.Text.StringBuilder();

            SQLStringLine1.AppendFormat("INSERT INTO [{0}].[DeploymentRule]", Schema);
            SQLStringLine2.AppendFormat("(Name");

            if (!String.IsNullOrWhiteSpace(Comment))
            {
                SQLStringLine2.Append(",Comment");
            }
            if (!String.IsNullOrWhiteSpace(Parameter1))
            {
                SQLStringLine2.Append(",Parameter1");
            }

            SQLStringLine2.AppendFormat(") VALUES ('{0}'", Name.Replace("'", "''"));
            if (!String.IsNullOrWhiteSpace(Comment))
            {
                SQLStringLine2.AppendFormat(",'{0}'", Comment.Replace("'", "''"));
            }
            if (!String.IsNullOrWhiteSpace(Parameter1))
            {
                SQLStringLine2.AppendFormat(",'{0}'", Parameter1.Replace("'", "''"));
            }
            SQLStringLine2.Append(')');

            int NumRowsAffected;
            if (ExecuteSingleSQL(SQLStringLine1.ToString() + SQLStringLine2.ToString(), false, out NumRowsAffected))
            {
                NamePk = this.GetDeploymentRulesPk(Name);
            }

            return NamePk;
        }

        /// <summary>
        /// Insert a deployment rule element.
        /// </summary>
        public override bool InsertDeploymentRuleElement(int NamePk, string IncidentType, string PropertyType, string NamedPeriod, int ApplianceClass, int NumAppliances)
        {
            string Column1, Column2;
            // SqlStringConstructInsert returns both the column list and the value list for the
            // DeployedStation row; this method only wraps them in the INSERT statement.
            SqlStringConstructInsert(NamePk, IncidentType, PropertyType, NamedPeriod, ApplianceClass, NumAppliances, out Column1, out Column2);
            string SQLString = String.Format("INSERT INTO [{0}].[DeployedStation] ({1}) VALUES ({2})", Schema, Column1, Column2);

            int NumRows;
            return ExecuteSingleSQL(SQLString, true, out NumRows);
        }

        /// <summary>
        /// Gets the column names of a defined table.
        /// </summary>
        public override List<string> IncidentTableTextColumns()
        {
            List<string> ColumnNames = new List<string>();
            // Column names are read from the result of a SELECT TOP 1 query, so at most one data
            // row is fetched to learn the schema.
            DataTable dt = ExecuteQuery(String.Format("SELECT TOP 1 * FROM [{0}].[{1}]", Schema, TableName.IncidentTable));
            for (int Col = 0; Col < dt.Columns.Count; Col++)
            {
                ColumnNames.Add(dt.Columns[Col].ColumnName);
            }
            return ColumnNames;
        }

        /// <summary>
        /// Write incident number, incident code, property type and named period.
        /// </summary>
        public override void InsertArtMatchReportRecord(string MatchReportTable, int IncidentNo, string IndcidentCode = "", string PropertyType = "", string NamedPeriod = "", string PrescribedAppliance = "", int numberOfPrescribedAppliance = 0)
        {
            // The Processed flag is written as 1 only when a NamedPeriod is supplied and as 0
            // otherwise.
            string Processed = "1";
            if (String.IsNullOrWhiteSpace(NamedPeriod))
            {
                Processed = "0";
            }

            System.Text.StringBuilder SQLStringLine1 = new System.Text.StringBuilder();
            System.Text.StringBuilder SQLStringLine2 = new System.Text.StringBuilder();

            // The column list stays open after Processed, and the value half begins with ") VALUES
            // (". Each optional field then appends its column to the first builder and its value
            // to the second in the same order.
            SQLStringLine1.AppendFormat("INSERT INTO [{0}].[{1}] (IncidentNo,Processed", Schema, MatchReportTable);
            SQLStringLine2.AppendFormat(") VALUES ({0},{1}", IncidentNo, Processed);
            if (!String.IsNullOrWhiteSpace(IndcidentCode))
            {
                SQLStringLine1.Append(",IncidentCode");
                SQLStringLine2.AppendFormat(",'{0}'", IndcidentCode.Replace("'", "''"));
            }
            if (!String.IsNullOrWhiteSpace(PropertyType))
            {
                SQLStringLine1.Append(",PropertyType");
                SQLStringLine2.AppendFormat(",'{0}'", PropertyType.Replace("'", "''"));
            }
            // NamedPeriod, PrescribedAppliance and the appliance count are written together, and
            // only when NamedPeriod is non-blank. A null PrescribedAppliance gives null through
            // ?., which String.Format renders as empty, so '' is stored.
            if (!String.IsNullOrWhiteSpace(NamedPeriod))
            {
                SQLStringLine1.Append(",NamedPeriod,PrescribedAppliance,NumPrescribedAppliance");
                SQLStringLine2.AppendFormat(",'{0}','{1}',{2}", NamedPeriod.Replace("'", "''"), PrescribedAppliance?.Replace("'", "''"), numberOfPrescribedAppliance);
            }
            SQLStringLine2.Append(')');

            int RowsAffected;
            this.ExecuteSingleSQL(SQLStringLine1.ToString() + SQLStringLine2.ToString(), true, out RowsAffected);
        }

        /// <summary>
        /// Update the ART match report record for an incident.
        /// </summary>
        public override void UpdateArtMatchReport(string MatchReportTable, int IncidentNo, int NumCallouts, int NumPrescribedCallouts)
        {
            // Placeholder order differs from argument order: {2} is IncidentNo in the WHERE clause
            // and {3},{4} are the two counts. Every row in MatchReportTable with that IncidentNo
            // is updated.
            string SQLString = String.Format("UPDATE [{0}].[{1}] SET NumCallouts={3},NumPrescribedCallouts={4} WHERE IncidentNo={2}", Schema, MatchReportTable, IncidentNo, NumCallouts, NumPrescribedCallouts);
            int RowsAffected;
            this.ExecuteSingleSQL(SQLString, true, out RowsAffected);
        }

        /// <summary>
        /// Insert an incident into the prescribed callout table.
        /// </summary>
        public override bool InsertPrescribedARTRecord(string ARTTable, int IncidentNo, double Easting, double Northing, string OwningStation, string IncidentTypeOriginal, string LifeRiskCategory, int VehicleClassPk, DateTime Assigned, DateTime Mobilised, DateTime InAttendance, DateTime Released)
        {
            System.Text.StringBuilder SQLStringLine1 = new System.Text.StringBuilder();
            System.Text.StringBuilder SQLStringLine2 = new System.Text.StringBuilder();

            // IncidentNo, the coordinates and VehicleClassPk are always written. The three text
            // fields follow only when non-blank, each with its quotes doubled.
            SQLStringLine1.AppendFormat("INSERT INTO [{0}].[{1}] (IncidentNo,Easting,Northing,VehicleClassPk", Schema, ARTTable);
            SQLStringLine2.AppendFormat(") VALUES ({0},{1},{2},{3}", IncidentNo, Easting, Northing, VehicleClassPk);
            if (!String.IsNullOrWhiteSpace(OwningStation))
            {
                SQLStringLine1.Append(",OwningStation");
                SQLStringLine2.AppendFormat(",'{0}'", OwningStation.Replace("'", "''"));
            }
            if (!String.IsNullOrWhiteSpace(IncidentTypeOriginal))
            {
                SQLStringLine1.Append(",IncidentTypeOriginal");
                SQLStringLine2.AppendFormat(",'{0}'", IncidentTypeOriginal.Replace("'", "''"));
            }
            if (!String.IsNullOrWhiteSpace(LifeRiskCategory))
            {
                SQLStringLine1.Append(",LifeRiskCategory");
                SQLStringLine2.AppendFormat(",'{0}'", LifeRiskCategory.Replace("'", "''"));
            }
            // Besides the four timestamps, a day name, date and time are derived from Assigned and
            // again from Released. DayOfWeek formats as its enum name, for example Saturday, and
            // is quoted, while the date and time parts go in as DbFormatDate and DbFormatTime
            // return them.
            SQLStringLine1.Append(",AssignedDateTime,MobilisedDateTime,InAttendanceDateTime,ReleasedDateTime,DayName,DateHour,TimeMinsHour,ReleaseDayName,ReleaseDateHour,ReleaseTimeMinsHour");
            SQLStringLine2.AppendFormat(",{0},{1},{2},{3},'{4}',{5},{6},'{7}',{8},{9}", DbFormatDateTime(Assigned), DbFormatDateTime(Mobilised), DbFormatDateTime(InAttendance), DbFormatDateTime(Released), Assigned.DayOfWeek, DbFormatDate(Assigned), DbFormatTime(Assigned), Released.DayOfWeek, DbFormatDate(Released), DbFormatTime(Released));
            SQLStringLine2.Append(')');

            int RowsAffected;
            return this.ExecuteSingleSQL(SQLStringLine1.ToString() + SQLStringLine2.ToString(), true, out RowsAffected);
        }

        /// <summary>
        /// Write a record to the base table.
        /// </summary>
        public override bool InsertBaseRecord(string BaseId, string BaseName, bool OverBorder, int? MaxAppliances, string StaffingSystem, int? CoverSuppliedAfter, double? Easting, double? Northing)
        {
            bool ReturnResult = false;
            System.Text.StringBuilder SqlStringLine1 = new System.Text.StringBuilder();
            System.Text.StringBuilder SqlStringLine2 = new System.Text.StringBuilder();

            SqlStringLine1.AppendFormat("INSERT INTO [{0}].[Bases](BaseId,OverBorder", Schema);

            // BaseId is always written and must not be null. The comma after its value is followed
            // directly by the OverBorder flag as 1 or 0.
            SqlStringLine2.AppendFormat(") VALUES ('{0}',", BaseId.Replace("'", "''"));

            if (OverBorder)
            {
                SqlStringLine2.Append("1");
            }
            else
            {
                SqlStringLine2.Append('0');
            }

            if (!String.IsNullOrWhiteSpace(BaseName))
            {
                SqlStringLine1.Append(",BaseName");
                SqlStringLine2.AppendFormat(",'{0}'", BaseName.Replace("'", "''"));
            }

            // Coordinates are written only as a pair; if either one is null, neither column is
            // included.
            if (Easting != null && Northing != null)
            {
                SqlStringLine1.Append(",Easting,Northing");
                SqlStringLine2.AppendFormat(",{0},{1}", Easting, Northing);
            }

            // A negative value is treated like null and leaves MaxAppliances out, while zero is
            // written. CoverSuppliedAfter below follows the same rule.
            if (MaxAppliances != null && MaxAppliances >= 0)
            {
                SqlStringLine1.Append(",MaxAppliances");
                SqlStringLine2.AppendFormat(",{0}", MaxAppliances);
            }

            // The staffing system name is turned into its key with GetStaffingPk, and the number
            // is stored, not the name.
            if (!String.IsNullOrWhiteSpace(StaffingSystem))
            {
                int StaffingPk = this.GetStaffingPk(StaffingSystem);
                SqlStringLine1.Append(",StaffingSystem");
                SqlStringLine2.AppendFormat(",{0}", StaffingPk);
            }

            if (CoverSuppliedAfter != null && CoverSuppliedAfter >= 0)
            {
                SqlStringLine1.Append(",CoverSuppliedAfter");
                SqlStringLine2.AppendFormat(",{0}", CoverSuppliedAfter);
            }

            int ResultNum;
            // The closing parenthesis of the value list is added here. After any successful
            // execute SpatialRefresh runs on the callouts table, and the result is true only when
            // exactly one row was affected.
            if (this.ExecuteSingleSQL(SqlStringLine1.ToString() + SqlStringLine2.ToString() + ")", true, out ResultNum))
            {
                SpatialRefresh(TableName.CalloutsTable);
                ReturnResult = (ResultNum == 1);
            }
            return ReturnResult;
        }

        #endregion DB Write

        #region DB Read

        /// <summary>
        /// Update the QuerySource table record with the query and source.
        /// </summary>
        private bool ExecuteCommandWithOptions(int TimePeriodInstancePk, string Query, bool IsConstraint, double? StartTime, double? EndTime, string TableSource)
        {
            // Inserts one QuerySource row for a time period instance and returns true only when
            // the statement succeeds and affects exactly one row.
            bool ReturnResult = false;
            System.Text.StringBuilder SQLStringLine1 = new System.Text.StringBuilder();
            System.Text.StringBuilder SQLStringLine2 = new System.Text.StringBuilder();

            SQLStringLine1.AppendFormat("INSERT INTO [{0}].[{1}](TimePeriodInstancePk,Query,IsConstraint", Schema, TableName.QuerySourceTable);

            // A null Query becomes null through ?. and formats as an empty string, so '' is
            // stored. IsConstraint is stored as '1' or '0' right after it.
            SQLStringLine2.AppendFormat(") VALUES ({0},'{1}'", TimePeriodInstancePk, Query?.Replace("'", "''"));

            if (IsConstraint)
            {
                SQLStringLine2.Append(",'1'");
            }
            else
            {
                SQLStringLine2.Append(",'0'");
            }

            // StartTime and EndTime are added independently, so either may be stored without the
            // other.
            if (StartTime != null)
            {
                SQLStringLine1.Append(",StartTime");
                SQLStringLine2.AppendFormat(",{0}", StartTime);
            }

            if (EndTime != null)
            {
                SQLStringLine1.Append(",EndTime");
                SQLStringLine2.AppendFormat(",{0}", EndTime);
            }

            if (!String.IsNullOrWhiteSpace(TableSource))
            {
                SQLStringLine1.Append(",TableSource");
                SQLStringLine2.AppendFormat(",'{0}'", TableSource.Replace("'", "''"));
            }

            int ResultNum;
            if (this.ExecuteSingleSQL(SQLStringLine1.ToString() + SQLStringLine2.ToString() + ")", true, out ResultNum))
            {
                ReturnResult = (ResultNum == 1);
            }
            return ReturnResult;
        }

        #endregion DB Read

        #region DB Queries
        /// <summary>
        /// Make a unique table name using the queried table.
        /// </summary>
        public override string MaterialiseView(string ViewName, string OrderBy = "")
        {
            // The GUID's "N" format gives 32 hex digits with no hyphens, so each call gets its own
            // table name after the UnionTempTable prefix.
            string NewTable = TableName.UnionTempTable + System.Guid.NewGuid().ToString("N");

            System.Text.StringBuilder SelectStatement = new System.Text.StringBuilder();
            // SELECT INTO creates the new table and fills it from the view, and the caller then
            // owns that table and must drop it, as UuDayChartQuery does. OrderBy is inserted as
            // given, so it must be a valid column list. An empty string is returned when the
            // statement fails.
            SelectStatement.AppendFormat("SELECT * INTO [{0}].[{1}] FROM [{0}].[{2}]", Schema, NewTable, ViewName);
            if (!String.IsNullOrWhiteSpace(OrderBy))
            {
                SelectStatement.AppendFormat(" ORDER BY {0}", OrderBy);
            }

            int NumRows;
            if (this.ExecuteSingleSQL(SelectStatement.ToString(), true, out NumRows))
            {
                return NewTable;
            }
            return string.Empty;
        }

        /// <summary>
        /// Runs the query that makes up the chart data for the UU Graph, showing mobilisation delay and mobilisation time.
        /// </summary>
        public override DataTable UuGraphQuery(string TableName, int DayIndex, string StartTime, string EndTime)
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();

            // Inside this method the parameter TableName hides the TableName class, so this is the
            // caller's table.
            sb.AppendFormat("SELECT * FROM [{0}].[{1}] WHERE ", Schema, TableName);

            // BuildDayFilter returns one parenthesised condition, so it can follow WHERE directly.
            sb.Append(BuildDayFilter(DayIndex, StartTime, EndTime));
            sb.Append(" ORDER BY DateHour, TimeMinsHour, DayNumber");

            return ExecuteQuery(sb.ToString());
        }

        /// <summary>
        /// Builds a condition of five OR-ed clauses for one day slot, beginning with rows whose
        /// DayName is Days[DayIndex] and whose TimeMinsHour falls in [StartTime, EndTime).
        /// Days[DayIndex - 1] and Days[DayIndex + 1] are both read, so DayIndex must be at least 1
        /// and below the last index of Days, or an IndexOutOfRangeException is thrown.
        /// </summary>
        private string BuildDayFilter(int DayIndex, string StartTime, string EndTime)
        {
            StringBuilder sb = new StringBuilder();
            // Quotes in the times are doubled because they end up inside SQL string literals, and
            // null times format as empty strings.
            StartTime = StartTime?.Replace("'", "''");
            EndTime = EndTime?.Replace("'", "''");

            // The first clause opens two parentheses. The outer one is closed only at the end of
            // the last clause, so the whole filter stays one group when ANDed after other
            // conditions.
            sb.AppendFormat("(([DayName] = '{0}' AND ([TimeMinsHour] >= '{1}' AND [TimeMinsHour] < '{2}'))", Days[DayIndex], StartTime, EndTime);

            sb.AppendFormat(" OR ([DayName] = '{0}' AND ([DateHour] < '{1}' AND [TimeMinsHour] = '{1}' AND [TimeMinsHour] < '{2}'))", Days[DayIndex], StartTime, EndTime);

            // Even without parentheses around its DayName test, this clause still groups as
            // DayName AND DateHour, because AND binds tighter than OR in SQL.
            sb.AppendFormat(" OR [DayName] = '{0}' AND ([DateHour] < '{1}')", Days[DayIndex], StartTime, EndTime);

            // Here {1} is a day name rather than a time, so DateHour is compared with
            // Days[DayIndex], while DayName must equal the previous entry in Days.
            sb.AppendFormat(" OR ([DayName] = '{0}' AND [DateHour] = '{1}' AND [TimeMinsHour] >= '{2}')", Days[DayIndex - 1], Days[DayIndex], EndTime);

            // Here {2} is the next entry in Days rather than a time. The closing ")))" ends this
            // clause and the outer group opened in the first clause.
            sb.AppendFormat(" OR ([DayName] = '{0}' AND ([DateHour] = '{1}' AND [TimeMinsHour] >= '{2}')))", Days[DayIndex], StartTime, Days[DayIndex + 1]);

            return sb.ToString();
        }
        /// <summary>
        /// Copy one table's structure to a new table.
        /// </summary>
        public override bool CreateTable(string NewTable, string ExistingViewOrTable)
        {
            // SELECT INTO fails when the target already exists, so NewTable is dropped first. The
            // statement copies both the columns and every row of the source.
            DropTable(NewTable);
            string SQLString = String.Format("SELECT * INTO [{0}].[{1}] FROM [{0}].[{2}]", Schema, NewTable, ExistingViewOrTable);
            int NumRowsAffected;
            return this.ExecuteSingleSQL(SQLString, true, out NumRowsAffected);
        }

        /// <summary>
        /// Runs the query that makes up the chart data for the Utilisation by Hour Graph.
        /// </summary>
        public override DataTable UuStationChartQuery(string CalloutsTable, string ResourceInfoTable, int DayIndex, string StartTime, string EndTime)
        {
            string Callouts = ResourceInfoTable;
            if (String.IsNullOrWhiteSpace(ResourceInfoTable))
            {
                Callouts = TableName.CalloutsTable;
            }

            System.Text.StringBuilder sb = new System.Text.StringBuilder();


            // Without a resource table, VehicleClass comes from a self-join of CalloutsTable on
            // IncidentNo and CalloutID. With one, it comes from ResourceInfoTable joined on
            // VehicleID, ending in AND so that the day filter narrows the join.
            if (String.IsNullOrWhiteSpace(ResourceInfoTable))
            {
                sb.AppendFormat("SELECT T1.*, T2.[VehicleClass] FROM [{0}].[{1}] AS T1 INNER JOIN [{0}].[{1}] AS T2 ON (T1.IncidentNo = T2.IncidentNo AND T1.CalloutID = T2.CalloutID) WHERE ", Schema, CalloutsTable);
            }
            else
            {
                sb.AppendFormat("SELECT T1.*, T3.[VehicleClass] FROM [{0}].[{1}] AS T1, [{0}].[{2}] AS T3 WHERE (T1.VehicleID = T3.VehicleID) AND ", Schema, CalloutsTable, ResourceInfoTable);
            }

            sb.Append(BuildDayFilter(DayIndex, StartTime, EndTime));
            // ORDER BY follows the filter's closing parenthesis directly, so it needs no leading
            // space.
            sb.AppendFormat("ORDER BY T1.DateHour, T1.TimeMinsHour, T1.DayNumber", Callouts);

            return ExecuteQuery(sb.ToString());
        }

        /// <summary>
        /// Returns the VehicleClass for a given VehicleID.
        /// </summary>
        public override string GetVehicleClassForVehicleId(string ResoureTable, string VehicleId)
        {
            // A blank table name falls back to TableName.ResourceInfoTable. When the query yields
            // null the result is Constants.FilterAll, not null or empty.
            string ResourceInfo = ResoureTable;
            if (string.IsNullOrWhiteSpace(ResourceInfo))
            {
                ResourceInfo = TableName.ResourceInfoTable;
            }
            string VehicleClass = Talbenor.WorkloadModeller.Database.Constants.FilterAll;
            string SqlQuery = $"SELECT [VehicleClass] FROM [{Schema}].[{ResourceInfo}] WHERE VehicleID='{VehicleId?.Replace("'", "''")}'";
            Object VehClass = this.ExecuteScalarQuery(SqlQuery);
            if (VehClass != null)
            {
                VehicleClass = VehClass.ToString();
            }
            return VehicleClass;
        }

        /// <summary>
        /// UU Day Chart Query.
        /// </summary>
        public override DataTable UuDayChartQuery(string Callouts, string ResourceInfoTable, DateTime DayOfInterest, bool IncludeNotMobilised)
        {
            // dt stays null when the view cannot be created. An empty DataTable is returned
            // instead when the view yields no rows.
            DataTable dt = null;
            string ResourceInfo = ResourceInfoTable;
            if (String.IsNullOrWhiteSpace(ResourceInfoTable))
            {
                ResourceInfo = TableName.ResourceInfoTable;
            }

            System.Text.StringBuilder sb = new System.Text.StringBuilder();

            // TOP 100 PERCENT is what lets SQL Server accept the ORDER BY inside a view
            // definition.
            sb.AppendFormat("SELECT TOP 100 PERCENT T1.*,T2.* FROM ", Callouts, ResourceInfo);

            if (ResourceInfo == TableName.ResourceInfoTable)
            {
                sb.Append("(");
            }
            else
            {
                sb.Append('(');
            }

            sb.AppendFormat("SELECT * FROM [{0}].[{1}]", Schema, Callouts, ResourceInfo);
            // T1 is every row of Callouts, and T2 is Callouts again matched on IncidentNo and
            // CalloutID. The join is a left join, so T2 columns may be null, and T3 is the
            // resource table matched on VehicleID.
            sb.AppendFormat(") T1 LEFT JOIN [{0}].[{1}] T2 ON (T1.IncidentNo = T2.IncidentNo AND T1.CalloutID = T2.CalloutID)", Schema, Callouts);
            sb.AppendFormat(" LEFT JOIN ", Schema);

            if (ResourceInfo == TableName.ResourceInfoTable)
            {
                sb.AppendFormat("[{0}].[{1}] T3 ON (T1.VehicleID = T3.VehicleID)", Schema, ResourceInfo);
            }
            else
            {
                sb.AppendFormat("[{0}].[{1}] T3 ON (T1.VehicleID = T3.VehicleID)", Schema, ResourceInfo);
            }

            // For a day D, a row is kept if it was assigned before D and released on or after D,
            // is still unreleased, or was assigned from D up to but not including D plus one day.
            sb.AppendFormat(" WHERE ((T1.[Assigned] < '{1}' AND T1.[Released] >= '{1}') OR T1.[Released] Is Null OR (T1.[Assigned] >= '{1}' AND T1.[Assigned] < '{2}'))", Callouts, DbFormatDate(DayOfInterest), DbFormatDate(DayOfInterest.AddDays(1)));
            // The NOT then removes three cases. First, unreleased rows with no T2 vehicle. Second,
            // 'SUP' rows assigned on or after D or released during D. Third, 'INC' rows assigned
            // before D or released on or after the next day.
            sb.AppendFormat(" AND NOT (((T1.[Released] Is Null) AND (T2.[VehicleID] Is Null)) OR ((T1.[Assigned] >= '{1}' OR (T1.[Released] >= '{1}' AND T1.[Released] < '{2}')) AND T2.[Position]='SUP')", Callouts, DbFormatDate(DayOfInterest), DbFormatDate(DayOfInterest.AddDays(1)));
            sb.AppendFormat(" OR ((T1.[Assigned] < '{1}' OR T1.[Released] >= '{2}') AND T2.[Position]='INC'))", Callouts, DbFormatDate(DayOfInterest), DbFormatDate(DayOfInterest.AddDays(1)));
            sb.Append(" ORDER BY T1.IncidentNo, T1.CalloutID, T2.[Position] DESC, T1.[Assigned] DESC");

            // A GUID suffix gives each call its own view name. The view is dropped before creation
            // and again at the end, whether or not the later steps succeed.
            string TempTableName = string.Format("XXXView{0}", Guid.NewGuid().ToString("N"));

            // Drop the view in case it already exists.
            this.DropView(TempTableName);

            string Query = string.Format("CREATE VIEW [{0}].[{1}] AS {2}", Schema, TempTableName, sb.ToString());

            int RowsAffected;
            if (this.ExecuteSingleSQL(Query, true, out RowsAffected))
            {
                // Materialising copies the view, ordered by IncidentNo and CalloutID, into a real
                // table. That table is then counted, filtered into dt and dropped.
                string TempResultTable = this.MaterialiseView(TempTableName, "IncidentNo,CalloutID");
                if (this.Count(Talbenor.WorkloadModeller.Database.Count.NamedTable, TempResultTable, string.Empty) == 0)
                {
                    // Just in case query returns nothing
                    dt = new DataTable();
                }
                else
                {
                    Query = null;
                    // With IncludeNotMobilised, rows lacking a Mobilised time are kept along with
                    // rows meeting the second condition; otherwise only rows with a Mobilised time
                    // remain.
                    if (IncludeNotMobilised)
                    {
                        if (ResourceInfo == TableName.ResourceInfoTable)
                        {
                            Query = string.Format("SELECT * FROM [{0}].[{1}] WHERE [Mobilised] IS NULL OR ([{2}] = '{3}' OR [{2}] IS NULL)", Schema, TempResultTable, Constants.VehicleClass, TableName.ResourceInfoTable);
                        }
                        else
                        {
                            Query = string.Format("SELECT * FROM [{0}].[{1}] WHERE [Mobilised] IS NULL OR [{2}] = '{2}'", Schema, TempResultTable, ResourceInfo);
                        }
                    }
                    else
                    {
                        Query = string.Format("SELECT * FROM [{0}].[{1}] WHERE [Mobilised] IS NOT NULL", Schema, TempResultTable);
                    }
                    dt = ExecuteQuery(Query);
                }

                DropTable(TempResultTable);
            }
            DropView(TempTableName);

            return dt;
        }

        /// <summary>
        /// Returns the shift index for the VehicleID given the shift times.
        /// </summary>
        public override int GetApplianceShiftId(string MrTable, string VehicleId)
        {
            // The table name is built by PrefixedTableName from MrTable. -1 is returned when the
            // query yields nothing; otherwise the value is converted with Convert.ToInt32.
            int ShiftNumber = -1;
            Object WorkShiftNumber = this.ExecuteScalarQuery($"SELECT DISTINCT ShiftId FROM [{Schema}].[{PrefixedTableName(TableType.MR, MrTable)}] WHERE VehicleId='{VehicleId?.Replace("'", "''")}'");
            if (WorkShiftNumber != null)
            {
                ShiftNumber = Convert.ToInt32(WorkShiftNumber);
            }

            return ShiftNumber;
        }

        #endregion DB Queries

        #region Upgrades
        /// <summary>
        /// Retrieves base info from a db.
        /// </summary>
        public override string GetBaseInfo(Select Select, string Parameter1)
        {
            // Both queries use Parameter1, with quotes doubled, as the key. Any other Select value
            // throws, and a null query result gives an empty string.
            string ReturnValue = string.Empty;
            
            System.Text.StringBuilder SqlString = new System.Text.StringBuilder();
            switch (Select)
            {
                case Database.Select.ApplianceBaseAssociation:
                    SqlString.AppendFormat("SELECT BaseName FROM [{0}].[ApplianceBaseAssociation] WHERE (VehicleId = '{1}')", Schema, Parameter1?.Replace("'", "''"));
                    break;

                case Database.Select.Bases:
                    SqlString.AppendFormat("SELECT Easting,Northing FROM [{0}].[Bases] WHERE (BaseId='{1}')", Schema, Parameter1?.Replace("'", "''"));
                    break;

                default:
                    throw (new System.Exception(String.Format("Invalid query {0}", Select.ToString())));
            }

            Object QueryResult = this.ExecuteScalarQuery(SqlString.ToString());
            if (QueryResult != null)
            {
                ReturnValue = QueryResult.ToString();
            }

            return ReturnValue;
        }

        /// <summary>
        /// Given an incident number find the stop time.
        /// </summary>
        public override bool GetIncidentStop(long IncidentNo, out string StopDateTime)
        {
            // The result is false and StopDateTime empty unless a Released value before '99991231'
            // is found. That value is cast directly to DateTime and formatted as
            // yyyy-MM-ddTHH:mm:ss.
            bool ReturnValue = false;
            StopDateTime = String.Empty;
            string SQLQuerySelect = String.Format("SELECT Released FROM [{0}].[Incidents] WHERE (IncidentNo='{1}') AND (Released < '99991231')", Schema, IncidentNo);
            Object DateQueryResult = this.ExecuteScalarQuery(SQLQuerySelect);
            if (DateQueryResult != null)
            {
                DateTime DateResult = (DateTime)DateQueryResult;
                StopDateTime = DateResult.ToString("yyyy-MM-ddTHH:mm:ss");
                ReturnValue = true;
            }
            return ReturnValue;
        }
        #endregion Upgrades

        #region Predict
        /// <summary>
        /// Produces the same filter text as BuildDayFilter, with the same bounds on DayIndex; here
        /// the format arguments are passed as object arrays.
        /// </summary>
        private string BuildDayRangeFilter(int DayIndex, string StartTime, string EndTime, string StatusTable)
        {
            StringBuilder sb = new StringBuilder();
            StartTime = StartTime?.Replace("'", "''");
            EndTime = EndTime?.Replace("'", "''");

            sb.AppendFormat("(([DayName] = '{0}' AND ([TimeMinsHour] >= '{1}' AND [TimeMinsHour] < '{2}'))", new object[] { Days[DayIndex], StartTime, EndTime, StatusTable });

            sb.AppendFormat(" OR ([DayName] = '{0}' AND ([DateHour] < '{1}' AND [TimeMinsHour] = '{1}' AND [TimeMinsHour] < '{2}'))", new object[] { Days[DayIndex], StartTime, EndTime, StatusTable });

            sb.AppendFormat(" OR [DayName] = '{0}' AND ([DateHour] < '{1}')", new object[] { Days[DayIndex], StartTime, EndTime, StatusTable });

            sb.AppendFormat(" OR ([DayName] = '{0}' AND [DateHour] = '{1}' AND [TimeMinsHour] >= '{2}')", new object[] { Days[DayIndex - 1], Days[DayIndex], EndTime, StatusTable });

            sb.AppendFormat(" OR ([DayName] = '{0}' AND ([DateHour] = '{1}' AND [TimeMinsHour] >= '{2}')))", new object[] { Days[DayIndex], StartTime, Days[DayIndex + 1], StatusTable });

            return sb.ToString();
        }

        /// <summary>
        /// Must run before CreatePredictSubViewVc or CreatePredictSubViewVcAndIncidentType, because
        /// it stores the source query in predictSourceQuery, which those methods select from.
        /// dtIncidentsTable is set to the new view only after creation succeeds and stays null
        /// otherwise.
        /// </summary>
        public override void CreatePredictViews(string ARTtable, string StatusTable, HourSlot Hour, bool CreateHourViewInDb, string ViewPrefix)
        {
            dtIncidentsTable = null;

            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            int RowsAffected = 0;
            string NewTable;
            string Query = null;

            // The source rows are ART rows whose ID also appears in StatusTable and that pass the
            // day-range filter for the hour slot.
            sb.AppendFormat("SELECT * FROM [{0}].[{1}] WHERE [ID] IN (SELECT [ID] FROM [{0}].[{2}]) AND ", Schema, ARTtable, StatusTable);
            sb.Append(BuildDayRangeFilter(Hour.DayIndex, Hour.StartTime, Hour.EndTime, StatusTable));

            NewTable = TableName.PredictIncidentsTable + Guid.NewGuid().ToString("N");
            predictSourceQuery = sb.ToString();
            Query = string.Format("CREATE VIEW [{0}].[{1}] AS {2}", Schema, NewTable, predictSourceQuery);
            if (this.ExecuteSingleSQL(Query, true, out RowsAffected))
            {
                dtIncidentsTable = NewTable;

                #region CreateHourViewInDb HourView
                // The optional hour view uses the plain day filter without the StatusTable test.
                // It is named from the prefix, the day name and the first two characters of
                // StartTime, so prefix "Run", a day name "Mon" and StartTime "08:00" give
                // Run_Mon08. StartTime needs at least two characters, or Substring throws, and any
                // view of that name is dropped first.
                if (CreateHourViewInDb)
                {
                    sb.Clear();
                    sb.AppendFormat("SELECT * FROM [{0}].[{1}] WHERE ", Schema, ARTtable);
                    sb.Append(BuildDayFilter(Hour.DayIndex, Hour.StartTime, Hour.EndTime));

                    string vName = ViewPrefix;
                    if (!string.IsNullOrWhiteSpace(ViewPrefix))
                    {
                        vName += "_";
                    }
                    
                    vName += string.Format("{0}{1}", Days[Hour.DayIndex], Hour.StartTime.Substring(0, 2));
                    
                    DropView(vName);
                    Query = string.Format("CREATE VIEW [{0}].[{1}] AS {2}", Schema, vName, sb.ToString());
                    this.ExecuteSingleSQL(Query, true, out RowsAffected);
                }
                #endregion
            }
        }

        public override void CreatePredictSubViewVc(string ExistingView, int VehicleClass)
        {
            // Prediction sub-views, don't create permanent views in the table for the DB - they'll be tidied
            // up at the end of the run. Always create a generic table for speed.
            dtIncidentsTable = null;

            string NewTableName = TableName.PredictIncidentsTable + Guid.NewGuid().ToString("N");

            // The table is built with SELECT INTO from predictSourceQuery, filtered to one
            // VehicleClass compared as a quoted string, so CreatePredictViews must have set that
            // field first.
            string Query = string.Format("SELECT * INTO [{0}].[{1}] FROM ({2}) AS X WHERE [VehicleClass] = '{3}'", Schema, NewTableName, predictSourceQuery, VehicleClass);

            int NumRowsAffected;
            this.ExecuteSingleSQL(Query, true, out NumRowsAffected);
            // dtIncidentsTable takes the new name whatever ExecuteSingleSQL returned.
            dtIncidentsTable = NewTableName;
        }

        public override void CreatePredictSubViewVcAndIncidentType(string ExistingView, int VehicleClass, List<int> ExcludeVehicleClasses)
        {
            // Prediction sub-views, don't create permanent views in the table for the DB - they'll be tidied
            // up at the end of the run. Always create a generic table for speed.
            dtIncidentsTable = null;

            string NewTableName = TableName.PredictIncidentsTable + Guid.NewGuid().ToString("N");

            System.Text.StringBuilder SQLString = new System.Text.StringBuilder();
            SQLString.AppendFormat("SELECT * INTO [{0}].[{1}] FROM ({2}) AS X ", Schema, NewTableName, predictSourceQuery);

            // Obtain the list of values from the table.
            DataTable dtVehIncTypeTable = GetData(Select.VehicleIncidentMapping, VehicleClass.ToString());

            // A mapping of one row equal to Constants.FilterAll adds no filter, one other row adds
            // an equality test, and several rows become an IN list. For example, types A and B
            // give WHERE [IncidentType] IN ('A','B'), and no rows add nothing. HasWhere records
            // whether WHERE was written.
            bool HasWhere = false;
            if (dtVehIncTypeTable.Rows.Count > 0)
            {
                if (dtVehIncTypeTable.Rows.Count == 1)
                {
                    if (dtVehIncTypeTable.Rows[0][0].ToString() != Talbenor.WorkloadModeller.Database.Constants.FilterAll)
                    {
                        SQLString.AppendFormat("WHERE [IncidentType] = '{0}'", dtVehIncTypeTable.Rows[0][0].ToString().Replace("'", "''"));
                        HasWhere = true;
                    }
                }
                else
                {
                    SQLString.Append("WHERE [IncidentType] IN (");
                    HasWhere = true;
                    for (int Row = 0; Row < dtVehIncTypeTable.Rows.Count; Row++)
                    {
                        if (Row > 0)
                        {
                            SQLString.Append(",");
                        }
                        SQLString.AppendFormat("'{0}'", dtVehIncTypeTable.Rows[Row][0].ToString().Replace("'", "''"));
                    }
                    SQLString.Append(")");
                }
            }

            // Exclude any VehicleClasses defined by the user.
            if (ExcludeVehicleClasses.Count > 0)
            {
                // The exclusion starts with AND or WHERE depending on HasWhere, and the classes
                // are integers, so they are not quoted. For example, [3, 5] after an incident-type
                // filter appends AND [VehicleClass] NOT IN (3,5). ExcludeVehicleClasses must not
                // be null.
                SQLString.Append(HasWhere ? " AND [VehicleClass] NOT IN (" : " WHERE [VehicleClass] NOT IN (");
                for (int Col = 0; Col < ExcludeVehicleClasses.Count; Col++)
                {
                    if (Col > 0)
                    {
                        SQLString.Append(",");
                    }
                    SQLString.Append(ExcludeVehicleClasses[Col]);
                }
                SQLString.Append(")");
            }

            int NumRowsAffected;
            this.ExecuteSingleSQL(SQLString.ToString(), true, out NumRowsAffected);
            dtIncidentsTable = NewTableName;
        }

        public override void PredictMarkRecordsProcessed(string StatusTable, List<string> RecordIds, string strVc)
        {
            // One UPDATE is issued per ID, and an empty list issues none. Each update touches only
            // rows matching both that ID and strVc, and its result is not checked.
            foreach (string TempId in RecordIds)
            {
                int RowsAffected;
                this.ExecuteSingleSQL(String.Format("UPDATE [{0}].[{1}] SET [Processed]='1' WHERE ID ='{2}' AND VehicleClass='{3}'", Schema, StatusTable, TempId?.Replace("'", "''"), strVc?.Replace("'", "''")), true, out RowsAffected);
            }
        }

        public override void LimitAttendanceResults(String TableName, bool LimitGreater, int LimitNumber)
        {
            // The comparison is > by default and >= when LimitGreater is true. For example,
            // LimitNumber 600 with LimitGreater false deletes rows whose ArrivalTimeSecs exceeds
            // 600 and keeps those equal to 600.
            string MinuteMod = ">";
            if (LimitGreater)
            {
                MinuteMod = ">=";
            }

            string SQLString = String.Format("DELETE FROM [{0}].[{1}] WHERE [ArrivalTimeSecs]{2}{3}", Schema, TableName, MinuteMod, LimitNumber);

            int RowsAffected;
            this.ExecuteSingleSQL(SQLString, true, out RowsAffected);
        }
        #endregion Predict

        #region Clean

        /// <summary>
        /// Clean the entire DB of temp tables and views.
        /// </summary>
        public void CleanSchema()
        {
            // Passing true makes CleanTemporaryObjects report progress through OnRaiseWmDbEvent.
            CleanTemporaryObjects(true);
        }

        /// <summary>
        /// Clean the entire DB of temp tables and views.
        /// </summary>
        private void CleanTemporaryObjects(bool RaiseError)
        {
            // Clean tables
            List<string> DBTempTables = this.ListTableNames(PredictTableId, TableType.Temporary);
            // Temporary tables are listed with PredictTableId and temporary views with
            // InsertReplaceId. RaiseError only controls whether progress events are raised, and
            // the drops happen either way.
            if (DBTempTables.Count == 0)
            {
                if (RaiseError)
                {
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(0, "No SQL tables that require cleaning"));
                }
            }
            else
            {
                int NumTablesRemoved = 0;
                foreach (string DBTempTable in DBTempTables)
                {
                    this.DropTable(DBTempTable);
                    // A drop counts as removed when lastError is null right after it. A miss makes
                    // the total differ from the count, and the "out of" message is raised instead.
                    if (lastError == null)
                    {
                        NumTablesRemoved++;
                    }
                }
                if (RaiseError)
                {
                    if (DBTempTables.Count == NumTablesRemoved)
                    {
                        // With exactly one removal the message reads "Removed table"; any other
                        // count, for example 3, reads "Removed 3 tables".
                        string TableNum = "table";
                        if (NumTablesRemoved != 1)
                        {
                            TableNum = String.Format("{0} tables", NumTablesRemoved);
                        }
                        OnRaiseWmDbEvent(new ProgressChangedEventArgs(NumTablesRemoved, String.Format("Removed {0}", TableNum)));
                    }
                    else
                    {
                        OnRaiseWmDbEvent(new ProgressChangedEventArgs(NumTablesRemoved, String.Format("Removed {0} out of {1} tables, some in use by other processes", NumTablesRemoved, DBTempTables.Count)));
                    }
                }
            }

            //Clean views    
            List<string> DBTempViews = this.ListTableNames(InsertReplaceId, TableType.Temporary);
            if (DBTempViews.Count == 0)
            {
                if (RaiseError)
                {
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(0, "No SQL Views that require cleaning"));
                    return;
                }
            }
            else
            {
                int NumViewsRemoved = 0;
                foreach (string DBTempView in DBTempViews)
                {
                    this.DropView(DBTempView);
                    // Views are counted by the same lastError test as tables, and the same
                    // singular and plural message rule follows.
                    if (lastError == null)
                    {
                        NumViewsRemoved++;
                    }
                }
                if (RaiseError)
                {
                    if (DBTempViews.Count == NumViewsRemoved)
                    {
                        string ViewNum = "view";
                        if (NumViewsRemoved != 1)
                        {
                            ViewNum = String.Format("{0} views", NumViewsRemoved);
                        }
                        OnRaiseWmDbEvent(new ProgressChangedEventArgs(NumViewsRemoved, String.Format("Removed {0}", ViewNum)));
                        return;
                    }
                    else
                    {
                        OnRaiseWmDbEvent(new ProgressChangedEventArgs(NumViewsRemoved, String.Format("Removed {0} out of {1} views, some in use by other processes", NumViewsRemoved, DBTempViews.Count)));
                        return;
                    }
                }
            }
        }
        #endregion Clean
    }
}

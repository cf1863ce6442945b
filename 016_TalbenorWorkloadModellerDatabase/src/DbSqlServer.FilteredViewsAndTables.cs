/*
 * Builds and runs the SQL for filtered incident views, working and export tables, model-run
 * transactions and dual-staffing controls in the current schema. BuildFilteredView reads a
 * WmFilter, either from the GIS desktop or with defaults, and picks one of two view templates
 * according to the source name's prefix. It appends each active filter clause with a separator,
 * adds a WHERE only when at least one clause was written, and returns the new view's name or an
 * empty string. TransactionStart or ModelStart opens a dedicated connection and transaction, which
 * TransactionUpdate uses until TransactionCommit or TransactionRollBack clears it; without one,
 * updates run singly through XAction on the shared connection. CreateTable and CreateExportTable
 * drop, create and index tables by type and publish the final name in createdTableOrView. All SQL
 * text comes from StringLookup entries formatted with Schema and table or view names.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Utilities;

namespace Talbenor.WorkloadModeller.Database
{
    public partial class DbSqlServer : DbGeneric
    {
        #region SQL Server specific
        #endregion SQL Server specific

        /// <summary>
        /// Returns the name of the view it created, or an empty string when the create statement
        /// fails, in which case the reason is in lastError. IncidentsPresent chooses between two
        /// opening templates, and when it is false a closing ')' is appended at the very end to
        /// match.
        /// </summary>
        internal string BuildFilteredView(Desktop Sis, string IncidentFromName, bool IncidentsPresent, string FilteredIncidentsViewName, bool FilterFromSis)
        {
            int cnt = 0;
            WmFilter xts;
            StringBuilder sb;
            StringBuilder incFilters;
            string incidentsFrom;
            string incidentStateFilter;
            string incidentsFromFinal;
            string filterName = string.Empty;
            incidentsFrom = IncidentFromName;
            // A blank source name falls back to the default incident table name.
            if (string.IsNullOrWhiteSpace(IncidentFromName ))
            {
                incidentsFrom = StringLookup.bw(579768247);
            }

            // The caller's view name is used as given. Only a blank name is replaced below.
            incidentStateFilter =FilteredIncidentsViewName ;
            cnt = 0;

            //
            // ok create a view that just contains the filtered set:
            //
            if (string.IsNullOrWhiteSpace(incidentStateFilter))
            {
                // The fixed text plus a generated unique string gives a new name on each call, so
                // unnamed calls do not overwrite each other's views.
                incidentStateFilter = StringLookup.bw(579768221) + FileUtilities.GenerateUniqueString();
            }
            // Any view already using the name is dropped first, so the same name can be rebuilt.
            // DropView ignores failure, so a name that does not exist causes no error.
            DropView(incidentStateFilter);
            xts = null;

            // The filter settings are read from the GIS desktop only when asked. Otherwise a
            // default filter is built.
            if (FilterFromSis)
            {
                xts = new WmFilter(Sis);
            }
            else
            {
                xts = new WmFilter();
            }
            sb = new StringBuilder();
            incFilters = new StringBuilder();

            // A source name that lacks the tested prefix is filtered directly. A name that has it
            // is treated as a saved view and joined to its underlying table in the else branch.
            if (!incidentsFrom.StartsWith(StringLookup.bw(579768202), StringComparison.OrdinalIgnoreCase))
            {
                #region Filter a plain incident view on any criteria
                if (IncidentsPresent)
                {
                    // The two opening templates differ by IncidentsPresent. When it is false, the
                    // ')' appended near the end of the method closes what this template leaves
                    // open.
                    sb.AppendFormat(StringLookup.bw(579824853), Schema, incidentStateFilter, incidentsFrom);
                }
                else
                {
                    sb.AppendFormat(StringLookup.bw(579824448), Schema, incidentStateFilter);
                }
                sb.AppendFormat(StringLookup.bw(579829813), Schema, incidentsFrom);
                sb.AppendFormat(StringLookup.bw(579824172), Schema);
                sb.AppendFormat(StringLookup.bw(579829813), Schema, incidentsFrom);
                sb.AppendFormat(StringLookup.bw(579824245), Schema);

                // staffingFlags chooses between two fixed fragments here, and again below for
                // owning stations. Both branches read the source through incidentsFrom.
                if (staffingFlags.OotCheckedVehiclesPresent())
                {
                    sb.AppendFormat(StringLookup.bw(579824201), Schema);
                }
                else
                {
                    sb.AppendFormat(StringLookup.bw(579824330), Schema);
                }
                sb.AppendFormat(StringLookup.bw(579829813), Schema, incidentsFrom);
                if (staffingFlags.IncidentsHaveOwningStations())
                {
                    sb.AppendFormat(StringLookup.bw(579823894), Schema);
                }
                else
                {
                    sb.AppendFormat(StringLookup.bw(579824095), Schema);
                }

                // cnt is 0 on entry to this branch, so the first clause is written without a
                // separator.
                if (xts.ApplyIncidentActual)
                {
                    cnt += 1;
                    // Each filter value goes through FilterStringify before it is placed in its
                    // clause.
                    incFilters.AppendFormat(StringLookup.bw(579823746), Schema, FileUtilities.FilterStringify(xts.IncidentActualFilter));
                }
                if (xts.ApplyIncidentOriginal)
                {
                    cnt += 1;
                    // cnt counts the clauses added so far. A joining separator is written only
                    // before the second and later clauses, so the list never starts with one.
                    if (cnt > 1)
                    {
                        incFilters.Append(StringLookup.bw(579767091));
                    }
                    incFilters.AppendFormat(StringLookup.bw(579823837), Schema, FileUtilities.FilterStringify(xts.IncidentOriginalFilter));
                }
                if (xts.ApplyStationOwning)
                {
                    cnt += 1;
                    if (cnt > 1)
                    {
                        incFilters.Append(StringLookup.bw(579767091));
                    }
                    incFilters.AppendFormat(StringLookup.bw(579823386), Schema, FileUtilities.FilterStringify(xts.StationOwningFilter));
                }
                if (xts.ApplyVehicleType)
                {
                    cnt += 1;
                    if (cnt > 1)
                    {
                        incFilters.Append(StringLookup.bw(579767091));
                    }
                    incFilters.AppendFormat(StringLookup.bw(579823458), Schema, FileUtilities.FilterStringify(xts.VehicleTypeFilter));
                }
                // When both date bounds are set they are written as a single range clause and
                // counted once. When only one is set, a single-sided clause is written instead.
                if (xts.ApplyDateOnAFter && xts.ApplyDateBefore)
                {
                    cnt += 1;
                    if (cnt > 1)
                    {
                        incFilters.Append(StringLookup.bw(579767091));
                    }
                    // Both dates go through FormatDateText, which reorders fixed character
                    // positions of each date.
                    incFilters.AppendFormat(StringLookup.bw(579823545), Schema, FormatDateText(xts.DateOnAfter), FormatDateText(xts.DateBefore));
                }
                else
                {
                    if (xts.ApplyDateOnAFter)
                    {
                        cnt += 1;
                        if (cnt > 1)
                        {
                            incFilters.Append(StringLookup.bw(579767091));
                        }
                        incFilters.AppendFormat(StringLookup.bw(579823501), Schema, FormatDateText(xts.DateOnAfter));
                    }
                    if (xts.ApplyDateBefore)
                    {
                        cnt += 1;
                        if (cnt > 1)
                        {
                            incFilters.Append(StringLookup.bw(579767091));
                        }
                        incFilters.AppendFormat(StringLookup.bw(579823572), Schema, FormatDateText(xts.DateBefore));
                    }
                }
                if (xts.ApplySpatialFilter)
                {
                    cnt += 1;
                    if (cnt > 1)
                    {
                        incFilters.Append(StringLookup.bw(579767091));
                    }
                    // The spatial clause takes only the schema and no filter value.
                    incFilters.AppendFormat(StringLookup.bw(579823162), Schema);
                }
                // The life-risk clause opens a group with its own separator text, or with a bare '('
                // when it is the first clause, and that group
                // is closed by the ')' appended below. The group is closed even when neither inner
                // clause is written.
                if (xts.ApplyLifeRiskFilter)
                {
                    // Example: with the actual-incident filter and life risk both on, cnt reaches
                    // 2 here and the group opens with the life-risk separator. With life risk
                    // alone, cnt is 1 and the group opens with a bare '('.
                    cnt += 1;
                    if (cnt > 1)
                    {
                        incFilters.Append(StringLookup.bw(579766787));
                    }
                    else
                    {
                        incFilters.Append('(');
                    }
                    // Categories are listed only when the filter differs from the "not a life
                    // risk" text. Otherwise only the optional not-a-life-risk test below is
                    // written.
                    if (xts.NotALifeRiskText != xts.LifeRiskFilter)
                    {
                        incFilters.AppendFormat(StringLookup.bw(579823115), Schema, FileUtilities.FilterStringify(xts.LifeRiskFilter, xts.NotALifeRiskText));
                    }
                    if (xts.IncludeNotALifeRisk)
                    {
                        // An extra joining text is needed only when a category list was written
                        // before this test.
                        if (xts.NotALifeRiskText != xts.LifeRiskFilter)
                        {
                            incFilters.Append(StringLookup.bw(579766848));
                        }
                        incFilters.AppendFormat(StringLookup.bw(579823169), Schema);
                    }
                    incFilters.Append(')');
                }

                #endregion Filter a plain incident view on any criteria
            }

            else
            {
                #region Filter a pre-saved filtered incident view further on any criteria
                // The source name carries a six-character prefix that the first branch tests for;
                // it is replaced here to reach the underlying saved table. A name shorter than six
                // characters would throw, but the StartsWith test above only lets longer names
                // through when the prefix is that long.
                incidentsFromFinal = StringLookup.bw(579773665) + incidentsFrom.Substring(6, incidentsFrom.Length - 6);

                // The clauses in this branch are formatted without Schema, except the station
                // clause, which names incidentsFromFinal instead.
                if (IncidentsPresent)
                {
                    sb.AppendFormat(StringLookup.bw(579823359), Schema, incidentStateFilter, incidentsFrom);
                }
                else
                {
                    sb.AppendFormat(StringLookup.bw(579824448), Schema, incidentStateFilter);
                }
                sb.AppendFormat(StringLookup.bw(579829813), Schema, incidentsFrom);
                // The saved view and its underlying table are both named in the source text. The
                // raw names are appended between fixed fragments rather than formatted.
                sb.Append(StringLookup.bw(579766992));
                sb.AppendFormat(StringLookup.bw(579829813), Schema, incidentsFromFinal);
                sb.Append(StringLookup.bw(579766979));
                sb.Append(incidentsFrom);
                sb.Append(StringLookup.bw(579772662));
                sb.Append(incidentsFromFinal);
                sb.AppendFormat(StringLookup.bw(579822908), Schema);
                sb.Append(incidentsFrom);
                if (staffingFlags.IncidentsHaveOwningStations())
                {
                    sb.AppendFormat(StringLookup.bw(579822960), Schema);
                }
                else
                {
                    sb.AppendFormat(StringLookup.bw(579823067), Schema);
                }
                sb.Append(incidentsFromFinal);
                sb.Append(StringLookup.bw(579766395));
                // This ')' closes the joined source text before any WHERE is appended.
                sb.Append(')');
                if (xts.ApplyIncidentActual)
                {
                    cnt += 1;
                    incFilters.AppendFormat(StringLookup.bw(579767550), FileUtilities.FilterStringify(xts.IncidentActualFilter));
                }
                if (xts.ApplyIncidentOriginal)
                {
                    cnt += 1;
                    if (cnt > 1)
                    {
                        incFilters.Append(StringLookup.bw(579767091));
                    }
                    incFilters.AppendFormat(StringLookup.bw(579767103), FileUtilities.FilterStringify(xts.IncidentOriginalFilter));
                }
                if (xts.ApplyStationOwning)
                {
                    cnt += 1;
                    if (cnt > 1)
                    {
                        incFilters.Append(StringLookup.bw(579767091));
                    }
                    // This is the only clause in this branch that names the underlying table; the
                    // others take just the filter value.
                    incFilters.AppendFormat(StringLookup.bw(579822671), incidentsFromFinal, FileUtilities.FilterStringify(xts.StationOwningFilter));
                }
                if (xts.ApplyVehicleType)
                {
                    cnt += 1;
                    if (cnt > 1)
                    {
                        incFilters.Append(StringLookup.bw(579767091));
                    }
                    incFilters.AppendFormat(StringLookup.bw(579767128), FileUtilities.FilterStringify(xts.VehicleTypeFilter));
                }
                if (xts.ApplyDateOnAFter && xts.ApplyDateBefore)
                {
                    cnt += 1;
                    if (cnt > 1)
                    {
                        incFilters.Append(StringLookup.bw(579767091));
                    }
                    incFilters.AppendFormat(StringLookup.bw(579767209), FormatDateText(xts.DateOnAfter), FormatDateText(xts.DateBefore));
                }
                else
                {
                    if (xts.ApplyDateOnAFter)
                    {
                        cnt += 1;
                        if (cnt > 1)
                        {
                            incFilters.Append(StringLookup.bw(579767091));
                        }
                        incFilters.AppendFormat(StringLookup.bw(579766450), FormatDateText(xts.DateOnAfter));
                    }
                    if (xts.ApplyDateBefore)
                    {
                        cnt += 1;
                        if (cnt > 1)
                        {
                            incFilters.Append(StringLookup.bw(579767091));
                        }
                        incFilters.AppendFormat(StringLookup.bw(579767256), FormatDateText(xts.DateBefore));
                    }
                }
                if (xts.ApplySpatialFilter)
                {
                    cnt += 1;
                    if (cnt > 1)
                    {
                        incFilters.Append(StringLookup.bw(579767091));
                    }
                    // Here the spatial clause is fixed text with no placeholders, unlike the first
                    // branch's schema-formatted version.
                    incFilters.Append(StringLookup.bw(579766840));
                }
                // This follows the same grouping rule as the first branch: a separator or '('
                // opens the group, and ')' closes it even when neither inner clause is written.
                if (xts.ApplyLifeRiskFilter)
                {
                    cnt += 1;
                    if (cnt > 1)
                    {
                        incFilters.Append(StringLookup.bw(579766787));
                    }
                    else
                    {
                        incFilters.Append('(');
                    }
                    if (xts.NotALifeRiskText != xts.LifeRiskFilter)
                    {
                        incFilters.AppendFormat(StringLookup.bw(579766896), FileUtilities.FilterStringify(xts.LifeRiskFilter, xts.NotALifeRiskText));
                    }
                    if (xts.IncludeNotALifeRisk)
                    {
                        if (xts.NotALifeRiskText != xts.LifeRiskFilter)
                        {
                            incFilters.Append(StringLookup.bw(579766848));
                        }
                        incFilters.Append(StringLookup.bw(579766859));
                    }
                    incFilters.Append(')');
                }

                #endregion Filter a pre-saved filtered incident view further on any criteria
            }

            // also add in the universal incidents filters
#region Add in general incidents filters
            if (xts.ApplyMonth == true)
            {
                // The month, weekday and hour clauses apply in both branches and continue the same
                // cnt, so they are joined onto any earlier clauses. A null text adds neither a
                // clause nor a separator.
                filterName = xts.MonthInText ;
                if (filterName != null)
                {
                    cnt += 1;
                    if (cnt > 1)
                    {
                        incFilters.Append(StringLookup.bw(579767091));
                    }
                    // These general clauses are formatted with the schema and incidentsFrom, not
                    // with the underlying table name.
                    incFilters.AppendFormat(StringLookup.bw(579822764), Schema, incidentsFrom, filterName);
                }
            }
            if (xts.ApplyDayOfWeek == true)
            {
                filterName = BuildDayOfWeekClause(xts);
                if (filterName != null)
                {
                    cnt += 1;
                    if (cnt > 1)
                    {
                        incFilters.Append(StringLookup.bw(579767091));
                    }
                    incFilters.AppendFormat(StringLookup.bw(579822837), Schema, incidentsFrom, filterName);
                }
            }
            if (xts.ApplyHourOfDay == true)
            {
                // HourInDayText(true) can return null, and in that case no hour clause is added.
                filterName = xts.HourInDayText(true);
                if (filterName != null)
                {
                    cnt += 1;
                    if (cnt > 1)
                    {
                        incFilters.Append(StringLookup.bw(579767091));
                    }
                    incFilters.AppendFormat(StringLookup.bw(579822793), Schema, incidentsFrom, filterName);
                }
            }

            #endregion Add in general incidents filters
            // With no active filters the view gets no WHERE clause and selects the whole source.
            if (cnt > 0)
            {
                // All the clauses are inserted through a single format call, after the last one
                // has been added.
                sb.AppendFormat(StringLookup.bw(579766079), incFilters.ToString());
            }
            // else we do not need any where clause at all!
            if (!IncidentsPresent)
            {
                // The WHERE, if there is one, was appended before this, so it sits inside the
                // parenthesis that this closes.
                sb.Append(')');
            }

            // ok, lets send it all over to the SQL server
            if (XAction(sb.ToString(), false, out cnt))
            {
                // The create runs with logging off, so on failure the message is kept only in
                // lastError. cnt is reused here for the row count.
                return incidentStateFilter;
            }
            else
            {
                // An empty string tells the caller that no view was made.
                return string.Empty;
            }
        }

        /// <summary>
        /// Builds an IN-style list of the ticked weekdays, numbered 0 for Sunday through 6 for
        /// Saturday. For example, Mon+Wed+Sat gives the prefix followed by "1,3,6)". Returns null
        /// when no day is ticked, and the caller then adds no clause.
        /// </summary>
        private string BuildDayOfWeekClause(WmFilter xts)
        {
            if ((xts.DaySun || xts.DayMon || xts.DayTue || xts.DayWed || xts.DayThu || xts.DayFri || xts.DaySat))
            {
                // XActionCommaNow records that a number has already been written, so a separator
                // goes only between numbers and never before the first.
                bool XActionCommaNow = false;
                // The builder starts with the list's opening text, and the closing ')' is added
                // after the last day.
                StringBuilder sb = new StringBuilder(StringLookup.bw(579766032));
                if (xts.DaySun)
                {
                    sb.Append('0');
                    XActionCommaNow = true;
                }
                if (xts.DayMon)
                {
                    if (XActionCommaNow)
                    {
                        sb.Append(StringLookup.bw(579766044));
                    }
                    sb.Append('1');
                    XActionCommaNow = true;
                }
                if (xts.DayTue)
                {
                    if (XActionCommaNow)
                    {
                        sb.Append(StringLookup.bw(579766044));
                    }
                    sb.Append('2');
                    XActionCommaNow = true;
                }
                if (xts.DayWed)
                {
                    if (XActionCommaNow)
                    {
                        sb.Append(StringLookup.bw(579766044));
                    }
                    sb.Append('3');
                    XActionCommaNow = true;
                }
                if (xts.DayThu)
                {
                    if (XActionCommaNow)
                    {
                        sb.Append(StringLookup.bw(579766044));
                    }
                    sb.Append('4');
                    XActionCommaNow = true;
                }
                if (xts.DayFri)
                {
                    if (XActionCommaNow)
                    {
                        sb.Append(StringLookup.bw(579766044));
                    }
                    sb.Append('5');
                    XActionCommaNow = true;
                }
                if (xts.DaySat)
                {
                    if (XActionCommaNow)
                    {
                        sb.Append(StringLookup.bw(579766044));
                    }
                    // Saturday is the last day, so the flag does not need to be set after it.
                    sb.Append('6');
                }
                sb.Append(')');

                return sb.ToString();
            }
            return null;
        }              

        /// <summary>
        /// The drop runs with logging off and its result is discarded, so a missing view does not
        /// stop the caller.
        /// </summary>
        public override void DropView(string ViewName)
        {
            int cnt;
            this.XAction(string.Format(StringLookup.bw(579822362), Schema, ViewName), false, out cnt);
        }
        /// <summary>
        /// This uses the same drop template as CreateTable's pre-drops. Failure of either drop is
        /// not logged and is not reported to the caller.
        /// </summary>
        public override void DropTable(string TableName)
        {
                       
            int cnt = 0;
            if ((XAction(string.Format(StringLookup.bw(579838807), Schema, TableName), false, out cnt)))
            {
                if ((TableName.StartsWith(StringLookup.bw(579766126), StringComparison.OrdinalIgnoreCase)))
                {
                    // A table dropped under the tested prefix also has a companion table dropped,
                    // named by swapping the first seven characters for another prefix. That second
                    // drop runs only when the first one succeeded.
                    this.XAction(string.Format(StringLookup.bw(579838807), Schema, StringLookup.bw(579766108) + TableName.Substring(7, TableName.Length - 7)), false, out cnt);
                }
            }
        }

        /// <summary>
        /// Example: for the input "aBCdEFgHIJK" the parts passed to the format are "HIJK", "BC" and
        /// "EF".
        /// </summary>
        private string FormatDateText(string InString)
        {
            // Fixed offsets: characters 7-10, 1-2 and 4-5 of the input are reordered into the
            // format string. The input must be at least 11 characters in that exact layout, or
            // Substring throws.
            return string.Format(StringLookup.bw(579822430), InString.Substring(7, 4), InString.Substring(1, 2),
                InString.Substring(4, 2));
        }

        /// <summary>
        /// Both outputs stay null unless the query returns exactly one row. In that case the row's
        /// first and second columns become Earliest and Latest.
        /// </summary>
        public override void GetHistoricIncidentDateRange(out DateTime? Earliest, out DateTime? Latest)
        {
            Earliest = null;Latest = null;
            DataTable dtb = ExecuteQuery(string.Format(StringLookup.bw(579822523), Schema));
            if(dtb.Rows.Count == 1)
            {
                Earliest =(DateTime)dtb.Rows[0][0];
                Latest = (DateTime)dtb.Rows[0][1];
            }
        }

        #region v2.1.4.0 methods
        /// <summary>
        /// Read-committed isolation is used for every transaction started this way.
        /// </summary>
        public  override void TransactionStart()
        {
            OpenConnection(IsolationLevel.ReadCommitted);
        }
        internal void OpenConnection(IsolationLevel iso)
        {
            // Opens a dedicated connection and transaction that later TransactionUpdate calls run
            // through until commit or rollback. CommandTimeout 0 lets long model updates run
            // without a time limit.
            sqlConnection = new SqlConnection(DBString());
            // The connection must be open before BeginTransaction can start a transaction on it.
            sqlConnection.Open();
            sqlTransaction = sqlConnection.BeginTransaction(iso);
            // The command is bound to both the connection and the transaction, because SqlCommand
            // requires the transaction to be set when its connection has one pending.
            nonQueryCommand = new SqlCommand();
            nonQueryCommand.Transaction = sqlTransaction;
            nonQueryCommand.Connection = sqlConnection;

            nonQueryCommand.CommandTimeout = 0;

        }

        /// <summary>
        /// A null Parameter2 selects the one-value builder, so a null second value cannot be passed
        /// as a value in its own right.
        /// </summary>
        public override  bool TransactionUpdate(Update Update, object Parameter1,object Parameter2)
        {
            bool ok = false;
            string code = null;
            if(Parameter2 == null)
            {
                code = BuildUpdateWithValue(Update, Parameter1);
            }
            else
            {
                code = BuildUpdateWithTwoValues(Update, Parameter1,Parameter2);
            }

            try
            {
                lastError = null;
                int cnt = 0;
                // With no open transaction, the update runs on its own through XAction. The catch
                // below then only covers the code-building step, because XAction reports failure
                // through its return value, which is passed back here.
                if (nonQueryCommand == null)
                {
                    // XAction logs failures here because logError is true, and it closes the
                    // shared connection afterwards.
                    ok = XAction(code, true, out cnt);
                }
                else
                {
                    // via the transaction
                    nonQueryCommand.CommandText = code;
                    // Inside the transaction a failing statement throws and is caught below. The
                    // transaction stays open for the caller to commit or roll back.
                    cnt = nonQueryCommand.ExecuteNonQuery();
                    ok = true;
                }
            }
            catch (Exception vcmd)
            {
                // A failure is recorded in lastError and reported as false rather than thrown.
                lastError = DescribeError(code, vcmd);
            }


            // ok is true only if the statement ran; with the transaction it stays false after any
            // exception.
            return ok;
        }

        /// <summary>
        /// Commit and rollback both release the transaction, command and connection, and clear the
        /// fields, so TransactionUpdate falls back to XAction afterwards. Either one will throw if
        /// no transaction was started.
        /// </summary>
        public override void TransactionCommit()
        {
            // Commit comes before the connection is closed, since closing a connection with a
            // pending transaction rolls it back.
            sqlTransaction.Commit();
            sqlTransaction.Dispose();
            nonQueryCommand.Dispose();
            nonQueryCommand = null;
            sqlConnection.Close();
            sqlConnection.Dispose();
            sqlConnection = null;
        }
        public override void TransactionRollBack()
        {
            // Release follows the same order as commit, and sqlConnection and nonQueryCommand are
            // set to null in the same way.
            sqlTransaction.Rollback();
            sqlTransaction.Dispose();
            nonQueryCommand.Dispose();
            nonQueryCommand = null;
            sqlConnection.Close();
            sqlConnection.Dispose();
            sqlConnection = null;
        }

        /// <summary>
        /// This behaves the same as TransactionUpdate, so it joins the open transaction when there
        /// is one.
        /// </summary>
        public override bool UpdateTable(Update Update, object Parameter1, object Parameter2)
        {
            return TransactionUpdate(Update, Parameter1, Parameter2);
        }

        /// <summary>
        /// This opens the transaction that ModelEnd later closes. Updates made through UpdateTable
        /// or TransactionUpdate between the two calls run inside it.
        /// </summary>
        public override void ModelStart()
        {
            TransactionStart();
        }
        /// <summary>
        /// A model run is one transaction. Anything but normal completion rolls back every update
        /// made since ModelStart.
        /// </summary>
        public override void ModelEnd(bool CompletedNormally)
        {
            if (CompletedNormally)
            {
                TransactionCommit();
            }
            else
            {
                TransactionRollBack();
            }
        }

        /// <summary>
        /// The first two result columns are renamed so callers can index them. If the result has
        /// fewer than two columns the rename is skipped silently.
        /// </summary>
        private DataTable GetTableColumns(string TableName)
        {
            // ColumnExists reads the renamed first column, and HasFlaggedColumn reads the renamed
            // second one.
            DataTable ColumnNames = ExecuteQuery(string.Format(StringLookup.bw(579822547), Schema, TableName));
            try
            {
                ColumnNames.Columns[0].ColumnName = StringLookup.bw(579822257);
                ColumnNames.Columns[1].ColumnName = StringLookup.bw(579822271);
            }
            catch { }
            return ColumnNames;
        }
        /// <summary>
        /// True when any row's second column equals the looked-up text, ignoring case. The loop
        /// stops at the first match.
        /// </summary>
        private bool HasFlaggedColumn(string TableName)
        {
            bool isGeomColumn = false;
            DataTable ColumnNames = GetTableColumns(TableName );
            for(int i=0;i< ColumnNames.Rows.Count ;i++)
            {
               if(string.Equals((string)ColumnNames.Rows[i][1],StringLookup.bw(579844106) ,StringComparison.OrdinalIgnoreCase))
               {
                    isGeomColumn = true;
                    break;
               }
            }
            return isGeomColumn;
        }
        /// <summary>
        /// This compares the first column with ColumnName, ignoring case. An empty column list
        /// gives false.
        /// </summary>
        public  bool ColumnExists( string TableName, string ColumnName)
        {
            bool ColumnExists = false;
            DataTable ColumnNames = GetTableColumns(TableName);
            for(int i=0;i< ColumnNames.Rows.Count ;i++)
            {
                if(string.Equals((string)ColumnNames.Rows[i][0],ColumnName ,StringComparison.OrdinalIgnoreCase))
                {
                    ColumnExists = true;
                    break;
                }
            }
            return ColumnExists;
        }
        /// <summary>
        /// Clears every incident's life-risk category, then copies categories from polygons in the
        /// given overlay onto the incidents that fall inside each one. When the value is not held
        /// in the overlay, each property value is mapped through a lookup. A value with no lookup
        /// entry writes a null category. The return value is always false.
        /// </summary>
        public override  bool SetIncidentLifeRiskCategories(Desktop Sis, int LrOverlay, string LrProperty, bool LrValueInOverlay)
        {
            int WmStpLogNo, j;
            string ev;
            int Perc;
            string iValLr;
            Dictionary<string, string> dn;
            bool ToReturn = false;
            // Clearing first means that incidents outside every polygon, or inside skipped
            // polygons, end up with a null category.
            UpdateData(Update.Incidents_LifeRiskCategory_Null);
            dn = null;
            if (!LrValueInOverlay)
            {
                // The lookup maps an overlay property value to a category. It is loaded only when
                // the overlay does not hold the category itself.
                dn = FileUtilities.LifeRiskLookup(this);
            }
            string LrText = BuildLifeRiskCategoryFilter();
            // A temporary working overlay is built from the filter text, and -1 means it could not
            // be made.
            WmStpLogNo = CreateOverlay(Sis,StringLookup.bw(579765886),LrText,StringLookup.bw(579765841),string.Empty,0D,false);
            if(WmStpLogNo != -1)
            {
                Perc = 0;
                // j is the number of items that the scan of the life-risk overlay put into a list,
                // and the loop visits them by index.
                j = Sis.ScanOverlay(StringLookup.bw(579822254), LrOverlay, string.Empty, string.Empty);
                if(j > 0)
                {
                    // The expression is formatted with LrProperty, and each opened item is
                    // evaluated with it.
                    string NScript = string.Format(StringLookup.bw(579822236), LrProperty);
                    for(int i  = 0;i< j; i++)
                    {
                        Sis.OpenList(StringLookup.bw(579822254), i);
                        ev = Sis.Evaluate(0, 0, NScript).ToString();
                        // Polygons with an empty property value are skipped and leave their
                        // incidents with the null category set above.
                        if (ev != string.Empty)
                        {
                            // The current polygon is turned into a locus that the next scan uses
                            // to select items from the working overlay.
                            Sis.CreateLocusFromItem(StringLookup.bw(579822332) ,2 ,2 );
                            if (Sis.ScanOverlay(StringLookup.bw(579822314), WmStpLogNo, string.Empty, StringLookup.bw(579822332)) > 0)
                            {
                                iValLr = null;
                                if (LrValueInOverlay)
                                {
                                    iValLr = ev;
                                }
                                else
                                {
                                    string iValNr;
                                    if(dn.TryGetValue(ev,out iValNr))
                                    {
                                        iValLr = iValNr;
                                    }
                                }
                                // The category, or null when there is no lookup entry, is written
                                // to the scanned list. The list is then emptied before the next
                                // polygon.
                                Sis.SetListStr(StringLookup.bw(579822314), StringLookup.bw(579822298), iValLr);
                                Sis.EmptyList(StringLookup.bw(579822314));
                            }
                        }
                        // webservice progress reporting
                        int tPerc = (int)((double)(i + 1) / j * 100);
                        // Example: with 8 polygons, i=0 gives 12 and i=3 gives 50. An event is
                        // raised only when the whole-number percentage rises.
                        if (tPerc > Perc)
                        {
                            OnRaiseWmDbEvent(new ProgressChangedEventArgs(tPerc,StringLookup.bw(579765977)));
                            Perc  = tPerc;
                        }
                    }

                    Sis.EmptyList(StringLookup.bw(579822254));
                }
                // The working overlay is removed after scanning, whether or not any polygons were
                // found.
                Sis.RemoveOverlay(WmStpLogNo);
                // Makes sure a final 100% is reported, including when the overlay has no polygons.
                if(Perc < 100)
                {
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(100 , StringLookup.bw(579765977)));// webservice progress reporting
                }
            }
            else
            {
                // -1 signals to the progress listener that the working overlay could not be
                // created.
                OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1  ,StringLookup.bw(579765541) ));// webservice progress reporting
            }
            return ToReturn;
        }
        /// <summary>
        /// Builds the overlay filter from the life-risk rows. Rows whose key matches the selected
        /// marker are gathered into one list, and all other rows become separate category-value
        /// tests joined together. When both kinds are present the two parts are joined and wrapped.
        /// </summary>
        private string BuildLifeRiskCategoryFilter()
        {
            StringBuilder si, so, sj;
            bool DoSelected = false;
            bool DoNotSelected = false;
            si = new StringBuilder();
            sj = new StringBuilder();
            // Each row gives a category in column 0 and a key in column 1.
            foreach (DataRow r in GetData(Select.LifeRisks ).Rows )
            {
                string Category = r.ItemArray[0].ToString();
                string KeyVal = r.ItemArray[1].ToString();
                if (KeyVal == StringLookup.bw(579765627) )
                {
                    DoSelected = true;
                    if(si.Length > 0)
                    {
                        si.Append(StringLookup.bw(579766044) );
                    }
                    si.AppendFormat(StringLookup.bw(579758862), Category );
                }
                else
                {
                    DoNotSelected = true;
                    if(sj.Length > 0)
                    {
                        sj.Append(StringLookup.bw(579767091)  );
                    }
                    sj.AppendFormat(StringLookup.bw(579821874), Category, KeyVal);
                }
            }

            // Example: the rows (A, marker), (B, marker) and (C, 5) give one list of A and B plus
            // one test for C with 5, and the two parts are joined.
            so = new StringBuilder();
            if (DoSelected)
            {
                so.AppendFormat(StringLookup.bw(579821937), si.ToString());
                if (DoNotSelected)
                {
                    so.Append(StringLookup.bw(579821907));
                }
            }
            if (DoNotSelected)
            {
                so.Append(sj.ToString());
                if (DoSelected)
                {
                    so.Append(StringLookup.bw(579754302));
                }
            }
            // With no rows both flags stay false and the result is an empty string.
            return so.ToString();
        }

        // ADD DUAL STAFFING CONTROLS

        public override bool AddDualStaffRecord()
        {
            // The setup runs with progress events turned on.
            return EnsureDualStaffingTables(true);

        }
        /// <summary>
        /// Adds the dual-staffing named-table row and its shift-control rows only when they are
        /// missing. Returns false if an insert fails, with the reason in lastError and, when
        /// webUpload is set, also in a progress event.
        /// </summary>
        private bool EnsureDualStaffingTables(bool webUpload)
        {
            bool ToReturn;
            int i, j;

            // add the controls entry if not already present
            if (Count(Talbenor.WorkloadModeller.Database.Count.NamedTable, string.Format(StringLookup.bw(579821888), DualStaffingText), string.Empty) == 0)
            {
                // The control row is formatted with the schema, DualStaffingText and
                // DualStaffingComment, and a failure is logged.
                if (!XAction(string.Format(StringLookup.bw(579821998), Schema, DualStaffingText, DualStaffingComment), true, out j))
                {
                    if (webUpload)
                    {
                        OnRaiseWmDbEvent(new ProgressChangedEventArgs(0, string.Format(StringLookup.bw(579821616), lastError)));
                    }
                    // A failed control-row insert stops here, before the shift controls are
                    // checked.
                    return false; // error!
                }
                else
                {
                    if (webUpload)
                    {
                        OnRaiseWmDbEvent(new ProgressChangedEventArgs(0, StringLookup.bw(579821595)));
                    }
                }               
            }
            else
            {
                // An existing control row is only reported, not changed.
                if (webUpload)
                {
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(0, StringLookup.bw(579821694)));
                }
            }

            ToReturn = true;

            // check for presence of prescribed dual staffed shift controls 
            i = DualStaffedShiftNo;
            // The seven shift-control rows are inserted only when none exist yet for this shift
            // number. Each insert runs only if the previous one succeeded, so a failure partway
            // leaves an incomplete set, and the next call will not top it up.
            if (Count(Talbenor.WorkloadModeller.Database.Count.NamedTable, string.Format(StringLookup.bw(579765277), i), string.Empty) == 0)
            {
                // All seven inserts use one template and the shift number i, each with a different
                // looked-up value.
                ToReturn = XAction(string.Format(StringLookup.bw(579821640), Schema, i, StringLookup.bw(579765453) ), true, out j);
                if (ToReturn)
                {
                    ToReturn = XAction(string.Format(StringLookup.bw(579821640), Schema, i, StringLookup.bw(579765050)), true, out j);
                }
                if (ToReturn)
                {
                    ToReturn = XAction(string.Format(StringLookup.bw(579821640), Schema, i, StringLookup.bw(579765031)), true, out j);
                }
                if (ToReturn)
                {
                    ToReturn = XAction(string.Format(StringLookup.bw(579821640), Schema, i, StringLookup.bw(579765013)), true, out j);
                }
                if (ToReturn)
                {
                    ToReturn = XAction(string.Format(StringLookup.bw(579821640), Schema, i, StringLookup.bw(579764997)), true, out j);
                }
                if (ToReturn)
                {
                    ToReturn = XAction(string.Format(StringLookup.bw(579821640), Schema, i, StringLookup.bw(579765108)), true, out j);
                }
                if (ToReturn)
                {
                    ToReturn = XAction(string.Format(StringLookup.bw(579821640), Schema, i, StringLookup.bw(579765089)), true, out j);
                }

                // A single progress event reports the outcome of the seven inserts together.
                if (webUpload)
                {
                    if (ToReturn)
                    {
                        OnRaiseWmDbEvent(new ProgressChangedEventArgs(0, StringLookup.bw(579829512)));
                    }
                    else
                    {
                        OnRaiseWmDbEvent(new ProgressChangedEventArgs(0, string.Format(StringLookup.bw(579829613), lastError)));
                    }
                }
            }

            // When the shift controls already exist, ToReturn stays true from the assignment
            // above.
            return ToReturn;
        }
        #endregion v2.1.4.0 methods

        #region v3.0.0 methods
        // CREATE TABLES

        public override bool CreateTable(Desktop Sis, TableType tableType, string TableName, string TableFrom="" )
        {
            string tableNameIn;
            string sChk;
            bool ToReturn = false;
            // createdTableOrView is cleared first, so a call that throws or returns early leaves
            // no name from an earlier call.
            createdTableOrView = null;
            sChk = null;
            string mashTableName, mshCompTableName, matchTableName, proposalsTableName, outputTableName, moduleNoString, mdlRecTable;
            int bNo = 0;
            // For most types the target name is the prefixed name. Several cases below replace it
            // with a generated unique name instead, and the final name is published in createdTableOrView.
            tableNameIn = PrefixedTableName(tableType, TableName);
            // Each case either drops the prefixed name first or replaces it with a generated
            // unique name. Only the generated-name cases skip the drop.
            switch (tableType)
            {
                case TableType.ART :
                case TableType.Callouts:
                    // The old table is dropped with logging off, so a missing table is not an
                    // error. The create then runs with logging on.
                    XAction(string.Format(StringLookup.bw(579838807), Schema, tableNameIn), false, out bNo);
                    sChk = string.Format(StringLookup.bw(579829690), Schema, tableNameIn);
                    if (XAction(sChk, true, out bNo))
                    {                        
                        // Each follow-up statement runs against the new table. Their results are
                        // not checked, so the type still reports success as long as the create
                        // ran.
                        ExecuteSchemaQuery(tableNameIn, StringLookup.bw(579772371));
                        ExecuteSchemaQuery(tableNameIn, StringLookup.bw(579772356));
                        ExecuteSchemaQuery(tableNameIn, StringLookup.bw(579771954));
                        ExecuteSchemaQuery(tableNameIn, StringLookup.bw(579771937));
                        ExecuteSchemaQuery(tableNameIn, StringLookup.bw(579771925));
                        ExecuteSchemaQuery(tableNameIn, StringLookup.bw(579772016));
                        ExecuteSchemaQuery(tableNameIn, StringLookup.bw(579772031));
                        ExecuteSchemaQuery(tableNameIn, StringLookup.bw(579772015));
                        ExecuteSchemaQuery(tableNameIn, StringLookup.bw(579771970));
                        ExecuteSchemaQuery(tableNameIn, StringLookup.bw(579772081));
                        ExecuteSchemaQuery(tableNameIn, StringLookup.bw(579772073));
                        ExecuteSchemaQuery(tableNameIn, StringLookup.bw(579772060));
                        ExecuteSchemaQuery(tableNameIn, StringLookup.bw(579772047));
                        ExecuteSchemaQuery(tableNameIn, StringLookup.bw(579772135));
                        ExecuteSchemaQuery(tableNameIn, StringLookup.bw(579772122));
                        ExecuteSchemaQuery(tableNameIn, StringLookup.bw(579772109));
                        ExecuteSchemaQuery(tableNameIn, StringLookup.bw(579771682));
                        ToReturn = true;
                    }
                    break;
                case TableType.ARTMatches:
                    // This is the same drop-then-create pattern, with no follow-up statements.
                    XAction(string.Format(StringLookup.bw(579838807), Schema, tableNameIn), false, out bNo);
                    sChk = string.Format(StringLookup.bw(579829038), Schema, tableNameIn);
                    if (XAction(sChk, true, out bNo))
                    {
                        ToReturn = true;
                    }
                    break;

                case TableType.AttendanceResponse:
                    // This type always gets a new unique name, so nothing is dropped and TableName
                    // is not used.
                    tableNameIn = TablePrefix(TableType.AttendanceResponse) + FileUtilities.GenerateUniqueString(); 
                    sChk = string.Format(StringLookup.bw(579828786), Schema, tableNameIn);
                    if (XAction(sChk, true, out bNo))
                    {
                        ExecuteSchemaQuery(tableNameIn, StringLookup.bw(579772371));
                        ToReturn = true;
                    }
                    break;
                case TableType.AttendanceResponseCoalesced:
                    // This also uses a new unique name and has no follow-up statements.
                    tableNameIn = TablePrefix(TableType.AttendanceResponseCoalesced) + FileUtilities.GenerateUniqueString(); 
                    sChk = string.Format(StringLookup.bw(579828555), Schema, tableNameIn);
                    if (XAction(sChk, true, out bNo))
                    {
                        ToReturn = true;
                    }
                    break;
                case TableType.CoverRequest:
                    // This uses a new unique name and runs one follow-up statement after a
                    // successful create.
                    tableNameIn = TablePrefix(tableType) + FileUtilities.GenerateUniqueString();
                    sChk = string.Format(StringLookup.bw(579828314), Schema, tableNameIn);
                    if (XAction(sChk, true, out bNo))
                    {
                        ExecuteSchemaQuery(tableNameIn, StringLookup.bw(579770658));
                        ToReturn = true;
                    }
                    break;

                case TableType.FilteredIncidents:

                    // A blank source falls back to the same default incident name that
                    // BuildFilteredView uses.
                    mashTableName = TableFrom;
                    if (string.IsNullOrWhiteSpace(mashTableName))
                    {
                        mashTableName = StringLookup.bw(579768247);
                    }

                    // A temporary filtered view feeds the new table. It is dropped afterwards
                    // whether or not creation succeeded, as long as it was built.
                    mshCompTableName = CreateFilteredView(Sis,mashTableName, false, string.Empty);

                    // The create statement is formatted with the new table name and the temporary
                    // view name.
                    sChk = string.Format(StringLookup.bw(579828095), Schema, tableNameIn, mshCompTableName);
                    if (XAction(sChk, true, out bNo))
                    {
                        ExecuteSchemaQuery(tableNameIn, StringLookup.bw(579772371));
                        ExecuteSchemaQuery(tableNameIn, StringLookup.bw(579772356));
                        ExecuteSchemaQuery(tableNameIn, StringLookup.bw(579771954));
                        ExecuteSchemaQuery(tableNameIn, StringLookup.bw(579771925));
                        ExecuteSchemaQuery(tableNameIn, StringLookup.bw(579770742));
                        sChk = string.Format(StringLookup.bw(579828044), Schema, tableNameIn);
                        // Spatial bounds are updated only when the geometry step succeeds. The
                        // table still counts as created if that step fails.
                        if (XAction(sChk, true, out bNo))
                        {
                            UpdateSpatialBounds(tableNameIn, StringLookup.bw(579844106));
                        }
                        ToReturn = true;
                    }
                    // An empty name means no view was made, so there is nothing to drop.
                    if (mshCompTableName != string.Empty)
                    {
                        DropView(mshCompTableName);
                    }
                    break;

                case TableType.MO:

                    // Output, record, proposals and match tables share one module number. All four
                    // are dropped first so a rerun starts empty, and creation stops at the first
                    // failure, which leaves the earlier tables in place.
                    moduleNoString = TableNameWithNoPrefix(TableName);
                    // All four names share the part that TableNameWithNoPrefix returns for
                    // TableName, each with its own type prefix.
                    matchTableName = PrefixedTableName(TableType.MA, moduleNoString);
                    proposalsTableName = PrefixedTableName(TableType.MC, moduleNoString);
                    outputTableName = PrefixedTableName(TableType.MO, moduleNoString);
                    mdlRecTable = PrefixedTableName(TableType.MR, moduleNoString);

                    // always drop these tables first to make sure they are empty!
                    XAction(string.Format(StringLookup.bw(579838807), Schema, matchTableName), false, out bNo);
                    XAction(string.Format(StringLookup.bw(579838807), Schema, proposalsTableName), false, out bNo);
                    XAction(string.Format(StringLookup.bw(579838807), Schema, outputTableName), false, out bNo);
                    XAction(string.Format(StringLookup.bw(579838807), Schema, mdlRecTable), false, out bNo);
                    // One more statement runs on the output name with logging off, after the four
                    // drops and before the create.
                    XAction(string.Format(StringLookup.bw(579828127), Schema, outputTableName), false, out bNo);

                    sChk = string.Format(StringLookup.bw(579828162), Schema, outputTableName);
                    if (!XAction(sChk, true, out bNo))
                    {
                        // Each later create in this case returns false in the same way if it
                        // fails.
                        return ToReturn;
                    }
                    ExecuteSchemaQuery(outputTableName, StringLookup.bw(579772371));
                    ExecuteSchemaQuery(outputTableName, StringLookup.bw(579770168));
                    ExecuteSchemaQuery(outputTableName, StringLookup.bw(579772016));
                    ExecuteSchemaQuery(outputTableName, StringLookup.bw(579772031));
                    ExecuteSchemaQuery(outputTableName, StringLookup.bw(579772015));
                    ExecuteSchemaQuery(outputTableName, StringLookup.bw(579771970));
                    ExecuteSchemaQuery(outputTableName, StringLookup.bw(579772081));
                    ExecuteSchemaQuery(outputTableName, StringLookup.bw(579772073));
                    ExecuteSchemaQuery(outputTableName, StringLookup.bw(579772060));
                    ExecuteSchemaQuery(outputTableName, StringLookup.bw(579772047));
                    ExecuteSchemaQuery(outputTableName, StringLookup.bw(579772135));
                    ExecuteSchemaQuery(outputTableName, StringLookup.bw(579772122));
                    ExecuteSchemaQuery(outputTableName, StringLookup.bw(579770152));
                    // The record table is created only after the output table and its follow-up
                    // statements.
                    sChk = string.Format(StringLookup.bw(579827523), Schema, mdlRecTable);
                    if (!XAction(sChk, true, out bNo))
                    {
                        return ToReturn;
                    }
                    ExecuteSchemaQuery(mdlRecTable, StringLookup.bw(579770168));
                    ExecuteSchemaQuery(mdlRecTable, StringLookup.bw(579770353));
                    ExecuteSchemaQuery(mdlRecTable, StringLookup.bw(579770340));
                    ExecuteSchemaQuery(mdlRecTable, StringLookup.bw(579770321));
                    // The proposals and match tables have no follow-up statements.
                    sChk = string.Format(StringLookup.bw(579827234), Schema, proposalsTableName);
                    if (!XAction(sChk, true, out bNo))
                    {
                        return ToReturn;
                    }
                    sChk = string.Format(StringLookup.bw(579827003), Schema, matchTableName);
                    if (!XAction(sChk, true, out bNo))
                    {
                        return ToReturn;
                    }
                    ToReturn = true;
                    break;

                case TableType.Predict_Output:
                    // This uses a new unique name, as the response tables do, and runs two
                    // follow-up statements.
                    tableNameIn = TablePrefix(tableType) + FileUtilities.GenerateUniqueString();
                    sChk = string.Format(StringLookup.bw(579827150), Schema, tableNameIn);
                    if (XAction(sChk, true, out bNo))
                    {
                        ExecuteSchemaQuery(tableNameIn, StringLookup.bw(579772371));
                        ExecuteSchemaQuery(tableNameIn, StringLookup.bw(579772015));
                        ToReturn = true;
                    }
                    break;

                case TableType.Predict_Status:
                    // This uses a new unique name with no follow-up statements.
                    tableNameIn = TablePrefix(tableType) + FileUtilities.GenerateUniqueString();
                    sChk = string.Format(StringLookup.bw(579826443), Schema, tableNameIn);
                    if (XAction(sChk, true, out bNo))
                    {
                        ToReturn = true;
                    }
                    break;

                case TableType.RST:
                    // This drops and then creates on the prefixed name, like ARTMatches.
                    XAction(string.Format(StringLookup.bw(579838807), Schema, tableNameIn), false, out bNo);
                    sChk = string.Format(StringLookup.bw(579826569), Schema, tableNameIn);
                    if (XAction(sChk, true, out bNo))
                    {
                        ToReturn = true;
                    }
                    break;

                case TableType.SST:
                    // This uses the same drop-then-create pattern as RST, with its own create
                    // template.
                    XAction(string.Format(StringLookup.bw(579838807), Schema, tableNameIn), false, out bNo);
                    sChk = string.Format(StringLookup.bw(579826322), Schema, tableNameIn);
                    if (XAction(sChk, true, out bNo))
                    {
                        ToReturn = true;
                    }
                    break;
                // Any table type without a case here is a caller error and throws.
                default: // should never get this far
                    throw new Exception(string.Format(StringLookup.bw(579765805), tableType.ToString()));

            }
            // createdTableOrView is set on success and on failure alike. In the MO case an early return leaves it
            // null.
            createdTableOrView = tableNameIn;

            // Callers read createdTableOrView to learn the name, including when it was generated.
            return ToReturn;
        }

        /// <summary>
        /// Copies the given view into a newly named export table. Only on success is createdTableOrView set and
        /// spatial bounds added, and bounds are updated only if that geometry step succeeds.
        /// </summary>
        public override bool CreateExportTable(TableType tableType, string ViewToExport,string ModelName="")
        {
            // The export table is created only from the view, so ViewToExport must already exist.
            bool ToReturn = false;
            createdTableOrView = null;
            // The result name is generated before the switch, so each call writes to a new table.
            string ResultTableName = TablePrefix(tableType) + FileUtilities.GenerateUniqueString();
            string vog = null;
            int bNo = 0;
            switch (tableType)
            {
                case TableType.Export_Historic:
                    // The statement is formatted with the schema, the source view and the result
                    // name.
                    vog = string.Format(StringLookup.bw(579825975), Schema, ViewToExport, ResultTableName);
                    if (XAction(vog, true, out bNo))
                    {
                        ToReturn = true;
                    }
                    break;
                case TableType.Export_Model:
                    // The model export also names the MR table for ModelName, placed before the
                    // result name.
                    vog = string.Format(StringLookup.bw(579825678), Schema, ViewToExport, PrefixedTableName(TableType.MR, ModelName), ResultTableName );
                    if (XAction(vog, true, out bNo))
                    {
                        ToReturn = true;
                    }
                    break;
                default: // should never get this far
                    // Other types throw, as they do in CreateTable.
                    throw new Exception(string.Format(StringLookup.bw(579765805), tableType.ToString()));
            }

            if (ToReturn)
            {
                createdTableOrView = ResultTableName;
                // The geometry step is formatted with the schema, the new table name and another
                // looked-up text.
                vog = string.Format(StringLookup.bw(579817289), Schema, createdTableOrView, StringLookup.bw(579817462));
                if (XAction(vog, true, out bNo))
                {
                    // UpdateSpatialBounds receives the same looked-up column text that
                    // HasFlaggedColumn compares against and that CreateTable's FilteredIncidents
                    // case passes.
                    UpdateSpatialBounds(createdTableOrView, StringLookup.bw(579844106));
                }
            }

            return ToReturn;
        }


        #endregion v3.0.0 methods

    }    
}

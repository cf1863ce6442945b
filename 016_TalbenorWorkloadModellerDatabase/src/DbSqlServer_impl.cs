/*
 * Implements the SQL Server side of the workload modeller's data layer. It builds and fills result
 * tables through filtered views, keeps the registry rows that list each table set, and upgrades
 * the schema version step by step. It also reads and writes settings in a metadata table, resolves
 * names to keys, dispatches deletes, logs cover and availability events, and inserts shift and
 * prioritisation records. Nearly every method formats T-SQL against [Schema].[dbo] and passes it
 * to the inherited Execute, or to the private ExecuteScalarQuery or ExecuteCommand.
 * ExecuteScalarQuery opens and closes the shared connection around each call, while ExecuteCommand
 * and CommandOnOpen reuse existing command objects and leave the connection alone. Failures are
 * mostly recorded in lastError and reported as false or a sentinel value rather than thrown.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using System.Data.SqlClient;

using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Utilities;

namespace Talbenor.WorkloadModeller.Database
{
    //
    public partial class DbSqlServer : DbGeneric
    {
        //

        //
        public override bool PopulateTable(Desktop Sis, TableType tableType, string ToTableName, string FromTable)
        {
            string NewViewIn;
            string NewViewOut;

            bool bRetVal = false;

            // An empty name means no view exists. The cleanup after the switch relies on this to
            // skip DropView for any view that was never created.
            NewViewIn  = "";
            NewViewOut = "";
            //
            string aFrom = FromTable;

            // Only ART and Callouts are handled. Every other type throws before any view is
            // created, so nothing is left to drop.
            switch (tableType)
            {
                default:
                    {
                        throw new Exception(string.Format(MSG_CantPopTable, tableType.ToString()));
                    }
                case TableType.ART:
                    {
                        //
                        //  Setup source tables
                        //
                        if (string.IsNullOrWhiteSpace(aFrom))
                        {
                            aFrom = "VehicleClassResourcedBy"; // turn "" into "VehicleClassResourcedBy"
                        }
                        //
                        NewViewIn  = CreateFilteredView(Sis, aFrom, true, "");
                        // The same source gives two views, one with true and one with false. The
                        // first feeds rows into the new table and the second receives rows from
                        // it.
                        NewViewOut = CreateFilteredView(Sis, aFrom, false, "");

                        // If either view name comes back empty, no SQL runs and bRetVal stays
                        // false. Any view that was made is still dropped after the switch.
                        if (NewViewIn != "" && NewViewOut != "")
                        {
                            StringBuilder sb = new StringBuilder();

                            // The new table gets an identity key ArtPK starting at 1, which is
                            // also its clustered primary key. Its name comes from
                            // PrefixedTableName, so callers pass the bare name.
                            sb.AppendFormat("create table [{0}].[dbo].[{1}] (ArtPK int identity(1, 1), ", Schema, PrefixedTableName(tableType, ToTableName));
                            sb.Append("vehicle_class varchar (50), mobilisation float, reference int, service varchar(10),"
                                    + " primary key clustered (ArtPK asc) with (pad_index = off, statistics_norecompute = off,"
                                    + " ignore_dup_key = off, allow_row_locks = on, allow_page_locks = on) on [PRIMARY]) on [PRIMARY]");
                            // The order of the two inserts matters. The first copies the In view's
                            // rows into the new table, and the second then reads that freshly
                            // filled table into the Out view.
                            sb.AppendFormat(" insert into [{0}].[dbo].[{1}] (vehicle_class, mobilisation"
                                                                        + ", reference, service) select VehicleClass"
                                                                        + ", Mobilisation, reference, service from [{0}].[dbo].[{2}];", Schema, PrefixedTableName(tableType, ToTableName), NewViewIn);

                            sb.AppendFormat(" insert into [{0}].[dbo].[{2}] (vehicle_class, mobilisation"
                                                                        + ", reference, service) select VehicleClass"
                                                                        + ", Mobilisation, reference, service from [{0}].[dbo].[{1}];", Schema, NewViewOut, PrefixedTableName(tableType, ToTableName));

                            //
                            int num_rows;
                            // The create and both inserts go as one batch. A failure anywhere
                            // returns false, and the spatial refresh is skipped.
                            bRetVal = Execute(sb.ToString(), true, out num_rows);
                            //
                            if (bRetVal == true)
                            {
                                // The spatial refresh runs only after the batch succeeded, because
                                // it needs the table to exist with its rows.
                                RefreshSpatialTable(PrefixedTableName(tableType, ToTableName), DbGeneric.GEOM_FIELD_NAME);
                            }
                        }
                    }
                    break;
                case TableType.Callouts:
                    //
                    bool bIa = FromTable.Equals("VehicleClassResourcedBy"
                                                    , StringComparison.OrdinalIgnoreCase);

                    //  Setup source tables
                    if (string.IsNullOrWhiteSpace(aFrom))
                    {
                        // When the source is blank, the default source is used and bIa becomes
                        // true. Any non-blank source sets bIa to false. So the earlier comparison
                        // result is always replaced here.
                        aFrom = "VehicleClassResourcedBy"; // turn "" into "VehicleClassResourcedBy"
                        bIa = true;                      //  from VehicleClassResourcedBy
                    }
                    else
                    {
                        bIa = false;
                    }

                    NewViewIn  = CreateFilteredView(Sis, aFrom, true, "");
                    NewViewOut = CreateFilteredView(Sis, aFrom, false, "");
                    //
                    string aMrTbl;
                    //
                    if (NewViewIn != "" && NewViewOut != "")
                    {
                        StringBuilder sb = new StringBuilder();
                        //
                        sb.AppendFormat("create table [{0}].[dbo].[{1}] (ArtPK int identity(1, 1), ", Schema, PrefixedTableName(tableType, ToTableName));
                        sb.Append("vehicle_class varchar (50), mobilisation float, reference int, service varchar(10),"
                                + " primary key clustered (ArtPK asc) with (pad_index = off, statistics_norecompute = off,"
                                + " ignore_dup_key = off, allow_row_locks = on, allow_page_locks = on) on [PRIMARY]) on [PRIMARY]");

                        // With the default source, the Callouts table is filled exactly as in the
                        // ART case, through the vehicle-class columns.
                        if (bIa == true)
                        {
                            sb.AppendFormat(" insert into [{0}].[dbo].[{1}] (vehicle_class, mobilisation"
                                                                        + ", reference, service) select VehicleClass"
                                                                        + ", Mobilisation, reference, service from [{0}].[dbo].[{2}];", Schema, PrefixedTableName(tableType, ToTableName), NewViewIn);

                            sb.AppendFormat(" insert into [{0}].[dbo].[{2}] (vehicle_class, mobilisation"
                                                                        + ", reference, service) select VehicleClass"
                                                                        + ", Mobilisation, reference, service from [{0}].[dbo].[{1}];", Schema, NewViewOut, PrefixedTableName(tableType, ToTableName));
                        }
                        else
                        {
                            // For any other source, the rows come from the MR-prefixed table that
                            // carries the source's bare name, whatever prefix FromTable had.
                            aMrTbl = PrefixedTableName(TableType.MR, TableNameWithNoPrefix(FromTable));

                            // This copies the MR table's rows into the In view, renaming columns
                            // on the way. For example, Severity becomes SeverityClass, RequestType
                            // becomes JobType, EventSubType becomes IncidentType and
                            // MobilisationTime becomes MobiliseTime. Format slot 1 is the In view
                            // and slot 3 is the MR table.
                            sb.AppendFormat(" insert into [{0}].[dbo].[{1}] (SeverityClass, JobType, FinalLocationX, FinalLocationY"
                                            + ", Postcode, IncidentType, DeploymentRuleset, WorkloadCategory, NamedPeriod, ReceiptTime"
                                            + ", DeployTime, AssignmentTime, MobiliseTime, ArrivalTime, DepartureTime)"
                                            + " select Severity, RequestType, FinalLocationX, FinalLocationY, Postcode,"
                                            + " EventSubType, DeploymentRuleset, WorkloadCategory, NamedPeriod, ReceiptTime,"
                                            + " DeployTime, AssignmentTime, MobilisationTime, ArrivalTime, DepartureTime"
                                            + " from [{0}].[dbo].[{3}];", new object[] { Schema, NewViewIn, NewViewOut, aMrTbl });

                            // This repeats the same copy into the Out view, which is format slot
                            // 2. In this branch the newly created table receives no rows from
                            // these statements.
                            sb.AppendFormat(" insert into [{0}].[dbo].[{2}] (SeverityClass, JobType, FinalLocationX, FinalLocationY"
                                            + ", Postcode, IncidentType, DeploymentRuleset, WorkloadCategory, NamedPeriod, ReceiptTime"
                                            + ", DeployTime, AssignmentTime, MobiliseTime, ArrivalTime, DepartureTime)"
                                            + " select Severity, RequestType, FinalLocationX, FinalLocationY, Postcode,"
                                            + " EventSubType, DeploymentRuleset, WorkloadCategory, NamedPeriod, ReceiptTime,"
                                            + " DeployTime, AssignmentTime, MobilisationTime, ArrivalTime, DepartureTime"
                                            + " from [{0}].[dbo].[{3}];", new object[] { Schema, NewViewIn, NewViewOut, aMrTbl });
                        }
                        int num_rows;
                        // As in the ART case, one batch carries the create and both inserts, and
                        // its result decides whether the spatial refresh runs.
                        bRetVal = Execute(sb.ToString(), true, out num_rows);
                        //
                        if (bRetVal == true)
                        {
                            RefreshSpatialTable(PrefixedTableName(tableType, ToTableName), DbGeneric.GEOM_FIELD_NAME);
                        }
                    }
                    break;
            }
            // Get rid of any fitered view
            if (NewViewIn != "")
            {
                // Each view that was created is dropped whatever the batch result. This includes
                // the case where only one of the pair was made.
                DropView(NewViewIn);
            }
            if (NewViewOut != "")
            {
                DropView(NewViewOut);
            }
            return bRetVal;
        }

        //
        public override bool PopulateTable(TableType tableType, string TableName, System.Data.DataTable Dt)
        {
            // This always returns false. Failures are kept in lastError and raised as a WmDb event.
            bool bRetVal = false;

            // Recqs and RareMcQs take identical paths: the DataTable rows are inserted into the
            // prefixed table. Any other type throws.
            switch (tableType)
            {
                default:
                    throw new Exception(string.Format(MSG_CantPopTable, tableType.ToString()));

                case TableType.Recqs:
                    try
                    {
                        // Insert errors are caught, stored in lastError and raised as a WmDb
                        // event instead of being thrown.
                        InsertTableRows(Dt, PrefixedTableName(tableType, TableName), false);
                    }
                    catch (System.Exception e)
                    {
                        // Only the exception message is kept, not its stack. A later failure
                        // overwrites it.
                        lastError = e.Message;
                    }
                    break;

                case TableType.RareMcQs:
                    try
                    {
                        InsertTableRows(Dt, PrefixedTableName(tableType, TableName), false);
                    }
                    catch (System.Exception e)
                    {
                        lastError = e.Message;
                    }
                    break;
            }


            return bRetVal;
        }

        //
        public override System.Collections.Generic.List<string> IaaTableList()
        {
            //  Get all iaa tables
            System.Collections.Generic.List<string> table_l = new System.Collections.Generic.List<string>();

            // Each MO table name has its first six characters cut off. For example, a
            // ten-character name leaves its last four. A name shorter than six characters would
            // make Substring throw. A fixed "StationOutageResults" entry is appended after the
            // loop.
            foreach (string tn in ListTableNames("", TableType.MO))
            {
                table_l.Add(tn.Substring(6, tn.Length - 6));
            }
            //
            table_l.Add("StationOutageResults");
            //
            return table_l;
        }

        //
        public override List<string> TableList(TableType tableType, bool RemovePrefix = false)
        {
            List<string> tableList = ListTableNames("", tableType);

            if (RemovePrefix == true)
            {
                // An empty prefix leaves every name as listed, because there is nothing to strip.
                string prefix = DbGeneric.TablePrefix(tableType);

                if (prefix != "")
                {
                    int prefix_len = prefix.Length;

                    for (int i = 0; i < tableList.Count; i++)
                    {
                        // The prefix is matched without regard to case, and names that lack it
                        // stay whole. For example, with the prefix "x_", "X_Name" becomes "Name"
                        // and "Other" stays "Other".
                        if (tableList[i].StartsWith(prefix, StringComparison.OrdinalIgnoreCase))
                        {
                            tableList[i] = tableList[i].Substring(prefix_len, tableList[i].Length - prefix_len);
                        }
                    }
                }
            }
            return tableList;
        }

        //
        public override bool TableSetAddEntry(TableType tableType, string TableName, string Comment)
        {
            string tbl_prefxd = PrefixedTableName(tableType, TableName);

            // Removing the name first keeps at most one registry row per table, so adding it again
            // replaces the old comment instead of duplicating the row.
            TableSetRemoveEntry(tableType, TableName);

            string txt;

            // A blank or null comment writes only the Name column.
            if (string.IsNullOrWhiteSpace(Comment))
            {
                txt = string.Format("insert into [{0}].[dbo].[{1}] (Name) values('{2}')", Schema, TableTypeName(tableType), EscapeLiteral(PrefixedTableName(tableType, TableName)));
            }
            else
            {
                string limCmt = Comment;

                // A comment over 255 characters is cut to its first 254, so a 300-character
                // comment keeps 254. One of exactly 255 is kept whole.
                if (Comment.Length > 255)
                {
                    limCmt = Comment.Substring(0, 254);
                }
                // Quotes are doubled after the cut, so a comment holding quotes can produce a
                // literal longer than 254 characters.
                txt = string.Format("insert into [{0}].[dbo].[{1}] (Name, Comment) values('{2}', '{3}')", Schema, TableTypeName(tableType), EscapeLiteral(PrefixedTableName(tableType, TableName)), limCmt.Replace("'", "''"));
            }
            //
            int num_rows;
            return Execute(txt, true, out num_rows);
            //
        }

        //
        public override void TableSetRemoveEntry(TableType tableType, string TableName)
        {
            int num_rows;
            // This deletes every registry row with the prefixed, escaped name. The row count is
            // ignored, and a name that is absent is not an error.
            this.Execute(string.Format("delete from [{0}].[dbo].[{1}] where Name = '{2}'", Schema, TableTypeName(tableType), EscapeLiteral(PrefixedTableName(tableType, TableName))), true, out num_rows);
        }

        //
        public override void TableSetTidy(Select Select)
        {
            //
            string query = null;
            //
            System.Collections.Generic.List<string> tf_l = null;
            // For each of the three set kinds, this deletes registry rows whose Name is not among
            // the tables that currently exist. Any other selector throws.
            switch (Select)
            {
                case Select.ApplianceRequestSets:
                    tf_l = ListTableNames("", TableType.ART);
                    // With no tables listed, the in-list would be empty, which is not valid SQL.
                    // The early return also leaves the registry untouched.
                    if (tf_l.Count == 0)
                    {
                        return;  //  Nothing to tidy
                    }
                    query = string.Format("delete from [{0}].[dbo].[{1}] where Name not in ({2})", Schema, TableTypeName(TableType.ART), FileUtilities.StrArrayStringify(tf_l));
                    break;
                case Select.ResourceSets:
                    tf_l = ListTableNames("", TableType.RST);
                    if (tf_l.Count == 0)
                    {
                        return;  //  Nothing to tidy
                    }
                    query = string.Format("delete from [{0}].[dbo].[{1}] where Name not in ({2})", Schema, TableTypeName(TableType.RST), FileUtilities.StrArrayStringify(tf_l));
                    break;
                case Select.StationSets:
                    tf_l = ListTableNames("", TableType.SST);
                    if (tf_l.Count == 0)
                    {
                        return;  //  Nothing to tidy
                    }
                    query = string.Format("delete from [{0}].[dbo].[{1}] where Name not in ({2})", Schema, TableTypeName(TableType.SST), FileUtilities.StrArrayStringify(tf_l));
                    break;
                default:
                    throw new Exception(string.Format("Cannot TableSetTidy for tableSel: {0}", Select.ToString()));
            }
            int num_rows;
            this.Execute(query, true, out num_rows);
        }

        //
        public override bool CopyTable(TableType tableType, string TableInto, string TableFrom)
        {
            string query = null;

            // Only resource sets and station sets can be copied, each through its own stored
            // procedure. Both take the prefixed destination first, then the prefixed source.
            switch (tableType)
            {
                case TableType.RST:
                    query = string.Format("EXEC [{0}].[dbo].[ResourceSetCopyPK] '{1}', '{2}'", Schema, EscapeLiteral(PrefixedTableName(tableType, TableInto)), EscapeLiteral(PrefixedTableName(tableType, TableFrom)));
                    break;
                case TableType.SST:
                    query = string.Format("EXEC [{0}].[dbo].[StationSetCopyPK] '{1}', '{2}'", Schema, EscapeLiteral(PrefixedTableName(tableType, TableInto)), EscapeLiteral(PrefixedTableName(tableType, TableFrom)));
                    break;
                default:
                    throw new Exception(string.Format(MSG_CantPopTable, tableType.ToString()));
            }
            int num_rows;
            return Execute(query, true, out num_rows);
        }

        //
        public override bool IsPrescribed(string ARTTable)
        {
            // The name must start with "art~", matched without regard to case, or an exception is
            // thrown before any query.
            if (ARTTable.StartsWith("art~", StringComparison.OrdinalIgnoreCase) == false)
            {
                throw new Exception(string.Format("Cannot check if the non-ART table: {0} is a prescription", ARTTable));
            }
            // Rows whose vehicle_id is an empty string are excluded, and count() also skips nulls.
            // Only rows naming a vehicle are counted.
            string qry = string.Format("select count(vehicle_id) from [{0}].[dbo].[{1}] where vehicle_id <> ''", Schema, ARTTable);
            // count() returns an int, so the cast holds. One qualifying row is enough to return
            // true.
            return ((int)ExecuteQuery(qry).Rows[0][0] > 0);
        }

        //
        public bool PerformWmUpdates()
        {
            //
            bool bVersionOk = true;
            //
            int db_ver = Convert.ToInt32(GetSettingValue(TS_TABLE_NAME, TS_SCHEMA_VERSION));
            //
            if (db_ver == 0)
            {
                // A version of 0 stops at once with false. No upgrade runs and the settings are
                // not applied.
                return false;
            }
            //
            if (db_ver < 2)
            {
                // Upgrade steps run in ascending order, and each step records its own new version.
                // A database at version 1 runs both steps, and one at version 2 runs only the
                // second. A failed step returns false, leaving the version at the last step that
                // completed.
                if (UpgradeResourceSetTables() == false)
                {
                    return false;
                }
            }
            //
            if (db_ver < 3)
            {
                if (AddMissingStationSetColumn() == false)
                {
                    return false;
                }
            }
            //
            ApplyWmSettings();

            //
            return bVersionOk;
        }

        //  Adds the Id column to resource set tables that lack it
        private bool UpgradeResourceSetTables()
        {
            int num_rows;
            //
            foreach (string tbl in ListTableNames("", TableType.RST))
            {
                // Tables that already have the column are skipped, so running this again alters
                // only the tables that still lack it.
                if (ColumnExists(tbl, COL_ResourceSetVehicleId) == false)
                {
                    if (Execute(string.Format("alter table [{0}].[dbo].[{1}] add [Id] INT IDENTITY(1, 1);", Schema, tbl), true, out num_rows) == false)
                    {
                        // The first failing table stops the loop, and the version stays below 2.
                        // Tables altered before the failure stay altered, and version 2 is written
                        // only after every table has passed.
                        return false;
                    }
                }
            }
            //
            SetWmSetting(TS_TABLE_NAME, "2");
            //
            return true;
        }

        //
        private bool AddMissingStationSetColumn()
        {
            bool bRetVal = true;

            // The column is added only when it is missing. An existing column counts as success.
            if (ColumnExists(ModelMetaTableName, ModelMetaTableCol) == false)
            {
                int num_rows;

                // NOT NULL with a default of '' lets the column go into a table that already has
                // rows, and those rows get ''.
                bRetVal = Execute(string.Format("alter table [{0}].[dbo].[" + DbGeneric.ModelMetaTableName + "] add [" + DbGeneric.ModelMetaTableCol + "] varchar(50) DEFAULT ('') NOT NULL;",
                                                Schema), true, out num_rows);
            }

            // Version 3 is recorded whether the column was just added or already existed.
            if (bRetVal == true)
            {
                //
                SetWmSetting(TS_TABLE_NAME, "3");
            }
            //
            return bRetVal;
        }

        //
        private void ApplyWmSettings()
        {
            //
            staffingFlags = new StaffingFlags();
            //
            staffingFlags.SetOotCheckedVehiclesPresent(this.Count(Database.Count.NamedTable, "OotAvailabilityCheck", "") > 0);
            //
            staffingFlags.SetIncidentsHaveOwningStations(IncidentsHaveOwningStations);
            //
        }

        //
        internal override string GetSettingValue(string settingName, string defaultValue = "")
        {
            //
            string RetVal = defaultValue;
            //
            object amnsit = ExecuteScalarQuery(string.Format("select {1} from [{0}].[dbo].[a_modelmeta_ProjVersionInfo];", Schema, settingName));

            // A null result covers no row, a database NULL and a missing table. In all three cases
            // the caller's default is returned. The setting name is placed into the SQL as a bare
            // column name.
            if (amnsit != null)
            {
                RetVal = amnsit.ToString();
            }
            //
            return RetVal;
        }

        //
        private object ExecuteScalarQuery(string query)
        {
            // The caller's result is null unless ExecuteScalar yields a non-NULL value.
            object amnsit = null;
            // Clearing lastError first means a successful call never leaves an older error in
            // place.
            lastError = null;
            //
            if (connection.State == ConnectionState.Closed)
            {
                // The connection is opened only when closed. The finally block below closes it
                // again, even if it was already open on entry.
                connection.Open();
            }
            //
            SqlCommand sql_command = new SqlCommand(query, connection);
            // In SqlCommand, a timeout of 0 means no time limit.
            sql_command.CommandTimeout = 0;  //  May be required for large databases
            //
            try
            {
                // ExecuteScalar returns the first column of the first row, or null when there are
                // no rows. Extra rows are ignored, so a lookup by a duplicated name takes
                // whichever row comes first.
                amnsit = sql_command.ExecuteScalar();
                //
                if (amnsit != null && amnsit.GetType() == typeof(System.DBNull))
                {
                    // A database NULL arrives as DBNull. Mapping it to null lets every caller test
                    // a single value.
                    amnsit = null;
                }
            }
            catch (System.Exception e)
            {
                // A missing table or view is swallowed and yields null without setting lastError.
                // Any other error is logged and rethrown.
                if (e.Message.StartsWith("Invalid object name", StringComparison.OrdinalIgnoreCase) == false)
                {
                    lastError = DescribeError(query, e);
                    Common.LogFileWrite(DbGeneric.LogFileName, lastError, true);
                    throw;
                }
            }
            finally
            {
                // The command is disposed and the connection closed on every path, including the
                // rethrow.
                sql_command.Dispose();
                if (connection.State == ConnectionState.Open)
                {
                    connection.Close();
                }
            }

            //
            return amnsit;
        }

        //
        internal override void DeleteSetting(string settingName)
        {
            int num_rows;

            this.Execute(string.Format("update [{0}].[dbo].[a_modelmeta_ProjVersionInfo] set {1}", Schema, settingName), false, out num_rows);
        }

        //
        internal override void SetWmSetting(string settingName, string value)
        {
            int num_rows = 0;
            //
            // if the base table cannot be found then create it
            //
            if (TableExists(TS_TABLE_NAME) == false)
            {
                // The metadata table is created first when absent. The update that follows has no
                // where clause, so it writes the value into every row, and with no rows it stores
                // nothing.
                this.Execute(MODELMETA_CREATE, false, out num_rows);
            }
            //
            this.Execute(string.Format("update [{0}].[dbo].[a_modelmeta_ProjVersionInfo] set [{1}] = '{2}';", Schema, settingName, EscapeLiteral(value)), false, out num_rows);
        }


        //
        //  Get the GetPrioritisationPk for the rulesetName given
        //
        public override int GetPrioritisationPk(string PrioritisationRuleName)
        {
            // -1 is returned when no rule has this name or the table is missing. A null name is
            // treated as an empty string.
            int RetVal = -1;
            //
            object amnsit = ExecuteScalarQuery(string.Format("select PrioritisationPk from [{0}].[dbo].[PrioritisationRule] where Name ='{1}'", Schema, (PrioritisationRuleName ?? string.Empty).Replace("'", "''")));
            //
            if (amnsit != null)
            {
                // Convert.ToInt32 accepts whichever numeric type the key column comes back as.
                RetVal = Convert.ToInt32(amnsit);
            }
            //
            return RetVal;
        }
        //
        //  Get the ShiftID for the ShiftName given
        //
        public override int GetShiftPk(string ShiftName)
        {
            int RetVal = -1;
            //
            object amnsit = ExecuteScalarQuery(string.Format("select ShiftId from [{0}].[dbo].[Shift] where Name ='{1}'", Schema, (ShiftName ?? string.Empty).Replace("'", "''")));
            //
            if (amnsit != null)
            {
                RetVal = Convert.ToInt32(amnsit);
            }
            //
            return RetVal;
        }
        //
        //  Get the Staffing for the StaffingName given
        //
        public override int GetStaffingPk(string StaffingName)
        {
            // Unlike the other lookups, a missing staffing level returns 0 rather than -1.
            int RetVal = 0;
            //
            object amnsit = ExecuteScalarQuery(string.Format("select StaffingLevelId from [{0}].[dbo].[StaffingLevel] where Name ='{1}'", Schema, (StaffingName ?? string.Empty).Replace("'", "''")));
            //
            if (amnsit != null)
            {
                RetVal = Convert.ToInt32(amnsit);
            }
            //
            return RetVal;
        }
        //
        //  Get the VehicleClassPk for the vehicleClass given
        //
        public override int GetVehicleClassPkExact(string VehicleClass)
        {
            // -999 marks an unknown vehicle class. This lookup does not replace a null name, so a
            // null reaches Replace and throws.
            int RetVal = -999;
            //
            object amnsit = ExecuteScalarQuery(string.Format("select VehicleClassId from [{0}].[dbo].[VehicleClass] where Name ='{1}'"
                                                                                                , Schema, VehicleClass.Replace("'", "''")));

            if (amnsit != null)
            {
                RetVal = Convert.ToInt32(amnsit);
            }
            //
            return RetVal;
        }
        //
        //  Get the GeneratorID for the DeploymentRuleset given
        //
        public override int GetDeploymentRulesPk(string DeploymentRuleset)
        {
            int RetVal = -1;
            //
            object amnsit = ExecuteScalarQuery(string.Format("select DeploymentRuleId from [{0}].[dbo].[DeploymentRule] where Name ='{1}'"
                                                                                                ,Schema, (DeploymentRuleset ?? string.Empty).Replace("'", "''")));
            //
            if (amnsit != null)
            {
                RetVal = Convert.ToInt32(amnsit);
            }
            //
            return RetVal;
        }
        //
        //  Get the NamedPeriodId for the NamedPeriodName given
        //
        public override int GetNamedPeriodPk(string NamedPeriodName)
        {
            int RetVal = -1;
            //
            object amnsit = ExecuteScalarQuery(string.Format("select NamedPeriodId from [{0}].[dbo].[NamedPeriod] where Name ='{1}'"
                                                                                                , Schema, (NamedPeriodName ?? string.Empty).Replace("'", "''")));
            //
            if (amnsit != null)
            {
                RetVal = Convert.ToInt32(amnsit);
            }
            //
            return RetVal;
        }
        //
        //  Get the DateTime when vehicle arrived on scene
        //
        public override bool GetInAttendanceDateTime(string TableName, int IncidentNo, int AppliancePosition, out DateTime InAttendance)
        {
            //
            bool bRetVal = false;
            // When no matching row exists, the out value stays DateTime.MinValue and the method
            // returns false.
            InAttendance = DateTime.MinValue;
            //
            object amnsit = ExecuteScalarQuery(string.Format("select IntendTime from [{0}].[dbo].[{1}] where IncidentNo = {2} and MobRank = {3} and IntendAction = 'I' and AtBase = 0"
                                                                                                , Schema, TableName, IncidentNo, AppliancePosition));
            //
            if (amnsit != null)
            {
                //
                InAttendance = Convert.ToDateTime(amnsit);
                //
                bRetVal = true;

            }
            // The match is an 'I' action away from base (AtBase = 0) for the given incident and
            // MobRank. If several rows match, the first returned is used.
            return bRetVal;
        }
        //
        public override string DbFormatDateTime(DateTime dateTime)
        {
            // The formatted value is wrapped in single quotes so it can go straight into SQL text.
            // The date and time helpers below follow the same pattern with their own DbSql format.
            return "'" + dateTime.ToString(DbSql.DT_FMT) + "'";
        }
        //
        public override string DbFormatDate(DateTime dateTime)
        {
            return "'" + dateTime.ToString(DbSql.D_FMT) + "'";
        }
        //
        public override string DbFormatTime(DateTime dateTime)
        {
            return "'" + dateTime.ToString(DbSql.TM_FMT) + "'";
        }
        //
        public override double GetMaxResponseMinutes(string ViewName)
        {
            // MAX over no rows gives NULL, which ExecuteScalarQuery turns into null, so an empty
            // or filtered-out view returns 0.0.
            double RetVal = 0.0;
            //
            object amnsit = ExecuteScalarQuery(string.Format("select MAX(RetvalHrsFromMins) from [{0}].[dbo].[{1}] where IntendAction = 'I' and AtBase = 0"
                                                                                                , Schema, ViewName));
            //
            if(amnsit != null)
            {
                // The maximum is divided by 60, so a maximum of 90 returns 1.5.
                RetVal = Convert.ToDouble(amnsit)/60.0;
            }
            //
            return RetVal;
        }

        //
        public override bool AddVehicleAndBaseInfo(string SourceTable, string ResultsTable)
        {
            // The connection is cycled before this method's Execute calls.
            CloseAndOpenConnection();
            //
            // This function will take the table provided (or the VehicleClassResourcedBy) and add its' VehicleId and AtBaseId
            //
            StringBuilder sb = new StringBuilder();

            // The columns are added in their own batch before the updates refer to them. The ''
            // default lets the NOT NULL column go into a table that already has rows.
            sb.AppendFormat("alter table [{0}] add [VehicleId] varchar(25) NOT NULL DEFAULT '', [AtBaseId] int NULL; ", ResultsTable);
            //
            int num_rows;
            // If adding the columns fails, for example because they already exist, the method
            // returns false and no update runs.
            if (Execute(sb.ToString(), true, out num_rows) == false)
            {
                return false;
            }
            sb.Clear();

            // When the source is the shared table, only AtBaseId is set: it is copied from AtBase
            // on rows that share a VehicleId.
            if (string.Equals(SourceTable, "VehicleClassResourcedBy", StringComparison.OrdinalIgnoreCase))
            {
                sb.AppendFormat("update [{0}] set [AtBaseId] = VehicleClassResourcedBy.AtBase ", ResultsTable);
                sb.AppendFormat("from [{1}] inner join [{0}].[dbo].[VehicleClassResourcedBy] "
                                                            + "on VehicleClassResourcedBy.VehicleId = [{1}].[VehicleId];", Schema, ResultsTable);
            }
            else
            {
                // Other sources use the MR table with the source's bare name. VehicleId is copied
                // by ReferenceId first, because the second update joins on that freshly set
                // VehicleId to fill AtBaseId from StationId.
                string use_tbl_nl_name = PrefixedTableName(TableType.MR, TableNameWithNoPrefix(SourceTable));

                sb.AppendFormat("update [{0}] set [VehicleId] = [{1}].[VehicleId] "
                                                            + "from [{0}] inner join [{1}] on [{0}].[ReferenceId] = [{1}].[ReferenceId];", ResultsTable, use_tbl_nl_name);
                //
                sb.AppendFormat("update [{1}] set [AtBaseId] = [{2}].[StationId] "
                                                            + "from [{1}] inner join [{0}].[dbo].[{2}] on [{1}].[VehicleId] = [{2}].[VehicleId];", Schema, ResultsTable, use_tbl_nl_name);
            }
            //
            return Execute(sb.ToString(), true, out num_rows);
        }

        //
        public override bool AddContainerByJoinInfo(Desktop sis, string TableName, string IntPkFieldName, string ContainerFieldName, string ContainerOverlayName, string ContainerIdProperty)
        {
            int i;
            bool RetVal = false;

            // The view exposes the integer key, the container field and a constant empty Container
            // column, which the overlay reads.
            string useVw = string.Format("select {1}.{2}, {1}.{3}, '' as Container from [{0}].[dbo].[{1}]", Schema, TableName, IntPkFieldName, ContainerFieldName);

            // A blank view name makes CreateView generate a unique one and store it in addOn.
            if (CreateView(ViewType.internal_sql, "", useVw) == true)
            {
                // CreateView rewrites the addOn field on every call, so the local copy keeps this
                // view's name for the drop at the end.
                string addOn = this.addOn;

                // -1 means the overlay could not be added. The view is still dropped, and the
                // method returns false.
                int iOv = this.AddOverlay(sis, addOn, modeller_defaults.SQL_PROVIDER, "", 0, false);

                if (iOv != -1)
                {
                    // Zero items skips the transaction entirely. The overlay is still removed, and
                    // the method returns false.
                    int NumChildren = sis.ScanOverlay(OVERLAY_NAME_MEMORY, iOv, "", "");

                    if (NumChildren > 0)
                    {
                        // All per-item updates share one transaction, which is committed after the
                        // loop.
                        TransactionStart();

                        string polygon;

                        // The expression is built once and evaluated against each item in turn.
                        string innerSelect = string.Format("spatialquery({0}.{1})", ContainerOverlayName, ContainerIdProperty);

                        for (i = 0; i < NumChildren; i++)
                        {
                            // Item i becomes the current item, so the Evaluate and GetProperty
                            // calls at index 0 read it.
                            sis.OpenList(OVERLAY_NAME_MEMORY, i);
                            try
                            {
                                // A blank result means the item lies in no container, and its row
                                // is left unchanged.
                                polygon = sis.Evaluate(0, 0, innerSelect).ToString();

                                if (string.IsNullOrWhiteSpace(polygon) == false)
                                {
                                    // MI_PRINX carries the view's integer key, so the update hits
                                    // the source row with that key.
                                    int intPK = (int)sis.GetProperty(0, 0, "MI_PRINX");

                                    string qryTyp = string.Format("update [{5}].[dbo].[{0}] set {2} = '{4}' where {1} = {3}", new object[] { TableName, IntPkFieldName, ContainerFieldName, intPK, EscapeLiteral(polygon)
                                                                                                , Schema });

                                    // ExecuteCommand records SQL errors in lastError instead of
                                    // throwing. Exceptions from the overlay calls are swallowed
                                    // per item, so one bad item does not stop the loop.
                                    ExecuteCommand(qryTyp);
                                }
                            }
                            catch (System.Exception)
                            {
                            }

                        }
                        // The commit runs whatever happened to individual items, so the successful
                        // updates are kept.
                        TransactionCommit();
                        //
                        sis.EmptyList(OVERLAY_NAME_MEMORY);
                        //
                        RetVal = true;
                    }
                    // The overlay is removed whether or not any item was scanned.
                    sis.RemoveOverlay(iOv);
                }

                DropView(addOn);
            }
            //
            return RetVal;
        }

        //
        public override bool CreateView(ViewType viewType, string ViewName, object Parameter1)
        {
            // addOn is cleared first. It is set to the view name at the end even when creation
            // fails, but it stays null if the method returns early.
            addOn = null;
            //
            StringBuilder sb = new StringBuilder();
            //
            string use_vn = ViewName;

            if (string.IsNullOrWhiteSpace(ViewName))
            {
                // A blank name gets a fixed prefix plus a unique string, so repeated temporary
                // views do not collide.
                use_vn = "100_RandomView" + FileUtilities.GenerateUniqueString();
            }
            switch (viewType)
            {
                case ViewType.All_Callouts:
                    sb.AppendFormat("select Callout.*, Vehicle.* from [{0}].[dbo].[Callout], [{0}].[dbo].[Vehicle] where Vehicle.CalloutPk = Callout.CoPk;", Schema);
                    break;
                case ViewType.Export:
                    sb.AppendFormat("select [{0}].[dbo].[{1}].* from [{0}].[dbo].[{1}];", Schema, (string)Parameter1);
                    break;
                case ViewType.internal_sql:
                    sb.Append((string)Parameter1);
                    break;
                case ViewType.PassFailCoalescedOverlay:  //  Supports coalesced polygons for Pass and Fail data
                    // The _df table is rebuilt from _temp each time. Rows with fail = 1 have a red
                    // fill appended to symbol_properties, and all other rows get light green. The
                    // view then reads _df.
                    sb.AppendFormat("drop table if exists [{0}_df]", (string)Parameter1);
                    sb.AppendFormat("; select * into [{0}].[dbo].[{1}_df] from [{0}].[dbo].[{1}_temp]", Schema, (string)Parameter1);
                    sb.AppendFormat("; update [{0}_df] set symbol_properties = symbol_properties + iif(fail = 1, ';FillColourMap:Colour1:Red', ';FillColourMap:Colour1:Light Green')", (string)Parameter1);
                    int pfRows;
                    // If the rebuild batch fails, the method returns false before any view is
                    // made, and addOn stays null.
                    if (this.Execute(sb.ToString(), true, out pfRows) == false)
                    {
                        return false;
                    }
                    sb.Clear();
                    sb.AppendFormat("select * from [{0}].[dbo].[{1}_df]", Schema, (string)Parameter1);
                    break;
                case ViewType.PassFailOverlay:  //  Take the results and makes it ready as a pass or fail overlay
                    // The view reads the results table. The update beside it marks the _temp
                    // table: Lateness above 0 gives fail 1, exactly 0 gives 2 and below 0 gives 0.
                    // For example, a Lateness of 5 gives fail 1, and -3 gives 0. Time9999 is 1
                    // only when Lateness equals 60000001. The update's result is not checked.
                    sb.AppendFormat("SELECT LocationX as MI_PRINX, (LocationX + Lateness) AS x, LocationY AS y, LocationX AS x1, LocationY AS y1 FROM [{0}].[dbo].[{1}]", Schema, (string)Parameter1);
                    int pfoRows;
                    this.Execute(string.Format("update [{0}].[dbo].[{1}_temp] set symbol_properties = '#PointSymbol:{1}', fail = iif(Lateness > 0, 1, iif(Lateness = 0, 2, 0))"
                        + ", Time9999 = iif(Lateness = 60000001, 1, 0)", Schema, (string)Parameter1), true, out pfoRows);
                    break;
                case ViewType.UnitUtilisationSlot:
                    // Parameter1 must be a UuSlot here. The view filters its materialised view by
                    // the slot's day index and its start and end times.
                    DbGeneric.UuSlot slot = (DbGeneric.UuSlot)Parameter1;
                    sb.AppendFormat("select * from [{0}].[dbo].[{1}] where ", Schema, slot.MaterialisedViewName);
                    sb.Append(BuildDayFilter(slot.DayIndex, slot.StartTime, slot.EndTime));
                    break;
                default:
                    throw new Exception(string.Format("Cannot create view of type: {0}", viewType.ToString()));
            }
            // Any view of the same name is dropped first, so the create that follows does not fail
            // on a duplicate name.
            DropView(use_vn);
            //
            string QueryForView = string.Format("create view [{0}].[dbo].[{1}] as {2}", Schema, use_vn, sb.ToString());
            //
            int num_rows = 0;
            bool bRetVal = this.Execute(QueryForView, true, out num_rows);
            //
            addOn = use_vn;
            //
            return bRetVal;
        }

        //
        //
        private bool TryApplySchemaMigration(string viewName)
        {
            bool bRetVal = false;

            int NumRows = 0;

            if (this.Execute(string.Format("UPDATE [{0}].[dbo].[{1}] SET symbol_properties = symbol_properties + ';FillColourMap:Colour1:Red';", Schema, viewName), true, out NumRows) == true)
            {
                if (this.Execute(string.Format("UPDATE [{0}].[dbo].[{1}] SET symbol_properties = symbol_properties + ';FillColourMap:Colour1:Light Green';", Schema, viewName), true, out NumRows) == true)
                {
                    bRetVal = Execute(string.Format("drop table if exists [{0}].[dbo].[{1}]; select * into [{0}].[dbo].[{1}] from [{0}].[dbo].[{1}_temp]", Schema, viewName, DbGeneric.GEOM_FIELD_NAME), false, out NumRows);
                }
            }
            //
            return bRetVal;
        }

        //
        //
        public override int Delete(Delete Delete, object Parameter1 = null, object Parameter2 = null)
        {
            string text;
            //
            int RetVal = -1;

            // RetVal starts at -1. Branches that run Execute take the affected row count from its
            // out parameter, so -1 remains when nothing runs.
            switch (Delete)
            {
                case Database.Delete.BaseCapacity:
                    // With one parameter, Parameter1 is the numeric MIID. With two, Parameter1 is
                    // the station name and Parameter2 the MIID.
                    if (Parameter2 == null)
                    {
                        text = string.Format("delete from [{0}].[dbo].[BaseCapacity] where ServiceId = (select VehicleClassResourcedById from [{0}].[dbo].[VehicleClassResourcedById] where MIID = {1})", Schema, Convert.ToInt32(Parameter1));
                    }
                    else
                    {
                        text = string.Format("delete from [{0}].[dbo].[BaseCapacity] where ServiceId = (select VehicleClassResourcedById from [{0}].[dbo].[VehicleClassResourcedById] where MIID = {2}) and StationId = (select MIID from [{0}].[dbo].[Base] where Name = '{1}')", Schema, EscapeLiteral((string)Parameter1), Convert.ToInt32(Parameter2));
                    }
                    Execute(text, true, out RetVal);
                    break;
                case Database.Delete.Callouts:
                    // Both tables are truncated in one batch. Only on success is the Unnamed table
                    // dropped, and then only if it is no longer needed.
                    text = string.Format("truncate table [{0}].[dbo].[Vehicle]; truncate table [{0}].[dbo].[Callout]", Schema);
                    if (Execute(text, true, out RetVal))
                    {
                        DropNamedTableIfUnused();
                    }
                    break;
                case Database.Delete.CoverRequests:
                    // Parameter1 is the table name and Parameter2 the list of request ids. An
                    // empty list runs nothing and returns -1.
                    List<int> id_l = (List<int>) Parameter2;
                    if (id_l.Count > 0)
                    {
                        StringBuilder sb = new StringBuilder(string.Format("delete from [{0}].[dbo].[{1}] where RequestId in (", Schema, (string)Parameter1, id_l));
                        //
                        for (int i = 0; i < id_l.Count; i++)
                        {
                            // Commas go before every id except the first, so [3, 7] becomes "in
                            // (3,7)".
                            if (i > 0)
                            {
                                sb.Append(',');
                            }
                            sb.Append(id_l[i].ToString());

                        }
                        sb.Append(')');
                        //
                        Execute(sb.ToString(), true, out RetVal);
                    }

                    break;
                case Database.Delete.DeploymentRule:
                    // An unknown rule (-1) does nothing. Otherwise the deployed stations are
                    // deleted first, and the rule itself only if that succeeded. RetVal reports
                    // the station rows.
                    int id = GetDeploymentRulesPk((string)Parameter1);
                    if (id != -1)
                    {
                        if (Execute(string.Format("delete [{0}].[dbo].[DeployedStation] where DeploymentSetId = {1}", Schema, id), true, out RetVal))
                        {
                            int rf;
                            Execute(string.Format("delete [{0}].[dbo].[DeploymentRule] where DeploymentRuleId = {1}", Schema, id), true, out rf);
                        }
                    }
                    break;
                case Database.Delete.Incidents:
                    text = string.Format("truncate table [{0}].[dbo].[Incident]", Schema);
                    if (Execute(text, true, out RetVal))
                    {
                        DropNamedTableIfUnused();
                    }
                    break;
                case Database.Delete.NamedPeriod:
                    //
                    id = GetNamedPeriodPk((string)Parameter1);
                    //
                    if (id != -1)
                    {
                        // The same order as for deployment rules: elements first, then the period
                        // only after the element delete succeeded. RetVal counts the elements.
                        if (Execute(string.Format("delete [{0}].[dbo].[NamedPeriodElement] where NamedPeriodId = {1}", Schema, id), true, out RetVal))
                        {
                            int rf;
                            Execute(string.Format("delete [{0}].[dbo].[NamedPeriod] where NamedPeriodId = {1}", Schema, id), true, out rf);
                        }
                    }
                    break;
                case Database.Delete.Predict_Status:
                    Execute(string.Format("delete [{0}].[dbo].[Predict_Status] where Prediction_Table = '{1}'", Schema, EscapeLiteral((string) Parameter1)), true, out RetVal);
                    break;
                case Database.Delete.PrioritisationRule:
                    text = string.Format("delete from [{0}].[dbo].[PrioritisationRule] where PrioritisationPk = {1}", Schema, Convert.ToInt32(Parameter1));
                    Execute(text, true, out RetVal);
                    break;
                case Database.Delete.PrioritisationRuleElements:
                    text = string.Format("delete from [{0}].[dbo].[PrioritisationRuleElement] where PrioritisationPk = {1}", Schema, Convert.ToInt32(Parameter1));
                    Execute(text, true, out RetVal);
                    break;
                case Database.Delete.Shift_By_Id:
                    int id_no = Convert.ToInt32(Parameter1);
                    // Both deletes share a transaction, so a shift is never left half removed.
                    // Success returns 0, and failure rolls back and returns -1.
                    TransactionStart();

                    // The && stops at the first failed delete, so the element delete runs only if
                    // the shift delete succeeded.
                    if (ExecuteCommand(string.Format("delete from [{0}].[dbo].[Shift] where ShiftId = {1}", Schema, id_no)) == true &&
                            ExecuteCommand(string.Format("delete from [{0}].[dbo].[ShiftElement] where ShiftId = {1}", Schema, id_no)) == true)
                    {
                        RetVal = 0;
                        TransactionCommit();
                    }
                    else
                    {
                        TransactionRollBack();
                    }
                    break;
                case Database.Delete.ShiftElements:
                    id_no = Convert.ToInt32(Parameter1);
                    Execute(string.Format("delete from [{0}].[dbo].[ShiftElement] where ShiftId = {1}", Schema, id_no), true, out RetVal);
                    break;
                case Database.Delete.VehicleClassResourcedBy:
                    text = string.Format("truncate table [{0}].[dbo].[VehicleClassResourcedBy]", Schema);
                    Execute(text, true, out RetVal);
                    break;
                case Database.Delete.VehicleIncidentAssociationTable:
                    text = string.Format("truncate table [{0}].[dbo].[VehicleIncidentAssociation]", Schema);
                    Execute(text, true, out RetVal);
                    break;
                default:
                    throw new Exception(string.Format(MSG_DeleteThing, Delete.ToString()));
            }

            return RetVal;
        }

        //
        private int DropNamedTableIfUnused()
        {
            int num_rows = 0;
            //
            if (this.Count(Database.Count.Incidents, "", "") == 0 && this.Count(Database.Count.NamedTable, "VehicleClassResourcedBy", "") == 0)
            {
                Execute(string.Format("drop table if exists [{0}].[dbo].[Unnamed]", Schema), true, out num_rows);
            }
            //
            return num_rows;
        }

        //
        public override bool CommandOnOpen(Update Update, object Parameter1)
        {
            bool RetVal = false;

            try
            {
                lastError = null;

                // The shared command object is reused with new text. Unlike ExecuteScalarQuery,
                // this neither opens nor closes the connection.
                command.CommandText = this.BuildUpdateWithValue(Update, Parameter1);

                command.ExecuteNonQuery();
                //
                RetVal = true;
            }
            catch (System.Exception e)
            {
                // On failure, lastError describes the SQL text and the error, and the method
                // returns false.
                lastError = DescribeError(command.CommandText, e);
            }
            return RetVal;
        }

        //
        public override void IncidentTableSpatialIndex(bool MakeIndex)
        {
            //
            if (MakeIndex == true)
            {
                // Making the index refreshes the incident table's spatial data, and otherwise the
                // spatial index is dropped, both on the shared geometry field.
                RefreshSpatialTable(modeller_defaults.INCIDENT_TABLE_NAME, DbGeneric.GEOM_FIELD_NAME);
            }
            else
            {
                DropSpatialIndex(modeller_defaults.INCIDENT_TABLE_NAME, DbGeneric.GEOM_FIELD_NAME);
            }
        }
        //
        public override void CoverRequestAddSet(string CoverRequestTable, double TimeOfRequest, string BaseToCover, double BaseX, double BaseY, int SupplyAfter)
        {
            //
            double minus_2 = TimeOfRequest + (((double)SupplyAfter) / 1440);
            // The stored time is TimeOfRequest plus SupplyAfter/1440, minus 2. For example,
            // 45000.25 with SupplyAfter 720 is stored as 45000.25 + 0.5 - 2 = 44998.75.
            // SupplyAfter itself is also stored as given.
            minus_2 -= 2.0;

            string query = string.Format("insert into [{0}].[dbo].[{1}] ([TimeOfRequest], [BaseToCover], [BaseX], [BaseY], [SupplyAfter]) values ({2}, '{3}', {4}, {5}, {6});"
                                                                                                , Schema, CoverRequestTable, minus_2, EscapeLiteral(BaseToCover), BaseX, BaseY, SupplyAfter);
            //
            int num_rows;
            Execute(query, true, out num_rows);
        }
        //
        public override void CoverRequestAddUnSet(string CoverRequestTable, double TimeOfRequest, string VehicleId)
        {
            //
            double minus_2 = TimeOfRequest - 2.0;

            // Every row for this vehicle gets the shifted time, and the row count is ignored.
            string query = string.Format("update [{0}].[dbo].[{1}] set [TimeOfRequest] = {2} where [VehicleId] = '{3}'", Schema, CoverRequestTable, minus_2, EscapeLiteral(VehicleId));
            //
            int num_rows;
            Execute(query, true, out num_rows);
        }

        //
        public override void CoverEventOutputAssign(string MC_table, double TimeOfRequest, string VehicleId, string HomeBase, string BaseToCover, int SupplyAfter)
        {
            // Times are shifted by -2 here as in the cover request methods. Failures only reach
            // lastError through ExecuteCommand.
            double minus_2 = TimeOfRequest - 2.0;

            string query = string.Format("insert into [{0}].[dbo].[{1}] ([TimeOfDeployment], [VehicleId], [HomeBase], [BaseToCover], [SupplyAfter]) values ({2}, '{3}', '{4}', '{5}', {6});"
                                                                                                , Schema, MC_table, minus_2, EscapeLiteral(VehicleId), EscapeLiteral(HomeBase), EscapeLiteral(BaseToCover), SupplyAfter);
            //
            ExecuteCommand(query);
        }

        //
        public override void CoverEventOutputReleased(string MC_table, double TimeOfRequest, string VehicleId)
        {
            double minus_2 = TimeOfRequest - 2.0;

            // Every row for the vehicle gets the same shifted release time.
            string query = string.Format("update [{0}].[dbo].[{1}] set [TimeOfRelease] = {2} where [VehicleId] = '{3}'", Schema, MC_table, minus_2, EscapeLiteral(VehicleId));
            //
            ExecuteCommand(query);
        }

        //
        public override void CoverEventOutputNoneAvailable(string MC_table, double TimeOfRequest, string BaseToCover, int SupplyAfter)
        {
            double minus_2 = TimeOfRequest - 2.0;

            string query = string.Format("insert into [{0}].[dbo].[{1}] ([TimeOfNoneAvailable], [BaseToCover], [SupplyAfter]) values ({2}, '{3}', {4});"
                                                                                                , Schema, MC_table, minus_2, EscapeLiteral(BaseToCover), SupplyAfter);
            //
            ExecuteCommand(query);
        }

        //
        private bool ExecuteCommand(string query)
        {
            bool RetVal = false;
            // This reuses the shared non-query command, so it runs under whatever connection and
            // transaction state that command already has.
            nonQueryCommand.CommandText = query;

            try
            {
                lastError = null;
                nonQueryCommand.ExecuteNonQuery();
                RetVal = true;
            }
            catch (System.Exception e)
            {
                lastError = DescribeError(query, e);
            }
            return RetVal;

        }

        //
        private static string EscapeLiteral(string value)
        {
            // Null becomes empty, and single quotes are doubled for use inside a quoted SQL
            // literal, so it's becomes it''s.
            return (value ?? string.Empty).Replace("'", "''");
        }

        //
        //
        public override void InsertShiftElement(int shiftId, string dayName, int dayNo, DateTime startTime, DateTime endTime, double reactionTime, int availability)
        {
            // A non-blank day name writes the DayName column. Otherwise dayNo goes into DayNumber.
            bool aDayNameIsPres = !(string.IsNullOrWhiteSpace(dayName));
            //
            StringBuilder sb = new StringBuilder();

            if (aDayNameIsPres)
            {
                sb.AppendFormat("insert into [{0}].[dbo].[ShiftElement] (AdditionalReactionTime, ShiftId, StartTime, EndTime, DayName, StaffingLevelId) ", Schema);
                // Times are stored as OLE Automation values minus 2, so a DateTime whose OA value
                // is 0.5 is stored as -1.5. The availability argument goes into StaffingLevelId.
                sb.AppendFormat("values ({0}, {1}, {2}, {3}, '{4}', {5})"
                                                                                                , reactionTime, shiftId
                                                                                                , startTime.ToOADate() - 2.0
                                                                                                , endTime.ToOADate() - 2.0, EscapeLiteral(dayName), availability);
            }
            else
            {
                sb.AppendFormat("insert into [{0}].[dbo].[ShiftElement] (AdditionalReactionTime, ShiftId, StartTime, EndTime, DayNumber, StaffingLevelId) ", Schema);
                sb.AppendFormat("values ({0}, {1}, {2}, {3}, {4}, {5})"
                                                                                                , reactionTime, shiftId
                                                                                                , startTime.ToOADate() - 2.0
                                                                                                , endTime.ToOADate() - 2.0, dayNo, availability);

            }
            int num_rows;
            this.Execute(sb.ToString(), true, out num_rows);
        }

        //
        public override int InsertShiftName(string ShiftName, string ShiftComment, int ShiftType, int ShiftNumDays = 0, DateTime ShiftDay1 = new DateTime())
        {
            int RetVal = -1;
            //
            StringBuilder sb = new StringBuilder();
            // The column list and the values list are built side by side, so each optional column
            // must be added in the same order to both.
            sb.AppendFormat("insert into [{0}].[dbo].[Shift] (Name", Schema);
            //
            if (string.IsNullOrWhiteSpace(ShiftComment) == false)
            {
                sb.Append(", Comment");
            }
            sb.Append(", ShiftType");
            // Only ShiftType 2 writes NumberOfDays and FirstDay. For other types, ShiftNumDays and
            // ShiftDay1 are ignored.
            if (ShiftType == 2)
            {
                sb.Append(", NumberOfDays, FirstDay");
            }
            sb.AppendFormat(") values ('{0}'", ShiftName.Replace("'", "''"));
            if (string.IsNullOrWhiteSpace(ShiftComment) == false)
            {
                sb.AppendFormat(", '{0}'", ShiftComment.Replace("'", "''"));
            }
            sb.AppendFormat(", {0}", ShiftType);
            if (ShiftType == 2)
            {
                sb.AppendFormat(", {0}, {1}", ShiftNumDays, DbFormatDate(ShiftDay1));
            }
            sb.Append(')');

            int num_rows;
            // The new key is found by looking the name up again. If several shifts share the name,
            // GetShiftPk takes the first row returned. A failed insert returns -1.
            if (this.Execute(sb.ToString(), false, out num_rows) == true)
            {
                RetVal = GetShiftPk(ShiftName);
            }
            //
            return RetVal;
        }

        //
        public override void InsertOotAvailabilityCheck(string MA_table, string VehicleId, double CheckTime, int VehicleAvailability, int CalculatedAvailability)
        {
            int Rf;
            // This overload passes 0.0, which is never written, because includeUntilTime is false.
            this.Execute(this.BuildOotAvailabilityCheckSql(false, MA_table, VehicleId, CheckTime, VehicleAvailability, CalculatedAvailability, 0.0), true, out Rf);
        }
        //
        public override void InsertOotAvailabilityCheck(string MA_table, string VehicleId, double CheckTime, int VehicleAvailability, int CalculatedAvailability, double UnavailableUntilTime)
        {
            int Rf;
            this.Execute(this.BuildOotAvailabilityCheckSql(true, MA_table, VehicleId, CheckTime, VehicleAvailability, CalculatedAvailability, UnavailableUntilTime), true, out Rf);
        }

        //
        private string BuildOotAvailabilityCheckSql(bool includeUntilTime, string MA_table, string VehicleId, double CheckTime, int VehicleAvailability, int CalculatedAvailability,
                                                                                 double UnavailableUntilTime)
        {
            StringBuilder sb = new StringBuilder();
            //
            sb.AppendFormat("insert into [{0}].[dbo].[{1}] (VehicleId, CheckTime, VehicleAvailability, CalculatedAvailability", Schema, MA_table);
            // The optional column and its value are both keyed on the same flag, so the column
            // list and the values stay in step.
            if (includeUntilTime == true)
            {
                sb.Append(", UnavailableUntilTime");
            }

            sb.AppendFormat(") values ('{0}', {1}, {2}, {3}", EscapeLiteral(VehicleId), CheckTime, VehicleAvailability, CalculatedAvailability);

            if (includeUntilTime == true)
            {
                sb.AppendFormat(", {0}", UnavailableUntilTime);
            }

            sb.AppendFormat(")");
            //
            return sb.ToString();
        }

        //
        public override void InsertIncidentVehicleMapping(string VehicleClass, string OriginalIncidentType, string MustAccompany, string Qualifier, string Para1, string NamedPeriod, string GenPurpText = "")
        {
            StringBuilder sb1 = new StringBuilder();
            StringBuilder sb2 = new StringBuilder();

            sb1.AppendFormat("INSERT INTO [{0}].[dbo].[IncidentVehicleMapping] (VehicleClassId, OriginalIncidentType", Schema);
            // The class key comes from GetVehicleClassPk rather than the exact lookup.
            // OriginalIncidentType is always written.
            sb2.AppendFormat(" VALUES ({0}, '{1}'", GetVehicleClassPk(VehicleClass), EscapeLiteral(OriginalIncidentType));
            //
            //  Optional data - only written if strings are present
            //
            if (string.IsNullOrWhiteSpace(MustAccompany) == false)
            {
                // MustAccompanyVehicle, Qualifier and Para1 are written together, and only when
                // MustAccompany is non-blank.
                sb1.Append(", MustAccompanyVehicle, Qualifier, Para1");

                // A MustAccompany equal to GenPurpText writes null. With the default empty
                // GenPurpText this never matches, because blank values do not reach here.
                if (MustAccompany == GenPurpText)
                {
                    sb2.Append(", null");
                }
                else
                {
                    // The accompanying class key is written as a quoted literal.
                    sb2.AppendFormat(", '{0}'", GetVehicleClassPk(MustAccompany));
                }
                sb2.Append(string.Format(", '{0}', '{1}'", EscapeLiteral(Qualifier), EscapeLiteral(Para1)));
            }

            // NamedPeriod is added only when non-blank, after any accompany columns, matching its
            // place in the values list.
            if (string.IsNullOrWhiteSpace(NamedPeriod) == false)
            {
                sb1.Append(", NamedPeriod");
                sb2.Append(string.Format(", '{0}'", EscapeLiteral(NamedPeriod)));
            }
            //
            sb1.Append(')');
            sb2.Append(')');
            //
            int aNumRows;
            Execute(sb1.ToString() + sb2.ToString(), true, out aNumRows);
        }

        //
        public override bool InsertPrioritisationRule(string Name, string Comment, double Limit)
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendFormat("INSERT INTO [{0}].[dbo].[PrioritisationRule] (Name, Limit", Schema);
            //
            if (string.IsNullOrWhiteSpace(Comment) == false)
            {
                sb.Append(", Comment");
            }
            // Comment is written only when non-blank. Name is not null-guarded, so a null name
            // throws at Replace.
            sb.AppendFormat(") VALUES ('{0}', {1}", Name.Replace("'", "''"), Limit);

            if (string.IsNullOrWhiteSpace(Comment) == false)
            {
                sb.AppendFormat(", '{0}'", Comment.Replace("'", "''"));
            }

            sb.Append(')');

            int num_rows;
            return Execute(sb.ToString(), true, out num_rows);
        }

        //
        public override void InsertPrioritisationElement(int RulesetPk, string AppliesScope, string AppliesTo)
        {
            // The scope and target are escaped. RulesetPk is written as a plain number, and the
            // Execute result is ignored.
            string query = string.Format("INSERT INTO [{0}].[dbo].[PrioritisationRuleElement] (PrioritisationPk, AppliesScope, AppliesTo)"
                                                                                        + " VALUES ({1}, '{2}', '{3}')", Schema, RulesetPk, EscapeLiteral(AppliesScope), EscapeLiteral(AppliesTo));
            int num_rows;
            this.Execute(query, true, out num_rows);
        }

    }//    public class DbSqlServer : DbGeneric
}//namespace Talbenor.WorkloadModeller.Database

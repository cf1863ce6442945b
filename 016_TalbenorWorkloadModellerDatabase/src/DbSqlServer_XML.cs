/*
 * Creates, drops and refreshes a set of workload tables in a SQL Server schema, and imports data
 * files into them. CreateWorkloadModellerTables makes sure the schema exists, calls
 * DropWorkloadTables to clear earlier tables, then creates each table in turn. After a table is
 * created it runs extra per-table statements through ExecuteSchemaQuery and, for MO,
 * UpdateSpatialBounds. Each step reports through OnRaiseWmDbEvent with a ProgressChangedEventArgs:
 * a positive value counts the tables created so far, and -1 carries error or status text. Most SQL
 * text comes from StringLookup.Get by numeric key and is filled with Schema and the table name
 * through String.Format. LoadDataFromFile picks an import path by file extension, and
 * ImportFromXml passes one loaded XmlDocument through a fixed sequence of import calls.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.ComponentModel;
using System.Xml;
using System.Data;
using System.IO;

using Common = Talbenor.WorkloadModeller.Utilities.Common;

namespace Talbenor.WorkloadModeller.Database
{
    public partial class DbSqlServer : DbGeneric
    {

        /// <summary>
        /// Builds every workload table from scratch and returns whether the checked statements
        /// succeeded. A failed table does not stop the run: the failure is reported, success is
        /// cleared, and the remaining tables are still attempted. So a caller can get false while
        /// most tables exist, and should read the -1 events to learn which ones failed.
        /// </summary>
        public bool CreateWorkloadModellerTables()
        {
            // Starts true and is set to false when a checked CREATE or index statement fails.
            // Nothing sets it back to true, so one failure anywhere makes the final result false.
            bool success = true;

            // Reused by every block below; each block assigns it before its exists check, CREATE,
            // extra schema statements and progress message, so the message always names the table
            // just handled.
            string tableName = null;
            int rowsEffected = 0;

            #region Check for schema and create if not exists

            // CREATE SCHEMA must be the only statement in its batch on SQL Server, so it is
            // wrapped in EXEC to sit inside the IF NOT EXISTS guard. If this guard statement
            // fails, control jumps to the final else, and no table is dropped or created.
            if(ExecuteNonQuery(String.Format("IF NOT EXISTS (SELECT * FROM sys.schemas WHERE name = '{0}') EXEC(N'CREATE SCHEMA {0}')", Schema), false, out rowsEffected))
            {
                // Clears the tables of an earlier install before any CREATE runs, so each CREATE
                // TABLE below normally starts without a table of the same name. DropWorkloadTables
                // catches its own exceptions, so a failed drop surfaces here only as a later
                // CREATE failure.
                DropWorkloadTables();

                // Counts only tables created successfully, so the value in a success event is a
                // running count, not the position of the table. Example: if ART fails and
                // ARTMatches succeeds, ARTMatches reports 1.
                int progress = 0;
                #region ART

                // The ART, ARTMatches, RST, SST and MO blocks write their CREATE text inline,
                // while most other blocks take both the table name and the CREATE text from
                // StringLookup.Get.
                tableName = "ART";

                // The result of the QueryTableExists statement is not checked; only the CREATE on
                // the next line decides success and progress for this table.
                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                // The identity column takes its name from the {1} placeholder. Example: with
                // Schema "wm" the statement becomes CREATE TABLE wm.ART (ARTID int NOT NULL
                // IDENTITY(1,1) PRIMARY KEY, ...). MeasureAsPercentage defaults to 0 for rows that
                // leave it out.
                if(ExecuteNonQuery(String.Format("CREATE TABLE {0}.{1} ({1}ID int NOT NULL IDENTITY(1,1) PRIMARY KEY, [Code] varchar(50) NULL, [Name] varchar(128) NULL, [MeasureAsPercentage] Bit DEFAULT 0  NULL, [MaximumDuration] int NULL)", Schema, tableName), false, out rowsEffected))
                {
                    // The prefix increment raises the counter before the event is built, so the
                    // first table to succeed reports 1, not 0.
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                }
                else
                {
                    success = false;
                    // Uses -1 instead of the counter so that listeners can tell an error from
                    // progress. The text comes from lastError, which ExecuteNonQuery leaves
                    // behind.
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }
                #endregion

                #region ARTMatches

                tableName = "ARTMatches";

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                // These columns match the CREATE statement used later for the table whose name
                // comes from key 579744080, so the two tables share a layout.
                if(ExecuteNonQuery(String.Format("CREATE TABLE {0}.{1} ({1}ID int NOT NULL IDENTITY(1,1) PRIMARY KEY, [ObjectCode] varchar(50)NULL, [ARTCode] varchar(50) NULL, [Percentage] int NULL)", Schema, tableName), false, out rowsEffected))
                {
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }

                #endregion

                #region RST

                tableName = "RST";

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                // The identity column is written out as RSTID rather than through {1}ID. Because
                // tableName is "RST", the result is the same as the pattern the other blocks use.
                if(ExecuteNonQuery(String.Format("CREATE TABLE {0}.{1} (RSTID int NOT NULL IDENTITY(1,1) PRIMARY KEY, [Name] varchar(150), [Code] varchar(50) NULL)", Schema, "RST"), false, out rowsEffected))
                {
                    // Runs only after the CREATE succeeds. The bool returned by ExecuteSchemaQuery
                    // is ignored here, as it is at every call in this method, so a failed extra
                    // statement changes neither success nor progress.
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579770353));
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }
                #endregion

                #region SST

                tableName = "SST";

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                // Rows that leave the flags out take the column defaults: the three enabled flags
                // and DurationFromHours default to 1, the other DurationFrom flags to 0, and the
                // static durations, styles and intervals to 0.
                if(ExecuteNonQuery(String.Format("CREATE TABLE {0}.{1} ({1}ID int NOT NULL IDENTITY(1,1) PRIMARY KEY, [Name] varchar(128) NULL, [Measure] varchar(4) NULL, [Code] varchar(50) NULL, [StaticMeasureValue] float NULL, [WorkBeforeDelaysEnabled] bit NULL DEFAULT 1, [WorkAfterDelaysEnabled] bit NULL DEFAULT 1, [RepeatDurationMatchesEnabled] bit NULL DEFAULT 1, [DurationFromHours] bit NULL DEFAULT 1, [DurationFromMinutes] bit NULL DEFAULT 0, [DurationFromSeconds] bit NULL DEFAULT 0, [DurationFromDays] bit NULL DEFAULT 0, [DurationFromWeeks] bit NULL DEFAULT 0, [DurationFromMeasure] bit NULL DEFAULT 0, [StaticDurationEnabled] bit NULL DEFAULT 0, [StaticDurationHours] int NULL DEFAULT 0, [StaticDurationMinutes] int NULL DEFAULT 0, [StaticDurationSeconds] int NULL DEFAULT 0, [StaticDurationDays] int NULL DEFAULT 0, [StaticDurationWeeks] int NULL DEFAULT 0, [ResourcePriority] bit NULL DEFAULT 0,  [PopulationStyle] int NULL DEFAULT 0, [GroupingStyle] int NULL DEFAULT 0, [TaskConstraintInterval] int NULL DEFAULT 0, [TaskConstraintEnabled] bit NULL DEFAULT 0, [TaskConstraintStyle] int NULL DEFAULT 0, [ResourceConstraintInterval] int NULL DEFAULT 0, [ResourceConstraintEnabled] bit NULL DEFAULT 0, [ResourceConstraintStyle] int NULL DEFAULT 0,[LinkedSSTCode] varchar(50) NULL )", Schema, tableName), false, out rowsEffected))
                {
                    // Five extra schema statements run in sequence against SST, each formatted
                    // with a different looked-up column argument. A failure in one does not stop
                    // the next.
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579838174));
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579838157));
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579772356));
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579771954));
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579750286));
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }
                #endregion

                // From here on the table name is taken from StringLookup.Get as well, and the same
                // key appears in the list in DropWorkloadTables, so create and drop use the same
                // name.
                tableName = StringLookup.Get(579845950);

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                // The looked-up CREATE text is formatted with {0} as Schema and {1} as the table
                // name, the same placeholders as the inline statements above.
                if(ExecuteNonQuery(String.Format(StringLookup.Get(579845915), Schema, tableName), false, out rowsEffected))
                {
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }

                tableName = StringLookup.Get(579846097);

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                if(ExecuteNonQuery(String.Format(StringLookup.Get(579845681), Schema, tableName), false, out rowsEffected))
                {
                    // Key 579845837 is also passed for the table created at the 579842803 block,
                    // so the same column argument is applied to both tables.
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579845837));
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579845433));
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579845420));
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579845407));
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }

                tableName = StringLookup.Get(579763012);

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                if(ExecuteNonQuery(String.Format(StringLookup.Get(579845489), Schema, tableName), false, out rowsEffected))
                {
                    // Key 579845179 is also used for the table from key 579761326, so both tables
                    // receive the same extra statement.
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579845179));
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }

                tableName = StringLookup.Get(579768247);

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                if(ExecuteNonQuery(String.Format(StringLookup.Get(579845161), Schema, tableName), false, out rowsEffected))
                {
                    // Twelve extra schema statements follow for this table, each run only because
                    // the CREATE succeeded, and each unchecked.
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579772371));
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579744418));
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579772016));
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579772031));
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579772015));
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579771970));
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579772081));
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579772073));
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579772060));
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579772047));
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579772135));
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579772122));
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }

                // Like most blocks, this one runs no extra schema statements: create, then report.
                tableName = StringLookup.Get(579757791);

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                if(ExecuteNonQuery(String.Format(StringLookup.Get(579844986), Schema, tableName), false, out rowsEffected))
                {
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }

                #region MO

                tableName = "MO";

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                // MO holds a GEOMETRY column named Geometry. GeoType defaults to 0. Unlike the
                // other inline tables, Code here is VARCHAR(128).
                if(ExecuteNonQuery(String.Format("CREATE TABLE {0}.{1} ({1}ID INT NOT NULL IDENTITY(1,1) PRIMARY KEY,[SST_Code] VARCHAR(50) NULL,[Name] VARCHAR(128) NULL,[Type] INT NULL, [GeoType] INT DEFAULT 0, [Active] BIT NULL,[AssignmentType] INT NULL,[Code] VARCHAR(128) NULL,[Geometry] GEOMETRY)", Schema, tableName), false, out rowsEffected))
                {
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579771937));
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579770742));
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579844586));
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579844565));
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579844553));
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579844158));
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579771925));
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579844113));
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579756704));
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579763913));
                    // Runs after all ten extra schema statements for MO. It uses the same
                    // "Geometry" column name that SpatialRefresh later passes, and its bool result
                    // is ignored.
                    UpdateSpatialBounds(tableName, "Geometry");
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }

                #endregion

                tableName = StringLookup.Get(579765581);

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                if(ExecuteNonQuery(String.Format(StringLookup.Get(579844217), Schema, tableName), false, out rowsEffected))
                {
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }

                tableName = StringLookup.Get(579757132);

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                // This block and several later ones report the table as created before running
                // their index statement. A failed index therefore yields a success event followed
                // by a -1 event for the same table.
                if(ExecuteNonQuery(String.Format(StringLookup.Get(579844338), Schema, tableName), false, out rowsEffected))
                {
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579757226));
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                    // Indexes
                    if(!ExecuteNonQuery(String.Format(StringLookup.Get(579843942), Schema), false, out rowsEffected))
                    {
                        success = false;
                        OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                    }
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }

                tableName = StringLookup.Get(579756765);

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                if(ExecuteNonQuery(String.Format(StringLookup.Get(579843986), Schema, tableName), false, out rowsEffected))
                {
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }

                tableName = StringLookup.Get(579756436);

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                // The blocks from here follow the plain pattern: unchecked exists statement,
                // checked CREATE, then one success or -1 event.
                if(ExecuteNonQuery(String.Format(StringLookup.Get(579843607), Schema, tableName), false, out rowsEffected))
                {
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }

                tableName = StringLookup.Get(579756242);

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                if(ExecuteNonQuery(String.Format(StringLookup.Get(579843753), Schema, tableName), false, out rowsEffected))
                {
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }

                tableName = StringLookup.Get(579764128);

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                if(ExecuteNonQuery(String.Format(StringLookup.Get(579843332), Schema, tableName), false, out rowsEffected))
                {
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }

                tableName = StringLookup.Get(579756149);

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                if(ExecuteNonQuery(String.Format(StringLookup.Get(579843541), Schema, tableName), false, out rowsEffected))
                {
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }

                tableName = StringLookup.Get(579843175);

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                if(ExecuteNonQuery(String.Format(StringLookup.Get(579843140), Schema, tableName), false, out rowsEffected))
                {
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }

                tableName = StringLookup.Get(579763627);

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                if(ExecuteNonQuery(String.Format(StringLookup.Get(579842901), Schema, tableName), false, out rowsEffected))
                {
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }

                tableName = StringLookup.Get(579761746);

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                if(ExecuteNonQuery(String.Format(StringLookup.Get(579842599), Schema, tableName), false, out rowsEffected))
                {
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }

                tableName = StringLookup.Get(579842803);

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                // Three extra statements follow; the first reuses key 579845837, which the
                // 579846097 table also received.
                if(ExecuteNonQuery(String.Format(StringLookup.Get(579842775), Schema, tableName), false, out rowsEffected))
                {
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579845837));
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579842467));
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579842453));
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }

                tableName = StringLookup.Get(579761326);

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                if(ExecuteNonQuery(String.Format(StringLookup.Get(579842437), Schema, tableName), false, out rowsEffected))
                {
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579845179));
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }

                tableName = StringLookup.Get(579744080);

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                // The CREATE text is inline, with the same columns as ARTMatches; only the table
                // name comes from StringLookup.Get.
                if(ExecuteNonQuery(String.Format("CREATE TABLE {0}.{1} ({1}ID int NOT NULL IDENTITY(1,1) PRIMARY KEY, [ObjectCode] varchar(50)NULL, [ARTCode] varchar(50) NULL, [Percentage] int NULL)", Schema, tableName), false, out rowsEffected))
                {
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }

                tableName = StringLookup.Get(579757580);

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                if(ExecuteNonQuery(String.Format(StringLookup.Get(579842227), Schema, tableName), false, out rowsEffected))
                {
                    // Key 579770321 is used only here in this method. Like the other extra
                    // statements, it is skipped when the CREATE fails.
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579770321));
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }

                tableName = StringLookup.Get(579757892);

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                if(ExecuteNonQuery(String.Format(StringLookup.Get(579833783), Schema, tableName), false, out rowsEffected))
                {
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }

                // Creates further tables through EnsureDualStaffingTables with false as its
                // argument. A false return only raises a -1 event with a fixed message; it does
                // not clear success or change progress.
                if(!EnsureDualStaffingTables(false))
                {
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, "Synchro Modeller tables created, failed with errors."));
                }

                tableName = StringLookup.Get(579833509);

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                if(ExecuteNonQuery(String.Format(StringLookup.Get(579833502), Schema, tableName), false, out rowsEffected))
                {
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                    // Indexes
                    if(!ExecuteNonQuery(String.Format(StringLookup.Get(579833275), Schema), false, out rowsEffected))
                    {
                        success = false;
                        OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                    }
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }

                tableName = StringLookup.Get(579744075);

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                // A plain create-and-report block with both name and statement from
                // StringLookup.Get.
                if(ExecuteNonQuery(String.Format(StringLookup.Get(579832833), Schema, tableName), false, out rowsEffected))
                {
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }

                tableName = StringLookup.Get(579758311);

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                if(ExecuteNonQuery(String.Format(StringLookup.Get(579832970), Schema, tableName), false, out rowsEffected))
                {
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                    // Passes four format arguments: Schema, the table name, a second looked-up
                    // string as {2}, and the integer 1 as {3}. It runs only after the CREATE
                    // succeeds, and a failure clears success.
                    if(!ExecuteNonQuery(String.Format(StringLookup.Get(579832697), Schema, tableName, StringLookup.Get(579765615), 1), false, out rowsEffected))
                    {
                        success = false;
                        OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                    }
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }

                #region MOAssignmentLogic

                // Handled differently from the other tables: no separate exists statement, and the
                // CREATE text drops the table itself first.
                tableName = "MOAssignmentLogic";

                // DropWorkloadTables lists MOAssignmentLogic, so the table is normally gone and
                // this block runs. If it survived, the whole block is skipped, with no event and
                // no change to success or progress.
                if(!TableExists(tableName))
                {
                    // DROP TABLE IF EXISTS and CREATE TABLE are sent as one batch. The table has
                    // one int AssignmentType column and five nullable bit flags.
                    if(ExecuteNonQuery(String.Format("DROP TABLE IF EXISTS {0}.{1}; CREATE TABLE {0}.{1} ({1}ID int NOT NULL IDENTITY(1,1) PRIMARY KEY,[AssignmentType] int NULL, [SST_Updated_OnClosedWorkFlowTransition] bit NULL,[SST_Updated_OnGenericStateTransition] bit NULL,[AutoAssign_OnMOChanges] bit NULL,[AutoAssign_WhenActivated] bit NULL, [TransferWorkAssignments_OnSSTChanges] bit NULL)", Schema, tableName), false, out rowsEffected))
                    {
                        OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                        // Two follow-up statements are each formatted with Schema only and checked
                        // separately, so the second still runs if the first fails.
                        if(!ExecuteNonQuery(String.Format(StringLookup.Get(579832382), Schema), false, out rowsEffected))
                        {
                            success = false;
                            OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                        }
                        if(!ExecuteNonQuery(String.Format(StringLookup.Get(579832422), Schema), false, out rowsEffected))
                        {
                            success = false;
                            OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                        }

                    }
                    else
                    {
                        success = false;
                        OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                    }
                }

                #endregion

                // This table and the next are created after MOAssignmentLogic, although
                // DropWorkloadTables lists them first.
                tableName = StringLookup.Get(579751748);

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                if(ExecuteNonQuery(String.Format(StringLookup.Get(579832494), Schema, tableName), false, out rowsEffected))
                {
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }

                tableName = StringLookup.Get(579751514);

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                if(ExecuteNonQuery(String.Format(StringLookup.Get(579832298), Schema, tableName), false, out rowsEffected))
                {
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }

                tableName = StringLookup.Get(579760623);

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                if(ExecuteNonQuery(String.Format(StringLookup.Get(579831586), Schema, tableName), false, out rowsEffected))
                {
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }

                tableName = StringLookup.Get(579757263);

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                // Creates the table for key 579757263 and reports the result through the same
                // event pattern.
                if(ExecuteNonQuery(String.Format(StringLookup.Get(579831783), Schema, tableName), false, out rowsEffected))
                {
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                }
                else
                {
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }

                tableName = StringLookup.Get(579761947);

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                if(ExecuteNonQuery(String.Format(StringLookup.Get(579831503), Schema, tableName), false, out rowsEffected))
                {
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }

                tableName = StringLookup.Get(579765072);

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                if(ExecuteNonQuery(String.Format(StringLookup.Get(579831185), Schema, tableName), false, out rowsEffected))
                {
                    // Two extra schema statements, run only if this CREATE succeeded.
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579772109));
                    ExecuteSchemaQuery(tableName, StringLookup.Get(579830921));
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }

                tableName = StringLookup.Get(579831012);

                ExecuteNonQuery(String.Format(QueryTableExists, Schema, tableName), false, out rowsEffected);
                // The last table. Its CREATE must succeed before either of its two index
                // statements runs.
                if(ExecuteNonQuery(String.Format(StringLookup.Get(579830995), Schema, tableName), false, out rowsEffected))
                {
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(++progress, string.Format("{0}.{1} table created successfully.", Schema, tableName)));

                    // Indexes

                    if(!ExecuteNonQuery(String.Format(StringLookup.Get(579830627), Schema), false, out rowsEffected))
                    {
                        success = false;
                        OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                    }
                    if(!ExecuteNonQuery(String.Format(StringLookup.Get(579830695), Schema), false, out rowsEffected))
                    {
                        success = false;
                        OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                    }
                }
                else
                {
                    success = false;
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                }
            }
            else
            {
                // Reached only when the schema guard statement fails. One -1 event is raised and
                // the method returns false without touching any table.
                success = false;
                OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
            }

            #endregion

            // False if any checked statement failed; per-table details were already sent as
            // events.
            return success;
        }

        /// <summary>
        /// Runs one looked-up statement formatted with Schema, then calls DropView for every name
        /// ListTableNames returns for an empty first argument and TableType.All. Any exception ends
        /// the method quietly and skips the remaining names.
        /// </summary>
        private void DropViews()
        {
            try
            {
                int rowsEffected;
                // Passes true as the second ExecuteNonQuery argument, where every call in
                // CreateWorkloadModellerTables passes false.
                ExecuteNonQuery(String.Format(StringLookup.Get(579830761), Schema), true, out rowsEffected);

                foreach (string name in ListTableNames("", TableType.All))
                    DropView(name);
            }
            catch (Exception)
            {
                // Supress exception as it may not be an exception really.
            }
        }

        /// <summary>
        /// Drops each table name that CreateWorkloadModellerTables creates directly, then any
        /// tables ListTableNames finds by type, then temporary objects. One try block covers all of
        /// it, so an exception stops every remaining drop, including CleanTemporaryObjects, and the
        /// caller goes on to its CREATE statements.
        /// </summary>
        private void DropWorkloadTables()
        {
            try
            {
                // Holds the same names, literal or by StringLookup key, that
                // CreateWorkloadModellerTables uses. A table added there must also be added here,
                // or the next rebuild will hit an existing table.
                List<string> tableNames = new List<string>() {
                    StringLookup.Get(579751748), StringLookup.Get(579751514), "ART", "ARTMatches", "RST", "SST",
                    StringLookup.Get(579845950), StringLookup.Get(579846097), StringLookup.Get(579763012), StringLookup.Get(579768247),
                    StringLookup.Get(579757791), "MO", StringLookup.Get(579765581), StringLookup.Get(579757132),
                    StringLookup.Get(579756765), StringLookup.Get(579756436), StringLookup.Get(579756242), StringLookup.Get(579764128),
                    StringLookup.Get(579756149), StringLookup.Get(579843175), StringLookup.Get(579763627), StringLookup.Get(579761746),
                    StringLookup.Get(579842803), StringLookup.Get(579761326), StringLookup.Get(579744080), StringLookup.Get(579757580),
                    StringLookup.Get(579757892), StringLookup.Get(579833509), StringLookup.Get(579744075), StringLookup.Get(579758311),
                    "MOAssignmentLogic", StringLookup.Get(579760623), StringLookup.Get(579757263), StringLookup.Get(579761947),
                    StringLookup.Get(579765072), StringLookup.Get(579831012)};
                // Names are dropped in list order. Any failure that DropTable reports without
                // throwing does not stop the loop.
                foreach(string name in tableNames)
                {
                    DropTable(name);
                }

                // Removes extra tables of these four types found through ListTableNames with
                // "Object_Types", which the fixed list above may not cover.
                DropTablesOfType(TableType.ART);
                DropTablesOfType(TableType.ARTMatches);
                DropTablesOfType(TableType.RST);
                DropTablesOfType(TableType.SST);

                // The same first argument that DropTablesOfType passes to ListTableNames.
                string strAList = "Object_Types";

                // For each MO-type table, drops the table itself and then the MA, MC and MR tables
                // built from the same suffix. Its companions are removed even when the MO table is
                // listed under a prefix this list does not know.
                foreach (string name in ListTableNames(strAList, TableType.MO))
                {
                    DropTable(name);
                    // The suffix comes from TableNameWithNoPrefix and is combined again with each
                    // companion type by PrefixedTableName.
                    string strSuffix = TableNameWithNoPrefix(name);
                    DropTable(PrefixedTableName(TableType.MA, strSuffix));
                    DropTable(PrefixedTableName(TableType.MC, strSuffix));
                    DropTable(PrefixedTableName(TableType.MR, strSuffix));
                }

                // Runs last and only if no earlier drop threw, since it sits inside the same try
                // block.
                CleanTemporaryObjects(false);
            }
            catch (Exception)
            {
                // Supress exception as it may not be an exception really.
            }
        }

        /// <summary>
        /// Drops every table ListTableNames reports for the given type under "Object_Types". It has
        /// no try block of its own, so an exception goes to the caller, which in DropWorkloadTables
        /// ends the whole drop pass.
        /// </summary>
        private void DropTablesOfType(TableType tableType)
        {
            foreach (string name in ListTableNames("Object_Types", tableType))
                DropTable(name);
        }

        /// <summary>
        /// Formats the looked-up statement with {0} as Schema, {1} as the table name and {2} as the
        /// column argument, then returns whether it ran. The callers shown here ignore that result.
        /// </summary>
        private bool ExecuteSchemaQuery(string tableName, string columnName)
        {
            int rowsEffected;
            return ExecuteNonQuery(String.Format(StringLookup.Get(579830369), Schema, tableName, columnName), false, out rowsEffected);
        }

        /// <summary>
        /// Reads the extent of the geometry column and runs a follow-up statement that takes the
        /// bounds as whole numbers. When no extent can be read, the fixed defaults below are used
        /// instead.
        /// </summary>
        private bool UpdateSpatialBounds(string tableName, string geometryColumnName)
        {
            DataTable bounds;
            // Defaults used when the bounds query returns null or a DBNull first cell, for example
            // on a table that has just been created.
            double minX = 0d;
            double minY = 0d;
            double maxX = 699999d;
            double maxY = 1.499999e+06;

            // The result is expected to hold one row whose first four columns are minX, minY, maxX
            // and maxY in that order.
            bounds = ExecuteQuery(String.Format(StringLookup.Get(579830455), Schema, tableName, geometryColumnName));
            // Only the first cell is tested for DBNull; once it holds a value, the other three are
            // assumed to hold values too. Each cell is unboxed with a (double) cast, so the
            // columns must come back as double or the cast throws InvalidCastException.
            if (bounds != null && bounds.Rows[0][0] != DBNull.Value)
            {
                minX = (double)bounds.Rows[0][0];
                minY = (double)bounds.Rows[0][1];
                maxX = (double)bounds.Rows[0][2];
                maxY = (double)bounds.Rows[0][3];
            }

            int rowsEffected;
            // The bounds are truncated to int and the maxima are raised by 1 so that truncation
            // cannot cut off the upper edge. Example: minX 12.7, minY 5.2, maxX 650000.4 and maxY
            // 1200000.9 become 12, 5, 650001 and 1200001; the defaults become 0, 0, 700000 and
            // 1500000.
            return ExecuteNonQuery(String.Format(StringLookup.Get(579830200), Schema, tableName, geometryColumnName, (int)minX, (int)minY, (int)maxX + 1, (int)maxY + 1), false, out rowsEffected);
        }

        public override void SpatialRefresh(string TableName)
        {
            // Always uses the "Geometry" column, the name the MO table is created with.
            RefreshSpatialTable(TableName, "Geometry");
        }

        /// <summary>
        /// Drops the existing spatial index first, then runs a statement on the schema-qualified
        /// table and column. Only when that statement succeeds does it run a third statement built
        /// from Schema, the table and the column. The third result is not checked, and nothing is
        /// returned.
        /// </summary>
        private void RefreshSpatialTable(string tableName, string geometryColumnName)
        {
            DropSpatialIndex(tableName, geometryColumnName);
            // The qualified name is built from a looked-up format with Schema and the table, and
            // DropSpatialIndex builds it the same way.
            string qualifiedName = String.Format(StringLookup.Get(579829813), Schema, tableName);
            int rowsEffected;
            if (ExecuteNonQuery(String.Format(StringLookup.Get(579829797), qualifiedName, geometryColumnName), false, out rowsEffected))
            {
                int indexRowsEffected;
                ExecuteNonQuery(String.Format(StringLookup.Get(579829943), Schema, tableName, geometryColumnName), false, out indexRowsEffected);
            }
        }

        /// <summary>
        /// Looks up indexes on the qualified table and drops only the one named in the first row,
        /// first column. Further rows are ignored, and when the query returns no rows nothing is
        /// dropped.
        /// </summary>
        private void DropSpatialIndex(string tableName, string geometryColumnName)
        {
            string qualifiedName = String.Format(StringLookup.Get(579829813), Schema, tableName);
            DataTable indexes = ExecuteQuery(String.Format(StringLookup.Get(579837752), qualifiedName));
            // Rows.Count is read directly, so ExecuteQuery must return a table rather than null
            // here.
            if (indexes.Rows.Count > 0)
            {
                string indexName = indexes.Rows[0][0].ToString();
                int rowsEffected;
                // The index name and the qualified table fill placeholders {0} and {1}; the result
                // of the drop is not checked.
                ExecuteNonQuery(String.Format(StringLookup.Get(579837782), indexName, qualifiedName), false, out rowsEffected);
            }
        }

        /// <summary>
        /// Picks the import path by extension and returns silently on a blank name, a missing file
        /// or an extension other than .xml or .json. Nothing is returned, so a skipped file cannot
        /// be told from an import that finished.
        /// </summary>
        public void LoadDataFromFile(string FileName)
        {
            if (string.IsNullOrWhiteSpace(FileName)) { return; }

            if (!(File.Exists(FileName))) { return; }

            // The extension is lowercased, so "Data.XML" matches ".xml"; the comparisons expect
            // the leading dot.
            string ext = FileUtilities.GetFileExtensionFromFullPath(FileName).ToLower();
            // An .xml file goes to ImportFromXml and returns at once. A .json file falls through
            // past this block to ImportFromDatabase. Example: "Data.Json" gives ".json" and
            // reaches the last two lines.
            if (ext != ".xml")
            {
                if (ext != ".json")
                {
                    return;
                }
            }
            else
            {
                // The status event uses -1 like the error events, so it sends text only and does
                // not move the progress count.
                OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, "Importing data from JSON base file...this could take some time. Please wait..."));
                ImportFromXml(FileName);
                return;
            }

            // The message names the file by its short name, taken from the full path by
            // Common.GetFileNameFromFullPath.
            OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, string.Format("Importing data from {0}...this could take some time. Please wait...", Talbenor.WorkloadModeller.Utilities.Common.GetFileNameFromFullPath(FileName))));
            ImportFromDatabase(FileName);
        }

        /// <summary>
        /// Validates the file, loads it whole into memory as an XmlDocument, and passes that same
        /// document to eight import calls in a fixed order. Each call returns a count, and a
        /// message is raised only when that count is above zero.
        /// </summary>
        private void ImportFromXml(string fileName)
        {
            // A file that fails ValidateXmlFile is skipped with no event, so the caller sees no
            // sign that nothing was imported.
            if (!ValidateXmlFile(fileName))
                return;

            XmlDocument document = new XmlDocument();
            // Load reads the whole file and throws on malformed XML. Nothing here catches that
            // exception, so it reaches the caller of LoadDataFromFile.
            document.Load(fileName);

            // Each count is reported with -1 as the progress value, so these messages carry text
            // only.
            int count = ImportNamedRecords(document);
            if (count > 0) { OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, string.Format("{0} ART lines created.", count))); }

            count = ImportBases(document);
            if (count > 0) { OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, string.Format("{0} ART Match lines created.", count))); }

            count = ImportAppliances(document);
            if (count > 0) { OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, string.Format("{0} RST lines created.", count))); }

            count = ImportResourcedBy(document);
            if (count > 0) { OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, string.Format("{0} SST Lines created.", count))); }

            count = ImportBaseVehicleLinks(document);
            if (count > 0) { OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, string.Format("{0} MO Lines created.", count))); }

            // The result is stored in the same count variable, which each step overwrites before
            // it is tested.
            count = UpdateBaseCapacities(document);
            if(count > 0) { OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, string.Format("{0} MO Assignment Types created.", count))); }

            count = ImportIncidentTypes(document);
            if (count > 0) { OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, string.Format("{0} MA Lines created.", count))); }

            // The last import step. Nothing further runs after it, and no total is reported.
            count = ImportNamedAssociations(document);
            if (count > 0) { OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, string.Format("{0} MRM Lines created.", count))); }
        }
    }
}

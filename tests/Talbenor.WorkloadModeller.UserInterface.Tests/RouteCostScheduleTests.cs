/*
 * Tests of the route-cost wizard's helpers, driven through an in-memory Host and a SQLite
 * route-cost database. AppHelpers.CreatePointsForItems adds an overlay of points for the chosen
 * bases. AppHelpers.InsertCalcProgressRecords then splits the trip count of the chosen trip
 * overlay into ranges and writes one schedule row per base, expression and range, and TakeAllTasks
 * reads those rows back in order. The remaining tests cover the .wld and .wlp files under
 * DbGeneric.AppDataLocalFolder, which the constructor points at the per-test folder, and
 * OpenDatabaseConnection on a bad, missing or unknown connection.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using SisHost;
using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Database;
using Talbenor.WorkloadModeller.UserInterface;
using Xunit;

namespace Talbenor.WorkloadModeller.UserInterface.Tests
{
    /// <summary>
    /// The route-cost wizard without its windows: the bases added to a calculation become points in SIS and rows of
    /// the calculation schedule in a SQLite route-cost database; a saved calculation is listed and
    /// reopened as the calculation page does.
    /// </summary>
    public class RouteCostScheduleTests : IDisposable
    {
        private readonly string folder = Path.Combine(Path.GetTempPath(), "wmui-" + Guid.NewGuid().ToString("N"));

        public RouteCostScheduleTests()
        {
            Directory.CreateDirectory(folder);
            // AppDataLocalFolder is static, so the file listing and file paths in AppHelpers
            // resolve inside this test's folder.
            DbGeneric.AppDataLocalFolder = folder;
        }

        public void Dispose()
        {
            Directory.Delete(folder, true);
        }

        /// <summary>
        /// Fast gets id 1 and Unused gets id 2. Only Fast is mapped, from vehicle class -1, so only
        /// expression 1 is ever scheduled.
        /// </summary>
        private RcDb NewRouteCostDatabase(string name)
        {
            DbSQLite db = new DbSQLite();
            Assert.True(db.CreateDatabase(DbSQLite.DbType.RouteCostDatabase, Path.Combine(folder, name + ".rcd")), db.ExceptionMessage);
            RcDb rcDb = new RcDb(db);
            Assert.True(rcDb.InsertRoutingExpression("Fast", "speed*2"));
            Assert.True(rcDb.InsertRoutingExpression("Unused", "speed"));
            Assert.True(rcDb.InsertRoutingVehicleMapping(-1, 1));
            return rcDb;
        }

        /// <summary>
        /// The bases as the network-bases query gives them: name, id, X and Y.
        /// </summary>
        private static DataTable Bases(params string[] names)
        {
            DataTable table = new DataTable();
            table.Columns.Add("Name");
            table.Columns.Add("Id", typeof(int));
            table.Columns.Add("X", typeof(double));
            table.Columns.Add("Y", typeof(double));
            for (int i = 0; i < names.Length; i++)
            {
                // Row i has Id i, X = 100 × i and Y = 50, so Hub B, in row 1, sits at X 100.
                table.Rows.Add(names[i], i, 100.0 * i, 50.0);
            }
            return table;
        }

        private static List<string> TakeAllTasks(RcDb rcDb)
        {
            List<string> tasks = new List<string>();
            // The loop drains the schedule, writing each task as "hub expression overlay
            // first-last" until GetCalculationTask returns false.
            while (rcDb.GetCalculationTask(out string hub, out int expression, out int overlay, out int first, out int last, out bool isLast))
            {
                tasks.Add(string.Format("{0} {1} {2} {3}-{4}", hub, expression, overlay, first, last));
            }
            return tasks;
        }

        [Fact]
        public void AddedBasesBecomePointsAndScheduleEveryTripRangeOfEachBase()
        {
            Host host = new Host();
            host.Document.AddOverlay("Map", 0);
            host.Document.AddOverlay("Single solution trips", 1);
            host.Document.AddOverlay("Trips", 2).Props["overlayid"] = 7;
            // The trip count is read from a document property whose key holds the overlay id 7.
            host.Document.Properties["6/7/ItemCount"] = 2500;
            Desktop desktop = host.NewDesktop();
            RcDb rcDb = NewRouteCostDatabase("calc1");

            // Hub X has no row in the bases table and gets no point. The points follow the order
            // of the chosen list, so Hub B comes first.
            int hubOverlay = AppHelpers.CreatePointsForItems(desktop, new List<string> { "Hub B", "Hub A", "Hub X" }, Bases("Hub A", "Hub B"));
            AppHelpers.InsertCalcProgressRecords(desktop, hubOverlay, rcDb);

            Overlay points = host.Document.Overlays[hubOverlay];
            Assert.Equal(new[] { "Hub B", "Hub A" }, points.Items.Select(i => i.Props[Globals.DBLINE_HUBLAYERNAME]));
            // Hub B's first point holds the X from its bases row.
            Assert.Equal(100.0, points.Items[0].Points[0][0]);
            // 2500 trips in batches of about 1000 give three ranges, the last ending at the count;
            // only the expression that serves a vehicle class is scheduled.
            Assert.Equal(new[]
            {
                "Hub B 1 2 1-833", "Hub B 1 2 834-1666", "Hub B 1 2 1667-2500",
                "Hub A 1 2 1-833", "Hub A 1 2 834-1666", "Hub A 1 2 1667-2500"
            }, TakeAllTasks(rcDb));
        }

        [Fact]
        public void CalcModeChoosesTheTripOverlayAndAnUnknownModeIsRefused()
        {
            Host host = new Host();
            host.Document.AddOverlay("Map", 0);
            host.Document.AddOverlay("Other", 1);
            // The overlays whose name starts with an expression's hold its trips.
            Overlay unused = host.Document.AddOverlay("Unused trips", 2);
            unused.Props["overlayname"] = unused.Name;
            unused.Props["overlayid"] = 5;
            Overlay fast = host.Document.AddOverlay("Fast trips", 3);
            fast.Props["overlayname"] = fast.Name;
            fast.Props["overlayid"] = 9;
            // The item count sits under a key holding the Fast overlay's id, 9, so the Fast trips
            // overlay has 40 trips.
            host.Document.Properties["6/9/ItemCount"] = 40;
            Desktop desktop = host.NewDesktop();
            RcDb rcDb = NewRouteCostDatabase("calc2");
            int hubOverlay = AppHelpers.CreatePointsForItems(desktop, new List<string> { "Hub A" }, Bases("Hub A"));

            Assert.True(rcDb.SetParameter("CalcMode", Globals.SOLUTIONBYANLAYS));
            // In this mode the overlay whose name starts with the scheduled expression's name,
            // "Fast trips" at index 3, gives one range, 1-40.
            AppHelpers.InsertCalcProgressRecords(desktop, hubOverlay, rcDb);
            Assert.Equal(new[] { "Hub A 1 3 1-40" }, TakeAllTasks(rcDb));

            Assert.True(rcDb.SetParameter("CalcMode", "Something else"));
            // A mode that is not recognised throws a plain Exception rather than scheduling
            // anything.
            Exception refused = Assert.Throws<Exception>(() => AppHelpers.InsertCalcProgressRecords(desktop, hubOverlay, rcDb));
            Assert.Equal("Calc mode error!", refused.Message);
        }

        [Fact]
        public void SavedCalculationIsListedAndReopensWithItsDatabases()
        {
            RcDb rcDb = NewRouteCostDatabase("calc1");
            DbSQLite wmDatabase = new DbSQLite();
            Assert.True(wmDatabase.CreateDatabase(DbSQLite.DbType.RouteCostDatabase, Path.Combine(folder, "wm.sqlite")));
            // The .wld file as the ready-to-calculate page saves it.
            File.WriteAllLines(AppHelpers.GetDatabaseFilePath(rcDb.Project), new[] { rcDb.JsonConnection, wmDatabase.JsonConnection });
            // The .wlp file holds the .wld file name, a connection, the thread count and a list.
            File.WriteAllLines(Path.Combine(folder, "WorkloadModeller9.wlp"), new[] { "WorkloadModeller9_calc1.wld", rcDb.JsonConnection, "4", "1,2" });

            // Only calc1 is listed. Neither wm.sqlite nor the .wlp file adds a name.
            Assert.Equal(new[] { "calc1" }, AppHelpers.GetLocalDatabaseNames());
            Assert.True(AppHelpers.TryLoadDatabaseWithDetails("calc1", out RcDb reopened, out DbGeneric desk));
            Assert.Equal("Fast", reopened.GetRoutingExpressions(false).Rows[0]["Name"]);
            // The second connection in the .wld file reopens the workload-modeller database.
            Assert.Equal(wmDatabase.DatabaseName, desk.DatabaseName);
            // A name with no .wld file fails to load.
            Assert.False(AppHelpers.TryLoadDatabase("calc9", out _));

            Assert.True(AppHelpers.TryReadLocalConfig(out string name, out int threads, out string connection));
            // The name comes back as calc1, although the file line reads
            // WorkloadModeller9_calc1.wld.
            Assert.Equal("calc1", name);
            Assert.Equal(4, threads);
            Assert.NotNull(AppHelpers.OpenDatabaseConnection(connection));
        }

        [Fact]
        public void ConnectionThatCannotOpenGivesNullAndAnUnknownTypeIsAnError()
        {
            // A blank connection string gives null rather than an error.
            Assert.Null(AppHelpers.OpenDatabaseConnection(" "));
            // Backslashes in the path are doubled so the JSON string stays valid. A SQLite file
            // that does not exist gives null.
            Assert.Null(AppHelpers.OpenDatabaseConnection("{\"DatabaseType\":\"SQLite\",\"Database\":\"" + Path.Combine(folder, "missing.rcd").Replace("\\", "\\\\") + "\"}"));
            // An unrecognised DatabaseType throws, and the message names the type.
            Exception unknown = Assert.Throws<Exception>(() => AppHelpers.OpenDatabaseConnection("{\"DatabaseType\":\"Oracle\"}"));
            Assert.Equal("Unknown database type: Oracle.", unknown.Message);
        }
    }
}

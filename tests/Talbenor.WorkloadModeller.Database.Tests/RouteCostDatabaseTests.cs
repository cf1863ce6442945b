/*
 * Tests of the route-cost database on a SQLite file in a temporary folder. Each test goes through
 * CreateAndReopen: a DbSQLite creates the file, its JsonConnection is deserialised, and a second
 * DbSQLite connects to the path taken from that JSON, which is then wrapped in an RcDb. The tests
 * cover routing expressions and vehicle mappings, and the calculation schedule, where tasks are
 * taken one at a time with GetCalculationTask and counted by GetProgress. They also check route
 * costs under a transaction and parameter defaults.
 */
using System;
using System.Data;
using System.IO;
using Talbenor.WorkloadModeller.Database;
using Xunit;

namespace Talbenor.WorkloadModeller.Database.Tests
{
    /// <summary>
    /// The route-cost database on a SQLite file, created, reopened from its connection
    /// JSON as the worker and the pages do, written and read back.
    /// </summary>
    public class RouteCostDatabaseTests : IDisposable
    {
        /// <summary>
        /// The per-test folder is named with a Guid, so tests never open each other's files.
        /// </summary>
        private readonly string folder = Path.Combine(Path.GetTempPath(), "wmdb-" + Guid.NewGuid().ToString("N"));
        private readonly string file;

        public RouteCostDatabaseTests()
        {
            Directory.CreateDirectory(folder);
            // The file name without its extension becomes the Project, which is why a later test
            // expects "calc1".
            file = Path.Combine(folder, "calc1.rcd");
        }

        public void Dispose()
        {
            Directory.Delete(folder, true);
        }

        /// <summary>
        /// Creates the file as the data-file page does, then reopens it from the JSON kept in the
        /// profile as the route-cost worker does.
        /// </summary>
        private RcDb CreateAndReopen()
        {
            DbSQLite created = new DbSQLite();
            // ExceptionMessage is passed as the assertion message, so a failed create shows its
            // reason.
            Assert.True(created.CreateDatabase(DbSQLite.DbType.RouteCostDatabase, file), created.ExceptionMessage);
            DbGeneric.JsConnection json = DbGeneric.JsConnection.Deserialize(created.JsonConnection);
            Assert.Equal(DbGeneric.DatabaseTypeSQLite, json.DatabaseType);
            DbSQLite reopened = new DbSQLite();
            // The path comes from the Database field of the JSON, so this checks that the JSON
            // alone is enough to reopen the file.
            Assert.True(reopened.CanConnectToDatabase(json.Database), reopened.ExceptionMessage);
            return new RcDb(reopened);
        }

        [Fact]
        public void WorkerTakesEachScheduledTaskOnceAndProgressCountsThem()
        {
            RcDb db = CreateAndReopen();
            Assert.True(db.InsertRoutingExpression("Fast", "speed*2"));
            Assert.True(db.InsertRoutingExpression("Slow", "speed"));
            // Vehicle class 3 is mapped to expression 2. Expressions get ids in the order they are
            // inserted, so Fast is 1 and Slow is 2.
            Assert.True(db.InsertRoutingVehicleMapping(3, 2));
            // With false, only mapped expressions are returned, so the first row is Slow. With
            // true, both rows come back.
            int mapped = Convert.ToInt32(db.GetRoutingExpressions(false).Rows[0]["ExpressionId"]);
            Assert.Equal(2, mapped);
            Assert.Equal(2, db.GetRoutingExpressions(true).Rows.Count);
            Assert.Equal("speed", db.GetRoutingExpression(2));
            // An unknown expression id gives an empty string, not null.
            Assert.Equal(string.Empty, db.GetRoutingExpression(99));

            Assert.True(db.InserCalcProgressRecord(2, "Hub A", 1, 500, 2));
            Assert.True(db.InserCalcProgressRecord(2, "Hub B", 501, 900, 2));

            // The first call takes Hub A's range 1-500. isLast is false because Hub B's record has
            // not yet been taken.
            Assert.True(db.GetCalculationTask(out string start, out int expression, out int overlay, out int first, out int last, out bool isLast));
            Assert.Equal(("Hub A", 2, 2, 1, 500, false), (start, expression, overlay, first, last, isLast));
            db.GetProgress(out int notDone, out int current, out int done, out double _);
            // Once a task has been taken it counts as current, not as not-done, until it is marked
            // complete.
            Assert.Equal((1, 1, 0), (notDone, current, done));

            // The route cost and the completion of the task are written inside one transaction.
            db.TransactionStart();
            db.InsertUpdateRouteCost(start, "INC1", expression.ToString(), 12.5.ToString(), 3000);
            db.MarkCalculationTaskCompete(start, expression, overlay, first, 1.0, 0.5, 2.0, 500, 499);
            db.TransactionCommit();

            Assert.True(db.GetCalculationTask(out start, out expression, out overlay, out first, out last, out isLast));
            Assert.Equal(("Hub B", true), (start, isLast));
            // Once every record has been taken, GetCalculationTask returns false.
            Assert.False(db.GetCalculationTask(out _, out _, out _, out _, out _, out _));

            db.GetProgress(out notDone, out current, out done, out double seconds);
            // Hub B was taken but never marked complete, so it stays current. Only Hub A counts as
            // done, and it brings the 2.0 seconds passed when it was marked.
            Assert.Equal((0, 1, 1, 2.0), (notDone, current, done, seconds));
            Assert.Equal(new[] { "Hub A", "Hub B" }, db.GetBasesInCalcSchedule());
        }

        [Fact]
        public void RouteCostIsReplacedAndARolledBackTaskLeavesNothing()
        {
            RcDb db = CreateAndReopen();
            db.InsertUpdateRouteCost("Hub A", "INC1", "2", 12.5.ToString(), 3000);
            // A second write for the same hub, incident and expression replaces the first, so the
            // cost reads back as 10.0 with a distance of 2500.
            db.InsertUpdateRouteCost("Hub A", "INC1", "2", 10.0.ToString(), 2500);
            Assert.Equal(10.0, db.GetRouteCost("Hub A", "INC1", 2, 0, out double distance));
            Assert.Equal(2500, distance);
            // No row exists for expression 3, so the cost is -1.0.
            Assert.Equal(-1.0, db.GetRouteCost("Hub A", "INC1", 3, 0, out distance));

            db.TransactionStart();
            db.InsertUpdateRouteCost("Hub A", "INC2", "2", 7.0.ToString(), 900);
            db.InsertUnroutedPoint("Hub A", "INC3", 2);
            // The rollback discards both the route cost and the unrouted point written since
            // TransactionStart.
            db.TransactionRollBack();
            Assert.Equal(-1.0, db.GetRouteCost("Hub A", "INC2", 2, 0, out distance));
        }

        [Fact]
        public void ParametersFallBackToTheirDefaultAndAMissingFileDoesNotOpen()
        {
            RcDb db = CreateAndReopen();
            // A parameter that was never set returns the default passed in.
            Assert.Equal("1000", db.GetParameter("BatchSz", "1000"));
            Assert.Equal("calc1", db.Project);
            db.LoadTypeAndVersion();
            // Read on a fresh file, the routing type is an empty string.
            Assert.Equal(string.Empty, db.RoutingType);

            DbSQLite missing = new DbSQLite();
            // Connecting to a path with no file fails with a message and does not create the file.
            Assert.False(missing.CanConnectToDatabase(Path.Combine(folder, "none.rcd")));
            Assert.False(string.IsNullOrEmpty(missing.ExceptionMessage));
        }
    }
}

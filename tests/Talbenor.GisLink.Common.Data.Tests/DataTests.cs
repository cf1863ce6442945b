/*
 * Runs the shared data layer against three servers. The Oracle host is expected to be unreachable.
 * The PostgreSQL database takes its connection string from the TALBENOR_TEST_PG environment
 * variable. The SQL Server address is on a closed port. Real commands run only on PostgreSQL,
 * through the executors and the annotated command runner. The Oracle, SQL Server and archiving
 * code is driven only as far as the connection, and each test checks which exception type comes
 * out and that connections end closed. Extents validity, the null-tolerant reader getters, the
 * conversion command builders and the style sheet parser are checked with no server at all.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.IO;
using System.Linq;
using Oracle.ManagedDataAccess.Client;
using Talbenor.DataAccess;
using Talbenor.GisLink.Common.Data.Db;
using Talbenor.GisLink.Common.Data.Db.Archiving;
using Talbenor.GisLink.Common.Data.Db.Metadata;
using Talbenor.GisLink.Common.Data.TableCompatibilifier;
using Talbenor.GisLink.Common.Utility.Geo;
using Talbenor.GisLink.Common.Utility.Validation;
using Xunit;

public class DataTests
{
    /// <summary>
    /// Holds the PostgreSQL connection string for every test that needs a live database. Nothing in
    /// these tests skips them when the variable is unset.
    /// </summary>
    static readonly string Pg = Environment.GetEnvironmentVariable("TALBENOR_TEST_PG");
    // SQL Server cannot be had here: a closed port on this machine, so its jobs end at the connection.
    const string NoSqlServer = "Data Source=127.0.0.1,1;Initial Catalog=gis;User Id=sa;Password=pw;Connect Timeout=2";

    /// <summary>
    /// Implements IProgress directly rather than through Progress&lt;T&gt;. Each Report call
    /// therefore appends at once on the caller's thread, and Lines is complete and in order as soon
    /// as Run returns.
    /// </summary>
    class Log : IProgress<string>
    {
        public readonly List<string> Lines = new List<string>();
        public void Report(string value) => Lines.Add(value);
    }

    [Fact]
    public void OracleMetadataOperationsRunToTheirConnection()
    {
        // The three-argument constructor builds the connection string checked on the next line
        // from the host, user and password.
        var db = new OracleSpatialDatabase("orahost/XE", "gis", "pw");
        Assert.Equal("Data Source=orahost/XE;User Id=gis;Password=pw;", db.Connection.ConnectionString);
        // Both metadata calls have to open the connection. The test asserts that the provider's
        // own OracleException reaches the caller, not a wrapped exception.
        Assert.Throws<OracleException>(() => db.GetSpatialTables());
        Assert.Throws<OracleException>(() => db.UpdateTableExtents("ROADS", "GEOMETRY", "27700", new SpatialExtents(0, 0, 10, 10)));
        // Two failed opens must leave the connection Closed, so a failed call leaves no half-open
        // state behind.
        Assert.Equal(ConnectionState.Closed, db.Connection.State);
    }

    [Fact]
    public void ExtentsAndReaderHelpersFollowTheirRules()
    {
        // Constructor order is lower X, lower Y, upper X, upper Y. The cases pin the rule: swapped
        // X (10 then 0) fails, equal Y (5 and 5) fails, and NaN in lower Y fails.
        Assert.True(new SpatialExtents(0, 0, 10, 5).IsValid());
        Assert.False(new SpatialExtents(10, 0, 0, 5).IsValid());
        Assert.False(new SpatialExtents(0, 5, 10, 5).IsValid());
        Assert.False(new SpatialExtents(0, double.NaN, 10, 5).IsValid());

        // SRID is held as decimal and tolerance as text. The getters are expected to convert
        // across those types: 27700m comes back as the int 27700, and the text "0.005" as the
        // double 0.005.
        var table = new DataTable();
        table.Columns.Add("SRID", typeof(decimal));
        table.Columns.Add("TOLERANCE", typeof(string));
        table.Rows.Add(27700m, "0.005");
        // The second row is all DBNull. The getters return 0 and 0.0 for it instead of throwing.
        table.Rows.Add(DBNull.Value, DBNull.Value);
        using (var reader = new DataTableReader(table))
        {
            // The reader starts before the first row, so Read must be called before any getter.
            reader.Read();
            Assert.Equal(27700, reader.SafeGetInt32(0));
            Assert.Equal(0.005, reader.SafeGetDouble(1));
            reader.Read();
            Assert.Equal(0, reader.SafeGetInt32(0));
            Assert.Equal(0.0, reader.SafeGetDouble(1));
        }
    }

    [Fact]
    public void ExecutorsRunCommandsOnTheConnectionInformation()
    {
        // Builds a provider-neutral database from a connection string and the Npgsql provider
        // name. Every command, parameter and adapter below is created through it.
        var db = new ConnectionInfoDbDatabase(new DbConnectionInformation(Pg, "Npgsql"));
        // On success the out error is null. The refused-connection case at the end of the test
        // shows it carries a message on failure.
        Assert.True(db.TestConnection(out var error));
        Assert.Null(error);
        var interpreter = db.GetDbExceptionInterpreter();
        // Drops any table left behind by an interrupted run before creating it, so the counts
        // below start from zero.
        new NonQueryExecutor(db.GetDbCommand("DROP TABLE IF EXISTS executor_roads; CREATE TABLE executor_roads (id int, name text)"), interpreter).Execute();
        try
        {
            // The placeholder text comes from the database, so the SQL uses the provider's
            // parameter syntax. The names must match those given to GetDbParameter on the next
            // line.
            string id = db.GetDbParameterString("id"), name = db.GetDbParameterString("name");
            var insert = db.GetDbCommand($"INSERT INTO executor_roads VALUES ({id}, {name})", new[] { db.GetDbParameter("id", 7), db.GetDbParameter("name", "A1") });
            Assert.Equal(1, new NonQueryExecutor(insert, interpreter).Execute());
            // PostgreSQL returns COUNT(*) as a 64-bit integer, hence the long type argument and
            // the expected 1L.
            Assert.Equal(1L, new ScalarExecutor<long>(db.GetDbCommand("SELECT COUNT(*) FROM executor_roads"), interpreter).Execute());
            // The fill executor runs the query through the provider's adapter into the supplied
            // table and returns that table.
            var rows = new DataTableFillExecutor(db.GetDbCommand("SELECT id, name FROM executor_roads"), interpreter, db.GetDbDataAdapter(), new DataTable()).Execute();
            Assert.Equal("A1", rows.Rows[0].GetByColumnName<string>("name"));
            // The missing table makes the server reject the query. The test expects the
            // interpreter to surface that error as TalbenorDbException.
            var failing = new ScalarExecutor<long>(db.GetDbCommand("SELECT COUNT(*) FROM executor_missing"), interpreter);
            Assert.IsType<TalbenorDbException>(Record.Exception(() => failing.Execute()));
            // The executor's connection is closed again even though its command failed.
            Assert.Equal(ConnectionState.Closed, failing.Connection.State);
        }
        finally
        {
            // Sits in finally so the table is dropped even when an assertion above fails.
            new NonQueryExecutor(db.GetDbCommand("DROP TABLE executor_roads"), interpreter).Execute();
        }

        // Starts from the same connection string and then sets Port to 1, where the test expects
        // no server to answer.
        var wrong = new DbConnectionInformation(Pg, "Npgsql");
        wrong.AddToConnectionString("Port", "1");
        Assert.Equal("1", wrong.GetValueFromKey("Port"));
        // A refused connection makes TestConnection return false with a non-empty error instead of
        // throwing.
        Assert.False(new ConnectionInfoDbDatabase(wrong).TestConnection(out error));
        Assert.False(string.IsNullOrEmpty(error));
    }

    [Fact]
    public void MetadataCalculatorChecksNamesBeforeAnyQuery()
    {
        var db = new ConnectionInfoDbDatabase(new DbConnectionInformation(Pg, "Npgsql"));
        // The table name carries a semicolon and a second statement. The message checked below
        // shows the call was stopped by the identifier check, not by the server.
        var bad = new OracleSpatialMetadataCalculator("ROADS t; DROP TABLE x", "GEOMETRY");
        Assert.StartsWith("Invalid identifier", Assert.Throws<TalbenorDbException>(() => bad.GetSridFromGeom(db)).Message);
        // A good name reaches the database, which here has no Oracle ROWNUM.
        var good = new OracleSpatialMetadataCalculator("GIS.\"Roads\"", "GEOMETRY");
        // A schema prefix and a double-quoted part pass the identifier check, so this call does
        // reach the database.
        Assert.IsType<TalbenorDbException>(Record.Exception(() => good.GetSridFromGeom(db, 1)));
    }

    [Fact]
    public void ArchivingRunsToTheSqlServerConnection()
    {
        // The System.Data.SqlClient provider name selects the SQL Server paths in both the table
        // and the archiver.
        var info = new DbConnectionInformation(NoSqlServer, "System.Data.SqlClient");
        var messages = new List<string>();
        // With MessagingEnabled set, the table raises Message as it works, and the handler below
        // records each text.
        var table = new ArchiveTable("dbo.Roads") { MessagingEnabled = true };
        table.Message += (s, m) => messages.Add(m);
        // RefreshState reports its first step before it touches the server. Exactly one message is
        // therefore seen before the connection fails. The leading space is part of the expected
        // text.
        Assert.IsType<TalbenorDbException>(Record.Exception(() => table.RefreshState(info)));
        Assert.Equal(new[] { " Checking for previous environment" }, messages);

        // The archiver is chosen from the provider, and for SqlClient it is the SQL Server
        // archiver.
        var archiver = new ArchivingDbDatabase(info).GetTableArchiver();
        Assert.IsType<SqlServerTableArchiver>(archiver);
        messages.Clear();
        archiver.Message += (s, m) => messages.Add(m);
        // Setup does not throw when the connection fails. It announces the new environment first
        // and reports the failure as its last message.
        archiver.SetUpArchivingEnvironment();
        Assert.Equal("Creating new archive environment.", messages[0]);
        Assert.StartsWith("Archive Environment failure: ", messages.Last());
        // Archive, unlike setup, lets the provider exception out. ThrowsAny accepts any
        // DbException subtype.
        Assert.ThrowsAny<DbException>(() => archiver.Archive("dbo.Roads"));
    }

    [Fact]
    public void ArchiveTablesSyncOnlyWhatDiffersAndOnlySqlServerArchives()
    {
        var info = new DbConnectionInformation(NoSqlServer, "System.Data.SqlClient");
        // These two calls return without error even though the port is closed. Equal states, and
        // an Unknown second state, are treated as nothing to do. The third call has differing
        // states, so it must connect and fails.
        new ArchiveTable("dbo.Roads", ArchiveState.Archived, ArchiveState.Archived).Sync(info);
        new ArchiveTable("dbo.Roads", ArchiveState.Archived, ArchiveState.Unknown).Sync(info);
        Assert.ThrowsAny<DbException>(() => new ArchiveTable("dbo.Roads", ArchiveState.NotArchived, ArchiveState.Archived).Sync(info));

        // Asking for an archiver on the Npgsql provider throws NotSupportedException.
        Assert.Throws<NotSupportedException>(() => new ArchivingDbDatabase(Pg, "Npgsql").GetTableArchiver());
    }

    [Fact]
    public void ConversionCommandsAreBuiltForTheTable()
    {
        // Only command text is built from this database. Nothing connects until the runner at the
        // end of the test.
        var db = new OracleSpatialDatabase("orahost/XE", "gis", "pw");
        var esri = new EsriTableCompatibilifier("ROADS", db).GetCommands();
        Assert.Equal(14, esri.Count);
        Assert.Equal("Adding the objectid column.", esri[0].Annotation);
        Assert.Equal("ALTER TABLE ROADS ADD objectid NUMBER(38)", esri[0].Command.CommandText);
        // Command 7 creates the point view over ROADS with a fixed filter on the geometry type.
        Assert.Equal("CREATE OR REPLACE VIEW ROADS_P AS SELECT * FROM ROADS t WHERE t.GEOMETRY.SDO_GTYPE IN (2001, 2005)", esri[7].Command.CommandText);
        // Every command carries an annotation, and no unfilled {placeholder} is left in its text.
        Assert.All(esri, c => Assert.False(string.IsNullOrEmpty(c.Annotation) || c.Command.CommandText.Contains("{")));
        // The third constructor argument set to true turns that same view into a materialised
        // view.
        Assert.StartsWith("CREATE MATERIALIZED VIEW ROADS_P ", new EsriTableCompatibilifier("ROADS", db, true).GetCommands()[7].Command.CommandText);

        // The two style files are read from a Resources folder beside the test binaries.
        string folder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Resources");
        var masterMap = MapInfoStyleBuilder.BuildStyleDict(Path.Combine(folder, "MapInfoMasterMapStyle.xml"));
        var landLine = MapInfoStyleBuilder.BuildStyleDict(Path.Combine(folder, "MapInfoLandlineStyle.xml"));
        var mapInfo = new MapInfoTableCompatibilifier("ROADS", db, masterMap, landLine).GetCommands();
        Assert.Equal(8, mapInfo.Count);
        var styles = mapInfo[6].Command;
        Assert.Equal("Filling the style columns from the feature codes.", mapInfo[6].Annotation);
        // Parameter numbering runs on one counter shared by codes and styles. The first style has
        // two codes, so :Sis0, :Sis1 and :Mi0 use indices 0 to 2, and the next style's codes start
        // at :Sis3.
        Assert.StartsWith("UPDATE ROADS SET mi_mastermap_style = (CASE WHEN (SIS_FC in (:Sis0,:Sis1)) THEN :Mi0 WHEN (SIS_FC in (:Sis3,", styles.CommandText);
        // Each style adds one parameter per feature code plus one for its style text, summed
        // across both dictionaries.
        Assert.Equal(masterMap.Sum(s => s.Value.Count + 1) + landLine.Sum(s => s.Value.Count + 1), styles.Parameters.Count);
        // The first feature code is stored as an int, not as the text read from the file, since
        // boxed equality with 10019 needs an int.
        Assert.Equal(10019, styles.Parameters[0].Value);

        var finished = false;
        var runner = new AnnotatedDbCommandRunner(new Queue<AnnotatedDbCommand>(mapInfo));
        runner.Finish += (s, e) => finished = true;
        // A failed connection ends Run with the OracleException, unlike a failing statement in the
        // later runner test. Finish is still raised.
        Assert.Throws<OracleException>(() => runner.Run(new Log()));
        Assert.True(finished);
    }

    [Fact]
    public void StyleSheetGroupsCodesByStyleAndSkipsEmptyStyles()
    {
        string file = Path.GetTempFileName();
        // Three pen entries: codes 1 and 3 share the same style, and code 2 has an empty style.
        File.WriteAllText(file, "<?xml version=\"1.0\"?><S>" +
            "<MapInfoPenStyle><FeatureCode>1</FeatureCode><MapInfoStyle>Pen (1,2,0)</MapInfoStyle></MapInfoPenStyle>" +
            "<MapInfoPenStyle><FeatureCode>2</FeatureCode><MapInfoStyle></MapInfoStyle></MapInfoPenStyle>" +
            "<MapInfoPenStyle><FeatureCode>3</FeatureCode><MapInfoStyle>Pen (1,2,0)</MapInfoStyle></MapInfoPenStyle></S>");
        var styles = MapInfoStyleBuilder.BuildStyleDict(file);
        // The file can be deleted before the asserts because the dictionary is already built in
        // memory.
        File.Delete(file);
        // Keys are style text, each listing its codes in file order. The empty style is dropped,
        // which leaves a single key.
        Assert.Equal(new[] { "1", "3" }, styles["Pen (1,2,0)"]);
        Assert.Single(styles);
    }

    [Fact]
    public void DatabaseListRunsToTheSqlServerConnection()
    {
        var metadata = new SqlServerMetadata(new DbConnectionInformation(NoSqlServer, "System.Data.SqlClient"));
        // Listing catalogs fails at the closed port with the wrapped TalbenorDbException.
        Assert.IsType<TalbenorDbException>(Record.Exception(() => metadata.GetUserCatalogs(2)));
    }

    [Fact]
    public void RunnerReportsEachCommandAndGoesOnAfterAFailure()
    {
        var db = new ConnectionInfoDbDatabase(new DbConnectionInformation(Pg, "Npgsql"));
        // The first three commands share this connection. A PostgreSQL temp table lives only as
        // long as its session, so sharing is what keeps the table from the first command visible
        // to the third.
        var shared = db.GetDbConnection();
        // Local helper that makes a plain command on a chosen connection, bypassing the database's
        // command factory.
        DbCommand Command(string sql, DbConnection connection)
        {
            var c = connection.CreateCommand();
            c.CommandText = sql;
            return c;
        }
        // The fourth command uses a second connection, so the run covers commands on more than one
        // connection.
        var queue = new Queue<AnnotatedDbCommand>(new[]
        {
            new AnnotatedDbCommand(Command("CREATE TEMP TABLE runner_ids (id int)", shared), "Create."),
            new AnnotatedDbCommand(Command("INSERT INTO runner_ids (missing) VALUES (1)", shared), "Bad insert."),
            new AnnotatedDbCommand(Command("INSERT INTO runner_ids VALUES (1)", shared), "Insert."),
            new AnnotatedDbCommand(Command("SELECT 1", db.GetDbConnection()), "Other connection."),
        });
        var events = new List<string>();
        var runner = new AnnotatedDbCommandRunner(queue);
        runner.Init += (s, e) => events.Add("init");
        runner.Finish += (s, e) => events.Add("finish");
        var log = new Log();
        // Run reports one line per command and carries on past the failing insert.
        runner.Run(log);

        // Count reads back the four queued commands after the run.
        Assert.Equal(4, runner.Count);
        // Init and Finish fire once each around the whole run, not once per command.
        Assert.Equal(new[] { "init", "finish" }, events);
        // Each line is the annotation followed by " Success " with a trailing space, or by "
        // Failure: " and the error text.
        Assert.Equal("Create. Success ", log.Lines[0]);
        Assert.StartsWith("Bad insert. Failure: ", log.Lines[1]);
        // The temp table survives the failure: the third command still runs on the same open connection.
        Assert.Equal("Insert. Success ", log.Lines[2]);
        Assert.Equal("Other connection. Success ", log.Lines[3]);
        // Afterwards every command's connection, the shared one and the second one alike, is
        // closed.
        Assert.All(queue, c => Assert.Equal(ConnectionState.Closed, c.Command.Connection.State));
    }
}

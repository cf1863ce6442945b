/*
 * Exercises the DbDatabase helpers against a live PostgreSQL server whose connection string comes
 * from TALBENOR_TEST_PG, along with the exception interpreters, which need no server. PgDatabase
 * is a thin subclass that exposes the protected query, scalar, reader and procedure methods with
 * the provider name Npgsql. The pool test limits the connection string to one pooled connection to
 * show that each call gives its connection back.
 */
using System;
using System.Data;
using System.Data.Common;
using Talbenor.DataAccess;
using Xunit;

public class DataAccessTests
{
    static readonly string Pg = Environment.GetEnvironmentVariable("TALBENOR_TEST_PG");

    class PgDatabase : DbDatabase
    {
        /// <summary>
        /// The result table is named "t", which is the name the test reads it back by.
        /// </summary>
        public DataSet Query(string sql, IDataParameter[] parameters) => RunQuery(Pg, sql, parameters, "t", "Npgsql");
        public DataTable Table(string sql, IDataParameter[] parameters, out int rows, out int columns) => RunQuery(Pg, sql, parameters, out rows, out columns, "Npgsql");
        /// <summary>
        /// The scalar runs on a connection this wrapper creates and disposes once the count is
        /// read.
        /// </summary>
        public long Count(string sql) { using (var conn = GetDbConnection(Pg, "Npgsql")) return RunScalarQuery(conn, sql, null); }
        public DbResultSet Reader(string sql) => RunQuery(Pg, sql, new IDataParameter[0], "Npgsql");
        /// <summary>
        /// The procedure name is also passed as the single result table name.
        /// </summary>
        public System.Collections.ArrayList Rows(string connectionString, string procedure, IDataParameter[] parameters) => RunProcedure(connectionString, procedure, parameters, new[] { procedure }, "Npgsql");
    }

    class NumberedException : DbException
    {
        /// <summary>
        /// The interpreters read Number, so this lets a test raise any code without a server.
        /// </summary>
        public NumberedException(int number) : base("ORA-" + number) { Number = number; }
        public int Number { get; }
    }

    [Fact]
    public void RunsAParameterisedQueryThroughTheNamedProvider()
    {
        var db = new PgDatabase();
        Assert.True(db.TestConnection(Pg, "Npgsql", out _));
        // The provider supplies the placeholder text for parameter n; the SQL embeds it, and
        // GetParameter binds the value under the same name.
        var name = db.GetDBParameterString("n", "Npgsql");
        var set = db.Query($"SELECT x FROM generate_series(1, 5) x WHERE x > {name}", new IDataParameter[] { db.GetParameter("n", 3, "Npgsql") });
        Assert.Equal(new object[] { 4, 5 }, new[] { set.Tables["t"].Rows[0][0], set.Tables["t"].Rows[1][0] });
        var table = db.Table($"SELECT x, x * 2 FROM generate_series(1, 5) x WHERE x > {name}", new IDataParameter[] { db.GetParameter("n", 2, "Npgsql") }, out var rows, out var columns);
        // x > 2 over 1 to 5 leaves 3, 4 and 5: three rows, two columns, and 6 as the first row's
        // doubled value.
        Assert.Equal((3, 2, (object)6), (rows, columns, table.Rows[0][1]));
        Assert.Equal(2L, db.Count("SELECT count(*)::int FROM generate_series(1, 2)"));
    }

    [Fact]
    public void ClosingAProcedureResultReleasesItsConnection()
    {
        var db = new PgDatabase();
        // With one pooled connection and a two-second timeout, the second loop pass would time out
        // if the first call kept its connection.
        var single = Pg + ";Maximum Pool Size=1;Timeout=2";
        for (int i = 0; i < 2; i++)
        {
            var rows = db.Rows(single, "generate_series", new IDataParameter[] { db.GetParameter("", 1, "Npgsql"), db.GetParameter("", 3, "Npgsql") });
            Assert.Equal(3, rows.Count);
        }
    }

    [Fact]
    public void TestConnectionReportsTheFailure()
    {
        // Nothing listens on port 1, so the call returns false and fills the message.
        Assert.False(new PgDatabase().TestConnection("Host=127.0.0.1;Port=1;Username=x;Timeout=2", "Npgsql", out var message));
        Assert.False(string.IsNullOrEmpty(message));
    }

    [Fact]
    public void FindsTheInterpreterOfTheConfiguredProvider()
    {
        Assert.IsType<SqlServerExceptionInterpreter>(new PgDatabase().GetExceptionInterpreter("System.Data.SqlClient"));
        Assert.Equal(typeof(DbExceptionInterpreter), new PgDatabase().GetExceptionInterpreter("Npgsql").GetType());
    }

    [Fact]
    public void OracleErrorsBecomeTheirWellKnownExceptions()
    {
        var interpreter = new OracleExceptionInterpreter();
        // Codes 1017, 942 and 1427 each map to their own exception, and any other code becomes a
        // plain TalbenorDbException that keeps the original as its InnerException.
        Assert.IsType<DatabaseLoginException>(interpreter.Interpret(new NumberedException(1017)));
        Assert.IsType<QueryInvalidSchemaException>(interpreter.Interpret(new NumberedException(942)));
        Assert.IsType<QueryInvalidOutputException>(interpreter.Interpret(new NumberedException(1427)));
        var other = interpreter.Interpret(new NumberedException(1));
        Assert.Equal(typeof(TalbenorDbException), other.GetType());
        Assert.IsType<NumberedException>(other.InnerException);
    }

    [Fact]
    public void ResultSetGivesTypedValuesAndNulls()
    {
        // One row holding one column of each kind, with n NULL so that the nullable getter and
        // HasValue see a missing value.
        var rs = new PgDatabase().Reader("SELECT 7 AS i, '2.5'::float8 AS d, NULL::int AS n, 'abc' AS s, true AS b");
        Assert.True(rs.Next());
        Assert.Equal(7, rs.GetInt("i"));
        Assert.Equal(2.5, rs.GetDouble("d"));
        Assert.Null(rs.GetNullableInt("n"));
        Assert.False(rs.HasValue("n"));
        Assert.Equal("abc", rs.GetString("s"));
        Assert.True(rs.GetBool("b"));
        // After the only row, Next returns false, and Close then ends the reader.
        Assert.False(rs.Next());
        rs.Close();
    }
}

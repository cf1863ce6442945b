using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Reflection;
using Gazetteer;
using Npgsql;
using Xunit;

/// <summary>
/// Address search over PostGIS, on a small gazetteer table each test class run creates in
/// the throwaway database of tests/run, set up as the configuration wizard sets it up.
/// </summary>
public class SearchTests : IDisposable
{
    private readonly string table = "gaz_" + Guid.NewGuid().ToString("N").Substring(0, 8);
    private readonly Gazetteer.Gazetteer gaz;

    public SearchTests()
    {
        Execute("CREATE TABLE public." + table + " (uprn int4, address varchar(100), street varchar(50), postcode varchar(10), easting float8, northing float8, geom geometry(Point, 27700))");
        Execute("INSERT INTO public." + table + " VALUES"
            + " (1, '1 High Street', 'High Street', 'AB1 2CD', 400001, 300001, NULL),"
            + " (2, '2 High Road', 'High Road', 'AB1 2CE', 400002, 300002, NULL),"
            + " (3, '3 Mill Lane', 'Mill Lane', 'XY9 8ZZ', 400003, 300003, NULL),"
            + " (4, '4 O''Neil Close', 'O''Neil Close', 'AB1 2CD', 400004, 300004, NULL)");

        // Page 2: the connection; page 3: the table; pages 4 to 6: the fields.
        dbPostGis db = new dbPostGis();
        db.Source = Environment.GetEnvironmentVariable("PGHOST");
        db.Port = Environment.GetEnvironmentVariable("PGPORT");
        db.DbName = Environment.GetEnvironmentVariable("PGDATABASE");
        db.User = Environment.GetEnvironmentVariable("PGUSER");
        db.SetUnencryptedPassword(Environment.GetEnvironmentVariable("PGPASSWORD"));
        Assert.True(db.TestConnection());
        Assert.Contains(db.TableList().Rows.Cast<DataRow>(), r => (string)r[0] == "public" && (string)r[1] == table);
        db.Owner = "public";
        db.Table = table;
        List<GazetteerField> columns = db.TableColumnsAsGazetteerFields("public", table);
        Assert.Equal(new[] { "uprn", "address", "street", "postcode", "easting", "northing", "geom" }, columns.Select(c => c.Name));
        Assert.True(columns[0].IsInteger() && columns[2].IsString() && columns[4].IsDecimal() && columns[6].IsGeometry());

        gaz = new Gazetteer.Gazetteer(table) { Database = db, EastingField = columns[4], NorthingField = columns[5], PostcodeField = columns[3] };
        gaz.SearchFields.AddRange(new[] { columns[0], columns[2], columns[3] });
        gaz.ResultFields.AddRange(new[] { columns[1], columns[3] });
    }

    public void Dispose()
    {
        Execute("DROP TABLE IF EXISTS public." + table);
    }

    private static void Execute(string sql)
    {
        using (var connection = new NpgsqlConnection(Environment.GetEnvironmentVariable("TALBENOR_TEST_PG")))
        {
            connection.Open();
            new NpgsqlCommand(sql, connection).ExecuteNonQuery();
        }
    }

    /// <summary>The search fields as the search page fills them: one value per field name.</summary>
    private List<GazetteerSearchField> Criteria(params (string field, string value)[] values)
    {
        return gaz.SearchFields.Select(f => new GazetteerSearchField(gaz.Name, f) { SearchFor = values.FirstOrDefault(v => v.field == f.Name).value }).ToList();
    }

    private string[] Find(List<GazetteerSearchField> criteria, string searchAll, string option, bool upperCase = false)
    {
        DataTable results = gaz.Database.FindAddresses(gaz, criteria, searchAll, option, upperCase);
        return results.Rows.Cast<DataRow>().Select(r => (string)r["address"]).OrderBy(a => a).ToArray();
    }

    [Fact]
    public void FindsAddressesWithCoordinatesAndResultFields()
    {
        DataTable results = gaz.Database.FindAddresses(gaz, Criteria(("street", "High")), null, "Starts with", false);

        Assert.Equal(new[] { "easting", "northing", "address", "postcode" }, results.Columns.Cast<DataColumn>().Select(c => c.ColumnName));
        DataRow first = results.Rows.Cast<DataRow>().OrderBy(r => r["address"]).First();
        Assert.Equal(new object[] { 400001.0, 300001.0, "1 High Street", "AB1 2CD" }, first.ItemArray);
        Assert.Equal(2, results.Rows.Count);
    }

    [Fact]
    public void EmptyCriteriaHaveNoConditionAndFindEveryAddress()
    {
        Assert.Null(gaz.Database.GetWhereClause(gaz, Criteria(), " ", "Starts with", false));
        Assert.Equal(4, Find(Criteria(), null, "Starts with").Length);
    }

    [Fact]
    public void SearchOptionsMatchTheTextAsNamed()
    {
        Assert.Equal(new[] { "1 High Street" }, Find(Criteria(("street", "Street")), null, "Terminates with"));
        Assert.Equal(new[] { "2 High Road" }, Find(Criteria(("street", "High Road")), null, "Exact"));
        Assert.Empty(Find(Criteria(("street", "High")), null, "Exact"));
        // Oracle looks up its text-indexed columns first; with no server here there are none.
        Assert.Equal("(street = 'High Road')", new dbOracle("nowhere", "user", "pw").GetWhereClause(gaz, Criteria(("street", "High Road")), null, "Exact", false));
        Assert.Equal(new[] { "3 Mill Lane" }, Find(Criteria(("street", "ill")), null, "Partial"));
        // The value goes to the database as written, quote included.
        Assert.Equal(new[] { "4 O'Neil Close" }, Find(Criteria(("street", "O'Neil")), null, "Starts with"));
        Assert.Throws<Exception>(() => gaz.Database.GetWhereClause(gaz, Criteria(("street", "x")), null, "Nearest", false));
    }

    [Fact]
    public void FieldsAreJoinedByAndButSearchAllLooksInEveryFieldAndThePostcode()
    {
        // Each filled field narrows the search; a number only matches the integer field.
        Assert.Equal(new[] { "4 O'Neil Close" }, Find(Criteria(("street", "O"), ("postcode", "AB1")), null, "Starts with"));
        Assert.Equal(new[] { "3 Mill Lane" }, Find(Criteria(("uprn", "3")), null, "Starts with"));
        Assert.Empty(Find(Criteria(("uprn", "3"), ("street", "High")), null, "Starts with"));
        // A postcode is matched with its spaces and case ignored.
        Assert.Equal(new[] { "1 High Street", "4 O'Neil Close" }, Find(Criteria(), "ab12cd", "Exact"));
        Assert.Equal(new[] { "1 High Street", "2 High Road" }, Find(Criteria(), "High", "Starts with"));
        // Forced upper case: the value is searched for in capitals.
        Assert.Empty(Find(Criteria(("street", "high")), null, "Starts with", true));
    }

    [Fact]
    public void OracleAndAccessWhereClausesAreWholeConditions()
    {
        var oracle = new dbOracle("nowhere", "user", "pw");
        // Text with a special character is also looked for in capitals: the two are one condition.
        Assert.Equal("((street = 'SMITH-JONES' OR street = 'Smith-Jones'))", oracle.GetWhereClause(gaz, Criteria(("street", "Smith-Jones")), null, "Exact", false));
        // Forced upper case: the postcode and the column are compared in capitals, the postcode with and without its space.
        Assert.Equal("((REPLACE(Upper(postcode), ' ', '') LIKE 'AB12CD' OR Upper(postcode) LIKE 'AB1 2CD' OR Upper(postcode) = 'AB1 2CD'))", oracle.GetWhereClause(gaz, Criteria(("postcode", "ab1 2cd")), null, "Exact", true));
        // A postcode field is matched as a postcode, its space put before the last three characters, or by the search option.
        Assert.Equal("((REPLACE(postcode, ' ', '') LIKE 'W1A0AX' OR postcode LIKE 'W1A 0AX' OR postcode LIKE 'W1A0AX%'))", oracle.GetWhereClause(gaz, Criteria(("postcode", "W1A0AX")), null, "Starts with", false));
        Assert.Equal("((postcode LIKE 'AB12CD' OR postcode LIKE 'AB1 2CD' OR postcode LIKE 'AB1 2CD%'))", new dbAccess().GetWhereClause(gaz, Criteria(("postcode", "AB1 2CD")), null, "Starts with", false));
        foreach (Database db in new Database[] { oracle, new dbAccess() })
        {
            // Search all also looks in a postcode that is no search field, as one more alternative.
            Assert.Equal("(street LIKE 'High%' OR postcode LIKE 'High')", db.GetWhereClause(gaz, Criteria().Where(c => c.Field.Name == "street").ToList(), "High", "Starts with", false));
            Assert.Equal("(postcode LIKE 'High')", db.GetWhereClause(gaz, Criteria().Where(c => c.Field.IsInteger()).ToList(), "High", "Starts with", false));
        }
    }

    [Fact]
    public void OracleListsItsTablesAndTheColumnsOfTheChosenOne()
    {
        var oracle = new dbOracle("nowhere", "user", "pw");
        Func<string, object[], string> build = (name, args) => (string)typeof(dbOracle).GetMethod(name, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(oracle, args);
        // The wizard's table page: owner and name of each table and view, Oracle's own schemas left out.
        Assert.Equal("SELECT OWNER AS \"Owner\", TABLE_NAME AS \"Table Name\" FROM ALL_CATALOG WHERE TABLE_TYPE IN ('TABLE', 'VIEW') AND OWNER NOT IN ('SYS', 'SYSTEM') ORDER BY 1, 2", build("BuildTableListQuery", null));
        // Its columns, table and owner bound in order, with types named as the field checks read them.
        Assert.Equal("SELECT COLUMN_NAME, CASE WHEN DATA_TYPE LIKE '%CHAR%' THEN 'varchar' WHEN DATA_TYPE = 'NUMBER' AND DATA_SCALE = 0 THEN 'int' WHEN DATA_TYPE IN ('NUMBER', 'FLOAT', 'BINARY_FLOAT', 'BINARY_DOUBLE') THEN 'float' WHEN DATA_TYPE = 'SDO_GEOMETRY' THEN 'geometry' ELSE DATA_TYPE END FROM ALL_TAB_COLUMNS WHERE TABLE_NAME = :p0 AND OWNER = :p1 ORDER BY COLUMN_ID", build("BuildColumnQuery", new object[] { "GAZ", "ADDRESSES" }));
        Assert.Equal(new object[] { "ADDRESSES", "GAZ" }, (List<object>)typeof(Database).GetField("_parameters", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(oracle));
    }

    [Fact]
    public void PostcodeSearchReturnsTheAddressColumnOfThatPostcode()
    {
        DataTable results = gaz.Database.FindAddressesForPostCode(gaz, "address", "ab1 2cd", false);

        Assert.Equal(new[] { "1 High Street", "4 O'Neil Close" }, results.Rows.Cast<DataRow>().Select(r => (string)r[2]).OrderBy(a => a));
    }
}

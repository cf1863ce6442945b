using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using Newtonsoft.Json.Linq;
using Npgsql;
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Commands;
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Configuration;
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Configuration.Commands;
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Logging;
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Results;
using Talbenor.WML.FindIT.ConstraintsGeognosis;
using Xunit;

[CollectionDefinition("site")]
public class SiteCollection : ICollectionFixture<FindITSite>
{
}

/// <summary>
/// The web methods over HTTP to the example site; the licensed jobs (FI-1, FI-2, FI-4) refuse
/// there, so their tries begin behind the licence check, built as ConstraintService builds them.
/// </summary>
[Collection("site")]
public class ConstraintServiceTests
{
    static readonly string Pg = Environment.GetEnvironmentVariable("TALBENOR_TEST_PG");

    // Over the west of Old Town (Conservation Areas) and the Market Hall (Listed Buildings), and
    // under the Tree Preservation Order, whose overlay is not searched; EPSG:27700.
    const string Area = "{\"type\":\"Polygon\",\"coordinates\":[[[530000,180000],[530200,180000],[530200,180200],[530000,180200],[530000,180000]]]}";
    const string AreaWkt = "POLYGON((530000 180000,530200 180000,530200 180200,530000 180200,530000 180000))";
    const string AreaBbox = "530000,180000,530200,180200";
    const string Away = "{\"type\":\"Polygon\",\"coordinates\":[[[520000,170000],[520100,170000],[520100,170100],[520000,170000]]]}";

    readonly FindITSite m_site;

    public ConstraintServiceTests(FindITSite site)
    {
        m_site = site;
    }

    GeognosisSessionFactory Sessions() => new GeognosisSessionFactory(m_site.GeognosisUrl, "Constraints.json") { TimeoutMilliseconds = 120000 };

    ConstraintsGeognosisClient Client(string sessionId) => new ConstraintsGeognosisClient
    {
        TimeoutMilliseconds = 120000,
        SessionId = sessionId,
        ConstraintsPropertyName = "ConstraintSearch&",
        GeognosisUrl = m_site.GeognosisUrl,
        SearchEnabledPredicate = i => i != 0
    };

    ConstraintSearchResults Search()
    {
        var client = Client(Sessions().CreateSession().SessionId);
        var results = client.GetConstraintsResultsFromOverlays(client.GetConstraintSearchOverlayIndices(), Area, "EPSG:27700", AreaBbox);
        results.GeometryWkt = AreaWkt;
        return results;
    }

    [Fact] // FI-1, FI-2 and FI-4 (saved with the PDF) over HTTP
    public void TheLicensedWebMethodsRefuse()
    {
        var calls = new Dictionary<string, object>
        {
            ["SearchByGeometryGeoJson"] = new { geognosisSessionId = "", geoJson = Area, wkt = AreaWkt, epsgCode = "EPSG:27700", bbox = AreaBbox, mapName = "Constraints" },
            ["CreateSession"] = new { mapName = "Constraints" },
            ["PingOrCreateSession"] = new { sessionId = "", mapName = "Constraints" },
            ["GetResultsPdf"] = new { id = "", mapName = "Constraints", contextImage = "" }
        };
        foreach (var call in calls)
        {
            var (status, body) = m_site.Post(call.Key, call.Value);
            Assert.Equal(HttpStatusCode.InternalServerError, status);
            Assert.Equal("The 'ConstraintService' web service is unlicenced.", (string)body["Message"]);
        }
    }

    [Fact] // FI-5
    public void ReadsTheMapAndServiceConfiguration()
    {
        var (status, body) = m_site.Post("GetSearchConfigForAdmin", new { mapName = "Constraints" });
        Assert.Equal(HttpStatusCode.OK, status);
        Assert.Equal(m_site.GeognosisUrl, (string)body["d"]["GeognosisUrl"]);
        Assert.Equal(120000, (int)body["d"]["TimeoutMilliseconds"]);
        Assert.True((bool)body["d"]["SaveToDB"]);
        Assert.Equal(JTokenType.Null, m_site.Post("GetSearchConfigForAdmin", new { mapName = "Elsewhere" }).Body["d"].Type);

        // The service settings, with the site connection that their ConnectionStringId names.
        var service = new SqliteBuildServiceConfigCommand(m_site.ConfigDb, "System.Data.SQLite", new ErrorReporterLogger()).GetServiceConfig();
        Assert.Equal("ConstraintSearch&", service.ConstraintSearchEnabledProperty);
        Assert.Equal(60000, service.GeognoSisPingInterval);
        Assert.Equal("FindITResults", service.DatabaseConnection.Name);
    }

    [Fact] // FI-2
    public void CreatesAndPingsSessions()
    {
        var factory = Sessions();
        IGeognosisSession session = factory.CreateSession();
        Assert.Same(session, factory.GetSession(session.SessionId));
        session.Ping();

        // A session the server does not know answers 404, on which PingOrCreateSession creates one.
        var gone = Assert.Throws<WebException>(() => factory.GetSession("gone").Ping());
        Assert.Equal(HttpStatusCode.NotFound, ((HttpWebResponse)gone.Response).StatusCode);
    }

    [Fact] // FI-1
    public void SearchesTheEnabledOverlaysByGeometry()
    {
        string sessionId = Sessions().CreateSession().SessionId;
        var client = Client(sessionId);
        var overlays = client.GetConstraintSearchOverlayIndices();
        Assert.Equal(new[] { 0, 1 }, overlays);

        var results = client.GetConstraintsResultsFromOverlays(overlays, Area, "EPSG:27700", AreaBbox);
        Assert.Equal(27700, results.Epsg);
        Assert.Equal(new[] { "Conservation Areas", "Listed Buildings" }, results.Layers.Select(l => l.LayerName));
        Assert.Equal(new[] { "Old Town", "Market Hall" }, results.Layers.Select(l => l.Features.Single().Attributes.Single(a => a.Key == "Name").Value));
        string properties = new WebClient().DownloadString($"{m_site.GeognosisUrl}/Sessions/{sessionId}/Map/Overlays/1/Properties.json");
        Assert.Equal(2, (int)JObject.Parse(properties)["Data"]["PropertyMap"]["_status&"]);

        // Layers without a feature in the area are left out.
        Assert.Empty(client.GetConstraintsResultsFromOverlays(overlays, Away, "EPSG:27700", "520000,170000,520100,170100").Layers);
    }

    [Fact] // FI-4, the PostGIS path
    public void SavesASearchAndItsLayersToPostGis()
    {
        CreateResultsTables();
        string id = new SaveResultsFactory().CreateCommand(Pg, "Npgsql", "Searches", "Constraints").Save(Search());

        using (var connection = new NpgsqlConnection(Pg))
        {
            connection.Open();
            var search = new NpgsqlCommand("SELECT ST_SRID(GEOMETRY), ST_Equals(GEOMETRY, ST_GeomFromText(@wkt, 27700)), CONSTRAINTS FROM Searches WHERE POLYGONID = @id", connection);
            search.Parameters.AddWithValue("id", Guid.Parse(id));
            search.Parameters.AddWithValue("wkt", AreaWkt);
            using (var reader = search.ExecuteReader())
            {
                Assert.True(reader.Read());
                Assert.Equal((27700, true, true), (reader.GetInt32(0), reader.GetBoolean(1), reader.GetBoolean(2)));
            }
            var layers = new NpgsqlCommand("SELECT CONSTRAINTLAYER || ':' || CONSTRAINTIDCOLUMN FROM Constraints WHERE POLYGONID = @id ORDER BY 1", connection);
            layers.Parameters.AddWithValue("id", Guid.Parse(id));
            var rows = new List<string>();
            using (var reader = layers.ExecuteReader())
                while (reader.Read())
                    rows.Add(reader.GetString(0));
            Assert.Equal(new[] { "Conservation Areas:Name", "Listed Buildings:ListEntry" }, rows);
        }
    }

    [Fact] // FI-4: the search row and the layer rows are saved together or not at all
    public void AFailedLayerRowLeavesNoSearch()
    {
        CreateResultsTables();
        var results = Search();
        Assert.ThrowsAny<NpgsqlException>(() => new SaveResultsFactory().CreateCommand(Pg, "Npgsql", "Searches", "NoSuchTable").Save(results));
        using (var connection = new NpgsqlConnection(Pg))
        {
            connection.Open();
            Assert.Equal(0L, (long)new NpgsqlCommand("SELECT count(*) FROM Searches", connection).ExecuteScalar());
        }
    }

    [Fact] // FI-4: SQL Server and Oracle, as far as their connection
    public void SqlServerAndOracleSavesRunToTheirConnection()
    {
        var factory = new SaveResultsFactory();
        var results = new ConstraintSearchResults { GeometryWkt = AreaWkt, Epsg = 27700 };
        Assert.ThrowsAny<System.Data.SqlClient.SqlException>(() =>
            factory.CreateCommand("Server=127.0.0.1,1;User ID=x;Password=x;Connect Timeout=2", "System.Data.SqlClient", "Searches", "Constraints").Save(results));
        // No Oracle client library here (with one, no server); without pooling, as Mono's Oracle
        // connection pool fails when it is finalised.
        var oracle = Record.Exception(() =>
            factory.CreateCommand("Data Source=127.0.0.1:1/x;User ID=x;Password=x;Pooling=false", "System.Data.OracleClient", "Searches", "Constraints").Save(results));
        Assert.True(oracle is DllNotFoundException || oracle is System.Data.OracleClient.OracleException, oracle?.ToString());
        Assert.Null(factory.CreateCommand("x", "MySql.Data.MySqlClient", "Searches", "Constraints"));
    }

    /// <summary>The results tables of 015's script (as the site ships it), made anew.</summary>
    void CreateResultsTables()
    {
        using (var connection = new NpgsqlConnection(Pg))
        {
            connection.Open();
            string script = File.ReadAllText(Path.Combine(m_site.Folder, "app_data", "FindITResults.PostGIS.sql"));
            new NpgsqlCommand("DROP TABLE IF EXISTS Constraints, Searches; " + script, connection).ExecuteNonQuery();
        }
    }
}

/// <summary>FI-6 over HTTP, on a site of its own, since it changes the configuration.</summary>
public class AdminTests : IClassFixture<FindITSite>
{
    readonly FindITSite m_site;

    public AdminTests(FindITSite site)
    {
        m_site = site;
    }

    [Fact] // FI-6
    public void UpdatesAndAddsMapsAndTheServiceSettings()
    {
        JToken map = m_site.Post("GetSearchConfigForAdmin", new { mapName = "Constraints" }).Body["d"];
        map["TimeoutMilliseconds"] = 5000;
        var service = new { ConnectionStringId = 1, SearchesTable = "Searches2", ConstraintsTable = "Constraints2", ConstraintSearchEnabledProperty = "Search&", MasterMapProperty = "TOID", MinimumSearchResolution = 2.5, GeognoSisPingInterval = 30000 };
        Assert.Equal(2, (int)m_site.Post("UpdateSearchConfig", new { mapSearchConfig = map, serviceConfig = service }).Body["d"]);
        map["MapName"] = "Second";
        Assert.Equal(2, (int)m_site.Post("UpdateSearchConfig", new { mapSearchConfig = map, serviceConfig = service }).Body["d"]);

        Assert.Equal(5000, (int)m_site.Post("GetSearchConfigForAdmin", new { mapName = "Constraints" }).Body["d"]["TimeoutMilliseconds"]);
        var db = new ConstraintsDb(m_site.ConfigDb, "System.Data.SQLite");
        Assert.Equal(5000, db.GetMapSearchConfiguration("Constraints").TimeoutMilliseconds);
        Assert.Equal(m_site.GeognosisUrl, db.GetMapSearchConfiguration("Second").GeognosisUrl);
        var stored = db.GetConstraintServiceConfig();
        Assert.Equal(("Searches2", 1L, 30000), (stored.SearchesTable, stored.ConnectionStringId, stored.GeognoSisPingInterval));
    }
}

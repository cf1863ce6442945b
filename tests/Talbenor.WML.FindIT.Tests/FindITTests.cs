/*
 * Tests the constraint search web site end to end. ConstraintServiceTests share one site through
 * the "site" collection and reach it two ways. Over HTTP the licensed web methods refuse.
 * Directly, the test builds the service's own objects, namely the session factory, search client,
 * save commands and report template, against the running map server, the site's SQLite
 * configuration and a PostGIS database named by an environment variable. Search feeds the save and
 * report tests, and each report's PDF is read back for its page count with PdfSharp and for its
 * text with pdftotext. AdminTests change the configuration, so they take a site of their own.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Npgsql;
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Commands;
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Configuration;
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Configuration.Commands;
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Logging;
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Results;
using Talbenor.WML.FindIT.ConstraintsGeognosis;
using Talbenor.WML.FindIT.Templating;
using Talbenor.WML.FindIT.Templating.PageFormatting;
using Xunit;

/// <summary>
/// xUnit makes one FindITSite for every class in the "site" collection and disposes it after the
/// last of them has run.
/// </summary>
[CollectionDefinition("site")]
public class SiteCollection : ICollectionFixture<FindITSite>
{
}

/// <summary>
/// The web methods over HTTP to the example site; the licensed jobs (search, sessions, saving results) refuse
/// there, so their tries begin behind the licence check, built as ConstraintService builds them.
/// </summary>
[Collection("site")]
public class ConstraintServiceTests
{
    /// <summary>
    /// A PostGIS connection string; the save tests open every database connection with it.
    /// </summary>
    static readonly string Pg = Environment.GetEnvironmentVariable("TALBENOR_TEST_PG");

    // Over the west of Old Town (Conservation Areas) and the Market Hall (Listed Buildings), and
    // under the Tree Preservation Order, whose overlay is not searched; EPSG:27700.
    const string Area = "{\"type\":\"Polygon\",\"coordinates\":[[[530000,180000],[530200,180000],[530200,180200],[530000,180200],[530000,180000]]]}";
    /// <summary>
    /// The same square as Area, as WKT, used for saving and for comparing the stored geometry.
    /// </summary>
    const string AreaWkt = "POLYGON((530000 180000,530200 180000,530200 180200,530000 180200,530000 180000))";
    /// <summary>
    /// The square's bounds: minimum x and y, then maximum x and y.
    /// </summary>
    const string AreaBbox = "530000,180000,530200,180200";
    /// <summary>
    /// A triangle 10 km south and west of Area in the grid's metres, with no constraint feature in
    /// it.
    /// </summary>
    const string Away = "{\"type\":\"Polygon\",\"coordinates\":[[[520000,170000],[520100,170000],[520100,170100],[520000,170000]]]}";

    readonly FindITSite m_site;

    public ConstraintServiceTests(FindITSite site)
    {
        m_site = site;
    }

    /// <summary>
    /// A new factory for each call, so sessions are not shared through it; two minutes allows for
    /// slow first requests to the server.
    /// </summary>
    GeognosisSessionFactory Sessions() => new GeognosisSessionFactory(m_site.GeognosisUrl, "Constraints.json") { TimeoutMilliseconds = 120000 };

    /// <summary>
    /// SearchEnabledPredicate keeps the overlays whose "ConstraintSearch&amp;" value is nonzero,
    /// which gives overlays 0 and 1 in the search test.
    /// </summary>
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
        // Each search runs in a session of its own.
        var client = Client(Sessions().CreateSession().SessionId);
        var results = client.GetConstraintsResultsFromOverlays(client.GetConstraintSearchOverlayIndices(), Area, "EPSG:27700", AreaBbox);
        // The PostGIS check later compares the saved geometry with this WKT, and the SQL Server
        // and Oracle saves set the same field.
        results.GeometryWkt = AreaWkt;
        return results;
    }

    [Fact] // the search, the sessions and the PDF (with which the results are saved) over HTTP
    public void TheLicensedWebMethodsRefuse()
    {
        // Each licensed method gets the parameter names it expects; empty ids are enough because
        // each call is expected to end in the same licence message.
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
            // An ASP.NET JSON web service reports an exception as status 500 with its message in
            // the body's Message field.
            Assert.Equal(HttpStatusCode.InternalServerError, status);
            Assert.Equal("The 'ConstraintService' web service is unlicenced.", (string)body["Message"]);
        }
    }

    [Fact]
    public void ReadsTheMapAndServiceConfiguration()
    {
        var (status, body) = m_site.Post("GetSearchConfigForAdmin", new { mapName = "Constraints" });
        Assert.Equal(HttpStatusCode.OK, status);
        // JSON web service replies wrap the return value in "d"; the URL read back is this run's,
        // taken from the edited script.
        Assert.Equal(m_site.GeognosisUrl, (string)body["d"]["GeognosisUrl"]);
        Assert.Equal(120000, (int)body["d"]["TimeoutMilliseconds"]);
        Assert.True((bool)body["d"]["SaveToDB"]);
        // An unknown map name answers null rather than an error.
        Assert.Equal(JTokenType.Null, m_site.Post("GetSearchConfigForAdmin", new { mapName = "Elsewhere" }).Body["d"].Type);

        // The service settings, with the site connection that their ConnectionStringId names.
        var service = new SqliteBuildServiceConfigCommand(m_site.ConfigDb, "System.Data.SQLite", new ErrorReporterLogger()).GetServiceConfig();
        Assert.Equal("ConstraintSearch&", service.ConstraintSearchEnabledProperty);
        Assert.Equal(60000, service.GeognoSisPingInterval);
        Assert.Equal("FindITResults", service.DatabaseConnection.Name);
    }

    [Fact]
    public void CreatesAndPingsSessions()
    {
        var factory = Sessions();
        IGeognosisSession session = factory.CreateSession();
        // The factory keeps the sessions it makes, so a lookup by id returns the same object.
        Assert.Same(session, factory.GetSession(session.SessionId));
        session.Ping();

        // A session the server does not know answers 404, on which PingOrCreateSession creates one.
        var gone = Assert.Throws<WebException>(() => factory.GetSession("gone").Ping());
        Assert.Equal(HttpStatusCode.NotFound, ((HttpWebResponse)gone.Response).StatusCode);
    }

    [Fact]
    public void SearchesTheEnabledOverlaysByGeometry()
    {
        string sessionId = Sessions().CreateSession().SessionId;
        var client = Client(sessionId);
        var overlays = client.GetConstraintSearchOverlayIndices();
        Assert.Equal(new[] { 0, 1 }, overlays);

        var results = client.GetConstraintsResultsFromOverlays(overlays, Area, "EPSG:27700", AreaBbox);
        Assert.Equal(27700, results.Epsg);
        // Layers come in overlay order, with one feature of each found inside Area.
        Assert.Equal(new[] { "Conservation Areas", "Listed Buildings" }, results.Layers.Select(l => l.LayerName));
        Assert.Equal(new[] { "Old Town", "Market Hall" }, results.Layers.Select(l => l.Features.Single().Attributes.Single(a => a.Key == "Name").Value));
        // The search leaves state on the server's session: overlay 1's "_status&" property, read
        // straight from the server, is 2 afterwards.
        string properties = new WebClient().DownloadString($"{m_site.GeognosisUrl}/Sessions/{sessionId}/Map/Overlays/1/Properties.json");
        Assert.Equal(2, (int)JObject.Parse(properties)["Data"]["PropertyMap"]["_status&"]);

        // Layers without a feature in the area are left out.
        Assert.Empty(client.GetConstraintsResultsFromOverlays(overlays, Away, "EPSG:27700", "520000,170000,520100,170100").Layers);
    }

    [Fact] // the PostGIS path
    public void SavesASearchAndItsLayersToPostGis()
    {
        CreateResultsTables();
        // Save returns the new search's id as a GUID string, the key of both the search row and
        // its layer rows.
        string id = new SaveResultsFactory().CreateCommand(Pg, "Npgsql", "Searches", "Constraints").Save(Search());

        using (var connection = new NpgsqlConnection(Pg))
        {
            connection.Open();
            // Checks the stored geometry's SRID, its equality with the searched square, and that
            // CONSTRAINTS reads true.
            var search = new NpgsqlCommand("SELECT ST_SRID(GEOMETRY), ST_Equals(GEOMETRY, ST_GeomFromText(@wkt, 27700)), CONSTRAINTS FROM Searches WHERE POLYGONID = @id", connection);
            search.Parameters.AddWithValue("id", Guid.Parse(id));
            search.Parameters.AddWithValue("wkt", AreaWkt);
            using (var reader = search.ExecuteReader())
            {
                Assert.True(reader.Read());
                Assert.Equal((27700, true, true), (reader.GetInt32(0), reader.GetBoolean(1), reader.GetBoolean(2)));
            }
            // One row per layer, holding the layer name and its id column (Name, or ListEntry);
            // ORDER BY 1 fixes the order for the comparison.
            var layers = new NpgsqlCommand("SELECT CONSTRAINTLAYER || ':' || CONSTRAINTIDCOLUMN FROM Constraints WHERE POLYGONID = @id ORDER BY 1", connection);
            layers.Parameters.AddWithValue("id", Guid.Parse(id));
            var rows = new List<string>();
            using (var reader = layers.ExecuteReader())
                while (reader.Read())
                    rows.Add(reader.GetString(0));
            Assert.Equal(new[] { "Conservation Areas:Name", "Listed Buildings:ListEntry" }, rows);
        }
    }

    [Fact] // the search row and the layer rows are saved together or not at all
    public void AFailedLayerRowLeavesNoSearch()
    {
        CreateResultsTables();
        var results = Search();
        // Naming a missing constraints table makes the layer insert throw, and the empty Searches
        // table then shows the search row was not kept either.
        Assert.ThrowsAny<NpgsqlException>(() => new SaveResultsFactory().CreateCommand(Pg, "Npgsql", "Searches", "NoSuchTable").Save(results));
        using (var connection = new NpgsqlConnection(Pg))
        {
            connection.Open();
            Assert.Equal(0L, (long)new NpgsqlCommand("SELECT count(*) FROM Searches", connection).ExecuteScalar());
        }
    }

    [Fact] // SQL Server and Oracle, as far as their connection
    public void SqlServerAndOracleSavesRunToTheirConnection()
    {
        var factory = new SaveResultsFactory();
        var results = new ConstraintSearchResults { GeometryWkt = AreaWkt, Epsg = 27700 };
        // The closed port makes the SQL Server save fail at connect, within its two-second
        // timeout.
        Assert.ThrowsAny<System.Data.SqlClient.SqlException>(() =>
            factory.CreateCommand("Server=127.0.0.1,1;User ID=x;Password=x;Connect Timeout=2", "System.Data.SqlClient", "Searches", "Constraints").Save(results));
        // No Oracle client library here (with one, no server); without pooling, as Mono's Oracle
        // connection pool fails when it is finalised.
        var oracle = Record.Exception(() =>
            factory.CreateCommand("Data Source=127.0.0.1:1/x;User ID=x;Password=x;Pooling=false", "System.Data.OracleClient", "Searches", "Constraints").Save(results));
        // Either exception shows the Oracle command got as far as opening its connection.
        Assert.True(oracle is DllNotFoundException || oracle is System.Data.OracleClient.OracleException, oracle?.ToString());
        // A provider with no command in the factory gives null rather than an exception.
        Assert.Null(factory.CreateCommand("x", "MySql.Data.MySqlClient", "Searches", "Constraints"));
    }

    [Fact]
    public void TheReportHoldsTheSearchsLayers()
    {
        var results = Search();
        results.PolygonId = "42";
        // Report also sets ContextImage on results before the same object is posted to the site
        // below.
        string text = Report(results, out int pages);

        // Front page, one page a layer, back page.
        Assert.Equal(4, pages);
        Assert.Contains("Search polygon: 42", text);
        Assert.Contains("Constraint features found: 2", text);
        foreach (string found in new[] { "Conservation Areas (features: 1)", "Name: Old Town", "Listed Buildings (features: 1)", "Market Hall", "Page 1 of 4", "Page 4 of 4" })
            Assert.Contains(found, text);

        // Asked of the site as the browser asks it, behind the licence check: the PDF alone.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Report.ashx"), Path.Combine(m_site.Folder, "Report.ashx"), true);
        byte[] download;
        using (var browser = new WebClient())
            download = browser.UploadData(m_site.SiteUrl + "Report.ashx", Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(results)));
        Assert.Equal("%PDF", Encoding.ASCII.GetString(download, 0, 4));
        text = Text(download);
        foreach (string found in new[] { "Search polygon: 42", "Name: Old Town", "Market Hall", "Page 4 of 4" })
            Assert.Contains(found, text);
    }

    [Fact] // a layer too long for a page goes on over the next ones, and none of it is lost
    public void LongLayersSplitOverPages()
    {
        var results = new ConstraintSearchResults { SearchDateTime = new DateTime(2024, 3, 5, 14, 7, 9), PolygonId = "7" };
        var large = new LayerAttributes { LayerName = "Tree Preservation Orders" };
        var feature = new FeatureAttributes();
        feature.AddAttribute(new SisAttribute { Key = "Order", Value = "TPO-1" });
        // One feature of 45 attributes, the order plus 44 trees, too long for a single page.
        for (int i = 1; i <= 44; i++)
            feature.AddAttribute(new SisAttribute { Key = "Tree" + i, Value = "Oak " + i });
        large.Features.Add(feature);
        var small = new LayerAttributes { LayerName = "Flood Zones" };
        // Ten features of three attributes each.
        for (int i = 1; i <= 10; i++)
        {
            var zone = new FeatureAttributes();
            zone.AddAttribute(new SisAttribute { Key = "Zone", Value = "Z" + i });
            zone.AddAttribute(new SisAttribute { Key = "Risk", Value = "Risk " + i });
            zone.AddAttribute(new SisAttribute { Key = "Source", Value = "River " + i });
            small.Features.Add(zone);
        }
        results.Layers.AddRange(new[] { large, small });
        string text = Report(results, out int pages);

        // 19 attribute rows a page under a feature's header (20 with the site's settings): 44 go
        // on 3 pages; 3-row features, 6 a page: 10 go on 2 pages.
        Assert.Equal(1 + 3 + 2 + 1, pages);
        Assert.Contains("05/03/2024", text);
        Assert.Contains("Page 7 of 7", text);
        // Each layer's name appears once, so its continuation pages do not repeat it.
        Assert.Single(Occurrences(text, "Tree Preservation Orders"));
        Assert.Single(Occurrences(text, "Flood Zones"));
        // The newline after each value shows every row whole on its own line, none split at a page
        // break.
        for (int i = 1; i <= 44; i++)
            Assert.Contains($"Tree{i}: Oak {i}\n", text);
        for (int i = 1; i <= 10; i++)
            Assert.Contains($"Zone: Z{i}\n", text);
    }

    [Fact] // the search and the report behind the licence: JSON and link values of the results become plain values
    public void JsonAndLinkValuesBecomePlain()
    {
        var feature = new FeatureAttributes();
        // Key names follow the attribute count so far, Key0 to Key3.
        foreach (string value in new[] { "{\"Grade\":\"II\"}", "[\"II\",\"II*\"]", "{}", "<a href=\"http://example.org/1\" target=\"_blank\">1</a>" })
            feature.AddAttribute(new SisAttribute { Key = "Key" + feature.Attributes.Count, Value = value });
        var layer = new LayerAttributes { LayerName = "Listed Buildings" };
        layer.Features.Add(feature);
        var results = new ConstraintSearchResults();
        results.Layers.Add(layer);
        object service = Activator.CreateInstance(typeof(Talbenor.WML.FindIT.ConstraintServiceDefinition.ConstraintService));
        // The two private steps run in this order by reflection on a service made with its
        // parameterless constructor.
        foreach (string step in new[] { "fixJsonValues", "RemoveAnchorTags" })
            service.GetType().GetMethod(step, System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(service, new object[] { results });
        // An object of one property becomes that property's value, an array and an empty object
        // are left as they were, and a link becomes its href.
        Assert.Equal(new[] { "II", "[\"II\",\"II*\"]", "{}", "http://example.org/1" }, feature.Attributes.Select(a => a.Value));
    }

    static IEnumerable<int> Occurrences(string text, string value)
    {
        // Each search starts one past the last match, so overlapping matches are counted too.
        for (int i = text.IndexOf(value); i >= 0; i = text.IndexOf(value, i + 1))
            yield return i;
    }

    /// <summary>
    /// The report as GeneratePdf makes it, from the site's map configuration (its template paths
    /// are read from the site's folder), with a context map; its text (pdftotext) and page count.
    /// </summary>
    string Report(ConstraintSearchResults results, out int pages)
    {
        // The Constraints map's settings come from the copied site's SQLite database, the same
        // settings the site reads.
        MapSearchConfig config = new ConstraintsDb(m_site.ConfigDb, "System.Data.SQLite").GetMapSearchConfiguration("Constraints");
        string Site(string path) => Path.Combine(m_site.Folder, path);
        // Template paths in the configuration are relative and are resolved against the copied
        // site's folder.
        var template = new ConstraintTemplate(new PageFormatter { RowHeightCoefficient = config.RowHeightCoefficient, PageHeight = config.PageHeight }, Site(config.TableTemplateFile))
        {
            FrontTemplate = new FrontPage(TemplateLoader.GetFrontPageTemplate(Site(config.FrontTemplateFile))),
            BackTemplate = new BackPage(TemplateLoader.GetBackPageTemplate(Site(config.BackTemplateFile)))
        };
        // A 40 by 30 solid PNG, embedded as a data URL, serves as the context map.
        using (var map = new Bitmap(40, 30))
        using (var png = new MemoryStream())
        {
            using (Graphics graphics = Graphics.FromImage(map))
                graphics.Clear(Color.SteelBlue);
            map.Save(png, System.Drawing.Imaging.ImageFormat.Png);
            results.ContextImage = "data:image/png;base64," + Convert.ToBase64String(png.ToArray());
        }
        byte[] pdf = template.NewMethodology(results).ToArray();
        // Import mode opens the PDF only to read its page count.
        pages = PdfSharp.Pdf.IO.PdfReader.Open(new MemoryStream(pdf), PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import).PageCount;
        return Text(pdf);
    }

    static string Text(byte[] pdf)
    {
        // pdftotext reads a file, so the bytes go through a temporary one, which is deleted even
        // if the process fails.
        string file = Path.GetTempFileName();
        try
        {
            File.WriteAllBytes(file, pdf);
            // The "-" output argument sends the text to standard output, which is read to its end.
            using (Process pdftotext = Process.Start(new ProcessStartInfo("pdftotext", $"\"{file}\" -") { UseShellExecute = false, RedirectStandardOutput = true }))
                return pdftotext.StandardOutput.ReadToEnd();
        }
        finally
        {
            File.Delete(file);
        }
    }

    [Fact] // the map page's two menu items and their dialogs
    public void TheMapPageShowsBothMenuItemsAndTheirDialogs()
    {
        // The empty path asks for the site's default page.
        var (status, page) = m_site.Get("");
        Assert.Equal(HttpStatusCode.OK, status);
        Assert.Contains("<a id=\"PrePlanningConstraintsMenuItem\" data-dialog=\"FindITDialog\">Find It</a>", page);
        Assert.Contains("<a id=\"FindItAdminMenuId\" data-dialog=\"FindItAdminDialogId\">Find It Options</a>", page);
        Assert.Contains("<div id=\"FindITDialog\">", page);
        Assert.Contains("<div id=\"FindItAdminDialogId\" class=\"hidden\">", page);

        // The admin dialog: its form, its scripts and its map's settings.
        Assert.Contains("id=\"ManageFindITControl_GeognoSISURL\"", page);
        Assert.Contains("Admin.ManageFindITControl = class", page);
        Assert.Contains("Admin.ManageFindITDialog = class", page);
        Assert.Contains($"'GeognosisUrl':'{m_site.GeognosisUrl}'", page);

        // The constraints dialog: its client class and settings, but no scripts: the licence refuses them.
        Assert.Contains("create('Talbenor.UI.Extension.FindIT.MainDialog', {id: 'FindITDialog'", page);
        Assert.Contains("searchEndpoint: 'ConstraintService.asmx/SearchByGeometryGeoJson'", page);
        Assert.Contains("pingIntervalMs: 60000", page);
        // The constraints dialog's class scripts and the axios library stay out of the page,
        // although the admin scripts are inline.
        Assert.DoesNotContain("FindIT.MainDialog = class", page);
        Assert.DoesNotContain("axios", page);

        // The static files still answer with status 200.
        foreach (string file in new[] { "css/Talbenor.WML.FindIT.Admin.css", "img/SearchUIOn.png", "img/SearchUIOff.png", "js/axios.min.js" })
            Assert.Equal(HttpStatusCode.OK, m_site.Get(file).Status);
    }

    [Fact] // behind the licence: the scripts the dialog emits are in the plug-in, one by one and in one
    public void TheConstraintsDialogsScriptsAreInThePlugIn()
    {
        var plugIn = typeof(Talbenor.WML.FindIT.Controls.PrePlanningConstraintsDialog).Assembly;
        string Script(string name)
        {
            // Resource names are the plug-in's namespace and folder plus the file name; a missing
            // one gives a null stream and so a null script.
            using (Stream stream = plugIn.GetManifestResourceStream("Talbenor.WML.FindIT.Resources.PrePlanningConstraints." + name))
                return stream == null ? null : new StreamReader(stream).ReadToEnd();
        }
        string min = Script("Min.js");
        foreach (string name in new[] { "MainDialog", "ResultsDialog", "StateContainer", "LabelledButtonControl", "SnappingEnabledControl", "AttributesDialog" })
        {
            Assert.Contains($"FindIT.{name} = class", Script(name + ".js"));
            // Min.js holds all six classes in one file.
            Assert.Contains($"FindIT.{name} = class", min);
        }
    }

    /// <summary>The results tables of 015's script (as the site ships it), made anew.</summary>
    void CreateResultsTables()
    {
        using (var connection = new NpgsqlConnection(Pg))
        {
            connection.Open();
            string script = File.ReadAllText(Path.Combine(m_site.Folder, "app_data", "FindITResults.PostGIS.sql"));
            // The drop and the shipped PostGIS script run as one command, so each test starts with
            // empty results tables.
            new NpgsqlCommand("DROP TABLE IF EXISTS Constraints, Searches; " + script, connection).ExecuteNonQuery();
        }
    }
}

/// <summary>The admin web methods over HTTP, on a site of its own, since they change the configuration.</summary>
public class AdminTests : IClassFixture<FindITSite>
{
    readonly FindITSite m_site;

    public AdminTests(FindITSite site)
    {
        m_site = site;
    }

    [Fact]
    public void UpdatesAndAddsMapsAndTheServiceSettings()
    {
        // Starts from the map's current settings, so only the timeout differs.
        JToken map = m_site.Post("GetSearchConfigForAdmin", new { mapName = "Constraints" }).Body["d"];
        map["TimeoutMilliseconds"] = 5000;
        var service = new { ConnectionStringId = 1, SearchesTable = "Searches2", ConstraintsTable = "Constraints2", ConstraintSearchEnabledProperty = "Search&", MasterMapProperty = "TOID", MinimumSearchResolution = 2.5, GeognoSisPingInterval = 30000 };
        // The update and the add below both answer 2.
        Assert.Equal(2, (int)m_site.Post("UpdateSearchConfig", new { mapSearchConfig = map, serviceConfig = service }).Body["d"]);
        // A new map name makes the same call add a second map with the same settings.
        map["MapName"] = "Second";
        Assert.Equal(2, (int)m_site.Post("UpdateSearchConfig", new { mapSearchConfig = map, serviceConfig = service }).Body["d"]);

        Assert.Equal(5000, (int)m_site.Post("GetSearchConfigForAdmin", new { mapName = "Constraints" }).Body["d"]["TimeoutMilliseconds"]);
        var db = new ConstraintsDb(m_site.ConfigDb, "System.Data.SQLite");
        Assert.Equal(5000, db.GetMapSearchConfiguration("Constraints").TimeoutMilliseconds);
        // The new map keeps the server URL of the settings it was copied from.
        Assert.Equal(m_site.GeognosisUrl, db.GetMapSearchConfiguration("Second").GeognosisUrl);
        var stored = db.GetConstraintServiceConfig();
        // The service settings sent are stored and read back, among them SearchesTable, the
        // connection id and the ping interval.
        Assert.Equal(("Searches2", 1L, 30000), (stored.SearchesTable, stored.ConnectionStringId, stored.GeognoSisPingInterval));
    }
}

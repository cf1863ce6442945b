using System.Data;
using System.Linq;
using System.Reflection;
using Gazetteer;
using SisHost;
using Talbenor.SIS.GisLink.Library;
using Xunit;

/// <summary>
/// The results page's Save, through the SIS stand-in. The page itself is WPF, which does
/// not load here; it hands its selected rows and label settings to SearchResultsOverlay. The
/// property and list names the add-in hides are the placeholder's ids as text.
/// </summary>
[Collection("Loader")]
public class MapTests
{
    [GisLinkProgram("Probe")]
    public class Probe
    {
        public readonly SisApplication Application;

        public Probe(SisApplication application)
        {
            Application = application;
        }
    }

    private static DataView Results()
    {
        var table = new DataTable();
        foreach (string column in new[] { "easting", "northing", "address", "postcode" })
        {
            table.Columns.Add(column, column.EndsWith("ing") ? typeof(double) : typeof(string));
        }
        table.Rows.Add(400001.0, 300001.0, "1 High Street", "AB1 2CD");
        table.Rows.Add(400002.5, 300002.0, "2 High Road", "AB1 2CE");
        return table.DefaultView;
    }

    /// <summary>
    /// A host whose desktop the add-in takes over, as the one that loaded it: the Loader keeps
    /// the application the host hands its constructor.
    /// </summary>
    private static Host LoadedHost()
    {
        var host = new Host();
        var probe = (Probe)host.Load(typeof(Probe));
        typeof(Loader).GetField("g_SisApp", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, probe.Application);
        Loader.SIS = null;
        return host;
    }

    [Fact]
    public void SelectedResultsBecomeLabelledPointsInANewOverlay()
    {
        Host host = LoadedHost();
        var overlay = new SearchResultsOverlay(new Gazetteer.Gazetteer("Addresses"), "Name", "2500", "a", "b", "c", 10);
        host.Answers["GisGetNumWnd%"] = args => 1;
        host.Document.Properties["4/0/-1315517347"] = "-1315517361";

        Assert.True(overlay.IsSisProductRunningWorkspace(Loader.SIS));
        overlay.WriteResults(Results(), false, false);

        Overlay results = Assert.Single(host.Document.Overlays);
        Assert.Equal("-1315517590", results.Name);
        Assert.Equal(2500.0, results.Props["-1315517226"]);
        Assert.Equal(new[] { 400001.0, 300001.0, 400002.5, 300002.0 }, results.Items.SelectMany(i => i.Points[0].Take(2)));
        Assert.All(results.Items, i => Assert.Equal("Addresses", i.Props["-1315517239"]));
        Assert.Equal("1 High Street-1315517248AB1 2CD", results.Items[0].Props["-1315517186"]);
        Assert.Equal("2500", host.Document.Profile["-1315517850"]);
        Assert.Contains(host.Calls, c => c.StartsWith("Execute GisSetViewExtent("));
    }

    [Fact]
    public void TheLabelThemeIsAddedAndTheDesktopTakenOverAgainAfterIt()
    {
        Host host = LoadedHost();
        var overlay = new SearchResultsOverlay(new Gazetteer.Gazetteer("Addresses"), "Name", "not a scale", "line 1", "line 2", "line 3", 12);

        overlay.WriteResults(Results().Cast<DataRowView>().Take(1), true, false);

        Assert.Contains("Execute GisSetStr(13, 0, \"-1315517405\", \"line 1\")", host.Calls);
        Assert.Contains("Execute GisSetInt(13, 0, \"-1315516948\", 12)", host.Calls);
        Assert.Contains("Execute GisInsertOverlayTheme(0, \"-1315517008\", 0)", host.Calls);
        // The theme released the desktop; the rest of Save ran on a new one.
        int released = host.Calls.IndexOf(host.Calls.First(c => c.StartsWith("Release")));
        Assert.Contains(host.Calls.Skip(released), c => c.StartsWith("Takeover"));
        Assert.Equal("1250", host.Document.Profile["-1315517850"]);
        Assert.Equal(1250.0, host.Document.Properties["4/0/-1315517293"]);
    }
}

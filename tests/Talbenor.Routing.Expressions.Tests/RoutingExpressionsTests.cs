/*
 * Tests for routing expressions kept as NOL objects and for the routing dialog filled from them.
 * Start builds a host with one open NOL, a Roads overlay and engine folders next to the test
 * binaries. Dialog builds a bare form with tagged SIS, OSRM and Valhalla tabs, which
 * RoutingExpressions fills from its Load handler. Because of that, each dialog test must call Show
 * before reading any control. Profile keys set before Show decide what the dialog picks.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using SisHost;
using Talbenor.Routing;
using Talbenor.SIS.GisLink.Library;
using Xunit;

public class RoutingExpressionsTests
{
    /// <summary>
    /// A three-part full name; its middle part becomes a tree group and its last part the leaf that
    /// the dialog tests expect selected.
    /// </summary>
    const string Expr = "Shrtname\\RoutingUnitSettingLink\\Fast";

    /// <summary>
    /// Values are pasted in without escaping, so a title, expression or units value holding a quote
    /// or backslash would break the JSON.
    /// </summary>
    static string Json(string title, string expression, string units) =>
        "{\"DataObject\":{\"Title\":\"" + title + "\",\"Description\":\"d\",\"Value\":{\"Expression\":\"" + expression + "\",\"Units\":\"" + units + "\"}}}";

    /// <summary>A host with one open NOL holding a routing expression, a spatial filter and an OSRM entry.</summary>
    static (Host host, Desktop sis, string nol) Start()
    {
        var host = new Host();
        // A fresh temporary NOL file for each call, so tests never share saved objects.
        string nol = Path.Combine(Path.GetTempPath(), "r13-" + Guid.NewGuid().ToString("N") + ".nol");
        Desktop sis = host.NewDesktop();
        sis.NolCreate(nol);
        sis.NolInsert(nol, 0, 0);
        // Makes the new NOL the current one, which DefineNolObject below writes into.
        sis.SetStr(2, 0, "$ncid", nol);
        sis.DefineNolObject("Routing_Expression", Expr, Json("t", "speed", "metres"));
        // A third-party OSRM entry: the tests expect it as the OSRM list's "truck" item, but never
        // among the routing expressions.
        sis.DefineNolObject("Routing_Expression", "3rd-party-OSRM:truck", Json("truck", "Murram, truck", ""));
        sis.DefineNolObject(ImplicitObjectConstants.SPATIAL, "NoGo", "locus");
        var roads = new Overlay { Name = "Roads" };
        roads.Props["VISIBLE"] = 1;
        roads.Props["SIS EXTERNAL CATALOG NAME"] = "Roads";
        host.Document.Overlays.Add(roads);
        host.Document.Properties["4/0/NOVERLAYS"] = 1;
        // Engine folders beside the test binaries: Murram/car.dll is expected to become the OSRM
        // item "car", and the Valhalla/bike folder the Valhalla item "bike".
        string bin = AppDomain.CurrentDomain.BaseDirectory;
        Directory.CreateDirectory(Path.Combine(bin, "Murram"));
        File.WriteAllText(Path.Combine(bin, "Murram", "car.dll"), "");
        Directory.CreateDirectory(Path.Combine(bin, "Valhalla", "bike"));
        return (host, sis, nol);
    }

    /// <summary>
    /// A routing dialog laid out as 010's and 012's: SIS, OSRM and Valhalla tabs, on the form or on
    /// the first page of a wizard as in 012's itinerary; it fills itself on Load.
    /// </summary>
    static (Form form, TabControl tabs) Dialog(Desktop sis, RoutingCommand command, bool wizard = false)
    {
        var form = new Form();
        var tabs = new TabControl();
        // The Tag values are what tab lookups and the engine names read back go by; the tab
        // captions play no part.
        var sisTab = new TabPage("Routing") { Tag = "SIS" };
        sisTab.Controls.AddRange(new Control[] {
            new TreeView(), new ComboBox { Name = "cbSpatialFilter" }, new TextBox { Name = "cbOverlay" },
            new TextBox { Name = "tbSnapRadius" }, new CheckBox { Name = "cb2D" } });
        var osrmTab = new TabPage("OSRM") { Tag = "OSRM" };
        osrmTab.Controls.Add(new ListBox { Name = "lbOsrmExpression" });
        var valhallaTab = new TabPage("Valhalla") { Tag = "VALHALLA" };
        valhallaTab.Controls.Add(new ListBox { Name = "lbValhallaExpression" });
        tabs.TabPages.AddRange(new[] { sisTab, osrmTab, valhallaTab });
        // In the wizard layout the tabs sit one level deeper, inside the first WizardPage; the
        // tests still expect them to be found there.
        if (wizard)
        {
            var page = new AeroWizard.WizardPage();
            page.Controls.Add(tabs);
            var control = new AeroWizard.WizardControl();
            control.Pages.Add(page);
            control.Pages.Add(new AeroWizard.WizardPage());
            form.Controls.Add(control);
        }
        else
            form.Controls.Add(tabs);
        // Filling happens only when the form loads, so callers must Show the form first.
        form.Load += (s, e) => RoutingExpressions.SetUpRoutingTabCtrl(sis, command, form);
        return (form, tabs);
    }

    /// <summary>
    /// Reads the single ListBox on the tab with this Tag, as strings; First throws if no tab
    /// carries the tag, Single if the tab has no ListBox or more than one.
    /// </summary>
    static string[] Items(TabControl tabs, string tag) =>
        tabs.TabPages.Cast<TabPage>().First(p => (string)p.Tag == tag).Controls.OfType<ListBox>().Single().Items.Cast<object>().Select(o => o.ToString()).ToArray();

    [Fact]
    public void ReadsTheExpressionsThatStartUpSaves()
    {
        var (host, sis, nol) = Start();
        // 012's start-up: one expression, named and saved twice.
        var rexp = new RoutingExpression { NodeName = "RoutingDb", Units = "metres", ExpressionName = "Quickest", Expression = "time" };
        rexp.Save(sis, nol);
        rexp.ExpressionName = "Shortest";
        rexp.Expression = "length";
        rexp.Save(sis, nol);

        // Reading through a second desktop checks that the saved objects live in the NOL itself,
        // not in the desktop that wrote them.
        var read = new RoutingExpressions(host.NewDesktop()).Expressions.Where(e => e.NodeName == "RoutingDb").ToList();
        Assert.Equal(new[] { "Shrtname\\RoutingDb\\Quickest", "Shrtname\\RoutingDb\\Shortest" }, read.Select(e => e.FullName));
        Assert.Equal(new[] { "Quickest", "Shortest" }, read.Select(e => e.ExpressionName));
        Assert.Equal(new[] { "time", "length" }, read.Select(e => e.Expression));
        Assert.All(read, e => Assert.Equal(nol, e.Nol));
        // Title is the node and expression names, each followed by a backslash.
        Assert.Equal("RoutingDb\\Shortest\\", read[1].Title);
        // third-party entries and other classes are not routing expressions
        Assert.Equal(3, new RoutingExpressions(sis).Expressions.Count);
    }

    [Fact]
    public void TheFirstListThatHoldsAKeyWins()
    {
        var (host, sis, nol) = Start();
        // A second NOL made current defines the same key as Start's expression, but with another
        // expression; only the first NOL's entry should come back.
        string second = Path.Combine(Path.GetTempPath(), "r13-" + Guid.NewGuid().ToString("N") + ".nol");
        sis.NolCreate(second);
        sis.NolInsert(second, 1, 0);
        sis.SetStr(2, 0, "$ncid", second);
        sis.DefineNolObject("Routing_Expression", Expr, Json("t", "other", "metres"));

        var read = new RoutingExpressions(sis).Expressions.Where(e => e.FullName == Expr).ToList();
        Assert.Single(read);
        Assert.Equal(nol, read[0].Nol);
    }

    [Fact]
    public void FillsTheDialogsTabsFromTheNolsFoldersAndProfile()
    {
        var (host, sis, nol) = Start();
        host.Document.Profile["RoutingEngineSelected"] = "SIS";
        host.Document.Profile["RoutingExpressionSelected"] = Expr;
        host.Document.Profile["RoutingExpressionFilterSelected"] = "NoGo";
        host.Document.Profile["RoutingExpressionSnapRadius"] = "25";
        host.Document.Profile["RoutingExpressionOverlayName"] = "Roads";
        host.Document.Profile["RoutingExpressionSnapIn2D"] = "No";
        var (form, tabs) = Dialog(sis, RoutingCommand.Measure);
        using (form)
        {
            form.Show();
            TabPage page = tabs.TabPages[0];
            TreeView tree = page.Controls.OfType<TreeView>().Single();
            // Tree roots are the groups, here "Shortest fastest" and "RoutingUnitSettingLink"
            // taken from Expr's middle part; the saved Expr selects its leaf, "Fast".
            Assert.Equal(new[] { "Shortest fastest", "RoutingUnitSettingLink" }, tree.Nodes.Cast<TreeNode>().Select(n => n.Text));
            Assert.Equal("Fast", tree.SelectedNode.Text);
            ComboBox filter = page.Controls.OfType<ComboBox>().Single();
            // NONE always comes first in the filter list, ahead of the NOL's spatial filters.
            Assert.Equal(new object[] { ImplicitObjectConstants.NONE, "NoGo" }, filter.Items.Cast<object>());
            Assert.Equal("NoGo", filter.SelectedItem);
            Assert.Equal("25", page.Controls["tbSnapRadius"].Text);
            Assert.Equal("Roads", page.Controls["cbOverlay"].Text);
            // The profile's "No" for snapping in 2D leaves the box unchecked.
            Assert.False(((CheckBox)page.Controls["cb2D"]).Checked);
            // "car" comes from the Murram folder's dll and "truck" from the NOL entry.
            Assert.Equal(new[] { "car", "truck" }, Items(tabs, "OSRM"));
            Assert.Equal(new[] { "bike" }, Items(tabs, "VALHALLA"));
            // With "SIS" saved as the engine, the SIS tab, index 0, is the one selected.
            Assert.Equal(0, tabs.SelectedIndex);
        }
    }

    [Fact]
    public void CommandsWithoutManyToManyLoseTheValhallaTab()
    {
        var (host, sis, nol) = Start();
        host.Document.Profile["RoutingEngineSelected"] = "VALHALLA";
        // 010's risk mapping dialog
        var (form, tabs) = Dialog(sis, RoutingCommand.RoutingMapping);
        using (form)
        {
            form.Show();
            // The Valhalla tab is removed for this command, so the saved "VALHALLA" choice matches
            // no tab and SelectedIndex stays at -1.
            Assert.Equal(new[] { "SIS", "OSRM" }, tabs.TabPages.Cast<TabPage>().Select(p => (string)p.Tag));
            Assert.Equal(-1, tabs.SelectedIndex);
            // no saved choice: only the fixed entry is in the tree, and nothing is picked
            Assert.Null(tabs.TabPages[0].Controls.OfType<TreeView>().Single().SelectedNode);
        }
    }

    [Fact]
    public void ReadsTheSelectionAndSisParametersBack()
    {
        var (host, sis, nol) = Start();
        host.Document.Profile["RoutingEngineSelected"] = "SIS";
        host.Document.Profile["RoutingExpressionSelected"] = Expr;
        host.Document.Profile["RoutingExpressionFilterSelected"] = "NoGo";
        host.Document.Profile["RoutingExpressionSnapRadius"] = "25";
        host.Document.Profile["RoutingExpressionOverlayName"] = "Roads";
        // RoutingExpressionSnapIn2D is left unset here; the expected in2D of true below shows how
        // a missing key is read.
        var (form, tabs) = Dialog(sis, RoutingCommand.Itinerary, wizard: true);
        using (form)
        {
            form.Show();
            Assert.True(RoutingExpressions.GetSelectedRoutingExpression(tabs, out string engine, out string name, out string expression, out string units));
            Assert.Equal(("SIS", Expr, "speed", "metres"), (engine, name, expression, units));
            RoutingExpressions.GetSisRoutingParameters(tabs, out string noGo, out string overlay, out double snap, out bool in2D);
            // The snap radius text "25" is parsed to 25.0.
            Assert.Equal(("NoGo", "Roads", 25.0, true), (noGo, overlay, snap, in2D));
            // a group node whose expressions have sub-names holds no expression: nothing is selected
            TreeView tree = tabs.TabPages[0].Controls.OfType<TreeView>().Single();
            tree.SelectedNode = tree.Nodes.Cast<TreeNode>().Single(n => n.Text == "RoutingUnitSettingLink");
            // Selecting a group node instead of a leaf makes the read return false.
            Assert.False(RoutingExpressions.GetSelectedRoutingExpression(tabs, out engine, out name, out expression, out units));
        }
    }

    [Fact]
    public void ReadsAThirdPartyChoiceAndRefusesAnUntaggedTab()
    {
        var (host, sis, nol) = Start();
        host.Document.Profile["RoutingEngineSelected"] = "OSRM";
        host.Document.Profile["RoutingExpressionSelected"] = "truck";
        var (form, tabs) = Dialog(sis, RoutingCommand.Directions);
        using (form)
        {
            form.Show();
            // "OSRM" selects the second tab, index 1, and "truck" its item; that entry's stored
            // expression and empty units are what come back.
            Assert.Equal(1, tabs.SelectedIndex);
            Assert.True(RoutingExpressions.GetSelectedRoutingExpression(tabs, out string engine, out string name, out string expression, out string units));
            Assert.Equal(("OSRM", "truck", "Murram, truck", ""), (engine, name, expression, units));
            // the SIS tab's controls are hidden behind the OSRM tab: the defaults come back
            RoutingExpressions.GetSisRoutingParameters(tabs, out string noGo, out string overlay, out double snap, out bool in2D);
            Assert.Equal(("", "", 0.0, false), (noGo, overlay, snap, in2D));

            // Any Tag other than the three engine tags is expected to throw.
            tabs.SelectedTab.Tag = "Other";
            Assert.Throws<Exception>(() => RoutingExpressions.GetSelectedRoutingExpression(tabs, out engine, out name, out expression, out units));
        }
    }

    [Fact]
    public void SavesAndDeletesThirdPartyEntries()
    {
        var (host, sis, nol) = Start();
        RoutingExpression.Add3rdPartyFileName(sis, nol, "Network Builder", "/data/CAD/Network.dwg");
        Nol saved = host.Document.Nols.Single(n => n.File == nol);
        // The key joins the provider name and the file's name without its extension with an
        // underscore, under the Shrtname prefix.
        string[] entry = saved.Objects.Single(o => o[1] == "Shrtname\\Network Builder_Network");
        Assert.Equal("Routing_Expression", entry[0]);
        // The file test is stored inside the JSON, so its quotes show up escaped.
        Assert.Contains("FileExists(\\\"/data/CAD/Network.dwg\\\")", entry[2]);
        Assert.Contains("Network Builder_Network", File.ReadAllText(nol));

        RoutingExpression.Delete3rdParty(sis, nol, "Network Builder", "Network");
        Assert.DoesNotContain(saved.Objects, o => o[1] == "Shrtname\\Network Builder_Network");
        Assert.DoesNotContain("Network Builder_Network", File.ReadAllText(nol));

        // The test expects a plain Exception for the "Other" provider, an ArgumentException for
        // saving to "$local", and a plain Exception for a full name outside the Shrtname prefix.
        Assert.Throws<Exception>(() => RoutingExpression.Add3rdPartyFileName(sis, nol, "Other", "x.dwg"));
        Assert.Throws<ArgumentException>(() => new RoutingExpression { FullName = Expr }.Save(sis, "$local"));
        Assert.Throws<Exception>(() => new RoutingExpression { FullName = "Other\\Fast" }.Save(sis, nol));
    }

    [Fact]
    public void SaveInsertsAClosedNolAndRestoresTheCurrentOne()
    {
        var (host, sis, nol) = Start();
        string local = Path.Combine(Path.GetTempPath(), "r13-" + Guid.NewGuid().ToString("N") + ".nol");
        // A NOL that exists only as a file holding an empty list, not open in the host.
        File.WriteAllText(local, "[]");
        new RoutingExpression { NodeName = "Mine", ExpressionName = "Walk", Expression = "walk", Units = "metres" }.Save(sis, local);

        // Saving to a closed NOL is expected to open it at position 0, write there and then make
        // the previously current NOL current again.
        Assert.Equal(local, host.Document.Nols[0].File);
        Assert.Equal(nol, sis.GetStr(2, 0, "$ncid"));
        // Backslashes appear doubled because the saved file holds the name JSON-escaped.
        Assert.Contains("Shrtname\\\\Mine\\\\Walk", File.ReadAllText(local));
        Assert.DoesNotContain(host.Document.Nols[1].Objects, o => o[1] == "Shrtname\\Mine\\Walk");

        // a local NOL that is neither open nor a file: nothing is written to another one
        string missing = Path.Combine(Path.GetTempPath(), "r13-" + Guid.NewGuid().ToString("N") + ".nol");
        Assert.Throws<Exception>(() => new RoutingExpression { NodeName = "Mine", ExpressionName = "Run", Expression = "run" }.Save(sis, missing));
        Assert.Throws<Exception>(() => RoutingExpression.Add3rdPartyFileName(sis, missing, "Breezometer", "/data/Air"));
        // Neither failing call may leave its entry in any open NOL, and the current NOL must be
        // unchanged.
        Assert.DoesNotContain(host.Document.Nols.SelectMany(n => n.Objects), o => o[1] == "Shrtname\\Mine\\Run" || o[1] == "Shrtname\\Breezometer_Air");
        Assert.Equal(nol, sis.GetStr(2, 0, "$ncid"));
    }

    [Fact]
    public void FindsOverlaysFiltersAndSavedExpressions()
    {
        var (host, sis, nol) = Start();
        var hidden = new Overlay { Name = "Hidden" };
        hidden.Props["VISIBLE"] = 0;
        hidden.Props["SIS EXTERNAL CATALOG NAME"] = "Hidden";
        // A hidden overlay placed first moves Roads to index 1, and NOVERLAYS is raised to match.
        host.Document.Overlays.Insert(0, hidden);
        host.Document.Properties["4/0/NOVERLAYS"] = 2;
        Assert.Equal(1, RoutingExpressions.GetOverlayNo(sis, "Roads"));
        // An invisible overlay and an empty name both give -1.
        Assert.Equal(-1, RoutingExpressions.GetOverlayNo(sis, "Hidden"));
        Assert.Equal(-1, RoutingExpressions.GetOverlayNo(sis, ""));

        Assert.True(RoutingExpressions.SpatialFilterAvailable(sis, "NoGo"));
        // Filter names are matched case-sensitively.
        Assert.False(RoutingExpressions.SpatialFilterAvailable(sis, "nogo"));

        Assert.Equal("speed", RoutingExpressions.GetRoutingExpressionFromNols(sis, Expr).Expression);
        Assert.Null(RoutingExpressions.GetRoutingExpressionFromNols(sis, "Shrtname\\Nothing"));
        Assert.Null(RoutingExpressions.GetRoutingExpressionFromNols(sis, "Elsewhere"));
        // An unknown third-party provider throws rather than returning null.
        Assert.Throws<Exception>(() => RoutingExpressions.Get3rdPartyRouting(sis, "Google"));
    }
}

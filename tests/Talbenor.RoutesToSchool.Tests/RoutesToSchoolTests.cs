using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using ClosedXML.Excel;
using Gazetteer;
using Loader = Talbenor.RoutesToSchool.Loader;
using Npgsql;
using SisHost;
using Talbenor.RoutesToSchool;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>
/// The add-in's jobs, run as SIS runs them: the add-in is loaded into the SIS stand-in, whose
/// profile holds a gazetteer definition as the Gazetteer add-in saves it, over a small address
/// table in the throwaway PostGIS database of tests/run. Each click on a command checks the SIS
/// product licence, which the stand-in never grants, so the dialogs are opened behind that check,
/// as the click would open them. The schools database is an Access file, which Mono cannot open
/// (no OleDb provider): where a job needs a school, the test puts in the combos what the dialog
/// reads from that database.
/// </summary>
public class RoutesToSchoolTests : IDisposable
{
    private readonly string table = "rts_" + Guid.NewGuid().ToString("N").Substring(0, 8);
    private readonly List<string> files = new List<string>();

    public RoutesToSchoolTests()
    {
        Execute("CREATE TABLE public." + table + " (address varchar(100), street varchar(50), postcode varchar(10), easting float8, northing float8)");
        Execute("INSERT INTO public." + table + " VALUES"
            + " ('1 High Street', 'High Street', 'AB1 2CD', 400001, 300001),"
            + " ('3 Mill Lane', 'Mill Lane', 'XY9 8ZZ', 400003, 300003),"
            + " ('5 Mill Lane', 'Mill Lane', 'XY9 8ZZ', 400005, 300005)");
    }

    public void Dispose()
    {
        Execute("DROP TABLE IF EXISTS public." + table);
        foreach (string file in files)
            File.Delete(file);
    }

    private static void Execute(string sql)
    {
        using (var connection = new NpgsqlConnection(Environment.GetEnvironmentVariable("TALBENOR_TEST_PG")))
        {
            connection.Open();
            new NpgsqlCommand(sql, connection).ExecuteNonQuery();
        }
    }

    private string TempFile(string extension)
    {
        string file = Path.Combine(Path.GetTempPath(), "rts-" + Guid.NewGuid().ToString("N") + extension);
        files.Add(file);
        return file;
    }

    /// <summary>The add-in loaded into a host whose profile holds the address gazetteer (or none).</summary>
    private (Host host, Loader loader) Start(bool withGazetteer = true)
    {
        var host = new Host();
        if (withGazetteer)
        {
            var db = new dbPostGis
            {
                Source = Environment.GetEnvironmentVariable("PGHOST"),
                Port = Environment.GetEnvironmentVariable("PGPORT"),
                DbName = Environment.GetEnvironmentVariable("PGDATABASE"),
                User = Environment.GetEnvironmentVariable("PGUSER"),
                Owner = "public",
                Table = table
            };
            db.SetUnencryptedPassword(Environment.GetEnvironmentVariable("PGPASSWORD"));
            var fields = db.TableColumnsAsGazetteerFields("public", table);
            var gaz = new Gazetteer.Gazetteer("Addresses") { Database = db, EastingField = fields[3], NorthingField = fields[4], PostcodeField = fields[2] };
            gaz.SearchFields.AddRange(new[] { fields[1], fields[2] });
            gaz.ResultFields.AddRange(new[] { fields[0], fields[2] });
            var definitions = new GazetteerDefinitions();
            definitions.Gazetteers.Add(gaz);
            host.Document.Profile[Gazetteer.Loader.GazetteerDefinitionsJson] = definitions.Serialize();
        }
        host.Load(typeof(Loader));
        Loader.AddressGaz = null;
        Loader.AddressField = null;
        return (host, (Loader)host.Programs[0]);
    }

    /// <summary>What the school and location combos hold once a school with one site is chosen.</summary>
    private static void ChooseSchool(ComboBox schools, ComboBox locations, ClassLocation site)
    {
        schools.Items.Add(new ClassSchool(string.Empty, "<Select a school>"));
        schools.Items.Add(new ClassSchool("S1", "Park School"));
        schools.SelectedIndex = 1;
        locations.Items.Add(site);
        locations.SelectedIndex = locations.Items.Count - 1;
    }

    private static bool Called(Host host, string line) => host.Calls.Any(c => c.StartsWith(line));

    [Fact]
    public void LoadBuildsTheRibbonAndEachClickChecksTheLicence()
    {
        var (host, _) = Start();

        Assert.Equal(new[] { "Commands.Routes2School.Single", "Commands.Routes2School.Batch" }, host.Controls.Select(c => c.Text));
        Assert.Equal("Routes To School", host.Applications[0].RibbonGroup.Text);
        Assert.All(host.Controls, c => Assert.True(c.Enabled));

        // The stand-in grants no product licence: each command shows the missing-licence page
        // and opens no dialog.
        foreach (string command in new[] { "Commands.Routes2School.Single", "Commands.Routes2School.Batch" })
        {
            host.Calls.Clear();
            host.Click(command);
            Assert.True(Called(host, "Request GisShowUI$(\"Main.DialogCaption.TalbenorRoutingTools\", \"DialogMesage.MissingLicense\")"));
            Assert.Empty(Application.OpenForms.Cast<Form>());
        }
    }

    [Fact]
    public void SingleRouteFromAGazetteerAddressIsDrawnAsALineWithItsAttributes()
    {
        var (host, loader) = Start();
        var form = new FormSingle(loader);
        List<string> messages = Windows.Run(form, () =>
        {
            Windows.Get<RadioButton>(form, "directLineRadioButton").Checked = true;
            Windows.Get<Button>(form, "selectPointButton").PerformClick();
            ChooseSchool(Windows.Get<ComboBox>(form, "schoolComboBox"), Windows.Get<ComboBox>(form, "locationComboBox"),
                new ClassLocation("L1", "Main site", 400100, 300200));
            Windows.Get<TextBox>(form, "referenceTextBox").Text = "Pupil 7";
            Windows.Get<Button>(form, "showRouteButton").PerformClick();
        }, f =>
        {
            if (f is FormSearchGazetteer)
            {
                // One box per search field: street, then postcode.
                Windows.All<TextBox>(f)[0].Text = "Mill";
                Windows.All<Button>(f).First(b => b.Text == "Search").PerformClick();
            }
            else if (f is FormGazetteerResults)
            {
                DataGridView grid = Windows.All<DataGridView>(f)[0];
                Assert.Equal(2, grid.Rows.Count);
                grid.CurrentCell = grid.Rows.Cast<DataGridViewRow>().First(r => (string)r.Cells["address"].Value == "3 Mill Lane").Cells[0];
                Windows.All<Button>(f).First(b => b.Text == "OK").PerformClick();
            }
        });

        Assert.Empty(messages);
        Assert.Equal(400003, loader.SelectedPoint.Easting);
        Assert.Equal("3 Mill Lane" + Environment.NewLine + "XY9 8ZZ", loader.SelectedPoint.Address);
        // The route overlay holds the straight line from the home point to the site, with the
        // school, site, address and reference among its attributes.
        Item line = host.Document.Overlays.SelectMany(o => o.Items).Single();
        Assert.Equal("line", line.Type);
        Assert.Equal(new[] { 400003.0, 300003.0, 0.0 }, line.Points[0]);
        Assert.Equal(new[] { 400100.0, 300200.0, 0.0 }, line.Points[1]);
        Assert.Contains("Park School", line.Props.Values);
        Assert.Contains("Main site", line.Props.Values);
        Assert.Contains(loader.SelectedPoint.Address, line.Props.Values);
        Assert.Contains("Pupil 7", line.Props.Values);
        Assert.Contains(400100.0, line.Props.Values);
    }

    [Fact]
    public void SingleRouteOnTheRoadNetworkSearchesOutToTheSettingsDistanceAndStopsWhenNothingIsNear()
    {
        var (host, loader) = Start();
        var form = new FormSingle(loader);
        List<string> messages = Windows.Run(form, () =>
        {
            Windows.Get<RadioButton>(form, "roadNetworkRadioButton").Checked = true;
            loader.SelectedPoint = new ClassAddressPoint { Easting = 400003, Northing = 300003 };
            ChooseSchool(Windows.Get<ComboBox>(form, "schoolComboBox"), Windows.Get<ComboBox>(form, "locationComboBox"),
                new ClassLocation("L1", "Main site", 400100, 300200));
            Windows.Get<Button>(form, "showRouteButton").PerformClick();
        });

        // The search circles double from 10 m up to the 500 m of RoutesToSchool.xml, then the home
        // point is reported as off the network and no route is measured.
        Assert.Equal(new[] { 10.0, 20, 40, 80, 160, 320 },
            host.Calls.Where(c => c.StartsWith("Execute GisCreateCircleLocus(")).Select(c => double.Parse(c.Split(',')[3].TrimEnd(')', ' '))));
        Assert.Single(messages);
        Assert.False(Called(host, "Request GisMeasureRoute"));
    }

    [Fact]
    public void WithoutAGazetteerNoHomePointCanBeChosen()
    {
        var (host, loader) = Start(withGazetteer: false);
        var form = new FormSingle(loader);
        bool selectEnabled = true;
        List<string> messages = Windows.Run(form, () => selectEnabled = Windows.Get<Button>(form, "selectPointButton").Enabled);

        Assert.False(selectEnabled);
        Assert.Single(messages);
        Assert.Null(Loader.AddressGaz);
    }

    [Fact]
    public void ASpatialFilterThatNoLongerExistsClosesTheDialogUnlessTheUserGoesOnWithoutIt()
    {
        var (host, loader) = Start();
        var desktop = host.NewDesktop();
        // The filter last used, kept under the name the dialogs save it under.
        desktop.SetProfileStr(StringTable.GetString(931814177), "Old no-go area");
        var form = new FormSingle(loader);
        List<string> messages = Windows.Run(form, () => { });

        // The user does not answer Yes: the dialog closes in Load, before the filters are listed.
        Assert.Contains("'Old no-go area'", Assert.Single(messages));
        Assert.Equal(DialogResult.Cancel, form.DialogResult);
        Assert.Equal(1, host.Calls.Count(c => c.StartsWith("Request GisNolCatalog$(\"SpatialFilter\"")));
    }

    [Fact]
    public void PlotPlacesThePrintTemplateTheSettingsName()
    {
        var (host, loader) = Start();
        string nol = TempFile(".nol");
        var desktop = host.NewDesktop();
        desktop.NolCreate(nol);
        desktop.NolInsert(nol, 0, 0);
        desktop.DefineNolObject("APrintTemplate", "A3 Portrait", "template");
        desktop.DefineNolObject("APrintTemplate", "A4 Landscape", "template");
        var form = new FormSingle(loader);
        string template = null;
        Windows.Run(form, () => Windows.Get<Button>(form, "plotButton").PerformClick(), f =>
        {
            template = Windows.All<ComboBox>(f)[0].Text;
            Windows.All<Button>(f).First(b => b.Text == "Plot").PerformClick();
        });

        // RoutesToSchool.xml names the A4 template at 1:2500.
        Assert.Equal("A4 Landscape", template);
        Assert.True(Called(host, "Execute GisPlacePrintTemplate(\"A4 Landscape\", 0, 2500)"));
    }

    [Fact]
    public void TheNearestNetworkPointIsTakenFromTheFirstCircleThatReachesTheNetwork()
    {
        var (host, _) = Start(withGazetteer: false);
        var roads = host.Document.AddOverlay("Roads", 0);
        roads.Items.Add(new Item { Id = 99, Overlay = roads, Type = "line" });
        // The road passes 30 m from (0, 0): its closest point is found once a circle reaches it.
        host.Answers["GisGetClosestPt$"] = a => (double)a[2] >= 30 ? "0,30,0" : "";
        var desktop = host.NewDesktop();

        Assert.True(MapUtilities.TryFindNearestPoint(desktop, 500, 0, 0, out double x, out double y, out double distance));
        Assert.Equal((0.0, 30.0, 30.0), (x, y, distance));
        Assert.Equal(3, host.Calls.Count(c => c.StartsWith("Execute GisCreateCircleLocus(")));

        Assert.False(MapUtilities.TryFindNearestPoint(desktop, 20, 0, 0, out x, out y, out distance));
    }

    [Fact]
    public void BatchPlacesTheWorkbookAddressesAndWritesTheResultsWorkbook()
    {
        var (host, loader) = Start();
        string input = TempFile(".xlsx");
        using (var book = new XLWorkbook())
        {
            IXLWorksheet sheet = book.AddWorksheet("Pupils");
            sheet.Cell(1, 1).Value = "Address";
            sheet.Cell(1, 2).Value = "Postcode";
            sheet.Cell(1, 3).Value = "X";
            sheet.Cell(1, 4).Value = "Y";
            sheet.Cell(2, 1).Value = "5 Mill Lane, Town";
            sheet.Cell(2, 2).Value = "XY9 8ZZ";
            sheet.Cell(3, 1).Value = "The Farm";
            sheet.Cell(3, 3).Value = 401000;
            sheet.Cell(3, 4).Value = 301000;
            sheet.Cell(4, 1).Value = "Nowhere Road";
            sheet.Cell(4, 2).Value = "ZZ1 1ZZ";
            book.SaveAs(input);
        }
        string output = TempFile(".xlsx");
        // The batch looks addresses up in the gazetteer only while this profile value is set.
        host.Document.Profile[StringTable.GetString(931813121)] = "address";

        var form = new FormBatch(loader);
        List<string> messages = Windows.Run(form, () =>
        {
            Windows.Get<RadioButton>(form, "rdoOneWay").Checked = true;
            Windows.Get<CheckBox>(form, "chkShowAllRoutes").Checked = false;
            // The input button's file filter is a hidden string, which the placeholder gives as an
            // id that no file dialog takes: the workbook is opened as the button opens it once
            // chosen, and choosing the site then enables Generate.
            var addressFile = new ClassAddressFile();
            Assert.True(addressFile.OpenWorkBook(input, Windows.Get<Talbenor.SIS.GisLink.Library.Desktop>(form, "desktop")));
            Windows.Set(form, "addressFile", addressFile);
            ChooseSchool(Windows.Get<ComboBox>(form, "cboSchools"), Windows.Get<ComboBox>(form, "cboLocations"),
                new ClassLocation("L1", "Main site", 400100, 300200));
            Windows.Get<Button>(form, "btnGenerateRoutes").PerformClick();
        }, f =>
        {
            if (f is FormAddressFileStructure)
            {
                // Columns: address A, postcode B, easting C, northing D; the gazetteer's address field.
                Windows.Get<ComboBox>(f, "comboBoxAddress").SelectedIndex = 1;
                Windows.Get<ComboBox>(f, "comboBoxPostcode").SelectedIndex = 2;
                Windows.Get<ComboBox>(f, "comboBoxEasting").SelectedIndex = 3;
                Windows.Get<ComboBox>(f, "comboBoxNorthing").SelectedIndex = 4;
                Windows.Get<ComboBox>(f, "comboBoxAddressFields").SelectedItem = "address";
                Windows.Get<Button>(f, "buttonOK").PerformClick();
            }
            else
            {
                // The save dialog for the results workbook.
                Windows.ChooseFile(f, output);
            }
        });

        Assert.Empty(messages);
        Assert.Equal("address", Loader.AddressField.Name);
        // One point a row: from the gazetteer by postcode (the best match of the address), from
        // the sheet's coordinates, or at 0,0 when it cannot be placed; then the school's site.
        Assert.True(Called(host, "Execute GisCreatePoint(400005, 300005, 0,"));
        Assert.True(Called(host, "Execute GisCreatePoint(401000, 301000, 0,"));
        Assert.True(Called(host, "Execute GisCreatePoint(0, 0, 0,"));
        Assert.True(Called(host, "Execute GisCreatePoint(400100, 300200, 0,"));

        using (var book = new XLWorkbook(output))
        {
            IXLWorksheet sheet = book.Worksheet(1);
            Assert.Equal("Park School", sheet.Name);
            Assert.Equal(new[] { "5 Mill Lane, Town", "The Farm", "Nowhere Road" }, Enumerable.Range(2, 3).Select(r => sheet.Cell(r, 1).GetString()));
            Assert.All(Enumerable.Range(2, 3), r => Assert.Equal("Park School", sheet.Cell(r, 4).GetString()));
        }
    }
}

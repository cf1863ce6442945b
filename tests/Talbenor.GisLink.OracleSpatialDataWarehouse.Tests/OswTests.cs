/*
 * Drives the Oracle spatial warehouse add-in as its host does. Load builds a Host, loads OswLoader
 * and keeps the message-box texts raised while loading. ClickBehindTheCheck first confirms that a
 * plain click is refused, then calls the button's stored click delegate directly while a WinForms
 * timer waits for the wizard, runs the test's steps on it and closes it so the modal call returns.
 * OracleErrorCommand and Lines feed the command runner a chosen Oracle error and record what it
 * reports.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.IO;
using System.Linq;
using System.Runtime.ExceptionServices;
using System.Windows.Forms;
using SisHost;
using Talbenor.GisLink.Common.Data.Db;
using Talbenor.GisLink.Common.UI.WizardPageControls;
using Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin;
using Talbenor.GisLink.Common.UI.WizardPageControls.WarehouseConfig;
using Talbenor.GisLink.OracleSpatialDataWarehouse;
using Talbenor.SIS.GisLink.Library;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>A command that fails with the given Oracle message, or succeeds without one.</summary>
class OracleErrorCommand : DbCommand
{
    readonly string m_Error;
    public OracleErrorCommand(string error) { m_Error = error; }
    /// <summary>
    /// A null error succeeds with 0; any other text is thrown as the exception message, which the
    /// runner turns into its failure report.
    /// </summary>
    public override int ExecuteNonQuery() => m_Error == null ? 0 : throw new InvalidOperationException(m_Error);
    public override string CommandText { get; set; }
    public override int CommandTimeout { get; set; }
    public override CommandType CommandType { get; set; }
    public override UpdateRowSource UpdatedRowSource { get; set; }
    protected override DbConnection DbConnection { get; set; }
    protected override DbParameterCollection DbParameterCollection => null;
    protected override DbTransaction DbTransaction { get; set; }
    public override bool DesignTimeVisible { get; set; }
    public override void Cancel() { }
    protected override DbParameter CreateDbParameter() => null;
    protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior) => null;
    public override object ExecuteScalar() => null;
    public override void Prepare() { }
}

class Container : ISpatialDbContainer
{
    public SpatialDatabase Db { get; set; }
}

class Lines : List<string>, IProgress<string>
{
    public void Report(string value) => Add(value);
}

public class OswTests
{
    /// <summary>
    /// With this file the document has overlays to validate; Load(null) gives a document with none.
    /// </summary>
    static readonly string Map = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "map.json");

    /// <summary>Loads the add-in into the SIS stand-in, as SIS loads it; the licence refusal is closed.</summary>
    static (Host host, OswLoader loader, List<string> boxes) Load(string map)
    {
        var host = new Host(map);
        using (var boxes = new MessageBoxes())
            return (host, (OswLoader)host.Load(typeof(OswLoader)), boxes.Texts);
    }

    /// <summary>
    /// The licence keeps the button closed; the try begins behind it, with the click the button
    /// holds. steps run on the wizard once it is shown, then it is closed.
    /// </summary>
    static List<string> ClickBehindTheCheck(Host host, string button, Action<WizardControlForm> steps)
    {
        // A plain click must throw here, which shows the licence check stands in the way before
        // the delegate is called behind it.
        Assert.Throws<InvalidOperationException>(() => host.Click(button));
        Exception failure = null;
        using (var boxes = new MessageBoxes())
        using (var timer = new Timer { Interval = 50 })
        {
            // Ticks keep firing while the modal wizard pumps messages; Stop comes first so the
            // steps run only once.
            timer.Tick += (s, e) =>
            {
                var form = Application.OpenForms.OfType<WizardControlForm>().FirstOrDefault();
                if (form == null) return;
                timer.Stop();
                // Exceptions are kept rather than thrown from the timer handler, and the form is
                // closed either way so the delegate call below returns.
                try { steps(form); } catch (Exception x) { failure = x; }
                form.Close();
            };
            timer.Start();
            host.Controls.Single(c => c.Text == button).OnClick.DynamicInvoke(new SisClickArgs(host.NewDesktop(), null, null));
            // Rethrowing through ExceptionDispatchInfo keeps the original stack trace, so the test
            // reports the assertion that failed inside steps.
            if (failure != null) ExceptionDispatchInfo.Capture(failure).Throw();
            return boxes.Texts;
        }
    }

    /// <summary>
    /// Searches depth-first: a matching direct child wins, otherwise each child's subtree is
    /// searched in order; the result is null when nothing matches.
    /// </summary>
    static T Find<T>(Control root, Func<T, bool> fits) where T : Control =>
        root.Controls.OfType<T>().FirstOrDefault(fits) ?? root.Controls.Cast<Control>().Select(c => Find(c, fits)).FirstOrDefault(c => c != null);

    [Fact]
    public void LoadingAsksForTheLicenceAndKeepsTheRibbonClosedWhenRefused()
    {
        var (host, loader, boxes) = Load(null);
        Assert.StartsWith("Oracle Spatial Warehouse|Licence failure: ", boxes.Single());
        Assert.False(loader.Licensed);
        Assert.Equal("Oracle Spatial Warehouse", host.Applications.Single().RibbonGroup.Text);
        Assert.Equal(new[] { "Configure", "Set Spatial Extent", "Validate Geometry" }, host.Controls.Select(c => c.Text));
        Assert.All(host.Controls, c => Assert.False(c.Enabled));
    }

    [Fact]
    public void ConfigureStartsFromTheSavedLoginAndEndsAtTheOracleConnection()
    {
        var (host, loader, _) = Load(null);
        // With SaveConnDetails set, the login page opens on the saved server and user name, while
        // the password starts empty.
        host.Document.Profile["OracleSpatialWarehouse::SaveConnDetails$"] = "True";
        host.Document.Profile["OracleSpatialWarehouse::Server$"] = "orahost/XE";
        host.Document.Profile["OracleSpatialWarehouse::Username$"] = "gis";
        var boxes = ClickBehindTheCheck(host, "Configure", form =>
        {
            Assert.Equal(3, form.WizardControl.Pages.Count);
            var login = (DbLoginWizardPage)form.WizardControl.SelectedPage;
            Assert.Equal(new[] { "orahost/XE", "gis", "" }, new[] { login.Server, login.Username, login.Password });
            login.Password = "pw";
            // Calling the test handler directly tries the connection; with no server reachable it
            // fails, shows one box and keeps Next disabled.
            login.ConnTest_Click(login, EventArgs.Empty);
            Assert.False(login.AllowNext);
        });
        // Box texts are kept as caption|text, so the leading bar is an empty caption.
        Assert.Equal("|Connection failed: \r\n ORA-12541: cannot connect to data source 'orahost/XE': no Oracle server is available here.", boxes.Single());
    }

    [Fact]
    public void SetSpatialExtentLogsInThroughThePageAndEndsAtTheOracleConnection()
    {
        var (host, _, _) = Load(null);
        var boxes = ClickBehindTheCheck(host, "Set Spatial Extent", form =>
        {
            Assert.Equal(2, form.WizardControl.Pages.Count);
            var login = (DbLoginWizardPage)form.WizardControl.SelectedPage;
            Assert.Equal("", login.Server);
            var test = Find<Button>(login, b => b is DbLoginTestButton);
            login.Server = "orahost/XE";
            login.Username = "gis";
            Assert.False(test.Enabled);
            login.Password = "pw";
            test.PerformClick();
            Assert.False(login.AllowNext);
        });
        Assert.Contains("ORA-12541", boxes.Single());
        // The failed login saves nothing: the server typed on the page does not reach the profile.
        Assert.False(host.Document.Profile.ContainsKey("OracleSpatialWarehouse::Server$"));
    }

    [Fact]
    public void ValidateGeometryFixesTheChosenOverlaysItems()
    {
        var (host, _, _) = Load(Map);
        var boxes = ClickBehindTheCheck(host, "Validate Geometry", form =>
        {
            var list = Find<ListBox>(form, l => true);
            Assert.Equal(new[] { "Roads", "Buildings", "Empty" }, list.Items.Cast<string>());
            // Index 1 is Buildings, whose two items are expected to be fixed and left selected.
            list.SelectedIndex = 1;
            Find<Button>(form, b => b.Text == "Validate").PerformClick();
        });
        Assert.Equal("Validate Geometry|Fixed 2 items.", boxes.Single());
        Assert.Equal(host.Document.Overlays[1].Items, host.Document.Selection);
        Assert.Contains("Execute GisDoCommand(\"AComReverse\")", host.Calls);
    }

    [Fact]
    public void ValidateGeometryNeedsAnOverlay()
    {
        var (host, _, _) = Load(null);
        // With no overlays the command reports and opens no wizard, so these steps throw only if a
        // wizard appears.
        var boxes = ClickBehindTheCheck(host, "Validate Geometry", form => throw new InvalidOperationException("No wizard expected"));
        Assert.Equal("Validate Geometry|There are no overlays in the current SWD to validate.", boxes.Single());
    }

    [Fact]
    public void EachConversionCommandReportsItsAnnotationAndItsOutcome()
    {
        var lines = new Lines();
        var runner = new OswAnnotatedDbCommandRunner(new Queue<AnnotatedDbCommand>());
        // A null error makes the command succeed; ORA-00904 and ORA-01427 get fixed explanations,
        // and ORA-00942 is passed on after "Failure: ".
        foreach (var error in new[] { null, "ORA-00904: \"MI_PRINX\": invalid identifier", "ORA-01427: single-row subquery returns more than one row", "ORA-00942: table or view does not exist" })
            runner.HandleCommand(lines, new AnnotatedDbCommand(new OracleErrorCommand(error), "Step."));
        Assert.Equal(new[] { "Step.", "Success ", "Step.", "Failure: Table not loaded by Talbenor MasterMap Loader.",
            "Step.", "Failure: Text points previously converted to lines.", "Step.", "Failure: ORA-00942: table or view does not exist" }, lines);
    }

    /// <summary>
    /// Builds the options and progress pages around one database, chooses which conversions run and
    /// one table, and returns how many steps the progress model holds after SetInitialState. With
    /// styles chosen, a resources folder that does not exist makes the call throw an IOException.
    /// </summary>
    static int Steps(bool esri, bool mapInfo, bool styles, string resources)
    {
        var container = new Container { Db = new OracleSpatialDatabase("orahost/XE", "gis", "pw") };
        var options = new OswConfigureOptionsPageControl(container);
        var progress = new OswProgressPageControl(options.ConfigModel, options.TableModel, container, resources);
        ((WarehouseConfigController)options.Controller).SetConfigCommands(esri, false, mapInfo, styles);
        options.TableModel.SelectedTableData = new SpatialTableMetaData("ROADS", "GEOMETRY");
        progress.Controller.SetInitialState();
        return progress.Model.Steps;
    }

    [Fact]
    public void TheChosenOptionsQueueTheirConversionsTwoReportsEach()
    {
        string resources = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Resources");
        int esri = Steps(true, false, false, resources), mapInfo = Steps(false, true, false, resources);
        Assert.True(esri > 0 && mapInfo > 0);
        // Counts add up per option: ESRI and MapInfo together give the sum of each alone, styles
        // add none here, and choosing nothing queues nothing.
        Assert.Equal(esri + mapInfo, Steps(true, true, false, resources));
        Assert.Equal(mapInfo, Steps(false, true, true, resources));
        Assert.Equal(0, Steps(false, false, false, resources));
        Assert.ThrowsAny<IOException>(() => Steps(false, true, true, Path.Combine(resources, "missing")));
    }
}

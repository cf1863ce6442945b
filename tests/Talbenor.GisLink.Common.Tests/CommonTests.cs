/*
 * Loads add-in classes through the SIS host and checks three things: the licence flow, login
 * details kept in the SIS profile, and overlay validation against a map document loaded from
 * map.json. The three loader subclasses differ only in the licence name and version they pass to
 * GisLinkLoader. Load captures any message boxes raised while the host constructs and initialises
 * one. Tests run one at a time because MessageBoxes watches every open form in the process.
 */
using System;
using System.IO;
using System.Linq;
using SisHost;
using Talbenor.GisLink.Common;
using Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin;
using Talbenor.GisLink.Common.UI.WizardPageControls.SisValidateGeom;
using Talbenor.SIS.GisLink.Library;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

// Add-ins built on the base, loaded by the SIS stand-in as SIS loads them.
public abstract class TestLoader : GisLinkLoader
{
    /// <summary>
    /// Records Licensed as it stood when Initialise ran, so a test can tell the licence was settled
    /// before initialisation.
    /// </summary>
    public bool LicensedAtInitialise;
    /// <summary>
    /// Passes the program name also used in the attributes, plus the licence name and version that
    /// decide whether a check runs.
    /// </summary>
    protected TestLoader(SisApplication app, string licence, string version) : base(app, "Gis Link Test", licence, version) { }
    public override void Initialise(SisApplication app)
    {
        LicensedAtInitialise = Licensed;
        // Setting the ribbon group text gives initialising a visible effect.
        app.RibbonGroup.Text = GisLinkName;
    }
}

[GisLinkProgram("Gis Link Test")]
public class UncheckedLoader : TestLoader { public UncheckedLoader(SisApplication app) : base(app, null, null) { } }

/// <summary>
/// Licence name only, with no version.
/// </summary>
[GisLinkProgram("Gis Link Test")]
public class HalfNamedLoader : TestLoader { public HalfNamedLoader(SisApplication app) : base(app, "SIS|GisLinkTest", null) { } }

/// <summary>
/// Both licence name and version are set, so a licence check runs, and in these tests it fails.
/// </summary>
[GisLinkProgram("Gis Link Test")]
public class CheckedLoader : TestLoader { public CheckedLoader(SisApplication app) : base(app, "SIS|GisLinkTest", "8.0") { } }

public class CommonTests
{
    /// <summary>
    /// The map file beside the binaries supplies the overlays and items that the validation tests
    /// select and scan.
    /// </summary>
    static Host MapHost() => new Host(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "map.json"));

    static (TestLoader loader, string[] boxes) Load(Type loaderType)
    {
        // Loads inside a MessageBoxes scope so any box shown during loading is closed, and its
        // "title|text" is kept in order.
        using (var boxes = new MessageBoxes())
        {
            var loader = (TestLoader)new Host().Load(loaderType);
            return (loader, boxes.Texts.ToArray());
        }
    }

    [Fact]
    public void TheLicenceIsCheckedBeforeTheAddInInitialises()
    {
        var (loader, boxes) = Load(typeof(CheckedLoader));
        Assert.False(loader.Licensed);
        // Licensed was already false inside Initialise, not just afterwards.
        Assert.False(loader.LicensedAtInitialise);
        Assert.StartsWith("Gis Link Test|Licence failure: ", boxes.Single());
        // The namespace takes the part of the licence name after the bar and adds two colons:
        // "SIS|GisLinkTest" becomes "GisLinkTest::".
        Assert.Equal("GisLinkTest::", loader.SisProfileNamespace);
    }

    [Fact]
    public void OnlyAnAddInWithoutLicenceNameAndVersionGoesUnchecked()
    {
        // With a null licence name and version there is no check and no box, and the add-in is
        // licensed from the start.
        var (free, none) = Load(typeof(UncheckedLoader));
        Assert.True(free.LicensedAtInitialise);
        Assert.Empty(none);

        var (half, boxes) = Load(typeof(HalfNamedLoader));
        Assert.False(half.LicensedAtInitialise);
        // A name without a version still runs the check. The failure text ends with the empty
        // version.
        Assert.Equal("Gis Link Test|Licence failure: GisLink licence check exception. Product Code: SIS|GisLinkTest. Version: .", boxes.Single());
    }

    [Fact]
    public void LoginDetailsAreKeptInTheSisProfile()
    {
        var host = new Host();
        var persistence = new SisOptionsLoginPersistence(host.NewDesktop(), "OracleSpatialWarehouse::");
        // A fresh profile has saving off and reads back an empty Data Source rather than null.
        Assert.False(persistence.PersistingConnectionString);
        Assert.Equal("", persistence.ConnectionString.GetValueFromKey("Data Source"));

        // With saving on, the assignment writes "True" and the server into profile keys formed
        // from the namespace, a field name and a trailing $.
        persistence.PersistingConnectionString = true;
        persistence.ConnectionString = new DbLoginDetails("orahost/XE", "gis");
        Assert.Equal("True", host.Document.Profile["OracleSpatialWarehouse::SaveConnDetails$"]);
        Assert.Equal("orahost/XE", host.Document.Profile["OracleSpatialWarehouse::Server$"]);

        // The next wizard reads them back through a new desktop.
        var next = new SisOptionsLoginPersistence(host.NewDesktop(), "OracleSpatialWarehouse::");
        // The flag written through PersistingConnectionString reads back through
        // PersistingConnectionDetails.
        Assert.True(next.PersistingConnectionDetails);
        Assert.Equal("gis", next.ConnectionString.GetValueFromKey("User Id"));
        next.ClearConnectionString();
        // Clearing writes empty strings into the stored keys instead of removing them.
        Assert.Equal(new[] { "", "" }, new[] { host.Document.Profile["OracleSpatialWarehouse::Username$"], host.Document.Profile["OracleSpatialWarehouse::Server$"] });
    }

    [Fact]
    public void ValidationSelectsTheOverlaysItemsAndReversesThem()
    {
        var host = MapHost();
        var logic = new SisValidateGeomLogic(host.NewDesktop());
        // Constructing the logic sends the filter command to SIS at once. Calls records each
        // command as text in the order sent.
        Assert.Contains("Execute GisCombineFilter(\"Talbenor.Validate.ValidateFilter\", \"Talbenor.Validate.ClockwiseFilter\", \"Talbenor.Validate.SimpleFilter\", 1)", host.Calls);
        // Names come back in overlay order, including an overlay with no items.
        Assert.Equal(new[] { "Roads", "Buildings", "Empty" }, logic.GetOverlayNames());

        // An item of overlay 0 is selected first, to show that validating replaces the selection.
        host.Document.Selection.Add(host.Document.Overlays[0].Items[0]);
        // The return value is the item count from the scan of overlay 1. Both of its items end up
        // selected.
        Assert.Equal(2, logic.ValidateItems(1));
        Assert.Equal(host.Document.Overlays[1].Items, host.Document.Selection);
        Assert.Contains("Request GisScanOverlay&(\"Talbenor.Validate.ValidateableList\", 1, \"Talbenor.Validate.ValidateFilter\", \"\") = 2", host.Calls);
        // Reversing the selected items is the last command sent.
        Assert.Equal("Execute GisDoCommand(\"AComReverse\")", host.Calls.Last());
    }

    [Fact]
    public void AnOverlayWithNothingToValidateIsLeftAlone()
    {
        var host = MapHost();
        var logic = new SisValidateGeomLogic(host.NewDesktop());
        host.Document.Selection.Add(host.Document.Overlays[0].Items[0]);
        // Overlay 2 scans to zero items, so the earlier selection stays and no reverse is sent.
        Assert.Equal(0, logic.ValidateItems(2));
        Assert.Single(host.Document.Selection);
        Assert.DoesNotContain(host.Calls, c => c.Contains("AComReverse"));
        // Index 3 is past the last of the three overlays and raises GisLinkException.
        Assert.Throws<GisLinkException>(() => logic.ValidateItems(3));
    }
}

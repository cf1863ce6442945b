using MeldaRen;
using SisHost;
using Talbenor.SIS.GisLink.Library;
using Xunit;

/// <summary>
/// The road overlay the select-overlay pages keep in the profile
/// ("AVLS::RoadOverlay$") is found again by its name in the document and classified, through the
/// SIS stand-in. The pages themselves are WPF, which does not load here.
/// </summary>
public class RoadOverlayTests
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

    private static Desktop Desktop(Host host)
    {
        return ((Probe)host.Load(typeof(Probe))).Application.TakeoverDesktop();
    }

    [Fact]
    public void TheRememberedRoadOverlayIsFoundByNameAndClassified()
    {
        var host = new Host();
        host.Document.Overlays.Add(new Overlay { Name = "Buildings" });
        host.Document.Overlays.Add(new Overlay { Name = "Roads" });
        host.Document.Overlays[1].Props["Overlay.handle"] = 7;
        host.Document.Properties["6/7/layer.query"] = "ID <> ''";
        Desktop sis = Desktop(host);

        int overlay = SisUtils.OverlayInSwd(sis, "Roads");
        string idAttribute;

        Assert.Equal(1, overlay);
        Assert.Equal("Rawsourced", SisUtils.OverlayType(sis, overlay, out idAttribute));
        Assert.Equal("ID", idAttribute);
    }

    [Fact]
    public void AnUnknownOrUnrecognisedOverlayIsRejected()
    {
        var host = new Host();
        host.Document.Overlays.Add(new Overlay { Name = "Buildings" });
        Desktop sis = Desktop(host);
        string idAttribute;

        Assert.Equal(-1, SisUtils.OverlayInSwd(sis, "Roads"));
        Assert.Equal(-1, SisUtils.OverlayInSwd(sis, ""));
        // the pages reject "UNKNOWN": an overlay with no recognised layer query, and no overlay
        Assert.Equal("UNKNOWN", SisUtils.OverlayType(sis, 0, out idAttribute));
        Assert.Equal("", idAttribute);
        Assert.Equal("UNKNOWN", SisUtils.OverlayType(sis, -1, out idAttribute));
    }
}

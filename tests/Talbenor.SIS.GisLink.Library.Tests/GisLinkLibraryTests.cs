/*
 * Drives the add-in library against a recording host callback instead of a real host. Recorder
 * plays the host: each call the library makes reaches its Invoke as a numeric kind, a subject and
 * arguments, is logged in order, and is answered from a queue or from a per-test function. Start
 * brings up an add-in in two steps. First the SisApplication constructor runs, during which
 * nothing may reach the host; then the delegate it leaves in the parameter array is invoked, which
 * announces what the program set up. The facts check the logged calls and feed replies or events
 * back in.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Talbenor.SIS.GisLink.Library;
using Xunit;

public class GisLinkLibraryTests
{
    /// <summary>A host callback that records each call and answers from the test's own functions.</summary>
    class Recorder
    {
        /// <summary>
        /// Every call in arrival order, so tests can assert on the whole sequence or index into it,
        /// as the command test does with Calls[3].
        /// </summary>
        public readonly List<(int Kind, object Subject, object[] Args)> Calls = new List<(int, object, object[])>();
        /// <summary>
        /// Replies to kind-1 calls, taken front first; a kind-1 call with the queue empty throws
        /// InvalidOperationException from Dequeue.
        /// </summary>
        public readonly Queue<int> Args = new Queue<int>();
        public Func<string, object[], object> OnRequest = (name, args) => null;
        public Func<int, object> OnTakeover = product => null;
        public Func<int, object, object> OnOther = (kind, subject) => null;
        /// <summary>
        /// Built once in the constructor, so every product and application made from one recorder
        /// logs into the same Calls.
        /// </summary>
        public readonly Delegate Callback;

        public Recorder() { Callback = new Func<int, object, object[], object>(Invoke); }

        /// <summary>
        /// The call is logged before it is answered, so a reply function that throws, as in the
        /// error and image tests, still leaves its call in Calls.
        /// </summary>
        object Invoke(int kind, object subject, object[] args)
        {
            Calls.Add((kind, subject, args));
            switch (kind)
            {
                case 1: return Args.Dequeue();
                case 3: return OnRequest((string)subject, args);
                case 4: return OnTakeover((int)subject);
                default: return OnOther(kind, subject);
            }
        }

        /// <summary>
        /// A product array whose first element is 1 yields a Desktop; with 2 the same call gives
        /// null, as the command test's last step shows.
        /// </summary>
        public Desktop NewDesktop() => (Desktop)SisProduct.Create(new object[] { 1, Callback, 0 });
    }

    [GisLinkProgram("Test program")]
    public class TestProgram
    {
        public readonly List<string> Seen = new List<string>();
        public readonly SisApplication App;

        public TestProgram(SisApplication app)
        {
            App = app;
            app.RibbonGroup.Text = "Tools";
            var parent = new SisRibbonButton("Parent", (s, e) => Seen.Add("Parent " + (e.Desktop != null)));
            parent.SubItems.Add(new SisRibbonButton("Child", (s, e) => Seen.Add("Child")));
            app.RibbonGroup.Controls.Add(parent);
            app.ContextMenu.MenuItems.Add("Menu", (s, e) => Seen.Add("Menu"));
            app.AddTrigger("NEW_SEL", (s, e) => Seen.Add("Trigger " + e.Trigger));
        }
    }

    /// <summary>
    /// p[0] carries the callback in, and the SisApplication constructor must leave a delegate in
    /// p[1], which is then invoked with the finished program object.
    /// </summary>
    static (Recorder host, TestProgram program) Start()
    {
        var host = new Recorder();
        object[] p = { host.Callback, null };
        var program = new TestProgram(new SisApplication(p));
        Assert.Empty(host.Calls);
        ((Delegate)p[1]).DynamicInvoke(program);
        return (host, program);
    }

    [Fact]
    public void FinalConstructRegistersControlsMenuAndTriggersAndTheirDelegatesReachTheAddIn()
    {
        var (host, program) = Start();
        // Ribbon and menu items arrive as kind 5 with the item itself as subject, whose Text is
        // read by reflection; Args[1] is 1 for both buttons and 0 for the menu item. The child
        // button is announced on its own, straight after its parent, and the trigger arrives as
        // kind 8 with its name as a string.
        Assert.Equal(new[] { "5 Parent 1", "5 Child 1", "5 Menu 0", "8 NEW_SEL" },
            host.Calls.Select(c => c.Kind + " " + (c.Subject as string ?? c.Subject.GetType().GetProperty("Text").GetValue(c.Subject)) + (c.Kind == 5 ? " " + c.Args[1] : "")));

        // Args[0] of each kind-5 call is the click delegate handed to the host; invoking it must
        // reach the add-in's handler, and the parent records that e.Desktop was not null.
        foreach (var c in host.Calls.Where(c => c.Kind == 5))
            ((Delegate)c.Args[0]).DynamicInvoke(new SisClickArgs(host.NewDesktop(), null, null));
        var fire = (Delegate)host.Calls.Single(c => c.Kind == 8).Args[0];
        fire.DynamicInvoke(new SisTriggerArgs(host.NewDesktop(), null, "NEW_SEL"));
        Assert.Equal(new[] { "Parent True", "Child", "Menu", "Trigger NEW_SEL" }, program.Seen);
    }

    [Fact]
    public void AfterFinalConstructTheRibbonIsLockedAndTriggersAreAnnouncedAsTheyComeAndGo()
    {
        var (host, program) = Start();
        host.Calls.Clear();
        Assert.Throws<NotSupportedException>(() => program.App.RibbonGroup.Controls.Add(new SisRibbonButton("Late")));
        Assert.Throws<NotSupportedException>(() => program.App.RibbonGroup.Text = "Renamed");

        // Two handlers on one trigger: kind 8 goes out only for the first add and kind 9 only when
        // the last handler is removed, so removing first while second remains sends nothing.
        SisTriggerHandler first = (s, e) => { }, second = (s, e) => { };
        program.App.AddTrigger("CANCEL", first);
        program.App.AddTrigger("CANCEL", second);
        program.App.RemoveTrigger("CANCEL", first);
        Assert.Equal(new[] { "8 CANCEL" }, host.Calls.Select(c => c.Kind + " " + c.Subject));
        program.App.RemoveTrigger("CANCEL", second);
        Assert.Equal("9 CANCEL", host.Calls.Last().Kind + " " + host.Calls.Last().Subject);
    }

    [Fact]
    public void DesktopCommandsReachTheHostAsExecuteOrRequestWithTheMarkersReplyType()
    {
        // Answers by command name: GetStr goes out as "GisGetStr$", GetInt as "GisGetInt&", and
        // any other request gets 2.5.
        var host = new Recorder { OnRequest = (name, args) => name == "GisGetStr$" ? "Roads" : name == "GisGetInt&" ? (object)3 : 2.5 };
        Desktop desktop = host.NewDesktop();
        Assert.Equal("Roads", desktop.GetStr(5, 2, "_name$"));
        Assert.Equal(3, desktop.GetInt(4, 0, "_nOverlay&"));
        Assert.Equal(2.5, desktop.GetFlt(0, 0, "_ox#"));
        desktop.SetFlt(0, 0, "Speed", 30.0);
        Assert.Equal(new object[] { 5, 2, "_name$" }, host.Calls[0].Args);
        // SetFlt is the fourth call, after the three gets; it goes out as kind 0 with "GisSetFlt"
        // as subject rather than as a kind-3 request, and carries its value after the three
        // addressing arguments.
        Assert.Equal((0, (object)"GisSetFlt"), (host.Calls[3].Kind, host.Calls[3].Subject));
        Assert.Equal(new object[] { 0, 0, "Speed", 30.0 }, host.Calls[3].Args);

        // The reply is cast to the exact type, so a boxed long answering an int request throws
        // InvalidCastException instead of being converted.
        host.OnRequest = (name, args) => 3L;
        Assert.Throws<InvalidCastException>(() => desktop.GetInt(4, 0, "_nOverlay&"));

        // With ActivateOnRelease off, the first Dispose sends a single kind-2 call and the second
        // sends nothing; afterwards the desktop fails with NullReferenceException.
        desktop.ActivateOnRelease = false;
        desktop.Dispose();
        desktop.Dispose();
        Assert.Single(host.Calls, c => c.Kind == 2);
        Assert.Equal(2, host.Calls.Last().Subject);
        Assert.Throws<NullReferenceException>(() => desktop.GetStr(0, 0, "x"));
        Assert.Null(SisProduct.Create(new object[] { 2, host.Callback, 0 }));
    }

    [Fact]
    public void TakeoverHandsBackTheHostsProductAndRefusesAndReleasesAnotherKind()
    {
        var host = new Recorder();
        object[] p = { host.Callback, null };
        var app = new SisApplication(p);
        host.OnTakeover = product => SisProduct.Create(new object[] { product, host.Callback, 0 });
        // The takeover goes out as kind 4 with the application's product number, 1, and a product
        // of that number from the host comes back as a Desktop.
        Assert.IsType<Desktop>(app.TakeoverDesktop());
        Assert.Equal(1, host.Calls[0].Subject);

        // A product of another number from the host is refused with InvalidOperationException and
        // released, so the last logged call is kind 2.
        host.OnTakeover = product => SisProduct.Create(new object[] { 5, host.Callback, 0 });
        Assert.Throws<InvalidOperationException>(() => app.TakeoverDesktop());
        Assert.Equal(2, host.Calls.Last().Kind);
    }

    [Fact]
    public void GetPosExSkipsOtherArgumentsReadsThePickedPositionAndEndsOnCancel()
    {
        var host = new Recorder { OnRequest = (name, args) => name == "GisGetStr$" && (string)args[2] == "_ArgPos$" ? "10.5,20,1" : null };
        Desktop desktop = host.NewDesktop();
        // GetPosEx skips the 7 and stops at the first 3, the 0 ends the second call, and the last
        // 3 serves GetPos.
        foreach (int arg in new[] { 7, 3, 0, 3 })
            host.Args.Enqueue(arg);
        // After returning the 3 it reads "_ArgPos$" in a single request, with 2 as that request's
        // first argument, and splits the reply "10.5,20,1" into x, y and z.
        Assert.Equal(3, desktop.GetPosEx(out double x, out double y, out double z));
        Assert.Equal((10.5, 20.0, 1.0), (x, y, z));
        Assert.Equal(2, host.Calls.Single(c => c.Kind == 3).Args[0]);
        Assert.Equal(0, desktop.GetPosEx(out x, out y, out z));
        // GetPos reads the remaining 3 and returns -1 for it, where GetPosEx returns the 3 itself.
        Assert.Equal(-1, desktop.GetPos(out x, out y, out z));
    }

    [Fact]
    public void SplitExtentAndSplitPosParseSixAndThreeFieldsAndRejectOthers()
    {
        Desktop desktop = new Recorder().NewDesktop();
        // The Split methods return -1 when every field parses and 0 otherwise: an extent needs six
        // fields and a position three, and an empty field, a missing field or null all give 0.
        Assert.Equal(-1, desktop.SplitExtent(out double x1, out double y1, out double z1, out double x2, out double y2, out double z2, "1.5,2,0,10,20,0"));
        Assert.Equal(new[] { 1.5, 2, 0, 10, 20, 0 }, new[] { x1, y1, z1, x2, y2, z2 });
        Assert.Equal(0, desktop.SplitExtent(out x1, out y1, out z1, out x2, out y2, out z2, ",2,0,10,20,0"));
        Assert.Equal(-1, desktop.SplitPos(out x1, out y1, out z1, "10,20,5"));
        Assert.Equal((10.0, 20.0, 5.0), (x1, y1, z1));
        Assert.Equal(0, desktop.SplitPos(out x1, out y1, out z1, "10,20"));
        Assert.Equal(0, desktop.SplitPos(out x1, out y1, out z1, null));
    }

    [Fact]
    public void AHostErrorReachesTheAddInAsGisLinkExceptionWithItsCode()
    {
        // args[0] is the list name given to GetListSize, so the message shows the host's exception
        // passing through unchanged.
        var host = new Recorder { OnRequest = (name, args) => throw new GisLinkException(Errors.SIS_ERROR_LIST_NOT_FOUND, "No list " + args[0]) };
        var e = Assert.Throws<GisLinkException>(() => host.NewDesktop().GetListSize("missing"));
        Assert.Equal(Errors.SIS_ERROR_LIST_NOT_FOUND, e.GisError);
        Assert.Equal("No list missing", e.Message);
    }

    [Fact]
    public void AMenuImageOfTheWrongSizeOrRefusedByTheHostIsNotKept()
    {
        var (host, program) = Start();
        SisMenuItem item = program.App.ContextMenu.MenuItems[0];
        // A 16 by 32 bitmap is rejected with SIS_ERROR_INVALID_IMAGE, while the 16 by 16 one below
        // is kept.
        Assert.Equal(Errors.SIS_ERROR_INVALID_IMAGE, Assert.Throws<GisLinkException>(() => item.Image = new Bitmap(16, 32)).GisError);

        var kept = new Bitmap(16, 16);
        item.Image = kept;
        // When the host refuses the kind-6 call that an image change sends, the setter throws and
        // the item keeps its previous image.
        host.OnOther = (kind, subject) => kind == 6 ? throw new GisLinkException(Errors.SIS_ERROR_FAILED, "refused") : null;
        Assert.Throws<GisLinkException>(() => item.Image = new Bitmap(16, 16));
        Assert.Same(kept, item.Image);
    }
}

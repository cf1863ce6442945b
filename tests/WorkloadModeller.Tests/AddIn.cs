using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using SisHost;
using Talbenor.WorkloadModeller.Database;
using WorkloadModeller;

[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

/// <summary>
/// The add-in loaded into the SIS stand-in as SIS loads it. Its main database is SQL Server or an
/// Access file, neither of which can be had here: a test that needs the commands past the
/// connection check hands in a database object (one whose server isn't there), as a connection
/// made from the profile would leave it, before the add-in loads.
/// </summary>
static class AddIn
{
    /// <summary>The ribbon captions: each is its hidden-string id (the placeholder hands back the id).</summary>
    public const string Group = "942366376", Filters = "942360363", Incidents = "942366272", Attendance = "942366288",
        Utilisation = "942366305", Predict = "942366323", Model = "942366209", Sets = "942366231",
        SetsView0 = "942366235", SetsView1 = "942366260", SetsView2 = "942366267",
        RouteCost = "942366666", SetsView3 = "942366692", Batch = "942366697",
        Database = "942366717", UpdateDatabase = "942366592", CreateDatabase = "942366602",
        LoadIncidents = "942366621", Export = "942366626", Options = "942366376 (launch)";

    public static Host Start(DbGeneric database = null, string mapJson = null)
    {
        // A new SIS session: the last one's log is closed (its name, a hidden string, is the same
        // each time here) and its connection gone.
        ModellerUtilities.CloseLogFile();
        ModellerUtilities.Database = database;
        var host = new Host(mapJson);
        host.Load(typeof(ClassWorkloadModeller));
        return host;
    }

    /// <summary>A SQL Server database object whose server isn't there.</summary>
    public static DbSqlServer Unreachable()
    {
        return new DbSqlServer("127.0.0.1,1", false, "wm", "wm", "wm");
    }
}

/// <summary>
/// Handles the windows the add-in opens while a test runs: each message box is closed and its text
/// kept; every other form is handed once to the test's step (from the message loop; a file dialog
/// once it has listed its folder), then closed if the step left it open. After 60 s every open
/// form is closed, so a test that goes wrong still ends.
/// </summary>
sealed class Windows : IDisposable
{
    public readonly List<string> Messages = new List<string>();
    public readonly List<Form> Forms = new List<Form>();
    public readonly List<Exception> Errors = new List<Exception>();
    private readonly Timer timer = new Timer { Interval = 50 };
    private readonly DateTime started = DateTime.Now;

    public Windows(Action<Form> onForm = null)
    {
        timer.Tick += (s, e) => Tick(onForm);
        timer.Start();
    }

    private void Tick(Action<Form> onForm)
    {
        foreach (Form form in Application.OpenForms.Cast<Form>().ToList())
        {
            if (!form.Visible || Forms.Contains(form))
                continue;
            Forms.Add(form);
            if (form.GetType().Name == "MessageBoxForm")
            {
                Messages.Add((string)form.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(form));
                form.Close();
                continue;
            }
            form.BeginInvoke(new Action(() =>
            {
                try
                {
                    Reach.AwaitListing(form);
                    onForm?.Invoke(form);
                }
                catch (Exception e)
                {
                    Errors.Add(e);
                }
                if (!form.IsDisposed && form.Visible)
                    form.Close();
            }));
        }
        if ((DateTime.Now - started).TotalSeconds > 60)
            foreach (Form form in Application.OpenForms.Cast<Form>().ToList())
                form.Close();
    }

    /// <summary>The forms other than message boxes, by type name.</summary>
    public IEnumerable<string> FormTypes => Forms.Where(f => f.GetType().Name != "MessageBoxForm").Select(f => f.GetType().Name);

    public void Dispose()
    {
        timer.Stop();
        timer.Dispose();
        foreach (Form form in Forms)
            form.Dispose();
    }
}

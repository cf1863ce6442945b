using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using SisHost;
using WorkloadModeller;
using Xunit;

/// <summary>
/// The add-in's load into the SIS stand-in, its ribbon, and each command's form.
/// </summary>
public class LoadTests
{
    private static readonly string[] Ribbon =
    {
        AddIn.Filters, AddIn.Incidents, AddIn.Attendance, AddIn.Utilisation, AddIn.Predict, AddIn.Model, AddIn.Sets,
        AddIn.SetsView0, AddIn.SetsView1, AddIn.SetsView2, AddIn.RouteCost, AddIn.SetsView3, AddIn.Batch,
        AddIn.Database, AddIn.UpdateDatabase, AddIn.CreateDatabase, AddIn.LoadIncidents, AddIn.Export, AddIn.Options
    };

    [Fact]
    public void LoadBuildsTheRibbonAndWithoutAConnectionLeavesOnlyTheDatabaseCommandsOpen()
    {
        Host host = AddIn.Start();

        Assert.Equal(AddIn.Group, host.Applications[0].RibbonGroup.Text);
        Assert.Equal(Ribbon, host.Controls.Select(c => c.Text));
        Assert.All(host.Controls.Where(c => c.Kind == 1), c => Assert.NotNull(((Talbenor.SIS.GisLink.Library.SisRibbonButton)c.Control).Icon));
        // The settings file beside the add-in was read, and the connection was looked for in the profile.
        Assert.True(ClassWorkloadModeller.SetingsFileRead);
        Assert.Contains("Request GisGetProfileStr$(\"942348197\", \"\") = \"\"", host.Calls);
        Assert.Null(ModellerUtilities.Database);

        string[] open = { AddIn.Database, AddIn.UpdateDatabase, AddIn.CreateDatabase, AddIn.Options };
        Assert.Equal(open, host.Controls.Where(c => c.Enabled).Select(c => c.Text));
        Assert.Throws<InvalidOperationException>(() => host.Click(AddIn.Filters));
    }

    [Fact]
    public void EachCommandOpensItsForm()
    {
        var expected = new Dictionary<string, string>
        {
            { AddIn.Filters, "frmSetFilters" }, { AddIn.Incidents, "frmIncidentsAndStations" }, { AddIn.Attendance, "frmAttendance" },
            { AddIn.Utilisation, "frmUnitUtilisation" }, { AddIn.Predict, "frmPredictStations" }, { AddIn.Model, "frmModelling" },
            { AddIn.Sets, "FormSelectModellingSet" }, { AddIn.SetsView0, "frmManageModellingSet" }, { AddIn.SetsView1, "frmManageModellingSet" },
            { AddIn.SetsView2, "frmManageModellingSet" }, { AddIn.SetsView3, "frmManageModellingSet" }, { AddIn.Batch, "FormBatch" },
            { AddIn.LoadIncidents, "frmLoadIncidentData" }, { AddIn.Export, "FormExport" }, { AddIn.Options, "FormAddInOptions" }
        };
        var opened = new Dictionary<string, string>();
        // Each form's first query fails at the server that isn't there; SIS shows that as an error
        // and the form stays open.
        using (new UserErrors())
        {
            Host host = AddIn.Start(AddIn.Unreachable());
            Assert.All(host.Controls, c => Assert.True(c.Enabled, c.Text));
            foreach (string command in expected.Keys)
            {
                using (var windows = new Windows())
                {
                    try
                    {
                        host.Click(command);
                    }
                    catch (Exception e)
                    {
                        opened[command] = "threw " + e.GetType().Name + ": " + e.Message;
                        continue;
                    }
                    opened[command] = string.Join(",", windows.FormTypes.Distinct());
                }
            }
        }
        Assert.Equal(expected, opened);
    }

    [Fact]
    public void TheWpfCommandsStopAtTheirClickWithoutWpf()
    {
        Host host = AddIn.Start(AddIn.Unreachable());
        foreach (string command in new[] { AddIn.CreateDatabase, AddIn.UpdateDatabase, AddIn.RouteCost })
        {
            var e = Assert.Throws<FileNotFoundException>(() => host.Click(command));
            Assert.Contains("PresentationFramework", e.Message);
        }
    }

    [Fact]
    public void WithoutTheSettingsFileACommandAsksForItsFolderFirst()
    {
        Host host = AddIn.Start(AddIn.Unreachable());
        ClassWorkloadModeller.SetingsFileRead = false;
        using (var windows = new Windows())
        {
            host.Click(AddIn.Filters);
            // The warning, then the options dialog; closed without a folder, the command opens nothing.
            Assert.Equal(new[] { "942366587" }, windows.Messages);
            Assert.Equal(new[] { "FormAddInOptions" }, windows.FormTypes);
        }
        Assert.False(ClassWorkloadModeller.SetingsFileRead);
    }
}

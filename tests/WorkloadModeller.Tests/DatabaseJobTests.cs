using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using SisHost;
using WorkloadModeller;
using Xunit;

/// <summary>
/// The jobs that work on the main database (SQL Server or an Access file, which cannot be had
/// here), each started from its ribbon command with the add-in connected to a SQL Server that no
/// longer answers: the form opens, its first query ends in the database's failure (shown to the
/// user as an error, the form stays open), and what the user does next ends in the form's own
/// error path.
/// </summary>
public class DatabaseJobTests
{
    private sealed class Run
    {
        public string[] Messages;
        public string[] Forms;
        public Exception[] Errors;
        public string DatabaseError;
    }

    private static Run Click(string command, Action<Form> step)
    {
        using (var errors = new UserErrors())
        using (var windows = new Windows(step))
        {
            Host host = AddIn.Start(AddIn.Unreachable());
            host.Click(command);
            Assert.Empty(windows.Errors);
            // A second load of the add-in within the same second finds its log file name taken (942352405).
            return new Run { Messages = windows.Messages.Where(m => m != "942352405").ToArray(), Forms = windows.FormTypes.ToArray(), Errors = errors.Errors.ToArray(), DatabaseError = ModellerUtilities.Database.ExceptionMessage };
        }
    }

    /// <summary>Incidents ranked over all stations.</summary>
    [Fact]
    public void IncidentsOfAllStationsEndAtTheirQuery()
    {
        Run run = Click(AddIn.Incidents, form =>
        {
            if (form is frmIncidentsAndStations incidents)
            {
                incidents.ShowAllRadioButton.Checked = true;
                incidents.ConfirmButton.PerformClick();
            }
        });

        Assert.Equal(new[] { "frmIncidentsAndStations", "frmResults" }, run.Forms);
        Assert.Equal(1, ModellerUtilities.SpareCounter);
        // The table list of the form, then the results' filtered view, fail on the database.
        Assert.Equal(2, run.Errors.Length);
        Assert.All(run.Errors, e => Assert.Contains(e.StackTrace.Split('\n'), l => l.Contains("Talbenor.WorkloadModeller.Database.DbSqlServer")));
    }

    /// <summary>Station prediction.</summary>
    [Fact]
    public void StationPredictionAsksForItsTablesWhenTheirListFailed()
    {
        Run run = Click(AddIn.Predict, form => Reach.Call(form, "btnOk_Click", null, EventArgs.Empty));

        Assert.Equal(new[] { "frmPredictStations" }, run.Forms);
        Assert.Equal("Unknown Select statement 'StopsToPredict'", Assert.Single(run.Errors).Message);
        Assert.Equal(new[] { "strSelectStationTable" }, run.Messages);
    }

    /// <summary>The model run.</summary>
    [Fact]
    public void ModelRunAsksForItsIncidentsWhenTheirListFailed()
    {
        Run run = Click(AddIn.Model, form => Reach.Call(form, "btnOk_Click", null, EventArgs.Empty));

        Assert.Equal(new[] { "frmModelling" }, run.Forms);
        Assert.Equal("Unknown Select statement 'RESULT_LAYER'", Assert.Single(run.Errors).Message);
        Assert.Equal(new[] { "942404247" }, run.Messages);
    }

    /// <summary>The modelling-set chooser hands on to the form chosen.</summary>
    [Fact]
    public void ChooserOpensTheBatchOrStopsAtTheWpfWizard()
    {
        Run batch = Click(AddIn.Sets, form =>
        {
            if (form is FormSelectModellingSet)
            {
                Reach.Get<RadioButton>(form, "radioBatch").Checked = true;
                Reach.Get<Button>(form, "okButton").PerformClick();
            }
        });
        Exception stop = null;
        Run wizard = Click(AddIn.Sets, form =>
        {
            Reach.Get<RadioButton>(form, "radioRouteCostWizard").Checked = true;
            stop = Record.Exception(() => Reach.Call(form, "OkButtonClick", null, EventArgs.Empty));
        });

        Assert.Equal(new[] { "FormSelectModellingSet", "FormBatch" }, batch.Forms);
        Assert.Empty(batch.Errors);
        Assert.Contains("PresentationFramework", Assert.IsType<FileNotFoundException>(stop).Message);
    }

    /// <summary>Incident files read with the layout the settings file gives.</summary>
    [Fact]
    public void IncidentFileLoadNeedsItsLayoutFromTheSettingsFile()
    {
        string file = Reach.TempFile(".csv");
        File.WriteAllText(file, "1,2023-05-02 10:00,2023-05-02 11:00,400000,300000\n");
        long[] numbers = null;
        try
        {
            Run run = Click(AddIn.LoadIncidents, form =>
            {
                Reach.Get<TextBox>(form, "IncidentFilePath").Text = file;
                Reach.Call(form, "IncidentLoadButton_Click", null, EventArgs.Empty);
                numbers = new[] { 2023, 1999 }.Select(year => (long)Reach.Call(form, "BuildIncidentNumber", year, "123")).ToArray();
            });

            Assert.Equal(new[] { "frmLoadIncidentData" }, run.Forms);
            Assert.Equal("WM DB22: Table not programmed for", Assert.Single(run.Errors).Message);
            // The settings file beside the add-in names no field delimiter.
            Assert.Equal(new[] { "942401732" }, run.Messages);
            // The default layout puts the year (less 2000, or 1900 before 2000) before the reference.
            Assert.Equal(new[] { 2300000123L, 9900000123L }, numbers);
        }
        finally
        {
            File.Delete(file);
        }
    }

    /// <summary>Export to CSV or an overlay.</summary>
    [Fact]
    public void ExportEndsAtItsTableList()
    {
        Run run = Click(AddIn.Export, form => { });

        Assert.Equal(new[] { "FormExport" }, run.Forms);
        Assert.IsType<NullReferenceException>(Assert.Single(run.Errors));
        // Its list of tables found no server.
        Assert.Contains("SNI_ERROR_40", run.DatabaseError);
    }
}

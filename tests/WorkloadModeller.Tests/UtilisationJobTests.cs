using System;
using System.IO;
using ClosedXML.Excel;
using SisHost;
using Talbenor.WorkloadModeller.Database;
using WorkloadModeller;
using Xunit;

/// <summary>The unit utilisation report in Excel.</summary>
public class UtilisationJobTests
{
    /// <summary>
    /// The day chart of the units of a callout table at a time of day, on the rows the database
    /// gives: the report reads them and starts its workbook, and stops at the first cell address
    /// the add-in hides (the placeholder hands back the id, which is no address).
    /// </summary>
    [Fact]
    public void DayChartReportReadsTheUnitsAndStopsAtItsFirstHiddenCellAddress()
    {
        string file = Reach.TempFile(".xlsx");
        var database = new GivenDatabase();
        database.TableNames.Add("Callouts2023");
        database.Tables[Select.IncidentExtents] = GivenDatabase.Table(new[] { "From", "To", "Count", "Filter", "Made" });
        database.Tables[Select.col_provenance] = GivenDatabase.Table(new[] { "category_name", "category_colour" }, new object[] { "Fire", "R255G0B0" });
        database.DayChart = GivenDatabase.Table(
            new[] { "unit_id", "vehicle_type", "planned_start_date", "inactivated_at", "incident_category", "planned_start_at", "location", "duty_number", "depot_code" },
            new object[] { "P101", "Pump", new DateTime(2023, 5, 2, 9, 0, 0), new DateTime(2023, 5, 2, 11, 30, 0), "Fire", "Station 1", DBNull.Value, 7, "D1" });
        Exception stop = null;
        using (var errors = new UserErrors())
        using (var windows = new Windows(form =>
        {
            if (!(form is frmUnitUtilisation utilisation))
                return;
            utilisation.GetUnitComboBox().SelectedItem = "Callouts2023";
            utilisation.GetOptionFiveRadio().Checked = true;
            utilisation.GetTimePicker().Value = new DateTime(2023, 5, 2, 10, 0, 0);
            // The export button asks for the file in a save dialog, then builds the workbook.
            utilisation.FilePathLabel.Text = file;
            stop = Record.Exception(() => Reach.Call(utilisation, "SaveWorkbook", "942362020Callouts2023", "942387381942362020Callouts2023"));
        }))
        {
            Host host = AddIn.Start(database);
            host.Click(AddIn.Utilisation);
            Assert.Empty(windows.Errors);
            Assert.Empty(errors.Errors);
        }

        // The filtered view of the callouts (none made here) is queried for the unit's caption.
        Assert.Contains("UuDayChartQuery  942387381942362020Callouts2023", database.Calls);
        Assert.IsType<ArgumentException>(stop);
        Assert.Contains("'942388914' is not A1 address", stop.Message);
        Assert.False(File.Exists(file));
    }
}

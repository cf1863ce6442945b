using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using ClosedXML.Excel;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Spreadsheet;
using SisHost;
using Talbenor.WorkloadModeller.Database;
using WorkloadModeller;
using Xunit;

/// <summary>Comparing workbooks the add-in exported (here opened from the attendance command).</summary>
public class CompareJobTests
{
    /// <summary>
    /// An attendance-by-grouped-targets workbook as the add-in writes it: the summary sheet first,
    /// with its title and filter block, and the results sheet, whose code name marks it.
    /// </summary>
    private static string Workbook(string model, int attended)
    {
        string file = Reach.TempFile(".xlsx");
        using (var book = new XLWorkbook())
        {
            IXLWorksheet matrix = book.AddWorksheet("Matrix");
            matrix.Cell("G17").Value = "942379916";
            matrix.Cell(8, 1).Value = "Scenario";
            matrix.Cell(9, 2).Value = model;
            matrix.Cell(15, 2).Value = "01/01/2023 - 31/12/2023";
            IXLWorksheet results = book.AddWorksheet("Results");
            results.Cell(1, 1).Value = "Key";
            results.Cell(2, 1).Value = "Pumps";
            results.Cell(2, 2).Value = "First pump";
            results.Cell(2, 3).Value = "8 minutes";
            results.Cell(2, 4).Value = attended;
            book.SaveAs(file);
        }
        using (SpreadsheetDocument document = SpreadsheetDocument.Open(file, true))
        {
            Sheet sheet = document.WorkbookPart.Workbook.Sheets.Elements<Sheet>().First(s => s.Name == "Results");
            var part = (WorksheetPart)document.WorkbookPart.GetPartById(sheet.Id);
            part.Worksheet.RemoveAllChildren<SheetProperties>();
            part.Worksheet.InsertAt(new SheetProperties { CodeName = "942379427" }, 0);
        }
        return file;
    }

    [Fact]
    public void WorkbooksAreRecognisedAndListedThenComparedInTheWorkingDatabase()
    {
        string baseCase = Workbook("Today", 90), option = Workbook("Option 1", 95), output = Reach.TempFile(".xlsx");
        var database = new GivenDatabase();
        database.TableNames.Add("Attendance2023");
        database.Tables[Select.IncidentExtents] = GivenDatabase.Table(new[] { "From", "To", "Count", "Filter", "Made" });
        string caption = null;
        bool compared = true;
        int picks = 0;
        try
        {
            using (var errors = new UserErrors())
            using (var windows = new Windows(form =>
            {
                if (form is frmAttendance)
                    Reach.Call(form, "OpenCompareButton_Click", null, EventArgs.Empty);
                else if (form is FormCompareWorkbooks compare)
                {
                    Reach.Get<Button>(compare, "btnBrowseBase").PerformClick();
                    Reach.Get<Button>(compare, "btnBrowseCompare").PerformClick();
                    caption = compare.baseCaptionLabel.Text;
                    Reach.Get<Button>(compare, "btnAdd").PerformClick();
                    // Compare asks for the output file in a save dialog, then compares.
                    var scenarios = Reach.Get<ListBox>(compare, "lstCompare").Items.Cast<wmWorkbook>().ToList();
                    compared = compare.BaseCase.Compare(scenarios, output);
                }
                else
                    Reach.ChooseFile(form, picks++ == 0 ? baseCase : option);
            }))
            {
                Host host = AddIn.Start(database);
                host.Click(AddIn.Attendance);
                Assert.Empty(windows.Errors);
                Assert.Equal(new[] { "frmAttendance", "FormCompareWorkbooks" }, windows.FormTypes.Where(t => t != "DialogForm").Distinct());
                Assert.Contains(windows.Messages, m => m.StartsWith("Error opening working database"));
            }
            // The base was read as a grouped-targets workbook of its scenario.
            Assert.Equal(string.Format(IWMCommon.sWMFormatted_Workbook_Type, "942303120"), caption);
            Assert.False(compared);
            Assert.False(File.Exists(output));
        }
        finally
        {
            File.Delete(baseCase);
            File.Delete(option);
        }
    }

    /// <summary>
    /// Which pair of queries lists a comparison's resources follows the ATCR values of the base:
    /// none at all reads as empty (the pair for "0"), and one value that is no form of zero as
    /// something else.
    /// </summary>
    [Fact]
    public void ResourceGroupsAreClassifiedByTheirAtcrValues()
    {
        using (var connection = new SQLiteConnection("Data Source=:memory:"))
        {
            connection.Open();
            SQLiteCommand command = connection.CreateCommand();
            command.CommandText = "CREATE TABLE V_VWC (ROOTUID INTEGER, ATCR TEXT)";
            command.ExecuteNonQuery();
            var workbook = new wmWorkbook();
            Assert.Equal(0, Reach.Call(workbook, "ClassifyGroupCount", command, 0));
            command.CommandText = "INSERT INTO V_VWC VALUES (0, 'Pumps')";
            command.ExecuteNonQuery();
            Assert.Equal(2, Reach.Call(workbook, "ClassifyGroupCount", command, 0));
        }
    }

    /// <summary>
    /// The rows of a targets workbook as the working database stores them: a row with no third
    /// column goes to the base's locations, and each row with one is a scenario target, placed
    /// after the locations when its fourth column starts with a plus and after the scenario
    /// targets otherwise; with details on, an eighth column adds the attained percentage row.
    /// </summary>
    [Fact]
    public void TargetRowsAreStoredWithTheirPlaces()
    {
        string file = Reach.TempFile(".xlsx"), store = Reach.TempFile(".sqlite");
        using (var book = new XLWorkbook())
        {
            book.AddWorksheet("Matrix");
            IXLWorksheet results = book.AddWorksheet("Results");
            results.Cell(1, 1).InsertData(new[] {
                new[] { "Key", "Team", "Scenario", "Place", "Category", "Sub", "Note", "Percent" },
                new[] { "Pumps", "", "", "", "Dwelling", "", "", "" },
                new[] { "Pumps", "1", "2", "+5", "Dwelling", "First", "", "" },
                new[] { "Rescues", "1", "3", "7", "Rescue", "First", "", "80" } });
            book.SaveAs(file);
        }
        var queries = typeof(wmWorkbook).Assembly.GetType("WorkloadModeller.Properties.Resources");
        try
        {
            using (var connection = new SQLiteConnection("Data Source=" + store))
            {
                connection.Open();
                SQLiteCommand command = connection.CreateCommand();
                foreach (string query in new[] { "ComparsionsQuery1", "ComparsionsQuery2" })
                {
                    command.CommandText = "CREATE TABLE " + queries.GetProperty(query, System.Reflection.BindingFlags.Static | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Public).GetValue(null);
                    command.ExecuteNonQuery();
                }
            }
            var workbook = new wmWorkbook(wmWorkbookType.AnalysisAttendanceByTargets, file);
            foreach (string list in new[] { "BaseNames", "DistrictNames", "VehicleIds" })
                Reach.Set(workbook, list, new List<string>());
            Reach.Set(workbook, "includeDetails", true);
            using (new UserErrors())
            using (new Windows())
                Assert.True((bool)Reach.Call(workbook, "ExportScenario", workbook, "Data Source=" + store, 0), Reach.Get<string>(workbook, "LastError"));
            using (var connection = new SQLiteConnection("Data Source=" + store))
            {
                connection.Open();
                SQLiteCommand command = connection.CreateCommand();
                command.CommandText = "SELECT group_concat(ColumnOrder || ' ' || TargetName, ',') FROM (SELECT * FROM ScenarioOutputLocations WHERE TargetOrder = 0 ORDER BY ColumnOrder)";
                Assert.Equal("3 Pumps,4 Rescues", command.ExecuteScalar());
                // The attained percentage row takes the eighth column as its place.
                command.CommandText = "SELECT MAX(ColumnOrder) FROM ScenarioOutputLocations";
                Assert.Equal(80L, command.ExecuteScalar());
            }
        }
        finally
        {
            SQLiteConnection.ClearAllPools();
            File.Delete(file);
            File.Delete(store);
        }
    }
}

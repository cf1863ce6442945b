using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using ClosedXML.Excel;
using SisHost;
using Talbenor.WorkloadModeller.Database;
using WorkloadModeller;
using Xunit;

/// <summary>Attendance results and their Excel export.</summary>
public class ResultsJobTests
{
    /// <summary>
    /// The attendances of a callout table against their response targets: the results are worked
    /// out from the database (whose queries are not given here), and the list the user sees is
    /// exported to a workbook: the information sheet, then the results as listed.
    /// </summary>
    [Fact]
    public void ResponseTargetResultsAreExportedAsListed()
    {
        string file = Reach.TempFile(".xlsx");
        var database = new GivenDatabase();
        database.TableNames.Add("Attendance2023");
        database.Tables[Select.IncidentExtents] = GivenDatabase.Table(new[] { "From", "To", "Count", "Filter", "Made" });
        string exported = null;
        bool savedByItems = false;
        try
        {
            using (var errors = new UserErrors())
            using (var windows = new Windows(form =>
            {
                if (form is frmAttendance attendance)
                {
                    attendance.SelectionComboBox().SelectedItem = "Attendance2023";
                    savedByItems = attendance.IncludeRadio().Checked;
                    attendance.IncludeRadio().Checked = true;
                    Reach.Call(attendance, "ConfirmButton_Click", null, EventArgs.Empty);
                    return;
                }
                var list = Reach.Get<ListView>(form, "resultsList");
                list.Columns.Clear();
                foreach (string column in new[] { "Category", "Position", "Target", "Count", "Met", "Percent", "Average" })
                    list.Columns.Add(column);
                list.Items.Add(new ListViewItem(new[] { "Dwelling fire", "1", "8", "120", "102", "85.0", "06:40" }));
                list.Items.Add(new ListViewItem(new[] { "Dwelling fire", "2", "10", "118", "90", "76.3", "08:15" }));
                // The export button asks for the file in a save dialog, then writes it.
                exported = (string)Reach.Call(form, "exportToExcel", file);
            }))
            {
                Host host = AddIn.Start(database);
                // The view option saved last time: by items.
                host.Document.Profile["942360785"] = "items";
                host.Click(AddIn.Attendance);
                Assert.True(savedByItems);
                Assert.Empty(windows.Errors);
                Assert.Equal(new[] { "frmAttendance", "frmResults" }, windows.FormTypes);
                Assert.Equal(5, ModellerUtilities.SpareCounter);
                // The results form reads the chosen workbook as its batch twin (Attendance) passes it.
                Assert.Equal("942362020Attendance2023", ModellerUtilities.ScratchText);
            }

            Assert.Equal(string.Empty, exported);
            using (var book = new XLWorkbook(file))
            {
                Assert.Equal(new[] { "942379591", "942379427" }, book.Worksheets.Select(s => s.Name).Take(2));
                IXLWorksheet results = book.Worksheet("942379427");
                Assert.Equal("Category", results.Cell(1, 1).GetString());
                Assert.Equal("Dwelling fire", results.Cell(3, 1).GetString());
                Assert.Equal("76.3", results.Cell(3, 6).GetString());
            }
        }
        finally
        {
            File.Delete(file);
        }
    }
}

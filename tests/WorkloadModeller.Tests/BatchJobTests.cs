using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using SisHost;
using WorkloadModeller;
using Xunit;

/// <summary>Batch lists of operations, kept as XML and run in turn.</summary>
public class BatchJobTests
{
    [Fact]
    public void ListIsKeptAsXmlAndEachOperationRunsInTurn()
    {
        string list = Reach.TempFile(".xml");
        string output = Reach.TempFile(".xlsx");
        bool saved = false;
        try
        {
            using (var errors = new UserErrors())
            using (var windows = new Windows(form =>
            {
                var grid = Reach.Get<DataGridView>(form, "dgvBatch");
                // The rows the comparison and prediction dialogs leave when added to the list.
                var comparison = new Comparison { Operation = "942366488", OutputFile = output, BaseCase = new batchWorkbook(wmWorkbookType.AnalysisAttendanceByTargets, "base.xlsx") };
                comparison.Scenarios = new System.Collections.Generic.List<batchWorkbook> { new batchWorkbook(wmWorkbookType.AnalysisAttendanceByTargets, "option1.xlsx") };
                grid.Rows.Add(comparison.Operation, comparison);
                Assert.True(Reach.Get<ToolStripMenuItem>(form, "mnuRun_All").Enabled);
                // Save as asks for the file in a save dialog, then writes the list there.
                saved = (bool)Reach.Call(form, "SaveFile", list);
                Reach.Call(form, "MnuRun_All_Click", null, EventArgs.Empty);
            }))
            {
                Host host = AddIn.Start(AddIn.Unreachable());
                host.Click(AddIn.Batch);
                Assert.Empty(windows.Errors);
                Assert.Empty(errors.Errors);
                // Run all ends with its summary, once every row has run.
                Assert.Equal("942370224", windows.Messages.Last());
            }

            Assert.True(saved);
            XElement root = XElement.Load(list);
            XElement operation = Assert.Single(root.Elements());
            Assert.Equal("Comparison", (string)operation.Attribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance")));
            Assert.Equal("942366488", (string)operation.Element("Operation"));
            Assert.Equal("wm", (string)operation.Element("WmDatabase"));
            Assert.Equal(output, (string)operation.Element("OutputFile"));
            Assert.Equal("option1.xlsx", (string)operation.Element("Scenarios").Element("batchWorkbook").Element("FileLocation"));
            // The comparison ran: neither workbook exists, so there was nothing to compare and no output.
            Assert.False(File.Exists(output));
        }
        finally
        {
            File.Delete(list);
        }
    }
}

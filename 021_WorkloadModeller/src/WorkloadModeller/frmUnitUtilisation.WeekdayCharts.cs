/*
 * Builds an Excel workbook of utilisation figures per weekday and time slot, from a materialised
 * copy of a database view. It writes one data sheet and one line chart for each weekday, plus a
 * combined eighth sheet and chart. For each weekday and slot it queries the rows in that slot and
 * counts distinct ids per separate day occurrence. It then writes mean, deviation and band values
 * derived from those counts. When overlays are requested, each slot's records also pass through
 * the GIS desktop as a temporary view, overlay and list. A progress form tracks the work and can
 * cancel it, and the materialised table is dropped at the end.
 */
using System;
using System.Collections;
using System.Data;
using System.Reflection;
using System.Windows.Forms;
using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Database;
using Excel = Microsoft.Office.Interop.Excel;

namespace WorkloadModeller
{
	public partial class frmUnitUtilisation : Form
	{
        private void GenerateUtilisationWorkbook(string sourceView, int intervalMinutes, bool startOnly, Excel.Workbook workbook, double marginPercent, bool addOverlays)
        {
            int dayIndex;
            Excel.Worksheet[] sheets;
            int slot;
            frmProcessing progressForm;
            Excel.Chart chart;
            string[] dayNames;
            int slotCount;
            Excel.Worksheet chartSheet;
            string slotStart, slotEnd;
            int row;
            int progressStep;
            double slotTime;
            System.Data.DataTable table;
            double mean, deviation;
            int firstStatistic, secondStatistic;
            int index;
            int savedValue = -1;
            string tableName;
            Excel.Worksheet lastChartSheet;
            int[] dayCounts;
            int listCount;
            int[] counts;
            int dayPosition;
            string viewName;
            ArrayList seenIds;
            DateTime date;
            int progressInterval;
            long lastDay;
            int overlay;
            string id;
            long day;
            // A positive margin scales only the upper band column, for example marginPercent 10
            // gives a factor of 1.1.
            double marginFactor = 1 + marginPercent / 100;
            // Integer division, so intervalMinutes must be non-zero. For example, 30 gives 48
            // slots, while 45 gives 32 slots and leaves the last half hour of the day unwritten.
            slotCount = 1440 / intervalMinutes;
            progressInterval = 20;
            progressStep = 0;
            // Every slot query and every overlay view below reads this materialised table, so it
            // is only dropped after the day loop has finished.
            tableName = ModellerUtilities.Database.MaterialiseView(sourceView, string.Empty);

            progressForm = new frmProcessing();
            progressForm.StartPosition = FormStartPosition.CenterScreen;
            progressForm.Text = EmbeddedStringLoader.GetString(942387647);
            progressForm.Show();
            progressForm.Progress.Minimum = 1;
            // With 48 slots the maximum is 48 * 7 / 20 + 1 = 17. The bar moves one step per 20
            // processed slots.
            progressForm.Progress.Maximum = slotCount * 7 / progressInterval + 1;
            progressForm.Progress.Value = 1;

            // Index 0 holds the summary sheet, indices 1 to 7 the weekday sheets and index 8 the
            // combined sheet.
            sheets = new Excel.Worksheet[9];
            lastChartSheet = null;
            sheets[0] = (Excel.Worksheet)workbook.Worksheets.Add(Type.Missing, Type.Missing, Type.Missing, Type.Missing);
            sheets[0].Name = EmbeddedStringLoader.GetString(942379591);
            WriteUtilisationSheet(sheets[0], intervalMinutes, startOnly, marginPercent, Convert.ToString(GetUnitComboBox().SelectedItem));

            // Each call runs a parameterless method, found by name, on a sheet found by name. The
            // empty catch means a failure in any call silently skips that call and the ones after
            // it.
            try
            {
                InvokeSheetMethod(workbook.Worksheets[EmbeddedStringLoader.GetString(942354016)], EmbeddedStringLoader.GetString(942354003));
                InvokeSheetMethod(workbook.Worksheets[EmbeddedStringLoader.GetString(942354037)], EmbeddedStringLoader.GetString(942354003));
                InvokeSheetMethod(workbook.Worksheets[EmbeddedStringLoader.GetString(942354042)], EmbeddedStringLoader.GetString(942354003));
            }
            catch
            {
            }

            // The first desktop value set to 0 here is set back to 1 after the loop. savedValue is
            // reapplied to every slot's list, so the overlay branch in the loop relies on this
            // setup.
            if (addOverlays)
            {
                DesktopBridge.SafeSetInt(gisDesktop, 4, 0, EmbeddedStringLoader.GetString(942407635), Convert.ToInt32(false));
                savedValue = DesktopBridge.SafeGetInt(gisDesktop, 4, 0, EmbeddedStringLoader.GetString(942372033));
                DesktopBridge.CreateInternalOverlay(gisDesktop, EmbeddedStringLoader.GetString(942387557), (short)savedValue);
            }

            // Only indices 1 to 7 are read. Entries 7 and 8 reuse the keys of entries 0 and 1.
            dayNames = new string[] { EmbeddedStringLoader.GetString(942360216), EmbeddedStringLoader.GetString(942360239), EmbeddedStringLoader.GetString(942360273), EmbeddedStringLoader.GetString(942360294), EmbeddedStringLoader.GetString(942360308), EmbeddedStringLoader.GetString(942360196), EmbeddedStringLoader.GetString(942360203), EmbeddedStringLoader.GetString(942360216), EmbeddedStringLoader.GetString(942360239) };
            dayCounts = new int[8];
            // dayCounts is indexed by dayIndex 1 to 7. For each weekday it sizes the counts array
            // and is passed to CalculateStatistics with it.
            CountIncidentsByWeekday(ref dayCounts);
            listCount = 0;
            for (dayIndex = 1; dayIndex <= 8; dayIndex++)
            {
                // Each day sheet is inserted directly after the previous day sheet. Chart sheets
                // are chained after the first chart sheet, so all day sheets stay together, in
                // order, ahead of the chart sheets.
                sheets[dayIndex] = (Excel.Worksheet)workbook.Worksheets.Add(Type.Missing, sheets[dayIndex - 1], Type.Missing, Type.Missing);
                if (dayIndex < 8)
                {
                    sheets[dayIndex].Name = dayNames[dayIndex];
                    progressForm.StatusLabel.Text = dayNames[dayIndex];
                }
                else
                {
                    sheets[dayIndex].Name = EmbeddedStringLoader.GetString(942387583);
                    progressForm.StatusLabel.Text = EmbeddedStringLoader.GetString(942387583);
                }
                Application.DoEvents();
                sheets[dayIndex].Cells[1, 1] = EmbeddedStringLoader.GetString(942383236);
                sheets[dayIndex].Cells[1, 2] = EmbeddedStringLoader.GetString(942387471);
                sheets[dayIndex].Cells[1, 3] = EmbeddedStringLoader.GetString(942387485);
                if (marginPercent > 0)
                {
                    sheets[dayIndex].Cells[1, 4] = EmbeddedStringLoader.GetString(942387510);
                }
                else
                {
                    sheets[dayIndex].Cells[1, 4] = EmbeddedStringLoader.GetString(942387906);
                }
                sheets[dayIndex].Cells[1, 5] = EmbeddedStringLoader.GetString(942387921);
                sheets[dayIndex].Cells[1, 6] = EmbeddedStringLoader.GetString(942387936);
                sheets[dayIndex].Cells[1, 7] = EmbeddedStringLoader.GetString(942387958);
                // Slot s is written to row s + 2 below the header row, so the last data row is
                // slotCount + 1. The chart range below depends on this.
                int loopTo = slotCount - 1;
                for (slot = 0; slot <= loopTo; slot++)
                {
                    // Slot times are fractions of a day in OLE Automation form; for example, slot
                    // 3 at 30 minutes gives 90 / 1440 = 0.0625, which is 01:30.
                    slotTime = slot * intervalMinutes / 1440.0;
                    if (dayIndex < 8)
                    {
                        // One counter per day occurrence plus a spare. If dayPosition runs past
                        // the end, the exception is handled by the catch below.
                        counts = new int[dayCounts[dayIndex] + 1];
                        int loopTo1 = dayCounts[dayIndex] - 1;
                        for (index = 0; index <= loopTo1; index++)
                            counts[index] = 0;
                        // Because lastDay starts at 0, the first row always lies more than 3 days
                        // away and opens group 0.
                        dayPosition = -1;
                        lastDay = 0L;
                        date = DateTime.FromOADate(slotTime);
                        slotStart = date.ToString(EmbeddedStringLoader.GetString(942361871));
                        // 1.1574074074074073E-05 is one second as a fraction of a day. A 30 minute
                        // slot starting at 01:30 therefore ends at 01:59:59 and does not reach the
                        // next slot's start.
                        date = DateTime.FromOADate(slotTime + intervalMinutes / 1440.0 - 1.1574074074074073E-05);
                        slotEnd = date.ToString(EmbeddedStringLoader.GetString(942361871));
                        // In start-only mode both bounds passed to the queries are the slot start
                        // time.
                        if (startOnly)
                        {
                            slotEnd = slotStart;
                        }
                        // The unique suffix keeps each slot's temporary view name distinct. The
                        // view is dropped again at the end of the branch.
                        viewName = EmbeddedStringLoader.GetString(942387844) + ModellerUtilities.CreateUniqueId();
                        if (addOverlays)
                        {
                            // The order matters: the view must exist before the overlay is added,
                            // and the list is built from the overlay before the labels are
                            // written.
                            ModellerUtilities.Database.CreateView(ViewType.UuSlot, viewName, new DbGeneric.UuSlot(tableName, dayIndex, slotStart, slotEnd));
                            overlay = ModellerUtilities.Database.AddOverlay(gisDesktop, viewName, EmbeddedStringLoader.GetString(942387849), string.Empty, 0.0, true);
                            DesktopBridge.CreateListFromOverlay(gisDesktop, overlay, EmbeddedStringLoader.GetString(942351475));
                            DesktopBridge.SafeSetInt(gisDesktop, 4, 0, EmbeddedStringLoader.GetString(942351373), savedValue);
                            DesktopBridge.CopyListItems(gisDesktop, EmbeddedStringLoader.GetString(942351475));
                            DesktopBridge.SetListString(gisDesktop, EmbeddedStringLoader.GetString(942351475), EmbeddedStringLoader.GetString(942387865), dayNames[dayIndex] + EmbeddedStringLoader.GetString(942401138) + slotStart);
                            DesktopBridge.SetListString(gisDesktop, EmbeddedStringLoader.GetString(942351475), EmbeddedStringLoader.GetString(942387881), dayNames[dayIndex]);
                            DesktopBridge.SetListString(gisDesktop, EmbeddedStringLoader.GetString(942351475), EmbeddedStringLoader.GetString(942387780), slotStart);
                            listCount += 1;
                            DesktopBridge.SetListInt(gisDesktop, EmbeddedStringLoader.GetString(942351475), EmbeddedStringLoader.GetString(942387792), listCount);
                            // The two list formulas are set only when the database type equals
                            // this particular string.
                            if (ModellerUtilities.Database.DatabaseType == EmbeddedStringLoader.GetString(942352577))
                            {
                                DesktopBridge.SetListFormula(gisDesktop, EmbeddedStringLoader.GetString(942351475), EmbeddedStringLoader.GetString(942351816), EmbeddedStringLoader.GetString(942351748));
                                DesktopBridge.SetListFormula(gisDesktop, EmbeddedStringLoader.GetString(942351475), EmbeddedStringLoader.GetString(942351844), EmbeddedStringLoader.GetString(942351703));
                            }
                            // The list is cleared and the overlay removed before the view they
                            // were built from is dropped.
                            DesktopBridge.ClearList(gisDesktop, EmbeddedStringLoader.GetString(942351475));
                            DesktopBridge.RemoveOverlayIfValid(gisDesktop, overlay);
                            ModellerUtilities.Database.DropView(viewName);
                        }
                        // A null result leaves every counter at zero, so the statistics for this
                        // slot come from zero counts only.
                        table = ModellerUtilities.Database.UuGraphQuery(tableName, dayIndex, slotStart, slotEnd);
                        seenIds = new ArrayList();
                        if (table != null)
                        {
                            int loopTo2 = table.Rows.Count - 1;
                            for (row = 0; row <= loopTo2; row++)
                            {
                                // Column 0 supplies the id and column 1 the date.
                                id = Convert.ToString(table.Rows[row][0]);
                                DateTime rowDate = Convert.ToDateTime(table.Rows[row][1]);
                                // A new group starts when the rounded OA day is more than 3 days
                                // from the day that opened the current group. For example, rows on
                                // days 45000, 45000 and 45007 fall into positions 0, 0 and 1.
                                day = (long)Math.Round(rowDate.ToOADate());
                                if (Math.Abs(day - lastDay) > 3L)
                                {
                                    dayPosition += 1;
                                    lastDay = day;
                                    seenIds.Clear();
                                }
                                // Ids are compared ignoring case, so each id adds at most 1 to the
                                // current group's counter, because seenIds is cleared when a group
                                // opens.
                                if (!ModellerUtilities.ListContainsIgnoreCase(seenIds, id))
                                {
                                    try
                                    {
                                        // More groups than the weekday count plus one raises an
                                        // index exception here. That shows a message, closes the
                                        // progress form and leaves the method at once.
                                        counts[dayPosition] += 1;
                                    }
                                    catch
                                    {
                                        System.Text.StringBuilder message = new System.Text.StringBuilder(EmbeddedStringLoader.GetString(942387822));
                                        message.Append('\n');
                                        message.Append(EmbeddedStringLoader.GetString(942387837));
                                        message.Append('\n');
                                        message.Append(EmbeddedStringLoader.GetString(942388190));
                                        ModellerUtilities.ShowMessage(message.ToString(), MessageBoxButtons.OK, MessageBoxIcon.Hand);
                                        progressForm.Close();
                                        progressForm = null;
                                        return;
                                    }
                                    seenIds.Add(id);
                                }
                            }
                        }
                        mean = 0;
                        deviation = 0;
                        firstStatistic = 0;
                        secondStatistic = 0;
                        // The counts array and the weekday's occurrence count are passed in. The
                        // mean and deviation come back by ref, along with two integer statistics.
                        CalculateStatistics(counts, dayCounts[dayIndex], ref mean, ref deviation, ref firstStatistic, ref secondStatistic);
                        date = DateTime.FromOADate(slotTime);
                        sheets[dayIndex].Cells[slot + 2, 1] = date.ToString(EmbeddedStringLoader.GetString(942388101));
                        sheets[dayIndex].Cells[slot + 2, 2] = string.Format(EmbeddedStringLoader.GetString(942388105), mean);
                        sheets[dayIndex].Cells[slot + 2, 3] = string.Format(EmbeddedStringLoader.GetString(942388105), deviation);
                        if (marginPercent > 0)
                        {
                            // Upper band is mean plus two deviations, times the margin factor. For
                            // example, mean 4, deviation 1.5 and a factor of 1.1 give (4 + 3) *
                            // 1.1 = 7.7, and the lower band below gives 4 - 3 = 1.
                            sheets[dayIndex].Cells[slot + 2, 4] = string.Format(EmbeddedStringLoader.GetString(942388105), (mean + 2D * deviation) * marginFactor);
                        }
                        else
                        {
                            sheets[dayIndex].Cells[slot + 2, 4] = string.Format(EmbeddedStringLoader.GetString(942388105), mean + 2D * deviation);
                        }
                        sheets[dayIndex].Cells[slot + 2, 5] = string.Format(EmbeddedStringLoader.GetString(942388105), mean - 2D * deviation);
                        // Column 6 receives secondStatistic and column 7 firstStatistic, in that
                        // crossed order.
                        sheets[dayIndex].Cells[slot + 2, 6] = secondStatistic;
                        sheets[dayIndex].Cells[slot + 2, 7] = firstStatistic;
                    }
                    else
                    {
                        // The combined sheet holds no computed values. Each cell gets a formula
                        // built by BuildFormula from a key plus its own row and column.
                        date = DateTime.FromOADate(slotTime);
                        sheets[dayIndex].Cells[slot + 2, 1] = date.ToString(EmbeddedStringLoader.GetString(942388101));
                        sheets[dayIndex].Cells[slot + 2, 2] = BuildFormula(EmbeddedStringLoader.GetString(942388121), slot + 2, 2);
                        sheets[dayIndex].Cells[slot + 2, 3] = BuildFormula(EmbeddedStringLoader.GetString(942388121), slot + 2, 3);
                        sheets[dayIndex].Cells[slot + 2, 4] = BuildFormula(EmbeddedStringLoader.GetString(942388121), slot + 2, 4);
                        sheets[dayIndex].Cells[slot + 2, 5] = BuildFormula(EmbeddedStringLoader.GetString(942388121), slot + 2, 5);
                        sheets[dayIndex].Cells[slot + 2, 6] = BuildFormula(EmbeddedStringLoader.GetString(942388143), slot + 2, 6);
                        sheets[dayIndex].Cells[slot + 2, 7] = BuildFormula(EmbeddedStringLoader.GetString(942388145), slot + 2, 7);
                    }
                    // progressStep counts slots across all days. The cancel flag is polled only
                    // when the count reaches progressInterval.
                    progressStep += 1;
                    if (progressStep == progressInterval)
                    {
                        if (progressForm.Progress.Value < progressForm.Progress.Maximum)
                        {
                            progressForm.Progress.Value = progressForm.Progress.Value + 1;
                            Application.DoEvents();
                            progressStep = 0;
                        }

                        Application.DoEvents();
                        if (progressForm.CancelClicked)
                        {
                            break;
                        }
                    }
                }

                // A cancel skips the chart for the interrupted day and for every later day.
                if (progressForm.CancelClicked)
                {
                    break;
                }

                // The first chart sheet goes after the current day sheet, and each later one goes
                // after the previous chart sheet.
                if (lastChartSheet == null)
                {
                    chartSheet = (Excel.Worksheet)workbook.Worksheets.Add(Type.Missing, sheets[dayIndex], Type.Missing, Type.Missing);
                }
                else
                {
                    chartSheet = (Excel.Worksheet)workbook.Worksheets.Add(Type.Missing, lastChartSheet, Type.Missing, Type.Missing);
                }
                lastChartSheet = chartSheet;
                if (dayIndex < 8)
                {
                    chartSheet.Name = dayNames[dayIndex] + EmbeddedStringLoader.GetString(942388155);
                }
                else
                {
                    chartSheet.Name = EmbeddedStringLoader.GetString(942388040);
                }
                // The chart object is placed at 50, 50 with a size of 800 by 400 points.
                chart = ((Excel.ChartObjects)chartSheet.ChartObjects(Type.Missing)).Add(50, 50, 800, 400).Chart;
                // Each of the three range parts ends at row slotCount + 1, the last slot row
                // written above.
                string tableRange = EmbeddedStringLoader.GetString(942388070)
                                    + (slotCount + 1).ToString()
                                    + EmbeddedStringLoader.GetString(942388085)
                                    + (slotCount + 1).ToString()
                                    + EmbeddedStringLoader.GetString(942387973)
                                    + (slotCount + 1).ToString();
                // Chart errors are caught per day, so a failure shows a message and the loop goes
                // on to the next day.
                try
                {
                    Excel.Range sourceData = sheets[dayIndex].Range[tableRange, Type.Missing];
                    chart.SetSourceData(sourceData, Type.Missing);
                    chart.PlotBy = Excel.XlRowCol.xlColumns;
                    chart.ApplyDataLabels(Excel.XlDataLabelsType.xlDataLabelsShowNone, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
                    chart.HasLegend = true;
                    chart.Legend.Position = Excel.XlLegendPosition.xlLegendPositionRight;
                    chart.ChartType = Excel.XlChartType.xlLine;
                    chart.HasTitle = true;
                    if (dayIndex < 8)
                    {
                        chart.ChartTitle.Text = EmbeddedStringLoader.GetString(942387989) + dayNames[dayIndex];
                    }
                    else
                    {
                        chart.ChartTitle.Text = EmbeddedStringLoader.GetString(942388014);
                    }
                    ModellerUtilities.SetChartAxisTitles(chart, EmbeddedStringLoader.GetString(942383236), EmbeddedStringLoader.GetString(942388424));
                }
                catch (Exception ex)
                {
                    ModellerUtilities.ShowMessage(string.Format(EmbeddedStringLoader.GetString(942379687), ex.Message), MessageBoxButtons.OK, MessageBoxIcon.Hand);
                }
            }

            // This runs whether the loop completed or was cancelled. It restores the desktop value
            // to 1 whatever addOverlays was, and drops the materialised table.
            progressForm.Progress.Value = progressForm.Progress.Maximum;
            Application.DoEvents();
            progressForm.Close();
            progressForm = null;

            DesktopBridge.SafeSetInt(gisDesktop, 4, 0, EmbeddedStringLoader.GetString(942407635), Convert.ToInt32(true));
            ModellerUtilities.Database.DropTable(tableName);
        }

        /// <summary>
        /// Late-bound call by reflection on the sheet object, with no arguments. Any failure
        /// propagates to the caller, which catches it.
        /// </summary>
        private static void InvokeSheetMethod(object sheet, string methodName)
        {
            sheet.GetType().InvokeMember(methodName, BindingFlags.InvokeMethod, null, sheet, null);
        }
    }
}

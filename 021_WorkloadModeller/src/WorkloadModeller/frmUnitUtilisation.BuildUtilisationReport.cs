/*
 * Draws a timeline chart of incidents per unit on a new worksheet, built from rows already written
 * to a data sheet. A single pass over the data rows starts a new chart row whenever the unit name
 * changes. It draws a group label and dashed separator whenever the group changes, and adds one
 * coloured bar per incident, placed by its start and end fractions of the day. Per-unit durations
 * are summed into an array that is later handed to the totals labels. The hour grid, totals and
 * key are then drawn in order, each skipped once the user has cancelled, and any exception is
 * shown as a warning rather than rethrown.
 */
using System;
using System.Collections.Generic;
using Microsoft.Office.Core;
using Microsoft.Office.Interop.Excel;
using System.Drawing;
using System.Globalization;

namespace WorkloadModeller
{
    public partial class frmUnitUtilisation
    {
        private void BuildUtilisationReport(frmProcessing progressForm, Workbook workbook, Worksheet dataSheet, DateTime reportDate, int rowCount, int groupNameLength, int unitNameLength, int unitCount, string shiftName, List<string> categories, bool showExtraKeyRow)
        {
            // Create chart

            try
            {
                int row;
                int barHeight;
                int charWidth;

                Chart chart;
                int barsLeft;
                int barGap;
                string unitName;

                int topMargin;
                int unitIndex;
                int rowTop;
                string category;
                bool showShifts;

                int rowSpacing;
                int keyHeight;
                int groupLabelLeft;
                int plotWidth;
                int chartHeight;
                int keyRowHeight;
                int unitLabelLeft;
                string groupName;

                int progressStep;
                // Progress advances once every progressStep rows, giving about 14 steps per run;
                // 70 rows gives 5, so rows 5, 10, 15 and so on report progress.
                progressStep = rowCount / 14;
                if (progressStep == 0)
                {
                    // With fewer than 14 rows the division gives 0, and the modulo test in the
                    // loop would then divide by zero.
                    progressStep = 1;
                }

                showShifts = !string.IsNullOrWhiteSpace(shiftName);

                ClassShifts shifts = null;

                if (showShifts)
                {
                    shifts = new ClassShifts();
                    // Shift bars and their key row are drawn only when a shift name is given and
                    // the shifts load successfully.
                    if (!shifts.loadShifts())
                    {
                        showShifts = false;
                    }
                }

                double[] unitTotals;
                double startFraction;

                Microsoft.Office.Interop.Excel.Shape shape;

                string dayName;
                dayName = reportDate.DayOfWeek.ToString();

                // Add a new worksheet for the chart
                Worksheet chartSheet = (Worksheet)workbook.Worksheets.Add(After: workbook.Worksheets[workbook.Worksheets.Count]);
                // Excel rejects duplicate sheet names, so a second chart for the same date in this
                // workbook throws here and ends up in the catch block.
                chartSheet.Name = string.Format("Chart {0:dd-MM-yyyy}", reportDate);

                topMargin = 30;
                barHeight = 8;
                barGap = 3;
                rowSpacing = 2;
                charWidth = 8;

                // Each unit row takes barHeight + barGap + rowSpacing = 13 points; for 10 units
                // the height is 30 + 130 + 23 = 183 before the key is added.
                chartHeight = topMargin + unitCount * (barHeight + barGap + rowSpacing) + 1 + 2 + 20;

                string lastGroup;
                string lastUnit;
                string[] unitNames;
                double endFraction;
                long incidentNumber;

                // keyTop is taken before keyHeight is added, so the key starts just below the unit
                // rows.
                int keyTop = chartHeight;

                // Chart height depends on the number of key rows and whether shift data is shown
                keyRowHeight = 20;
                // One key row per category plus one more; for 4 categories with both optional rows
                // the key is 5 * 20 + 20 + 20 = 140 points.
                keyHeight = (categories.Count + 1) * keyRowHeight;

                if (showExtraKeyRow)
                {
                    keyHeight += keyRowHeight;
                }

                if (showShifts)
                {
                    keyHeight += keyRowHeight;
                }

                chartHeight += keyHeight;

                groupLabelLeft = charWidth;
                // Label columns are sized from character counts at 8 points each; a group length
                // of 10 gives unitLabelLeft = 8 + 80 + 8 = 96, and a unit length of 6 then gives
                // barsLeft = 96 + 8 + 48 = 152.
                unitLabelLeft = groupLabelLeft + groupNameLength * charWidth + charWidth;
                barsLeft = unitLabelLeft + charWidth + unitNameLength * charWidth;

                // The 60 points left over on the right hold the unit totals drawn after the grid.
                plotWidth = (int)System.Math.Round(ModellerUtilities.ExcelOptions.ChartWidth - barsLeft - 60);

                chart = ((ChartObjects)chartSheet.ChartObjects()).Add(10, 10, ModellerUtilities.ExcelOptions.ChartWidth, chartHeight).Chart;

                chart.Shapes.AddShape(Microsoft.Office.Core.MsoAutoShapeType.msoShapeRectangle, 0.0f, 0.0f, (float)ModellerUtilities.ExcelOptions.ChartWidth, 20.0f).TextFrame.Characters().Text = "Provisional Shift Analysis for " + dayName + string.Format(" {0:dd/MM/yyyy}", reportDate);

                // This line marks the bottom edge of the last unit row.
                DrawDashedLine(chart, groupLabelLeft, topMargin + unitCount * (barHeight + barGap + rowSpacing), (float)(ModellerUtilities.ExcelOptions.ChartWidth - charWidth));

                unitIndex = 0;
                lastGroup = string.Empty;
                lastUnit = string.Empty;

                unitTotals = new double[unitCount + 1];
                unitNames = new string[unitCount + 1];

                int lastRow;
                string description;
                string staffing;

                rowTop = 0;

                // Row 1 is a header, so data runs from row 2 to rowCount + 1.
                for (row = 2, lastRow = rowCount + 1; row <= lastRow; row++)
                {
                    groupName = Convert.ToString(dataSheet.Cells[row, 1].Value);
                    unitName = Convert.ToString(dataSheet.Cells[row, 2].Value);
                    startFraction = Convert.ToDouble(dataSheet.Cells[row, 4].Value);
                    endFraction = Convert.ToDouble(dataSheet.Cells[row, 6].Value);
                    category = Convert.ToString(dataSheet.Cells[row, 8].Value);
                    incidentNumber = Convert.ToInt64(dataSheet.Cells[row, 3].Value);
                    description = Convert.ToString(dataSheet.Cells[row, 7].Value);
                    staffing = Convert.ToString(dataSheet.Cells[row, 9].Value);

                    // Names are compared ignoring case, width and kana type, so names differing
                    // only in those respects share one chart row.
                    if (string.Compare(unitName ?? string.Empty, lastUnit ?? string.Empty, CultureInfo.CurrentCulture, CompareOptions.IgnoreKanaType | CompareOptions.IgnoreCase | CompareOptions.IgnoreWidth) != 0)
                    {
                        lastUnit = unitName;
                        // rowTop uses the index before it is incremented; the third unit (index 2)
                        // sits at 30 + 2 * 13 = 56.
                        rowTop = topMargin + unitIndex * (barHeight + barGap + rowSpacing);

                        shape = chart.Shapes.AddShape(Microsoft.Office.Core.MsoAutoShapeType.msoShapeRectangle, unitLabelLeft, rowTop, barsLeft - unitLabelLeft - charWidth, barHeight);
                        FormatShapeText(ref shape, LabelPlacement.Left, unitName, incidentNumber == 0);

                        SetShapeName(shape, string.Format("{0} - {1} Staff", unitName, staffing));

                        if (showShifts)
                        {
                            // Shift bars sit just under the unit's row, starting at the bar's
                            // bottom edge inside the gap.
                            DrawShiftBars(chart, shifts, shiftName, unitName, dayName, barsLeft, rowTop + barHeight, plotWidth, barGap);
                        }

                        unitNames[unitIndex] = unitName;

                        unitIndex++;
                    }

                    // This check runs after the unit check, so a new group's label and separator
                    // line up with the unit row just started.
                    if (string.Compare(groupName ?? string.Empty, lastGroup ?? string.Empty, CultureInfo.CurrentCulture, CompareOptions.IgnoreKanaType | CompareOptions.IgnoreCase | CompareOptions.IgnoreWidth) != 0)
                    {
                        shape = chart.Shapes.AddShape(Microsoft.Office.Core.MsoAutoShapeType.msoShapeRectangle, groupLabelLeft, rowTop, unitLabelLeft - groupLabelLeft - charWidth, barHeight);
                        FormatShapeText(ref shape, LabelPlacement.Left, groupName, false);

                        SetShapeName(shape, string.Format("{0}", groupName));

                        lastGroup = groupName;
                        DrawDashedLine(chart, groupLabelLeft, rowTop, (float)(ModellerUtilities.ExcelOptions.ChartWidth - charWidth));
                    }

                    // unitIndex - 1 is the current unit's slot. A bar from 0.25 to 0.5 of the day
                    // adds 0.25; with plotWidth 400 it starts at barsLeft + 100 and is 100 points
                    // wide.
                    unitTotals[unitIndex - 1] = unitTotals[unitIndex - 1] + (endFraction - startFraction);

                    // Bar left is based on the start time within the day
                    shape = chart.Shapes.AddShape(Microsoft.Office.Core.MsoAutoShapeType.msoShapeRectangle, (float)(barsLeft + startFraction * plotWidth), rowTop, (float)(plotWidth * (endFraction - startFraction)), barHeight);
                    // Fill and outline use the same category colour, so the bar shows no separate
                    // border.
                    shape.Fill.ForeColor.RGB = System.Drawing.ColorTranslator.ToOle(Color.FromArgb(ModellerUtilities.ExcelOptions.IncidentCategoryR(category), ModellerUtilities.ExcelOptions.IncidentCategoryG(category), ModellerUtilities.ExcelOptions.IncidentCategoryB(category)));
                    shape.Line.ForeColor.RGB = System.Drawing.ColorTranslator.ToOle(Color.FromArgb(ModellerUtilities.ExcelOptions.IncidentCategoryR(category), ModellerUtilities.ExcelOptions.IncidentCategoryG(category), ModellerUtilities.ExcelOptions.IncidentCategoryB(category)));
                    SetShapeName(shape, string.Format("{0} {1}-{2}", unitName, incidentNumber, description));

                    // Progress rises by 5 per step but stops being bumped at 90, leaving the final
                    // stages to set 93, 96 and 99. DoEvents lets a Cancel click be processed, and
                    // breaking out leaves the bars drawn so far on the sheet.
                    if (row % progressStep == 0 && progressForm.Progress.Value < 90)
                    {
                        progressForm.Progress.Value = progressForm.Progress.Value + 5;
                        System.Windows.Forms.Application.DoEvents();

                        if (progressForm.CancelClicked)
                        {
                            break;
                        }
                    }
                }

                // Each remaining stage checks the cancel flag again, so a cancel during the loop
                // skips all of them.
                if (!progressForm.CancelClicked)
                {
                    DrawHourGrid(chart, barsLeft, topMargin, plotWidth + barsLeft, topMargin + unitCount * (barHeight + barGap + rowSpacing));

                    progressForm.Progress.Value = 93;
                    System.Windows.Forms.Application.DoEvents();
                }

                if (!progressForm.CancelClicked)
                {
                    // Totals are placed one charWidth right of the plot area, stepping down by the
                    // same 13-point row pitch as the bars.
                    AddDateLabels(chart, unitTotals, unitNames, unitCount, plotWidth + barsLeft + charWidth, topMargin, barHeight + barGap + rowSpacing, barHeight);

                    progressForm.Progress.Value = 96;
                    System.Windows.Forms.Application.DoEvents();
                }

                // The key is drawn from keyTop downward, in the space added to chartHeight through
                // keyHeight.
                if (!progressForm.CancelClicked)
                {
                    // Key
                    DrawIncidentBars(chart, barsLeft, keyTop, keyRowHeight, barHeight, barGap, charWidth, showShifts, categories, showExtraKeyRow);

                    progressForm.Progress.Value = 99;
                    System.Windows.Forms.Application.DoEvents();
                }
            }
            catch (Exception ex)
            {
                // On failure the new chart sheet and whatever was drawn on it stay in the
                // workbook.
                ModellerUtilities.ShowMessage(ex.Message, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
            }
        }
    }
}

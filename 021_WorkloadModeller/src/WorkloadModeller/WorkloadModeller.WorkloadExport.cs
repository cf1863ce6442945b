/*
 * Builds an Excel worksheet that compares per-station counts between two ranges of the modelling
 * data, where each count comes from 0 to totalRange and again from startRange to totalRange, and
 * the sheet shows their difference. A header block of station columns is followed by 24 hourly
 * rows, each ending in whole-row totals, and then a three-row per-station summary. The stationHead
 * IDs come first and the usifIDs after them, with a double left border marking where the second
 * group starts. The sheet's row cursor advances through these sections in order, and it finishes
 * by autofitting columns and passing the final row to FormatReportSection.
 */
using System;
using System.Collections.Generic;
using System.Data.SQLite;

using Talbenor.WorkloadModeller.Database;
using System.Windows.Forms;
using Microsoft.Office.Interop.Excel;
using Excel = Microsoft.Office.Interop.Excel;

using Talbenor.WorkloadModeller.Utilities;
using System.Drawing;

namespace WorkloadModeller
{
    public partial class wmWorkbook
    {

        /// <summary>
        /// With three stationHead IDs, column 2+3=5 is the first usifIDs column, so every section
        /// draws its double left border there.
        /// </summary>
        private void WriteStationGrid(SQLiteCommand command, Worksheet sheet, List<string> stationHead, List<string> usifIDs, int startRange, int totalRange)
        {
            // format sheets
            int i, j;
            // Puts stationHead IDs before usifIDs so that the columns from 2 onward follow this
            // combined order.
            List<string> ids = new List<string>();
            ids.AddRange(stationHead);
            ids.AddRange(usifIDs);
            int row = -1; int col = -1;
            // Add station name row if required
            row = 1; col = 2;
            // With names on, names go in row 1, the ID header in row 2 and hours 0–23 in rows
            // 3–26; without names, everything moves up one row.
            if (ModellerUtilities.ExcelOptions.OutputStationNames == true)
            {
                foreach (string stationID in ids)
                {
                    string station = ModellerUtilities.Database.GetBaseInfo(Select.name, stationID);
                    sheet.Cells[row, col] = station;
                    sheet.Cells[row, col].HorizontalAlignment = XlHAlign.xlHAlignCenter;
                    sheet.Cells[row, col].Orientation = XlOrientation.xlUpward;
                    if (col == stationHead.Count + 2)
                    {
                        sheet.Range[ModellerUtilities.ToColumnLetters(col) + row.ToString()].Borders[XlBordersIndex.xlEdgeLeft].LineStyle = XlLineStyle.xlDouble;
                    }
                    col++;
                }
                row++;
            }

            sheet.Cells[row, 1] = "Hour";
            col = 2;

            foreach (string stationID in ids)
            {
                sheet.Cells[row, col] = stationID;
                sheet.Cells[row, col].Interior.ColorIndex = ModellerUtilities.ExcelOptions.ChartColourIndexHeading;
               
                if (ModellerUtilities.ExcelOptions.RotateStationIds == true)
                {
                    sheet.Cells[row, col].HorizontalAlignment = XlHAlign.xlHAlignCenter;
                    sheet.Cells[row, col].Orientation = XlOrientation.xlUpward;
                }
                else
                {
                    sheet.Cells[row, col].HorizontalAlignment = XlHAlign.xlHAlignRight;
                }
                if (col == stationHead.Count + 2)
                {
                    sheet.Range[ModellerUtilities.ToColumnLetters(col) + row.ToString()].Borders[XlBordersIndex.xlEdgeLeft].LineStyle = XlLineStyle.xlDouble;
                }
                col++;
            }

            // The skip leaves a blank column, so "Net" lands at ids.Count+3, which matches where
            // the hourly loop writes its totals.
            col++;
            sheet.Cells[row, col] = "Net";
            col++;
            sheet.Cells[row, col] = "Vol";
            col++;
            sheet.Cells[row, col] = "Q/V";

            row++;

            // write values

            for (i = 0; i <= 23; i++)
            {
                {
                    // The j runs to ids.Count inclusive because j=0 is the hour column, and
                    // station j uses ids[j-1] in column j+1.
                    for (j = 0; j <= ids.Count; j++)
                    {
                        col = j + 1;
                        if (col == 1)
                        {
                            sheet.Cells[row, col] = i;
                        }
                        else
                        {
                            double startCount = SelectIdByFilters(command, 0, totalRange, ids[j - 1], i);
                            double endCount = SelectIdByFilters(command, startRange, totalRange, ids[j - 1], i);
                            // A value of -2 from either lookup is shown as "N/A".
                            if (startCount == -2 | endCount == -2)
                            {
                                sheet.Cells[row, col] = "N/A";
                            }
                            else if (startCount == 0 & endCount == 0)
                            {
                                sheet.Cells[row, col] = "-";
                            }
                            else
                            {
                                double countDiff = endCount - startCount;
                                // When the two counts are equal but nonzero, the difference is
                                // zero and the cell is left blank.
                                if (countDiff != 0)
                                {
                                    sheet.Cells[row, col] = countDiff;
                                    // highlight any in red if positive, green if negative
                                    if (countDiff > 0)
                                    {
                                        sheet.Range[ModellerUtilities.ToColumnLetters(col) + row.ToString()].Font.Color = ColorTranslator.ToOle(Color.Red);
                                    }
                                    else
                                    {
                                        sheet.Range[ModellerUtilities.ToColumnLetters(col) + row.ToString()].Font.Color = ColorTranslator.ToOle(Color.Green);
                                    }
                                }
                            }
                        }
                        if (col == stationHead.Count + 2)
                        {
                            sheet.Range[ModellerUtilities.ToColumnLetters(col) + row.ToString()].Borders[XlBordersIndex.xlEdgeLeft].LineStyle = XlLineStyle.xlDouble;
                        }
                    }
                }
                // The same pair of ranges is summed over all stations for hour i, giving the Net
                // and Vol columns, and their difference goes in Q/V.
                double startTot = SelectScalarId(command, 0, totalRange, i);
                double endTot = SelectScalarId(command, startRange, totalRange, i); // calculate total volume
                double qOrV = endTot - startTot;
                // After the inner loop, col equals ids.Count+1, so adding 2 gives the "Net" header
                // column. With 10 IDs, Net is column 13, Vol is 14 and Q/V is 15.
                col = col + 2; // leave a blank column before the totals
                sheet.Cells[row, col] = startTot; col++; sheet.Cells[row, col] = endTot; col++; sheet.Cells[row, col] = qOrV;
                // highlight any in red if positive, green if negative
                if (qOrV > 0)
                {
                    sheet.Range[ModellerUtilities.ToColumnLetters(col) + row.ToString()].Font.Color = ColorTranslator.ToOle(Color.Red);
                }
                else if (qOrV < 0)
                {
                    sheet.Range[ModellerUtilities.ToColumnLetters(col) + row.ToString()].Font.Color = ColorTranslator.ToOle(Color.Green);
                }
                row++;
            }

            // Leaves one empty row between the hourly grid and the summary heading.
            row++; sheet.Cells[row, 1] = "Station Summary";
           
            row++; sheet.Cells[row, 1] = "arrivals departures percentage at capacity time over (mins)";

            sheet.Cells[row + 1, 1] = "[Arr - Dep] = [Gap], (% at capacity), cap [Time spent at capacity]";
            sheet.Cells[row + 2, 1] = '∆'.ToString();
            // Each station gets three stacked cells: the first-range value at row, the
            // second-range value at row+1, and their gap at row+2.
            for (i = 0; i <= ids.Count - 1; i++) // index starts at 0
            {
                col = i + 2; // count in excel starts at 1, column A holds the labels
                double arr = SelectNullableId(command, 0, totalRange, ids[i]);
                double capDep = SelectNullableId(command, startRange, totalRange, ids[i]);
                // The gap is computed even when a side is -2, but writeGap stops it from being
                // written in that case.
                double gap = capDep - arr;
                bool writeGap = true;
                if (arr != -2)
                {
                    sheet.Cells[row, col] = arr;
                }
                else
                {
                    sheet.Cells[row, col] = "N/A";
                    sheet.Cells[row, col].HorizontalAlignment = XlHAlign.xlHAlignCenter;
                    writeGap = false;
                }
                if (capDep != -2)
                {
                    sheet.Cells[row + 1, col] = capDep;
                }
                else
                {
                    sheet.Cells[row + 1, col] = "N/A";
                    sheet.Cells[row + 1, col].HorizontalAlignment = XlHAlign.xlHAlignCenter;
                    writeGap = false;
                }
                if (writeGap)
                {
                    sheet.Cells[row + 2, col] = gap;
                    if (gap > 0)
                    {
                        sheet.Range[ModellerUtilities.ToColumnLetters(col) + (row + 2).ToString()].Font.Color = ColorTranslator.ToOle(Color.Red);
                    }
                    else if (gap < 0)
                    {
                        sheet.Range[ModellerUtilities.ToColumnLetters(col) + (row + 2).ToString()].Font.Color = ColorTranslator.ToOle(Color.Green);
                    }
                }
                else
                {
                    sheet.Cells[row + 2, col] = "N/A";
                    sheet.Cells[row + 2, col].HorizontalAlignment = XlHAlign.xlHAlignCenter;
                }
                if (col == stationHead.Count + 2)
                {
                    // Here the border spans all three summary rows instead of a single cell.
                    sheet.Range[sheet.Cells[row, col], sheet.Cells[row + 2, col]].Borders[XlBordersIndex.xlEdgeLeft].LineStyle = XlLineStyle.xlDouble;
                }
            }

            // The two increments of 2 move the cursor from the arrival row past the gap row and
            // then down two more before FormatReportSection. If the summary started at row 28,
            // formatting begins at row 32.
            row = row + 2;

            // Autofit runs before FormatReportSection, so anything that call writes is not
            // included in the column widths.
            sheet.Columns.AutoFit();

            row = row + 2;

            // The flag tells FormatReportSection whether any usifIDs columns were written.
            FormatReportSection(sheet, row, (usifIDs.Count > 0));
        }
    }
}

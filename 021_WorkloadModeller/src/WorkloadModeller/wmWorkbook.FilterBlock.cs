/*
 * Reads a block of scenario labels and filter settings from column 2 of a worksheet into the
 * workbook's fields, using the column 1 labels to decide which optional rows exist. ReadSheetBlock
 * walks down from a start row, and GetCellValue reads each cell through late-bound reflection. Any
 * exception ends the read silently, so fields assigned before the failure keep their new values
 * and the rest keep their old ones.
 */
using System;
using System.Text;
using Talbenor.WorkloadModeller.Database;
using Talbenor.WorkloadModeller.Utilities;
using Microsoft.Office.Interop.Excel;
using Talbenor.SIS.GisLink.Library;
using File = System.IO.File;
using System.Resources;
using System.Reflection;

namespace WorkloadModeller
{
    public partial class wmWorkbook
    {
        /// <summary>
        /// startRow must be at least 2, because the row above it is checked first; a failure there
        /// returns with nothing assigned.
        /// </summary>
        private void ReadSheetBlock(Worksheet sheet, int startRow)
        {
            int row = startRow;
            try
            {
                // A "Scenario" label in column 1 of the row above marks a four-row label block.
                // The filters then start six rows lower, e.g. startRow = 10 puts the date filter at row
                // 16.
                if (GetCellValue(sheet.Cells[row - 1, 1]) == "Scenario")
                {
                    primaryLabel = Convert.ToString(GetCellValue(sheet.Cells[row, 2]));
                    secondaryLabel = Convert.ToString(GetCellValue(sheet.Cells[row + 1, 2]));
                    tertiaryLabel = Convert.ToString(GetCellValue(sheet.Cells[row + 2, 2]));
                    statsLabel = Convert.ToString(GetCellValue(sheet.Cells[row + 3, 2]));
                    row += 6;
                }
                // The seven filters come from consecutive rows, row to row + 6, all in column 2.
                dateRangeFilter = Convert.ToString(GetCellValue(sheet.Cells[row, 2]));
                spatialFilter = Convert.ToString(GetCellValue(sheet.Cells[row + 1, 2]));
                actualIncidentTypeFilter = Convert.ToString(GetCellValue(sheet.Cells[row + 2, 2]));
                originalIncidentTypeFilter = Convert.ToString(GetCellValue(sheet.Cells[row + 3, 2]));
                vehicleClassFilter = Convert.ToString(GetCellValue(sheet.Cells[row + 4, 2]));
                stationsFilter = Convert.ToString(GetCellValue(sheet.Cells[row + 5, 2]));
                lifeRisksFilter = Convert.ToString(GetCellValue(sheet.Cells[row + 6, 2]));
                // When the month, day and hour rows are present, extraRows is set to 3 so that the
                // output limit is looked for three rows further down.
                var extraRows = 0;
                // Row + 7 labelled "Output Filename" means the optional month, day and hour rows
                // are absent; any other label there, including an empty cell, is read as the month
                // row.
                if (GetCellValue(sheet.Cells[row + 7, 1]) != "Output Filename")
                {
                    monthFilter = Convert.ToString(GetCellValue(sheet.Cells[row + 7, 2]));
                    dayFilter = Convert.ToString(GetCellValue(sheet.Cells[row + 8, 2]));
                    hourFilter = Convert.ToString(GetCellValue(sheet.Cells[row + 9, 2]));
                    extraRows = 3;
                }
                // The limit is read only for the two attendance-by-targets workbook types, and
                // only when its column 1 label is "Output". For example, row = 16 puts it at row
                // 26 with month rows and at row 23 without them.
                if (currentWorkbookType == wmWorkbookType.AnalysisAttendanceByTargets |
                    currentWorkbookType == wmWorkbookType.AnalysisAttendanceByCoalescedTargets) if (GetCellValue(sheet.Cells[row + 7 + extraRows, 1]) == "Output")
                        limitValue = Convert.ToString(GetCellValue(sheet.Cells[row + 7 + extraRows, 2]));
            }
            catch (Exception)
            {
            }
        }

        private static dynamic GetCellValue(object cell)
        {
            // The property name comes from EmbeddedStringLoader, so the value's type is known only
            // at run time and callers compare it dynamically.
            return cell.GetType().InvokeMember(EmbeddedStringLoader.GetString(942295660), BindingFlags.GetProperty, null, cell, null);
        }
    }
}

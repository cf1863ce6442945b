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
        private void ReadSheetBlock(Worksheet al, int @as)
        {
            int by = @as;
            try
            {
                // A "Scenario" label in column 1 of the row above marks a four-row label block.
                // The filters then start six rows lower, e.g. @as = 10 puts the date filter at row
                // 16.
                if (GetCellValue(al.Cells[by - 1, 1]) == "Scenario")
                {
                    primaryLabel = Convert.ToString(GetCellValue(al.Cells[by, 2]));
                    secondaryLabel = Convert.ToString(GetCellValue(al.Cells[by + 1, 2]));
                    tertiaryLabel = Convert.ToString(GetCellValue(al.Cells[by + 2, 2]));
                    statsLabel = Convert.ToString(GetCellValue(al.Cells[by + 3, 2]));
                    by += 6;
                }
                dateRangeFilter = Convert.ToString(GetCellValue(al.Cells[by, 2]));
                spatialFilter = Convert.ToString(GetCellValue(al.Cells[by + 1, 2]));
                actualIncidentTypeFilter = Convert.ToString(GetCellValue(al.Cells[by + 2, 2]));
                originalIncidentTypeFilter = Convert.ToString(GetCellValue(al.Cells[by + 3, 2]));
                vehicleClassFilter = Convert.ToString(GetCellValue(al.Cells[by + 4, 2]));
                stationsFilter = Convert.ToString(GetCellValue(al.Cells[by + 5, 2]));
                lifeRisksFilter = Convert.ToString(GetCellValue(al.Cells[by + 6, 2]));
                // When the month, day and hour rows are present, @do is set to 3 so that the
                // output limit is looked for three rows further down.
                var @do = 0;
                if (GetCellValue(al.Cells[by + 7, 1]) != "Output Filename")
                {
                    monthFilter = Convert.ToString(GetCellValue(al.Cells[by + 7, 2]));
                    dayFilter = Convert.ToString(GetCellValue(al.Cells[by + 8, 2]));
                    hourFilter = Convert.ToString(GetCellValue(al.Cells[by + 9, 2]));
                    @do = 3;
                }
                // The output limit is read only for the two target-based attendance workbook
                // types.
                if (currentWorkbookType == wmWorkbookType.AnalysisAttendanceByTargets |
                    currentWorkbookType == wmWorkbookType.AnalysisAttendanceByCoalescedTargets) if (GetCellValue(al.Cells[by + 7 + @do, 1]) == "Output")
                        limitValue = Convert.ToString(GetCellValue(al.Cells[by + 7 + @do, 2]));
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Reads a cell property by name through late binding, so the result is dynamic.
        /// </summary>
        private static dynamic GetCellValue(object cell)
        {
            return cell.GetType().InvokeMember(EmbeddedStringLoader.GetString(942295660), BindingFlags.GetProperty, null, cell, null);
        }
    }
}

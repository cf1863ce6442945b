/*
 * Builds the "Parameters" worksheet in Excel. It lays this workbook's settings beside those of
 * each workbook in allWorkbooks, one numbered row per other workbook. WriteSummarySheet moves down
 * the sheet with a single row cursor. It writes a title and timestamps, then model names and
 * paths, then a run of blocks. Most blocks hold a label row, a "Model" row for this workbook and
 * one row per other workbook, and an entry that differs from this workbook's value is turned red.
 * Some blocks appear only for certain workbook types or label values, and the columns are
 * auto-fitted once everything is written.
 */
using Microsoft.Office.Interop.Excel;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace WorkloadModeller
{
    public partial class wmWorkbook
    {


        /// <summary>
        /// Write the parameters summary sheet comparing this model with the others
        /// </summary>
        /// <param name="workSheet">The worksheet to write</param>
        /// <param name="allWorkbooks">All workbooks</param>
        private void WriteSummarySheet(
            Worksheet workSheet,
            List<wmWorkbook> allWorkbooks)
        {
            // rowOut is the one cursor for the next row to write. Every block moves it forward
            // before or after writing, so a new block must follow the same increment pattern or it
            // will overwrite rows. Rows start at 1, as Excel's Cells indexer expects.
            int rowOut;
            // maxCol sets the table's width. The title is merged across columns 1 to 6, long
            // values are merged from their column out to column 6, and the thresholds header fills
            // exactly columns 1 to 6, so a wider table needs this raised.
            const int maxCol = 6;

            // attendanceCount and offsetCount number the other workbooks' rows from 1. Each loop
            // resets its counter first, so "1. Model" in every block refers to the first entry of
            // allWorkbooks.
            int attendanceCount;
            int offsetCount;
            // cellDifferences is reassigned before each use, so no comparison result carries over
            // from one cell to the next.
            bool cellDifferences;

            // Excel does not allow two sheets in one workbook to share a name, so this rename
            // fails if another sheet there is already called Parameters.
            workSheet.Name = "Parameters";
            rowOut = 1;
            // The title depends on the workbook type. Any type not listed gets the
            // "Performance Analysis" title, and the sections below are still written for it.
            switch (workbookType)
            {
                case wmWorkbookType.AnalysisAttendanceByTargets:
                    workSheet.Cells[rowOut, 1] = "Analysis of Attendance (by Target)";
                    break;
                case wmWorkbookType.UtilisationByStation:
                    workSheet.Cells[rowOut, 1] = "Utilisation By Station";
                    break;
                case wmWorkbookType.AnalysisAttendanceByCoalescedTargets:
                    workSheet.Cells[rowOut, 1] = "Analysis of Attendance (by Coalesced Target)";
                    break;
                default:
                    workSheet.Cells[rowOut, 1] = "Performance Analysis";
                    break;
            }
            // Resize(1, maxCol) widens the single title cell to a one-row, six-column range, and
            // merging it centres nothing but lets the title run across the table's width.
            workSheet.Cells[rowOut, 1].Resize(1, maxCol).Merge();
            ++rowOut;
            workSheet.Cells[rowOut, 1] = "Analysis Date/Time:";
            // The "O" pattern is the round-trip ISO 8601 form with fractional seconds and the
            // local offset. The next row gives the date in the current culture's short date
            // pattern. DateTime.Now is read separately for each row.
            workSheet.Cells[rowOut, 2] = DateTime.Now.ToString("O");
            ++rowOut;
            workSheet.Cells[rowOut, 1] = "Analysis Date:";
            workSheet.Cells[rowOut, 2] = DateTime.Now.ToString("d");
            ++rowOut;

            // Leaves row 4 blank, so the "As Cloned From"/"As Cloned To" headers land on row 5 and
            // this model's name and path on row 6.
            ++rowOut;
            workSheet.Cells[rowOut, 2] = "As Cloned From";
            workSheet.Cells[rowOut, 3] = "As Cloned To";
            ++rowOut;
            workSheet.Cells[rowOut, 1] = "Model";
            workSheet.Cells[rowOut, 2] = modelName;
            workSheet.Cells[rowOut, 3] = filePath;
            // Merges columns 3 to 6 so the file path has the rest of the row. Nothing else is
            // written in columns 4 to 6 of these rows.
            workSheet.Range[workSheet.Cells[rowOut, 3], workSheet.Cells[rowOut, maxCol]].Merge();

            // Other workbooks follow with no gap. With two entries they fill rows 7 and 8 and
            // leave rowOut at 9. With an empty list rowOut stays at 7, just below this model's
            // row.
            ++rowOut;
            offsetCount = 1;
            foreach (var w in allWorkbooks)
            {
                // Names and paths are listed without comparison, so nothing in this table is
                // coloured.
                workSheet.Cells[rowOut, 1] = string.Format("{0}. Model", offsetCount);
                workSheet.Cells[rowOut, 2] = w.modelName;
                workSheet.Cells[rowOut, 3] = w.filePath;
                workSheet.Range[workSheet.Cells[rowOut, 3], workSheet.Cells[rowOut, maxCol]].Merge();
                ++rowOut;
                ++offsetCount;
            }

            // StartFrom is shown only for coalesced-target workbooks, under a single "As Cloned
            // From" header. This workbook's value is on the "Model" row and each other workbook's
            // value sits below it.
            if (workbookType == wmWorkbookType.AnalysisAttendanceByCoalescedTargets)
            {
                ++rowOut;
                workSheet.Cells[rowOut, 2] = "As Cloned From";
                ++rowOut;
                workSheet.Cells[rowOut, 1] = "Model";
                workSheet.Cells[rowOut, 2] = this.StartFrom;
                ++rowOut;

                offsetCount = 1;
                foreach (var w in allWorkbooks)
                {
                    workSheet.Cells[rowOut, 1] = string.Format("{0}. Model", offsetCount);
                    workSheet.Cells[rowOut, 2] = w.StartFrom;

                    // Null is turned into an empty string before the comparison, so null and ""
                    // count as equal. The current culture compares with case, kana type and width
                    // ignored, so "North" against "north" is not flagged but "North" against
                    // "South" is.
                    cellDifferences = 0 != System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(
                    w.StartFrom ?? string.Empty,
                    this.StartFrom ?? string.Empty,
                    CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth
                    );

                    // ColorTranslator.ToOle gives the integer colour form that Excel's Font.Color
                    // takes. Matching cells keep the default font colour.
                    if (cellDifferences) workSheet.Cells[rowOut, 2].Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red);

                    ++rowOut;
                    ++offsetCount;
                }
            }

            // The thresholds table is written if this workbook has a primary label. Failing that,
            // it is written if any workbook in allWorkbooks has a non-null modelName. With a null
            // primary label and an empty list it is skipped. The loop does not stop at the first
            // match, but the outcome is the same.
            var showMismatches = false;
            if (this.GetPrimaryLabel() != null)
            {
                showMismatches = true;
            }
            else
            {
                foreach (var w in allWorkbooks)
                {
                    if (w.modelName != null)
                    {
                        showMismatches = true;
                    }
                }
            }
            if (showMismatches)
            {
                ++rowOut;
                // Columns 2 to 6 name the model and the four compared labels, so this header uses
                // exactly maxCol columns.
                workSheet.Cells[rowOut, 1] = "Adequate Performance Thresholds:";
                workSheet.Cells[rowOut, 2] = "Model";
                workSheet.Cells[rowOut, 3] = "Deployment Standards";
                workSheet.Cells[rowOut, 4] = "Response Standards";
                workSheet.Cells[rowOut, 5] = "Call Mix";
                workSheet.Cells[rowOut, 6] = "Station Priority Completion Rates";
                ++rowOut;

                workSheet.Cells[rowOut, 1] = "Values";
                // Each "Values" cell is written only when its value is not null, leaving the cell
                // empty otherwise. Each label getter is called twice here, once for the test and
                // once for the value.
                if (this.modelName != null) { workSheet.Cells[rowOut, 2] = this.modelName; }
                if (this.GetPrimaryLabel() != null) { workSheet.Cells[rowOut, 3] = this.GetPrimaryLabel(); }
                if (this.GetSecondaryLabel() != null) { workSheet.Cells[rowOut, 4] = this.GetSecondaryLabel(); }
                if (this.GetTertiaryLabel() != null) { workSheet.Cells[rowOut, 5] = this.GetTertiaryLabel(); }
                if (this.GetStatsLabel() != null) { workSheet.Cells[rowOut, 6] = this.GetStatsLabel(); }
                ++rowOut;

                // For each other workbook the model name is copied without comparison. Each label
                // cell is written and checked only when that workbook's label is not null, so a
                // null label leaves its cell blank and uncoloured even when this workbook has one.
                attendanceCount = 1;
                foreach (var o in allWorkbooks)
                {
                    workSheet.Cells[rowOut, 1] = string.Format("{0}. Model", attendanceCount);
                    workSheet.Cells[rowOut, 2] = o.modelName;

                    if (o.GetPrimaryLabel() != null)
                    {
                        workSheet.Cells[rowOut, 3] = o.GetPrimaryLabel();

                        // This workbook's label is the reference, and a null reference counts as
                        // empty, so any non-empty label from another workbook is then red. With
                        // "Standard A" as the reference, "STANDARD A" stays in the default colour
                        // and "Standard B" turns red.
                        cellDifferences = 0 != System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(
                            this.GetPrimaryLabel() ?? string.Empty,
                            o.GetPrimaryLabel() ?? string.Empty,
                            CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth
                            );

                        if (cellDifferences) workSheet.Cells[rowOut, 3].Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red);
                    }
                    if (o.GetSecondaryLabel() != null)
                    {
                        workSheet.Cells[rowOut, 4] = o.GetSecondaryLabel();

                        cellDifferences = 0 != System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(
                            this.GetSecondaryLabel() ?? string.Empty,
                            o.GetSecondaryLabel() ?? string.Empty,
                            CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth
                            );

                        if (cellDifferences) workSheet.Cells[rowOut, 4].Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red);
                    }
                    if (o.GetTertiaryLabel() != null)
                    {
                        workSheet.Cells[rowOut, 5] = o.GetTertiaryLabel();

                        cellDifferences = 0 != System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(
                            this.GetTertiaryLabel() ?? string.Empty,
                            o.GetTertiaryLabel() ?? string.Empty,
                            CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth
                            );

                        if (cellDifferences) workSheet.Cells[rowOut, 5].Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red);
                    }
                    if (o.GetStatsLabel() != null)
                    {
                        workSheet.Cells[rowOut, 6] = o.GetStatsLabel();

                        cellDifferences = 0 != System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(
                            this.GetStatsLabel() ?? string.Empty,
                            o.GetStatsLabel() ?? string.Empty,
                            CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth
                            );

                        if (cellDifferences) workSheet.Cells[rowOut, 6].Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red);
                    }
                    ++rowOut;
                    ++attendanceCount;
                }
            }

            // One blank row separates the thresholds or model tables from the "Filtering
            // Parameters" heading. The two increments that follow leave another blank row before
            // the "Dates" label.
            ++rowOut;
            workSheet.Cells[rowOut, 1] = "Filtering Parameters";
            ++rowOut;

            // FilterDateRange
            ++rowOut;
            // Each filter block below has the same shape: a label row, a "Model" row with this
            // workbook's value merged across columns 2 to 6, and then one numbered row per
            // workbook with the same merge.
            workSheet.Cells[rowOut, 1] = "Dates";
            ++rowOut;
            workSheet.Cells[rowOut, 1] = "Model";
            workSheet.Cells[rowOut, 2] = this.FilterDateRange;
            workSheet.Range[workSheet.Cells[rowOut, 2], workSheet.Cells[rowOut, maxCol]].Merge();

            // This moves past the "Model" row, and the numbered rows follow directly under it with
            // no gap.
            ++rowOut;
            attendanceCount = 1;
            foreach (var o in allWorkbooks)
            {
                workSheet.Cells[rowOut, 1] = string.Format("{0}. Model", attendanceCount);
                workSheet.Cells[rowOut, 2] = o.FilterDateRange;

                // Filter text uses the same comparison as the labels: null counts as empty, and
                // case, kana type and width are ignored under the current culture.
                cellDifferences = 0 != System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(
                    o.FilterDateRange ?? string.Empty,
                    this.FilterDateRange ?? string.Empty,
                    CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth
                    );

                // The colour goes on column 2, the top-left cell of the merge on the next line.
                // That is the cell whose value the merged area shows.
                if (cellDifferences) workSheet.Cells[rowOut, 2].Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red);
                workSheet.Range[workSheet.Cells[rowOut, 2], workSheet.Cells[rowOut, maxCol]].Merge();

                ++rowOut;
                ++attendanceCount;
            }

            // FilterSpatial
            ++rowOut;
            // The spatial filter follows the date block exactly, comparing FilterSpatial against
            // this workbook's value.
            workSheet.Cells[rowOut, 1] = "Spatial";
            ++rowOut;
            workSheet.Cells[rowOut, 1] = "Model";
            workSheet.Cells[rowOut, 2] = this.FilterSpatial;
            workSheet.Range[workSheet.Cells[rowOut, 2], workSheet.Cells[rowOut, maxCol]].Merge();

            ++rowOut;
            attendanceCount = 1;
            foreach (var o in allWorkbooks)
            {
                workSheet.Cells[rowOut, 1] = string.Format("{0}. Model", attendanceCount);
                workSheet.Cells[rowOut, 2] = o.FilterSpatial;

                cellDifferences = 0 != System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(
                    o.FilterSpatial ?? string.Empty,
                    this.FilterSpatial ?? string.Empty,
                    CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth
                    );

                if (cellDifferences) workSheet.Cells[rowOut, 2].Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red);
                workSheet.Range[workSheet.Cells[rowOut, 2], workSheet.Cells[rowOut, maxCol]].Merge();

                ++rowOut;
                ++attendanceCount;
            }


            // FilterActualIncidentType
            ++rowOut;
            // The actual and original incident types get separate blocks, so a workbook can match
            // on one and be flagged on the other.
            workSheet.Cells[rowOut, 1] = "Actual Incident Type";
            ++rowOut;
            workSheet.Cells[rowOut, 1] = "Model";
            workSheet.Cells[rowOut, 2] = this.FilterActualIncidentType;
            workSheet.Range[workSheet.Cells[rowOut, 2], workSheet.Cells[rowOut, maxCol]].Merge();

            ++rowOut;
            attendanceCount = 1;
            foreach (var o in allWorkbooks)
            {
                workSheet.Cells[rowOut, 1] = string.Format("{0}. Model", attendanceCount);
                workSheet.Cells[rowOut, 2] = o.FilterActualIncidentType;

                cellDifferences = 0 != System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(
                    o.FilterActualIncidentType ?? string.Empty,
                    this.FilterActualIncidentType ?? string.Empty,
                    CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth
                    );

                if (cellDifferences) workSheet.Cells[rowOut, 2].Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red);
                workSheet.Range[workSheet.Cells[rowOut, 2], workSheet.Cells[rowOut, maxCol]].Merge();

                ++rowOut;
                ++attendanceCount;
            }


            // FilterOriginalIncidentType
            ++rowOut;
            workSheet.Cells[rowOut, 1] = "Original Incident Type";
            ++rowOut;
            workSheet.Cells[rowOut, 1] = "Model";
            workSheet.Cells[rowOut, 2] = this.FilterOriginalIncidentType;
            workSheet.Range[workSheet.Cells[rowOut, 2], workSheet.Cells[rowOut, maxCol]].Merge();

            ++rowOut;
            attendanceCount = 1;
            foreach (var o in allWorkbooks)
            {
                workSheet.Cells[rowOut, 1] = string.Format("{0}. Model", attendanceCount);
                workSheet.Cells[rowOut, 2] = o.FilterOriginalIncidentType;

                cellDifferences = 0 != System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(
                    o.FilterOriginalIncidentType ?? string.Empty,
                    this.FilterOriginalIncidentType ?? string.Empty,
                    CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth
                    );

                if (cellDifferences) workSheet.Cells[rowOut, 2].Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red);
                workSheet.Range[workSheet.Cells[rowOut, 2], workSheet.Cells[rowOut, maxCol]].Merge();

                ++rowOut;
                ++attendanceCount;
            }


            // FilterVehicleClass
            ++rowOut;
            // Vehicle class, stations and life risks follow the same culture-aware text comparison
            // as the blocks above.
            workSheet.Cells[rowOut, 1] = "Vehicle Class";
            ++rowOut;
            workSheet.Cells[rowOut, 1] = "Model";
            workSheet.Cells[rowOut, 2] = this.FilterVehicleClass;
            workSheet.Range[workSheet.Cells[rowOut, 2], workSheet.Cells[rowOut, maxCol]].Merge();

            ++rowOut;
            attendanceCount = 1;
            foreach (var o in allWorkbooks)
            {
                workSheet.Cells[rowOut, 1] = string.Format("{0}. Model", attendanceCount);
                workSheet.Cells[rowOut, 2] = o.FilterVehicleClass;

                cellDifferences = 0 != System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(
                    o.FilterVehicleClass ?? string.Empty,
                    this.FilterVehicleClass ?? string.Empty,
                    CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth
                    );

                if (cellDifferences) workSheet.Cells[rowOut, 2].Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red);
                workSheet.Range[workSheet.Cells[rowOut, 2], workSheet.Cells[rowOut, maxCol]].Merge();

                ++rowOut;
                ++attendanceCount;
            }

            // FilterStations
            ++rowOut;
            workSheet.Cells[rowOut, 1] = "Stations";
            ++rowOut;
            workSheet.Cells[rowOut, 1] = "Model";
            workSheet.Cells[rowOut, 2] = this.FilterStations;
            workSheet.Range[workSheet.Cells[rowOut, 2], workSheet.Cells[rowOut, maxCol]].Merge();

            ++rowOut;
            attendanceCount = 1;
            foreach (var o in allWorkbooks)
            {
                workSheet.Cells[rowOut, 1] = string.Format("{0}. Model", attendanceCount);
                workSheet.Cells[rowOut, 2] = o.FilterStations;

                cellDifferences = 0 != System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(
                    o.FilterStations ?? string.Empty,
                    this.FilterStations ?? string.Empty,
                    CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth
                    );

                if (cellDifferences) workSheet.Cells[rowOut, 2].Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red);
                workSheet.Range[workSheet.Cells[rowOut, 2], workSheet.Cells[rowOut, maxCol]].Merge();

                ++rowOut;
                ++attendanceCount;
            }

            // FilterLifeRisks
            ++rowOut;
            workSheet.Cells[rowOut, 1] = "Life Risks";
            ++rowOut;
            workSheet.Cells[rowOut, 1] = "Model";
            workSheet.Cells[rowOut, 2] = this.FilterLifeRisks;
            workSheet.Range[workSheet.Cells[rowOut, 2], workSheet.Cells[rowOut, maxCol]].Merge();

            ++rowOut;
            attendanceCount = 1;
            foreach (var o in allWorkbooks)
            {
                workSheet.Cells[rowOut, 1] = string.Format("{0}. Model", attendanceCount);
                workSheet.Cells[rowOut, 2] = o.FilterLifeRisks;

                cellDifferences = 0 != System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(
                    o.FilterLifeRisks ?? string.Empty,
                    this.FilterLifeRisks ?? string.Empty,
                    CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth
                    );

                if (cellDifferences) workSheet.Cells[rowOut, 2].Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red);
                workSheet.Range[workSheet.Cells[rowOut, 2], workSheet.Cells[rowOut, maxCol]].Merge();

                ++rowOut;
                ++attendanceCount;
            }

            // FilterMonth
            ++rowOut;
            workSheet.Cells[rowOut, 1] = "Month";
            ++rowOut;
            workSheet.Cells[rowOut, 1] = "Model";
            workSheet.Cells[rowOut, 2] = this.FilterMonth;
            workSheet.Range[workSheet.Cells[rowOut, 2], workSheet.Cells[rowOut, maxCol]].Merge();

            ++rowOut;
            attendanceCount = 1;
            foreach (var o in allWorkbooks)
            {
                workSheet.Cells[rowOut, 1] = string.Format("{0}. Model", attendanceCount);
                workSheet.Cells[rowOut, 2] = o.FilterMonth;

                // Month is compared with the plain != operator instead of the culture-aware
                // comparison. No case, kana or width folding applies, and the equality of the
                // property's type decides the red flag. If the value is a string, this is an
                // ordinal, case-sensitive test, so "Jan" against "jan" is flagged here though it
                // would not be in the text blocks.
                if (o.FilterMonth != this.FilterMonth)
                    workSheet.Cells[rowOut, 2].Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red);
                workSheet.Range[workSheet.Cells[rowOut, 2], workSheet.Cells[rowOut, maxCol]].Merge();

                ++rowOut;
                ++attendanceCount;
            }

            // FilterDay
            ++rowOut;
            workSheet.Cells[rowOut, 1] = "Day";
            ++rowOut;
            workSheet.Cells[rowOut, 1] = "Model";
            workSheet.Cells[rowOut, 2] = this.FilterDay;
            workSheet.Range[workSheet.Cells[rowOut, 2], workSheet.Cells[rowOut, maxCol]].Merge();

            ++rowOut;
            attendanceCount = 1;
            foreach (var o in allWorkbooks)
            {
                workSheet.Cells[rowOut, 1] = string.Format("{0}. Model", attendanceCount);
                workSheet.Cells[rowOut, 2] = o.FilterDay;

                // Day uses the same plain != test as Month, with no null-to-empty step before it.
                if (o.FilterDay != this.FilterDay)
                    workSheet.Cells[rowOut, 2].Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red);
                workSheet.Range[workSheet.Cells[rowOut, 2], workSheet.Cells[rowOut, maxCol]].Merge();

                ++rowOut;
                ++attendanceCount;
            }

            // FilterHour
            ++rowOut;
            workSheet.Cells[rowOut, 1] = "Hour";
            ++rowOut;
            workSheet.Cells[rowOut, 1] = "Model";
            workSheet.Cells[rowOut, 2] = this.FilterHour;
            workSheet.Range[workSheet.Cells[rowOut, 2], workSheet.Cells[rowOut, maxCol]].Merge();

            ++rowOut;
            attendanceCount = 1;
            foreach (var o in allWorkbooks)
            {
                workSheet.Cells[rowOut, 1] = string.Format("{0}. Model", attendanceCount);
                workSheet.Cells[rowOut, 2] = o.FilterHour;

                // Hour also uses the plain != test. It is the last filter block written for every
                // workbook type.
                if (o.FilterHour != this.FilterHour)
                    workSheet.Cells[rowOut, 2].Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red);
                workSheet.Range[workSheet.Cells[rowOut, 2], workSheet.Cells[rowOut, maxCol]].Merge();

                ++rowOut;
                ++attendanceCount;
            }


            // This test reads currentWorkbookType, while the title above was chosen from
            // workbookType. Each decision follows whichever value its own member holds. The
            // non-short-circuit | evaluates both comparisons, but the result matches ||.
            if (
                currentWorkbookType == wmWorkbookType.AnalysisAttendanceByTargets |
                currentWorkbookType == wmWorkbookType.AnalysisAttendanceByCoalescedTargets
                )
            {
                ++rowOut;
                workSheet.Cells[rowOut, 1] = "Vehicle Attendance Analysis";
                ++rowOut;
                workSheet.Cells[rowOut, 1] = "Model";
                // LimitTo is shown only for attendance workbooks by target or by coalesced target.
                // It is laid out like the filter blocks, with this workbook's value merged across
                // columns 2 to 6.
                workSheet.Cells[rowOut, 2] = this.LimitTo;
                workSheet.Range[workSheet.Cells[rowOut, 2], workSheet.Cells[rowOut, maxCol]].Merge();

                ++rowOut;
                attendanceCount = 1;
                foreach (var o in allWorkbooks)
                {
                    workSheet.Cells[rowOut, 1] = string.Format("{0}. Model", attendanceCount);
                    workSheet.Cells[rowOut, 2] = o.LimitTo;

                    // The same culture-aware comparison is used, with null taken as empty, so only
                    // a real textual difference turns an entry red.
                    cellDifferences = 0 != System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(
                    o.LimitTo ?? string.Empty,
                        this.LimitTo ?? string.Empty,
                        CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth
                        );

                    if (cellDifferences) workSheet.Cells[rowOut, 2].Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red);
                    workSheet.Range[workSheet.Cells[rowOut, 2], workSheet.Cells[rowOut, maxCol]].Merge();

                    ++rowOut;
                    ++attendanceCount;
                }
            }

            // AutoFit runs last so the widths take account of every value written. It resizes all
            // columns of the sheet, not only columns 1 to 6.
            workSheet.Columns.AutoFit();
        }

    }
}

/*
 * Builds the detailed sheet of a unit utilisation day report in an Excel workbook for the time of
 * day chosen in the time picker. BuildUtilisationReport runs the day-chart query over a filtered
 * view, adds an error sheet and a detail sheet, and writes one row per result through
 * WriteClampedRow. WriteClampedRow clips each unit's start and end to the charted day, then
 * WriteDataRow fills the cells under the columns that WriteHeaderRow lays out. Along the way the
 * method collects the widest unit id and vehicle type, the distinct vehicle types and the incident
 * categories, and passes them with the row count to the BuildUtilisationReport overload that takes
 * the progress form. A progress form stays open throughout, and its cancel flag decides whether
 * that overload runs and which closing alert appears.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using Talbenor.SIS.GisLink.Library;
using Excel = Microsoft.Office.Interop.Excel;
using Microsoft.Office.Interop.Excel;

namespace WorkloadModeller
{
    /// <summary>
    /// Summary description for frmUnitUtilisation.
    /// </summary>
    public partial class frmUnitUtilisation : System.Windows.Forms.Form
    {
        /// <summary> Outputs a day-chart query for the filter 'filterName' using query 'query', on a date to the workbook 'workbook'.
        /// Only shows unit location at the chosen time of day based on the start/end date and time of the unit location
        /// </summary>
        private void BuildUtilisationReport(string filterName, string query, Workbook workbook, bool queryOption)
        {
            int rowIndex;
            System.Data.DataTable results;
            frmProcessing progressForm;
            Worksheet detailSheet;
            string vehicleType, incidentCategory, viewName, queryName;
            int maxUnitIdLength, maxVehicleTypeLength;
            List<string> vehicleTypes, incidentCategories;
            bool hasUndefinedCategory;
            string unitId;
            bool hasResults;
            DateTime chartDate;
            string viewTitle;
            Worksheet errorSheet;
            double chartDateValue;
            string locationText;
            long dutyNumber;
            string depotCode;
            Filters filters;
            string viewTable;
            int nextRow, lastRow;
            DateTime startDate, endDate;
            bool found;
            DateTime timeOfDay;
            // The picker text is checked before any sheet or progress window is created, so the
            // later DateTime.Parse of the same text into chartDate cannot throw on it.
            if (!DateTime.TryParse(GetTimePicker().Text, out timeOfDay))
            {
                ModellerUtilities.ShowMessage("Please enter a valid time of day to view utilisation displays", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }
            hasResults = true;
            progressForm = new frmProcessing();
            progressForm.StartPosition = FormStartPosition.CenterScreen;
            progressForm.Text = "UnitUtilisation";
            progressForm.Show();
            progressForm.Progress.Minimum = 0;
            progressForm.Progress.Maximum = 100;
            progressForm.Progress.Value = 1;
            // DoEvents lets the progress form repaint and process clicks while this method holds
            // the UI thread; the same call follows each progress update below.
            System.Windows.Forms.Application.DoEvents();
            ModellerUtilities.ExcelOptions.LoadIncidentCategoryRGB();
            filters = new Filters(gisDesktop);
            chartDate = DateTime.Parse(GetTimePicker().Text);
            DesktopBridge.SetProfileString(gisDesktop, "ALNOTIX_UtilFilter_LastChartTime", "");
            DesktopBridge.SetProfileString(gisDesktop, "ALNOTIX_UtilFilter_DayChart", "");
            viewName = "filtered view";
            viewTitle = string.Empty;
            if (filterName.StartsWith("FilteredView:"))
            {
                viewName = filterName.Substring(6, filterName.Length - 6);
                viewTitle = "Filtered view: " + viewName;
            }
            viewTable = ModellerUtilities.Database.CreateFilteredView(gisDesktop, filterName, true, string.Empty);
            queryName = query;
            if (string.IsNullOrEmpty(queryName))
            {
                queryName = "UU - by planned start";
            }
            results = ModellerUtilities.Database.UuDayChartQuery(viewTable, queryName, timeOfDay, queryOption);

            // The error sheet is created whether or not the query returns rows, and its header
            // uses the same view name and chart date as the detail results.
            errorSheet = (Worksheet)workbook.Worksheets.Add(Type.Missing, Type.Missing, Type.Missing, Type.Missing);
            errorSheet.Name = "UU - rows with error";
            WriteReportHeader(gisDesktop, errorSheet, "map scale", viewName, chartDate);
            // Deleting a chart sheet the workbook lacks throws, and the empty catch swallows it,
            // so the deletions stop at the first sheet that fails.
            try
            {
                workbook.Worksheets["Chart1"].Delete();
                workbook.Worksheets["Chart2"].Delete();
                workbook.Worksheets["Chart3"].Delete();
            }
            catch (Exception)
            {
            }
            progressForm.Progress.Value = 10;
            System.Windows.Forms.Application.DoEvents();
            if (results.Rows.Count > 0)
            {
                // Passing workbook.Worksheets[1] as the Before argument places the detail sheet at
                // the front of the workbook.
                detailSheet = (Worksheet)workbook.Worksheets.Add(workbook.Worksheets[1], Type.Missing, Type.Missing, Type.Missing);
                detailSheet.Name = "UU - detailed results";
                try
                {
                    // chartDateValue is the chart date and time as an OLE Automation day count,
                    // the unit WriteClampedRow compares against; nextRow starts at 2 because row 1
                    // holds the headers.
                    chartDateValue = chartDate.ToOADate();
                    WriteHeaderRow(detailSheet, chartDateValue);
                    nextRow = 2;
                    maxUnitIdLength = 0;
                    maxVehicleTypeLength = 0;
                    vehicleTypes = new List<string>();
                    incidentCategories = new List<string>();
                    hasUndefinedCategory = false;
                    // Each pass also gathers the widest unit id and vehicle type and the distinct
                    // vehicle types and categories, which the charting overload receives after the
                    // loop.
                    for (rowIndex = 0, lastRow = results.Rows.Count - 1; rowIndex <= lastRow; rowIndex++)
                    {
                        unitId = results.Rows[rowIndex]["unit_id"].ToString();
                        if (unitId.Length > maxUnitIdLength)
                        {
                            maxUnitIdLength = unitId.Length;
                        }
                        vehicleType = results.Rows[rowIndex]["vehicle_type"].ToString();
                        if (vehicleType.Length > maxVehicleTypeLength)
                        {
                            maxVehicleTypeLength = vehicleType.Length;
                        }
                        if (!vehicleTypes.Contains(vehicleType))
                        {
                            vehicleTypes.Add(vehicleType);
                        }
                        // Null dates stay default(DateTime), which WriteClampedRow treats as a
                        // start before the chart time and as an end that is still open.
                        startDate = default(DateTime);
                        if (results.Rows[rowIndex]["planned_start_date"] != DBNull.Value)
                        {
                            startDate = Convert.ToDateTime(results.Rows[rowIndex]["planned_start_date"]);
                        }
                        endDate = default(DateTime);
                        if (results.Rows[rowIndex]["inactivated_at"] != DBNull.Value)
                        {
                            endDate = Convert.ToDateTime(results.Rows[rowIndex]["inactivated_at"]);
                        }
                        incidentCategory = string.Empty;
                        if (results.Rows[rowIndex]["incident_category"] != DBNull.Value)
                        {
                            incidentCategory = results.Rows[rowIndex]["incident_category"].ToString();
                            // Only the first occurrence of a category is checked against the
                            // configured colours, and a null category marks the report as having
                            // an undefined category on its own.
                            if (!incidentCategories.Contains(incidentCategory))
                            {
                                incidentCategories.Add(incidentCategory);
                                if (!ModellerUtilities.ExcelOptions.IncidentCategoryDefined(incidentCategory))
                                {
                                    hasUndefinedCategory = true;
                                }
                            }
                        }
                        else
                        {
                            hasUndefinedCategory = true;
                        }
                        locationText = string.Empty;
                        // A planned start location is preferred; otherwise the raw location is
                        // resolved through LoadSingleRecordSettings, and any failure there leaves
                        // the location blank rather than stopping the report.
                        if (results.Rows[rowIndex]["planned_start_at"] != DBNull.Value)
                        {
                            locationText = Convert.ToString(results.Rows[rowIndex]["planned_start_at"]);
                        }
                        else
                        {
                            try
                            {
                                if (results.Rows[rowIndex]["location"] != DBNull.Value)
                                {
                                    string locationValue = results.Rows[rowIndex]["location"].ToString();
                                    double coordinate = 0;
                                    found = false;
                                    found = ModellerUtilities.LoadSingleRecordSettings(locationValue, ref locationText, ref coordinate, ref found, ref coordinate);
                                }
                            }
                            catch
                            {
                            }
                        }
                        // -1 marks a missing duty number, and WriteDataRow then writes only unit,
                        // vehicle type and location for the row. Convert.ToInt32 throws for a
                        // value outside the int range; the outer catch reports it, which ends the
                        // loop.
                        dutyNumber = -1L;
                        if (results.Rows[rowIndex]["duty_number"] != DBNull.Value)
                        {
                            dutyNumber = Convert.ToInt32(results.Rows[rowIndex]["duty_number"]);
                        }
                        depotCode = string.Empty;
                        if (results.Rows[rowIndex]["depot_code"] != DBNull.Value)
                        {
                            depotCode = Convert.ToString(results.Rows[rowIndex]["depot_code"]);
                        }
                        WriteClampedRow(detailSheet, ref nextRow, chartDateValue, vehicleType, unitId, depotCode, incidentCategory, startDate, endDate, dutyNumber, locationText);
                    }
                    // nextRow - 2 is the number of data rows written, since each WriteClampedRow
                    // call moves nextRow down one: with 5 results nextRow ends at 7, giving 5.
                    progressForm.Progress.Value = 20;
                    System.Windows.Forms.Application.DoEvents();
                    if (!progressForm.CancelClicked)
                    {
                        BuildUtilisationReport(progressForm, workbook, detailSheet, chartDate, nextRow - 2, maxUnitIdLength, maxVehicleTypeLength, vehicleTypes.Count, viewTitle, incidentCategories, hasUndefinedCategory);
                    }
                }
                catch (Exception ex)
                {
                    // Any exception in writing or charting is shown as a message, and the detail
                    // sheet's columns are still auto-fitted afterwards.
                    ModellerUtilities.ShowMessage(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                }
                detailSheet.Columns.AutoFit();
            }
            else
            {
                // No rows leaves hasResults false, which selects the connection-issues alert at
                // the end.
                hasResults = false;
            }
            filters.SetFilters();
            progressForm.Progress.Value = progressForm.Progress.Maximum;
            System.Windows.Forms.Application.DoEvents();
            // The cancel flag is read before Close so its value survives the form being discarded.
            System.Boolean cancelled = progressForm.CancelClicked;
            progressForm.Close();
            progressForm = null;
            if (cancelled)
            {
                AppUtilities.ShowAlert("Query cancelled", MessageBoxIcon.Exclamation);
                return;
            }
            if (hasResults)
            {
                AppUtilities.ShowAlert("Query completed without connection issues", MessageBoxIcon.Asterisk);
                return;
            }
            AppUtilities.ShowAlert("Query completed with connection issues; see last sheet of the workbook for more information", MessageBoxIcon.Exclamation);
        }

        private void WriteClampedRow(Worksheet sheet, ref int row, double dayStart, String vehicleType, String unitId, String depotCode, String category, DateTime start, DateTime end, System.Int64 dutyNumber, String location)
        {
            DateTime clampedStart = start;
            // A start earlier than the chart time moves up to it: with dayStart 45001.5 (noon), a
            // start at 45001.25 (06:00) becomes 45001.5. A default start has an OA value of 0, so
            // it is clamped too.
            if (start.ToOADate() < dayStart)
            {
                clampedStart = System.DateTime.FromOADate(dayStart);
            }
            DateTime clampedEnd = end;
            // An end at 45001.2 is at or past dayStart + 1, so it becomes 45001.0 minus one
            // second, 23:59:59 on the chart day. A default (missing) end, for a unit still active,
            // is also set to 23:59:59 on the chart day.
            if (clampedEnd == default(DateTime) || clampedEnd.ToOADate() >= dayStart + 1d)
            {
                clampedEnd = System.DateTime.FromOADate(dayStart + 1d).AddSeconds(-1d);
            }
            WriteDataRow(sheet, ref row, unitId, vehicleType, clampedStart, clampedEnd, depotCode, category, dutyNumber, location);
        }

        private void WriteHeaderRow(Worksheet sheet, double dayStart)
        {
            // These column positions must match the cell indexes WriteDataRow writes to.
            sheet.Cells[1, 1] = "unit_id";
            sheet.Cells[1, 2] = "vehicle_type";
            sheet.Cells[1, 3] = "duty_number";
            sheet.Cells[1, 4] = "start_time";
            sheet.Cells[1, 5] = "duration";
            sheet.Cells[1, 6] = "end_time";
            sheet.Cells[1, 7] = "depot_code";
            sheet.Cells[1, 8] = "incident_category";
            sheet.Cells[1, 9] = "location";
        }

        private void WriteDataRow(Worksheet sheet, ref int row, String unitId, String vehicleType, DateTime start, DateTime end, String depotCode,
            String category, long dutyNumber, String location)
        {
            sheet.Cells[row, 1] = unitId;
            sheet.Cells[row, 2] = vehicleType;
            // Only rows with a positive duty number get times, duration, depot and category, while
            // location is written for every row. Duration is the TimeSpan text of end minus start,
            // so 08:30 to 23:59:59 gives "15:29:59", whereas the start and end cells show only
            // hours and minutes.
            if (dutyNumber > 0)
            {
                sheet.Cells[row, 3] = dutyNumber;
                sheet.Cells[row, 4] = string.Format("{0:HH:mm}", start);
                sheet.Cells[row, 5] = (end - start).ToString();
                sheet.Cells[row, 6] = string.Format("{0:HH:mm}", end);
                sheet.Cells[row, 7] = depotCode;
                sheet.Cells[row, 8] = category;
            }
            sheet.Cells[row, 9] = location;
            // Advancing row through the ref parameter keeps the caller's next free row in step.
            row++;
        }

        private void WriteNameList(Worksheet sheet, ref int row, List<string> names)
        {
            // One blank row is left before the list. Each name gets a zero in column 2, and row
            // ends just below the last name.
            row++;
            foreach (String name in names)
            {
                sheet.Cells[row, 1] = name;
                sheet.Cells[row, 2] = 0;
                row++;
            }
        }

        private void UpdateSelectedDateStatus(object sender, System.EventArgs e)
        {
            // Stores only the picker's time, in 24-hour HH:mm form, and not its date.
            DesktopBridge.SetProfileString(gisDesktop, "ALNOTIX_Util_UtilTime", GetTimePicker().Value.ToString("HH:mm"));
        }
    }
}

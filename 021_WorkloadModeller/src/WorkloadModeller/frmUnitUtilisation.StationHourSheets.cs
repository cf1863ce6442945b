/*
 * Builds an Excel utilisation report from a chart table: a header sheet, seven sheets indexed 1 to
 * 7 that each match a weekday count from CountIncidentsByWeekday, and an eighth summary matrix
 * sheet. The station lookup lists set the column order on every sheet. The chart table is
 * materialised as a view. Each weekday sheet queries that view once per hour and writes, for each
 * station, the peak number of distinct incidents seen on any single occurrence of that weekday.
 * The matrix sheet then reads the finished sheets back through GetMaxUsedRows at matching cell
 * positions. A progress form can stop the run between sheets, and the view is dropped at the end.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Data;
using System.Windows.Forms;
using WorkloadModeller;
using Talbenor.WorkloadModeller.Database;
using Talbenor.WorkloadModeller.Utilities;
using Talbenor.WorkloadModeller.UserInterface;
using excel = Microsoft.Office.Interop.Excel;
using System.Text;

namespace WorkloadModeller
{
    public partial class frmUnitUtilisation : System.Windows.Forms.Form
    {
// Take a CHART Table containing data and output to an Excel file
private void ExportUtilisationSheets(string chartTable, string queryFilter, excel.Workbook workbook, bool addComments)
{
	int sheetIndex;
	excel.Worksheet[] sheets;
	int row, hour;
	frmProcessing progress;
	int column, matrixColumn, headerColumn, resultRow;
	ArrayList stationIds = new ArrayList();
	int stationCount, nameColumn;
	DataTable results;
	int occurrence;
	StringBuilder commentText;
	int[,] counts;
	int initOccurrence, initStation;
	string rowStationId;
	int maxCount;
	int[] dayCounts;
	int dayOccurrence;
	List<string> incidentKeys;
	ArrayList seenKeys;
	string incidentId;
	string[] parts;
	ArrayList stationNames = new ArrayList();
	// stationIds and stationNames are filled in step, and their order fixes the column of each
	// station (column 2 onwards) on every sheet.
	LoadLookupData(chartTable, queryFilter, stationIds, stationNames);
	string viewName;
	string[] sheetNames;
	DateTime time;
	double hourFraction;
	long lastDay;
	int rowCount;
	long currentDay;
	string key;
	int matrixValue;
	string matrixComment;
	int hoursPerDay = 24;
	int stationIndex;
	string vehicleClass;
	string lastColumn;
	List<string> classCacheKeys = new List<string>();
	List<string> classCacheValues = new List<string>();
	// Every hourly query below runs against this view, and it is dropped only at the end of the
	// method.
	viewName = ModellerUtilities.Database.MaterialiseView(chartTable, string.Empty);
	progress = new frmProcessing();
	progress.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
	progress.Text = EmbeddedStringLoader.GetString(942387647);
	progress.Show();
	progress.Progress.Minimum = 0;
	// Sixteen steps is eight sheets times the two progress bumps per sheet, at hour 0 and hour 12.
	progress.Progress.Maximum = 16;
	progress.Progress.Value = 0;
	Application.DoEvents();
	sheets = new excel.Worksheet[9];
	sheets[0] = (excel.Worksheet)workbook.Worksheets.Add(System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing);
	sheets[0].Name = EmbeddedStringLoader.GetString(942379591);
	WriteReportHeader(gisDesktop, sheets[0], EmbeddedStringLoader.GetString(942388444), Convert.ToString(GetUnitComboBox().SelectedItem), default(DateTime));
	// Removes three sheets by name if they exist; the error from a missing sheet is swallowed.
	try {
		((excel._Worksheet)workbook.Worksheets[EmbeddedStringLoader.GetString(942354016)]).Delete();
		((excel._Worksheet)workbook.Worksheets[EmbeddedStringLoader.GetString(942354037)]).Delete();
		((excel._Worksheet)workbook.Worksheets[EmbeddedStringLoader.GetString(942354042)]).Delete();
	} catch {
	}
	// Only indices 1 to 7 are read, because the loop starts at 1 and sheet 8 gets its own name.
	sheetNames = new string[] {
		EmbeddedStringLoader.GetString(942360216),
		EmbeddedStringLoader.GetString(942360239),
		EmbeddedStringLoader.GetString(942360273),
		EmbeddedStringLoader.GetString(942360294),
		EmbeddedStringLoader.GetString(942360308),
		EmbeddedStringLoader.GetString(942360196),
		EmbeddedStringLoader.GetString(942360203),
		EmbeddedStringLoader.GetString(942360216),
		EmbeddedStringLoader.GetString(942360239)
	};
	// Indexed by sheetIndex 1 to 7; each entry is the number of occurrences of that weekday and
	// sizes the counts array.
	dayCounts = new int[8];
	CountIncidentsByWeekday(ref dayCounts);
	for (sheetIndex = 1; sheetIndex <= 8; sheetIndex++) {
		stationCount = stationIds.Count;
		// Each new sheet is added after the one before it, so the tabs stay in build order.
		sheets[sheetIndex] = (excel.Worksheet)workbook.Worksheets.Add(System.Type.Missing, sheets[sheetIndex - 1], System.Type.Missing, System.Type.Missing);
		if (sheetIndex < 8) {
			sheets[sheetIndex].Name = sheetNames[sheetIndex];
			progress.StatusLabel.Text = sheetNames[sheetIndex];
		} else {
			sheets[sheetIndex].Name = EmbeddedStringLoader.GetString(942387583);
			progress.StatusLabel.Text = EmbeddedStringLoader.GetString(942387583);
		}
		Application.DoEvents();
		// Output column titles - station name, any colour-coding column titles,
		// rotated station IDs
		row = 1;
		// With names shown, the ID header moves to row 2 and hour data starts at row 3; without
		// names, data starts at row 2.
		if (ModellerUtilities.ExcelOptions.OutputStationNames) {
			nameColumn = 2;
			foreach (string stationName in stationNames) {
				sheets[sheetIndex].Cells[row, nameColumn] = stationName;
				((excel.Range)sheets[sheetIndex].Cells[row, nameColumn]).HorizontalAlignment = excel.XlHAlign.xlHAlignCenter;
				((excel.Range)sheets[sheetIndex].Cells[row, nameColumn]).Orientation = excel.XlOrientation.xlUpward;
				nameColumn++;
			}
			row++;
		}
		sheets[sheetIndex].Cells[row, 1] = EmbeddedStringLoader.GetString(942363876);
		headerColumn = 2;
		foreach (string headerStationId in stationIds) {
			sheets[sheetIndex].Cells[row, headerColumn] = headerStationId;
			((excel.Interior)sheets[sheetIndex].Cells[row, headerColumn].Interior).ColorIndex = ModellerUtilities.ExcelOptions.ChartColourIndexHeading;
			if (ModellerUtilities.ExcelOptions.RotateStationIds) {
				((excel.Range)sheets[sheetIndex].Cells[row, headerColumn]).HorizontalAlignment = excel.XlHAlign.xlHAlignCenter;
				((excel.Range)sheets[sheetIndex].Cells[row, headerColumn]).Orientation = excel.XlOrientation.xlUpward;
			} else {
				((excel.Range)sheets[sheetIndex].Cells[row, headerColumn]).HorizontalAlignment = excel.XlHAlign.xlHAlignRight;
			}
			headerColumn++;
		}
		row++;
		// Output data rows - data collated by station/hour
		for (hour = 0; hour <= hoursPerDay - 1; hour++) {
			// C# evaluates | before &&, so this reads (hour is 0 or 12) and below maximum, giving
			// exactly two bumps per sheet.
			if (hour == 0 | hour == 12 && progress.Progress.Value < progress.Progress.Maximum) {
				progress.Progress.Value = progress.Progress.Value + 1;
				Application.DoEvents();
			}
			hourFraction = hour / (double)24;
			if (sheetIndex < 8) {
				// There is one row per occurrence of this weekday and one column per station, so
				// each cell holds the incidents for that station on one dated occurrence.
				counts = new int[dayCounts[sheetIndex] + 1, stationCount + 1];
				for (initOccurrence = 0; initOccurrence <= dayCounts[sheetIndex] - 1; initOccurrence++) {
					for (initStation = 0; initStation <= stationCount - 1; initStation++) {
						counts[initOccurrence, initStation] = 0;
					}
				}
				dayOccurrence = -1;
				lastDay = 0;
				time = DateTime.FromOADate(hourFraction);
				string fromTime = time.ToString(EmbeddedStringLoader.GetString(942361871));
				// The end time is the last second of the hour: for hour 9 the fractions give
				// 09:00:00 and 09:59:59, both formatted with the same pattern.
				time = DateTime.FromOADate(hourFraction + 1 / (double)24 - 1 / (double)(24 * 3600));
				string toTime = time.ToString(EmbeddedStringLoader.GetString(942361871));
				results = ModellerUtilities.Database.UuStationChartQuery(viewName, queryFilter, sheetIndex, fromTime, toTime);
				incidentKeys = new List<string>();
				rowCount = 0;
				seenKeys = new ArrayList();
				if (results != null) {
					for (resultRow = 0; resultRow <= results.Rows.Count - 1; resultRow++) {
						incidentId = Convert.ToString(results.Rows[resultRow][0]);
						DateTime incidentTime = Convert.ToDateTime(results.Rows[resultRow][1]);
						rowStationId = Convert.ToString(results.Rows[resultRow][2]);
						rowCount++;
						// Rounding the OLE date gives a whole day number; times after midday round
						// up, which the tolerance below absorbs.
						currentDay = (long)Math.Round(incidentTime.ToOADate());
						// The first row always starts occurrence 0 because lastDay begins at 0.
						// After that, a jump of more than three days opens the next occurrence.
						// For example, days 45000 then 45007 become occurrences 0 and 1.
						if (Math.Abs(currentDay - lastDay) > 3) {
							dayOccurrence++;
							lastDay = currentDay;
							seenKeys.Clear();
						}
						// The same incident at the same station is counted once per occurrence;
						// seenKeys is cleared whenever a new occurrence begins.
						if (!ModellerUtilities.ListContainsIgnoreCase(seenKeys, incidentId + rowStationId)) {
							stationIndex = IndexOfIgnoreCase(stationIds, rowStationId);
							counts[dayOccurrence, stationIndex] += 1;
							seenKeys.Add(incidentId + rowStationId);
							// The comment loop below splits these keys on a tab and expects the
							// station ID first and the incident ID second.
							key = string.Format(EmbeddedStringLoader.GetString(942344523), rowStationId, incidentId);
							if (!incidentKeys.Contains(key)) {
								incidentKeys.Add(key);
							}
						}
					}
				}
				sheets[sheetIndex].Cells[hour + row, 1] = hour;
				for (column = 0; column <= stationCount - 1; column++) {
					maxCount = 0;
					// The cell shows the busiest occurrence rather than a total: counts of 2, 0
					// and 3 across three occurrences give 3.
					for (occurrence = 0; occurrence <= dayCounts[sheetIndex] - 1; occurrence++) {
						if (counts[occurrence, column] > maxCount) {
							maxCount = counts[occurrence, column];
						}
					}
					sheets[sheetIndex].Cells[hour + row, column + 2] = maxCount;
					// Values 1, 2 and 3 each get their own colour, 4 or more share the "higher"
					// colour, and 0 stays uncoloured.
					switch (maxCount) {
						case 1:
							((excel.Interior)sheets[sheetIndex].Cells[hour + row, column + 2].Interior).ColorIndex = ModellerUtilities.ExcelOptions.ChartColourIndex1;
							break;
						case 2:
							((excel.Interior)sheets[sheetIndex].Cells[hour + row, column + 2].Interior).ColorIndex = ModellerUtilities.ExcelOptions.ChartColourIndex2;
							break;
						case 3:
							((excel.Interior)sheets[sheetIndex].Cells[hour + row, column + 2].Interior).ColorIndex = ModellerUtilities.ExcelOptions.ChartColourIndex3;
							break;
						case 0:
							break;
						default:
							((excel.Interior)sheets[sheetIndex].Cells[hour + row, column + 2].Interior).ColorIndex = ModellerUtilities.ExcelOptions.ChartColourIndexHigher;
							break;
					}
					// The comment lists every incident for this station and hour across all
					// occurrences, not just the busiest one, with one line per incident.
					if (addComments) {
						commentText = new StringBuilder();
						foreach (string entry in incidentKeys) {
							parts = entry.Split('\t');
							if (parts[0] == stationIds[column].ToString()) {
								if (commentText.Length > 0) {
									commentText.Append('\n');
								}
								// The two cache lists live for the whole export, so each
								// incident's class is looked up once for all sheets.
								vehicleClass = GetVehicleClass(parts[1], queryFilter, classCacheKeys, classCacheValues);
								commentText.AppendFormat(EmbeddedStringLoader.GetString(942388401), parts[1], vehicleClass);
							}
						}
						if (commentText.Length > 0) {
							((excel.Range)sheets[sheetIndex].Cells[hour + row, column + 2]).AddComment(commentText.ToString());
						}
					}
				}
			}
			// we're on the matrix worksheet
			else {
				// output a row
				sheets[sheetIndex].Cells[hour + row, 1] = hour;
				for (matrixColumn = 0; matrixColumn <= stationCount - 1; matrixColumn++) {
					// The row and column passed here are this cell's own position, which holds the
					// same station and hour on every weekday sheet.
					matrixValue = GetMaxUsedRows(workbook, hour + row, matrixColumn + 2);
					sheets[sheetIndex].Cells[hour + row, matrixColumn + 2] = matrixValue;
					// add comment if required
					if (addComments) {
						// The comment is added before the colour switch, so a cell with value 0
						// can still carry a comment.
						matrixComment = CollectSheetValues(workbook, hour + row, matrixColumn + 2);
						if (!string.IsNullOrWhiteSpace(matrixComment)) {
							((excel.Range)sheets[sheetIndex].Cells[hour + row, matrixColumn + 2]).AddComment(matrixComment);
						}
					}
					switch (matrixValue) {
						case 0:
							// continue skips only the colouring for this cell and moves to the
							// next station.
							continue;
						case 1:
							((excel.Interior)sheets[sheetIndex].Cells[hour + row, matrixColumn + 2].Interior).ColorIndex = ModellerUtilities.ExcelOptions.ChartColourIndex1;
							break;
						case 2:
							((excel.Interior)sheets[sheetIndex].Cells[hour + row, matrixColumn + 2].Interior).ColorIndex = ModellerUtilities.ExcelOptions.ChartColourIndex2;
							break;
						case 3:
							((excel.Interior)sheets[sheetIndex].Cells[hour + row, matrixColumn + 2].Interior).ColorIndex = ModellerUtilities.ExcelOptions.ChartColourIndex3;
							break;
						default:
							((excel.Interior)sheets[sheetIndex].Cells[hour + row, matrixColumn + 2].Interior).ColorIndex = ModellerUtilities.ExcelOptions.ChartColourIndexHigher;
							break;
					}
				}
			}
		}
		// Stations occupy columns 2 to stationCount + 1, so this letter marks the last data column
		// to autofit.
		lastColumn = ModellerUtilities.ToColumnLetters(stationCount + 1);
		sheets[sheetIndex].Range[EmbeddedStringLoader.GetString(942388306), lastColumn + EmbeddedStringLoader.GetString(942361672)].EntireColumn.AutoFit();
		// Cancel is checked only after a whole sheet is finished, and the cleanup below still
		// runs.
		if (progress.CancelClicked) {
			break;
		}
	}
	progress.Progress.Value = progress.Progress.Maximum;
	Application.DoEvents();
	progress.Close();
	progress = null;
	// Removes the view made at the start of the method.
	ModellerUtilities.Database.DropTable(viewName);
}
    }
}

/*
 * Builds Excel comparison workbooks through COM interop from model results queried on an open
 * SQLite command. All three exporters follow the same sequence: gather labels or filter lists from
 * the database, start Excel, write a summary sheet describing the scenarios, add result sheets
 * after it, invoke a named member on one chosen sheet, hide helper sheets, save in a format chosen
 * by file extension, then close and release Excel. Scenarios are numbered by 1-based position in
 * the list passed in. The shared fields recordedKeys and columnLabels are read by the row-writing
 * helpers. Within one sheet, the file-name, heading, row and border helpers must receive the same
 * layout flags so their columns line up.
 */
using Microsoft.Office.Interop.Excel;
using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;

namespace WorkloadModeller
{
	/// <summary>
	/// Utility class to store the contents of a workbook
	/// </summary>
	public partial class wmWorkbook
	{
		#region Private Methods

		/// <summary>
		/// Export the specified results to Excel worksheets
		/// </summary>
		/// <param name="loCommand">Active SQLite Command object</param>
		/// <param name="larrScenarios">List of scenarios to be exported</param>
		/// <param name="lsPathname">File name of the excel spreadsheet</param>
		private void ExportWorkbook(SQLiteCommand loCommand, List<wmWorkbook> larrScenarios, string lsPathname)
		{
			Microsoft.Office.Interop.Excel.Worksheet excelWorksheetReference;
			Microsoft.Office.Interop.Excel.Workbook excelWorkbook;
			Microsoft.Office.Interop.Excel.Application excelApplication;
			Microsoft.Office.Interop.Excel.Worksheet oFormatWorksheet = null;
			int iRow = 0;

			//Create headings
			List<CellLabel> arrHeadings = new List<CellLabel>();
			// Scenario indices run from 1 to Count, matching the 1-based numbering used by the row
			// writers. Each pass adds that scenario's labels to the single arrHeadings list, and
			// every section below uses that list.
			for (int i = 1; i <= larrScenarios.Count; i++)
				FillItemListExcluding(loCommand, i, arrHeadings, recordedKeys);

			//go the required results
			bool bDoSummary = CountRowsMatching(loCommand, string.Format(EmbeddedStringLoader.GetString(942306708), EmbeddedStringLoader.GetString(942305998))) > 0;
			bool bDoDiscipline = CountRowsMatching(loCommand, string.Format(EmbeddedStringLoader.GetString(942306708), EmbeddedStringLoader.GetString(942387329))) > 0;
			bool bDoActivity = CountRowsMatching(loCommand, string.Format(EmbeddedStringLoader.GetString(942306708), EmbeddedStringLoader.GetString(942306318))) > 0;
			bool bDoResource = CountRowsMatching(loCommand, string.Format(EmbeddedStringLoader.GetString(942306708), EmbeddedStringLoader.GetString(942306330))) > 0;
			bool bDoProduction = CountRowsMatching(loCommand, string.Format(EmbeddedStringLoader.GetString(942306708), EmbeddedStringLoader.GetString(942309116))) > 0;

			excelApplication = new Microsoft.Office.Interop.Excel.Application();
			excelApplication = new Microsoft.Office.Interop.Excel.Application();
			excelWorkbook = excelApplication.Workbooks.Add();
			//First Worksheet 
			oFormatWorksheet = (Microsoft.Office.Interop.Excel.Worksheet)excelWorkbook.Worksheets.Add();
			// The summary sheet is created first. The next sheet is inserted directly after it
			// with the After argument, so the first results sheet sits at position 2 in the
			// Worksheets collection.
			WriteSummarySheet(oFormatWorksheet, larrScenarios);
			excelWorksheetReference = (Microsoft.Office.Interop.Excel.Worksheet)excelWorkbook.Worksheets.Add(Type.Missing, oFormatWorksheet, Type.Missing, Type.Missing);

			//Create helpful styles
			excelWorkbook.Styles.Add(EmbeddedStringLoader.GetString(942306636)).Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.LightGray);

			// iRow is the next row to write. The helpers take it by ref and advance it past what
			// they write, so after a section it points one row past the last filled row.
			iRow = 1;
			// bNewSheet records whether the current sheet has been used. The first section that
			// runs writes into the sheet added above, and each later section adds a fresh sheet
			// after the current one. For example, if only discipline and production rows exist,
			// discipline fills the pre-added sheet and production gets a new sheet after it.
			bool bNewSheet = false;
			if (bDoSummary)
			{
				excelWorksheetReference.Name = EmbeddedStringLoader.GetString(942392560);
				WriteFileNameRows(excelWorksheetReference, larrScenarios, ref iRow, false, false);
				WriteHeadingRow(excelWorksheetReference, larrScenarios.Count, ref iRow, false, false);
				WriteWorkloadRows(loCommand, excelWorksheetReference, ref iRow, EmbeddedStringLoader.GetString(942305998), recordedKeys, arrHeadings, larrScenarios.Count, string.Empty);
				// Borders run from row 1 to iRow - 1. If rows 1 to 12 were written, iRow is 13 and
				// the borders cover rows 1 to 12.
				DrawRowBorders(excelWorksheetReference, larrScenarios.Count, 1, iRow - 1, false, false);

				excelWorksheetReference.Columns.AutoFit();
				bNewSheet = true;
			}
			if (bDoDiscipline)
			{
				// Each value returned here produces its own block of rows. All blocks go on one
				// sheet, in the order the query returns them.
				List<string> arrDisciplines = ReadStringColumn(loCommand, string.Format(EmbeddedStringLoader.GetString(942306653), EmbeddedStringLoader.GetString(942387329)));

				if (bNewSheet)
					excelWorksheetReference = (Microsoft.Office.Interop.Excel.Worksheet)excelWorkbook.Worksheets.Add(Type.Missing, excelWorksheetReference, Type.Missing, Type.Missing);
				excelWorksheetReference.Name = EmbeddedStringLoader.GetString(942366267);
				iRow = 1;
				WriteFileNameRows(excelWorksheetReference, larrScenarios, ref iRow, false, false);
				WriteHeadingRow(excelWorksheetReference, larrScenarios.Count, ref iRow, false, false);
				foreach (string sFilter in arrDisciplines)
					WriteWorkloadRows(loCommand, excelWorksheetReference, ref iRow, EmbeddedStringLoader.GetString(942387329), recordedKeys, arrHeadings, larrScenarios.Count, sFilter);

				DrawRowBorders(excelWorksheetReference, larrScenarios.Count, 1, iRow - 1, false, false);
				excelWorksheetReference.Columns.AutoFit();
				bNewSheet = true;
			}
			if (bDoActivity)
			{
				List<string> arrActivity = ReadStringColumn(loCommand, string.Format(EmbeddedStringLoader.GetString(942306653), EmbeddedStringLoader.GetString(942306318)));

				if (bNewSheet)
					excelWorksheetReference = (Microsoft.Office.Interop.Excel.Worksheet)excelWorkbook.Worksheets.Add(Type.Missing, excelWorksheetReference, Type.Missing, Type.Missing);
				excelWorksheetReference.Name = EmbeddedStringLoader.GetString(942306608);
				iRow = 1;
				WriteFileNameRows(excelWorksheetReference, larrScenarios, ref iRow, false, false);
				WriteHeadingRow(excelWorksheetReference, larrScenarios.Count, ref iRow, false, false);
				foreach (string sFilter in arrActivity)
					WriteWorkloadRows(loCommand, excelWorksheetReference, ref iRow, EmbeddedStringLoader.GetString(942306318), recordedKeys, arrHeadings, larrScenarios.Count, sFilter);

				DrawRowBorders(excelWorksheetReference, larrScenarios.Count, 1, iRow - 1, false, false);
				excelWorksheetReference.Columns.AutoFit();
				bNewSheet = true;
			}
			if (bDoResource)
			{
				// The group classification decides which pair of list queries drives the resource
				// sheet: a result of 0 uses one pair, and any other value uses the other.
				int iGroupType = ClassifyGroupCount(loCommand, 0);
				List<string> arrResources = null;
				if (iGroupType == 0)
					arrResources = ReadStringColumn(loCommand, string.Format(EmbeddedStringLoader.GetString(942307022), EmbeddedStringLoader.GetString(942306330)));
				else
					arrResources = ReadStringColumn(loCommand, string.Format(EmbeddedStringLoader.GetString(942306994), EmbeddedStringLoader.GetString(942306330)));
				// bSplit changes the column layout. It is passed to every heading, row, border and
				// sizing call on this sheet so their columns stay aligned.
				bool bSplit = CountRowsMatching(loCommand, EmbeddedStringLoader.GetString(942306874)) > 0;

				if (bNewSheet)
					excelWorksheetReference = (Microsoft.Office.Interop.Excel.Worksheet)excelWorkbook.Worksheets.Add(Type.Missing, excelWorksheetReference, Type.Missing, Type.Missing);
				excelWorksheetReference.Name = EmbeddedStringLoader.GetString(942366235);
				iRow = 1;
				WriteFileNameRows(excelWorksheetReference, larrScenarios, ref iRow, bSplit, false);
				WriteHeadingRow(excelWorksheetReference, larrScenarios.Count, ref iRow, bSplit, false);
				foreach (string sFilter in arrResources)
					WriteResourceRows(loCommand, excelWorksheetReference, ref iRow, EmbeddedStringLoader.GetString(942306330), recordedKeys, arrHeadings, larrScenarios.Count, sFilter, bSplit);
				// The list is emptied before the second query reassigns it, and that second query
				// drives a separate block of resource rows.
				arrResources.Clear();

				if (iGroupType == 0)
					arrResources = ReadStringColumn(loCommand, string.Format(EmbeddedStringLoader.GetString(942307257), EmbeddedStringLoader.GetString(942306330)));
				else
					arrResources = ReadStringColumn(loCommand, string.Format(EmbeddedStringLoader.GetString(942278867), EmbeddedStringLoader.GetString(942306330)));
				// The second block is written only when its query returns values. iRow++ leaves
				// one blank row before its breakdown heading.
				if (arrResources.Count > 0)
				{
					iRow++;
					WriteBreakdownHeading(excelWorksheetReference, larrScenarios.Count, ref iRow, bSplit);
					foreach (string sFilter in arrResources)
						WriteResourceRows(loCommand, excelWorksheetReference, ref iRow, EmbeddedStringLoader.GetString(942306330), recordedKeys, arrHeadings, larrScenarios.Count, sFilter, bSplit);
				}

				DrawRowBorders(excelWorksheetReference, larrScenarios.Count, 1, iRow - 1, bSplit, false);
				excelWorksheetReference.Columns.AutoFit();
				// AutoSizeColumns runs after the generic AutoFit and takes the same split flag, so
				// its sizing is applied last.
				AutoSizeColumns(excelWorksheetReference, larrScenarios.Count, bSplit);
				bNewSheet = true;
			}
			if (bDoProduction)
			{
				List<string> arrProduction = ReadStringColumn(loCommand, string.Format(EmbeddedStringLoader.GetString(942306653), EmbeddedStringLoader.GetString(942309116)));

				if (bNewSheet)
					excelWorksheetReference = (Microsoft.Office.Interop.Excel.Worksheet)excelWorkbook.Worksheets.Add(Type.Missing, excelWorksheetReference, Type.Missing, Type.Missing);
				excelWorksheetReference.Name = EmbeddedStringLoader.GetString(942278665);
				iRow = 1;
				WriteFileNameRows(excelWorksheetReference, larrScenarios, ref iRow, false, false);
				WriteHeadingRow(excelWorksheetReference, larrScenarios.Count, ref iRow, false, false);
				foreach (string sFilter in arrProduction)
					WriteWorkloadRows(loCommand, excelWorksheetReference, ref iRow, EmbeddedStringLoader.GetString(942309116), recordedKeys, arrHeadings, larrScenarios.Count, sFilter);

				DrawRowBorders(excelWorksheetReference, larrScenarios.Count, 1, iRow - 1, false, false);
				excelWorksheetReference.Columns.AutoFit();
				bNewSheet = true;
			}
            //Any lists of lists?
            if (columnLabels.Count > 0)
            {
                // This extra sheet writes one block for each entry in the shared columnLabels
                // field, all under one fixed category key. Whether it runs depends on that field's
                // Count, not on a count query.
                if (bNewSheet)
                    excelWorksheetReference = (Microsoft.Office.Interop.Excel.Worksheet)excelWorkbook.Worksheets.Add(Type.Missing, excelWorksheetReference, Type.Missing, Type.Missing);
                excelWorksheetReference.Name = EmbeddedStringLoader.GetString(942278681);
                iRow = 1;
                WriteFileNameRows(excelWorksheetReference, larrScenarios, ref iRow, false, false);
                WriteHeadingRow(excelWorksheetReference, larrScenarios.Count, ref iRow, false, false);
                foreach (string sFilter in columnLabels)
                    WriteWorkloadRows(loCommand, excelWorksheetReference, ref iRow, EmbeddedStringLoader.GetString(942305587), recordedKeys, arrHeadings, larrScenarios.Count, sFilter);

                DrawRowBorders(excelWorksheetReference, larrScenarios.Count, 1, iRow - 1, false, false);
                excelWorksheetReference.Columns.AutoFit();
                bNewSheet = true;
            }
            // columnLabels is emptied and then set to null here, so it must be assigned again
            // before anything reads its Count.
            columnLabels.Clear();
            columnLabels = null;

			// Index 2 is the first results sheet, the one inserted after the summary sheet. The
			// member is looked up by name at run time through reflection and invoked on that sheet
			// with no arguments.
			object oFinalSheet = excelWorkbook.Worksheets[2];
			oFinalSheet.GetType().InvokeMember(EmbeddedStringLoader.GetString(942379400), System.Reflection.BindingFlags.InvokeMethod, null, oFinalSheet, null);
			// Helper sheets are hidden before saving, so the saved file keeps them hidden.
			ModellerUtilities.HideHelperSheets(excelWorkbook);

			//Save the spreadsheet
			if (lsPathname.EndsWith(EmbeddedStringLoader.GetString(942357279)))
				excelWorkbook.SaveAs(lsPathname, XlFileFormat.xlOpenXMLWorkbook, AccessMode: XlSaveAsAccessMode.xlNoChange);
			else
				excelWorkbook.SaveAs(lsPathname, XlFileFormat.xlExcel5, AccessMode: XlSaveAsAccessMode.xlNoChange);
			((Microsoft.Office.Interop.Excel._Workbook)excelWorkbook).Close();

            //release
            excelWorkbook = null;
			// Quit ends the Excel session, and FinalReleaseComObject drops the wrapper's COM
			// reference so the Excel process can exit.
			excelApplication.Quit();
			if (Marshal.IsComObject(excelApplication))
				Marshal.FinalReleaseComObject(excelApplication);
			excelApplication = null;
			// The collect, wait, collect sequence lets finalizers of other COM wrappers (workbook,
			// sheets, ranges) run, then collects what those finalizers freed.
			GC.Collect();
			GC.WaitForPendingFinalizers();
			GC.Collect();
		}

		/// <summary>
		/// Export the results of each scenario to Excel, one worksheet per period
		/// </summary>
		/// <param name="loCommand">Active SQLite Command object</param>
		/// <param name="larrScenarios">List of scenarios to be exported</param>
		/// <param name="lsPathname">File name of the excel spreadsheet</param>
		private void ExportPerModelWorkbook(SQLiteCommand loCommand, List<wmWorkbook> larrScenarios, string lsPathname)
		{
			// The discipline and activity lists are read once and reused for every scenario and
			// period grid.
			List<string> arrDisciplines = ReadStringColumn(loCommand, EmbeddedStringLoader.GetString(942278701));
			List<string> arrActivity = ReadStringColumn(loCommand, EmbeddedStringLoader.GetString(942279154));

			//Start Excel
			Microsoft.Office.Interop.Excel.Application excelApplication = new Microsoft.Office.Interop.Excel.Application();
			excelApplication = new Microsoft.Office.Interop.Excel.Application();
			Microsoft.Office.Interop.Excel.Workbook excelWorkbook = excelApplication.Workbooks.Add(Type.Missing);

			//First Worksheet 
			Microsoft.Office.Interop.Excel.Worksheet excelWorksheetReference = (Microsoft.Office.Interop.Excel.Worksheet)excelWorkbook.Worksheets.Add();
			WriteSummarySheet(excelWorksheetReference, larrScenarios);
			Microsoft.Office.Interop.Excel.Worksheet oFormatWorksheet = excelWorksheetReference;

			//Create helpful styles
			excelWorkbook.Styles.Add(EmbeddedStringLoader.GetString(942306636)).Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.LightGray);
			// This export also registers a second named style with a black fill, alongside the
			// light grey one used by all three exporters.
			excelWorkbook.Styles.Add(EmbeddedStringLoader.GetString(942278982)).Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Black);

			// scenario counts from 1. It is passed to WriteStationGrid and to the sheet name,
			// matching the 1-based scenario numbering elsewhere.
			int scenario = 0;
			foreach (wmWorkbook testwmWorkbook in larrScenarios)
			{
				scenario++;
				// Periods 0 to 7 give eight sheets per scenario, so two scenarios produce sixteen
				// grid sheets.
				for (int iPeriod = 0; iPeriod <= 7; iPeriod++)
				{
					// Each new sheet is inserted after the previous one, because oFormatWorksheet
					// moves forward at the end of the loop. Sheets therefore appear by scenario,
					// then by period, after the summary sheet.
					excelWorksheetReference = (Microsoft.Office.Interop.Excel.Worksheet)excelWorkbook.Worksheets.Add(Type.Missing, oFormatWorksheet, Type.Missing, Type.Missing);
					// The name combines the scenario number and the short period label. Excel
					// rejects duplicate sheet names, so each scenario and period pair must format
					// to a distinct name.
					excelWorksheetReference.Name = string.Format(EmbeddedStringLoader.GetString(942278998), scenario, GetShortPeriodLabel(iPeriod));
					WriteStationGrid(loCommand, excelWorksheetReference, arrDisciplines, arrActivity, scenario, iPeriod);
					oFormatWorksheet = excelWorksheetReference;
				}
			}

			// Unlike the other two exporters, this uses index 1, which is the summary sheet.
			// Worksheets.Add() with no position placed it ahead of the workbook's existing sheet.
			object oFinalSheet = excelWorkbook.Worksheets[1];
			oFinalSheet.GetType().InvokeMember(EmbeddedStringLoader.GetString(942379400), System.Reflection.BindingFlags.InvokeMethod, null, oFinalSheet, null);
			ModellerUtilities.HideHelperSheets(excelWorkbook);

			//Output either as 2010 spreadsheet or 2003
			if (lsPathname.EndsWith(EmbeddedStringLoader.GetString(942357279)))
				excelWorkbook.SaveAs(lsPathname, XlFileFormat.xlOpenXMLWorkbook, AccessMode: XlSaveAsAccessMode.xlNoChange);
			else
				excelWorkbook.SaveAs(lsPathname, XlFileFormat.xlExcel5, AccessMode: XlSaveAsAccessMode.xlNoChange);
			((Microsoft.Office.Interop.Excel._Workbook)excelWorkbook).Close();

			//release
			excelWorkbook = null;
			// Quit and FinalReleaseComObject are followed by the collect, wait, collect sequence
			// so all wrappers created during the export are finalized and Excel can exit.
			excelApplication.Quit();
			if (Marshal.IsComObject(excelApplication))
				Marshal.FinalReleaseComObject(excelApplication);
			excelApplication = null;
			GC.Collect();
			GC.WaitForPendingFinalizers();
			GC.Collect();
		}

		/// <summary>
		/// Export the combined results of all scenarios to a single worksheet
		/// </summary>
		/// <param name="loCommand">Active SQLite Command object</param>
		/// <param name="larrScenarios">List of scenarios to be exported</param>
		/// <param name="lsPathname">File name of the excel spreadsheet</param>
		private void ExportSummaryWorkbook(SQLiteCommand loCommand, List<wmWorkbook> larrScenarios, string lsPathname)
		{
			// Work-unit labels from every scenario go into one list, so the single combined sheet
			// uses one row set for all scenarios.
			List<CellLabel> larrAllWorkUnits = new List<CellLabel>();

			for (int i = 1; i <= larrScenarios.Count; i++)
				FillItemsFromNames(loCommand, EmbeddedStringLoader.GetString(942308388), i, larrAllWorkUnits, recordedKeys);

			//Start Excel
			Microsoft.Office.Interop.Excel.Application excelApplication = new Microsoft.Office.Interop.Excel.Application();
			excelApplication = new Microsoft.Office.Interop.Excel.Application();
			Microsoft.Office.Interop.Excel.Workbook excelWorkbook = excelApplication.Workbooks.Add(Type.Missing);

			//First Worksheet 
			Microsoft.Office.Interop.Excel.Worksheet oFirstWorksheet = (Microsoft.Office.Interop.Excel.Worksheet)excelWorkbook.Worksheets.Add();
			WriteSummarySheet(oFirstWorksheet, larrScenarios);
			Microsoft.Office.Interop.Excel.Worksheet excelWorksheetReference = (Microsoft.Office.Interop.Excel.Worksheet)excelWorkbook.Worksheets.Add(Type.Missing, oFirstWorksheet, Type.Missing, Type.Missing);

			//Create helpful styles
			excelWorkbook.Styles.Add(EmbeddedStringLoader.GetString(942306636)).Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.LightGray);

			//write aggregate 
			int iRow = 1;
			// Only one results sheet is produced here, so no new-sheet tracking is needed.
			excelWorksheetReference.Name = EmbeddedStringLoader.GetString(942392560);
			// The final true argument selects the combined layout. The same value must be given to
			// WriteHeadingRow and DrawRowBorders so headers and borders line up.
			WriteFileNameRows(excelWorksheetReference, larrScenarios, ref iRow, false, true);
			WriteHeadingRow(excelWorksheetReference, larrScenarios.Count, ref iRow, false, true);
			// WriteRows writes every work unit in one pass with no category filter, unlike the
			// per-category sheets that ExportWorkbook writes.
			WriteRows(loCommand, excelWorksheetReference, ref iRow, recordedKeys, larrAllWorkUnits, larrScenarios.Count);
			// As in the other exporters, borders cover row 1 through the last written row, iRow -
			// 1.
			DrawRowBorders(excelWorksheetReference, larrScenarios.Count, 1, iRow - 1, false, true);
			excelWorksheetReference.Columns.AutoFit();

			// Index 2 is the combined results sheet, added directly after the summary sheet.
			object oFinalSheet = excelWorkbook.Worksheets[2];
			oFinalSheet.GetType().InvokeMember(EmbeddedStringLoader.GetString(942379400), System.Reflection.BindingFlags.InvokeMethod, null, oFinalSheet, null);
			ModellerUtilities.HideHelperSheets(excelWorkbook);

			//Output either as 2010 spreadsheet or 2003
			if (lsPathname.EndsWith(EmbeddedStringLoader.GetString(942357279)))
				excelWorkbook.SaveAs(lsPathname, XlFileFormat.xlOpenXMLWorkbook, AccessMode: XlSaveAsAccessMode.xlNoChange);
			else
				excelWorkbook.SaveAs(lsPathname, XlFileFormat.xlExcel5, AccessMode: XlSaveAsAccessMode.xlNoChange);
			((Microsoft.Office.Interop.Excel._Workbook)excelWorkbook).Close();

			//release
			excelWorkbook = null;
			// The same release sequence as the other exporters: quit, release the application
			// wrapper, then collect twice around waiting for finalizers.
			excelApplication.Quit();
			if (Marshal.IsComObject(excelApplication))
				Marshal.FinalReleaseComObject(excelApplication);
			excelApplication = null;
			GC.Collect();
			GC.WaitForPendingFinalizers();
			GC.Collect();

		}
		#endregion
	}
}

/*
 * Writes a colour key into an Excel worksheet: a heading at startRow in column 2, then two rows
 * lower a four-row block of sample cells in column 2 with labels beside them in column 3, and
 * optionally two more bordered rows below. All text comes from EmbeddedStringLoader by numeric id.
 */
using System;
using System.Data;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

namespace WorkloadModeller
{
	public partial class wmWorkbook
	{
		# region methods

		private void FormatReportSection(Microsoft.Office.Interop.Excel.Worksheet sheet, int startRow, bool includeExtraKey)
		{
			int row = startRow;
			sheet.Cells[row, 2].Value = EmbeddedStringLoader.GetString(942279386);
			sheet.Range[ModellerUtilities.ToColumnLetters(2) + row.ToString(), Type.Missing].Borders[Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom].LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous;
			// Leaves one blank row under the heading, so for startRow 10 the block fills rows 12
			// to 15.
			row += 2;
			sheet.Cells[row, 2].Value = EmbeddedStringLoader.GetString(942306636);
			// Clears the second sample cell so it shows no text.
			sheet.Cells[row + 1, 2].Value = string.Empty;
			sheet.Cells[row + 2, 2].Value = EmbeddedStringLoader.GetString(942361672);
			sheet.Range[sheet.Cells[row + 2, 2], sheet.Cells[row + 2, 2]].Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red);
			sheet.Cells[row + 3, 2].Value = EmbeddedStringLoader.GetString(942363127);
			sheet.Range[sheet.Cells[row + 3, 2], sheet.Cells[row + 3, 2]].Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Green);
			// One call borders all four sample cells together.
			sheet.Range[sheet.Cells[row, 2], sheet.Cells[row + 3, 2]].Borders.LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous;
			sheet.Cells[row, 3].Value = EmbeddedStringLoader.GetString(942279404);
			sheet.Cells[row + 1, 3].Value = EmbeddedStringLoader.GetString(942279323);
			sheet.Cells[row + 2, 3].Value = EmbeddedStringLoader.GetString(942279248);
			sheet.Cells[row + 3, 3].Value = EmbeddedStringLoader.GetString(942279175);
			if (includeExtraKey)
			{
				// Skips one row after the block, so with startRow 10 the extra key uses rows 17
				// and 18.
				row = row + 5;
				sheet.Range[sheet.Cells[row, 2], sheet.Cells[row + 1, 2]].Borders[Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeRight].LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlDouble;
				sheet.Cells[row, 3].Value = EmbeddedStringLoader.GetString(942279216);
				sheet.Cells[row + 1, 3].Value = EmbeddedStringLoader.GetString(942279655);
			}
		}

		#endregion
	}
}

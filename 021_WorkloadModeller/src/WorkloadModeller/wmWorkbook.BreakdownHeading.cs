using Microsoft.Office.Interop.Excel;

namespace WorkloadModeller
{
	public partial class wmWorkbook
	{
		/// <summary>
		/// Heads the breakdown block of the resource sheet with the period columns of the rows that
		/// follow, in the full layout, and leaves the row after it.
		/// </summary>
		private void WriteBreakdownHeading(Worksheet sheet, int periodCount, ref int row, bool showExtraColumn)
		{
			WriteHeadingRow(sheet, periodCount, ref row, showExtraColumn, false);
		}
	}
}

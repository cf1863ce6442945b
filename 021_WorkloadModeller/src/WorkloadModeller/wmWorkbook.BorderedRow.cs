/*
 * Writes a label row across all item columns with a double top border, merges its first three
 * cells, then moves the caller's row cursor two rows down.
 */
using System;
using Microsoft.Office.Interop.Excel;
using System.Windows.Forms;

namespace WorkloadModeller
{
    public partial class wmWorkbook
    {
		private void WriteBorderedRow(Worksheet sheet, int itemCount, ref int row, bool hasExtraColumn)
		{
			int columnsPerItem = 9;
			if (hasExtraColumn)
			{
				columnsPerItem++;
			}
			// For example, three items without the extra column give 8 + 3 * 9 = 35, the last
			// bordered column.
			int lastColumn = 8 + itemCount * columnsPerItem;
			sheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942278120);
			sheet.Range[sheet.Cells[row, 1], sheet.Cells[row, lastColumn]].Borders[XlBordersIndex.xlEdgeTop].LineStyle = XlLineStyle.xlDouble;
			sheet.Range[sheet.Cells[row, 1], sheet.Cells[row, 3]].Merge();
			row += 2;
		}
	}
}

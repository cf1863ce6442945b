/*
 * Writes two header rows onto a results sheet: a label row naming the data source and numbering
 * each compared workbook, then a row of file names, taken from this workbook and from each entry
 * of theWorkBooks. Each label sits in a merged block whose position and width depend on the twoWay
 * and hasProposedAssets flags. iRow is passed by reference and ends two rows lower.
 */
using Talbenor.WorkloadModeller;
using Talbenor.WorkloadModeller.Database;
using Microsoft.Office.Interop.Excel;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Talbenor.WorkloadModeller.Utilities;
using Common = Talbenor.WorkloadModeller.Utilities.Common;
using Constants = Talbenor.WorkloadModeller.Database.Constants;

namespace WorkloadModeller
{
    public partial class wmWorkbook
    {

        //Write out a line to say the file which the results came from
        private void WriteFileNameRows(Microsoft.Office.Interop.Excel.Worksheet Sheet, List<wmWorkbook> theWorkBooks, ref int iRow, bool twoWay, bool hasProposedAssets)
        {
            int iColumn = 4;
            int skip = 5;       //Identify starting column of "Existing Assets" column and skip it
            int iColumnIncrement = 9; //Skip columns
            if (twoWay)
            {
                iColumnIncrement++;
            }

            // hasProposedAssets overwrites all three values, so twoWay has no effect here.
            // Example: the leading block spans columns 3..5, workbook 1 spans 6..11, workbook 2
            // spans 12..17.
            if (hasProposedAssets)
            {
                iColumn = 3;
                skip = 3;       //Identify starting column of "Existing Assets" column and skip it
                iColumnIncrement = 6; //Skip columns
            }

            Sheet.Cells[iRow, iColumn] = Constants.DEFAULT_DATASOURCE_COLUMN_NAME;
            Sheet.Cells[iRow, iColumn].Style = "Input";
            Sheet.Range[ModellerUtilities.ToColumnLetters(iColumn) + iRow, Type.Missing].Font.Bold = true;

            // By default the leading block merges columns 4..8, skip columns wide.
            Sheet.Range[Sheet.Cells[iRow, iColumn], Sheet.Cells[iRow, iColumn + skip - 1]].Merge();
            for (int n = 1; n <= theWorkBooks.Count; n++)
            {
                // Example with the default layout and no twoWay: n=1 gives 4+5+0=9 (merged 9..17),
                // and n=2 gives 18 (merged 18..26).
                int iColumn2 = iColumn + skip + (n - 1) * iColumnIncrement;
                Sheet.Cells[iRow, iColumn2] = string.Format(Constants.SCHEMA_COLUMN_NAME_FORMAT, n);
                // Only even-numbered workbooks get the "Input" style, which alternates the look of
                // adjacent blocks.
                if ((n & 1) == 0)
                    Sheet.Cells[iRow, iColumn2].Style = "Input";
                Sheet.Range[ModellerUtilities.ToColumnLetters(iColumn2) + iRow, Type.Missing].Font.Bold = true;
                Sheet.Range[Sheet.Cells[iRow, iColumn2], Sheet.Cells[iRow, iColumn2 + (iColumnIncrement - 1)]].Merge();
            }

            iRow++;

            // filePath is this workbook's own path, placed under the data-source label.
            Sheet.Cells[iRow, iColumn] = Common.GetFileNameFromFullPath(filePath);
            Sheet.Cells[iRow, iColumn].Style = "Input";
            Sheet.Range[ModellerUtilities.ToColumnLetters(iColumn) + iRow, Type.Missing].Font.Bold = true;
            Sheet.Range[Sheet.Cells[iRow, iColumn], Sheet.Cells[iRow, iColumn + skip - 1]].Merge();
            for (int n = 1; n <= theWorkBooks.Count; n++)
            {
                int iColumn2 = iColumn + skip + (n - 1) * iColumnIncrement;
                Sheet.Cells[iRow, iColumn2] = Common.GetFileNameFromFullPath(theWorkBooks[n - 1].filePath);
                if ((n & 1) == 0)
                    Sheet.Cells[iRow, iColumn2].Style = "Input";
                Sheet.Range[ModellerUtilities.ToColumnLetters(iColumn2) + iRow, Type.Missing].Font.Bold = true;
                Sheet.Range[Sheet.Cells[iRow, iColumn2], Sheet.Cells[iRow, iColumn2 + (iColumnIncrement - 1)]].Merge();

            }

            iRow++;
        }
    }
}

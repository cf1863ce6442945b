/*
 * Opens an Excel workbook through COM automation, measures the used range of its first worksheet,
 * and passes that live sheet and this instance to a modal FormAddressFileStructure dialog.
 * OpenWorkBook reports success only if the user accepts that dialog, and the file name is kept
 * only then. The column index and header properties are publicly settable. Excel is always closed
 * and released before OpenWorkBook returns. ExcelColRef and ExcelColNo convert between 1-based
 * column numbers and letter names from A to ZZ.
 */
using Talbenor.SIS.GisLink.Library;
using Excel = Microsoft.Office.Interop.Excel;
using System;
using System.IO;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;

namespace Talbenor.RoutesToSchool
{
    public class ClassAddressFile
    {
        #region Properties

        /// <summary>
        /// Starts at -1, below the 1 to 702 range that ExcelColRef accepts, so it marks a column
        /// not yet set; the other column fields do the same.
        /// </summary>
        private int xcolumn = -1;
        public int Xcolumn
        {
            get { return xcolumn; }
            set { xcolumn = value; }
        }

        private int ycolumn = -1;
        public int Ycolumn
        {
            get { return ycolumn; }
            set { ycolumn = value; }
        }

        private int addresscolumn = -1;
        public int AddressColumn
        {
            get { return addresscolumn; }
            set { addresscolumn = value; }
        }

        private int postcodecolumn = -1;
        public int PostcodeColumn
        {
            get { return postcodecolumn; }
            set { postcodecolumn = value; }
        }

        /// <summary>
        /// Set by OpenWorkBook from the used range before the dialog opens, so the row and column
        /// counts keep the last workbook's size even when the user cancels.
        /// </summary>
        private int colnum = 0;
        public int ColumnCount
        {
            get { return colnum; }
        }

        private int rownum = 0;
        public int RowCount
        {
            get { return rownum; }
        }

        /// <summary>
        /// Set only when the dialog returns OK and reset to null on cancel; a missing file, empty
        /// sheet or exception leaves the previous value in place.
        /// </summary>
        private string fileName = null;
        public string FileName
        {
            get { return fileName; }
        }

        private bool hasHeader = false;
        public bool HasHeaderRow
        {
            get { return hasHeader; }
            set { hasHeader = value; }
        }

        #endregion

        #region Public Methods

        public ClassAddressFile()
        {
        }

        /// <summary>
        /// Returns true only when the file exists, its first worksheet has a used range and the
        /// user accepts the dialog. A missing file returns false with no message; every exception
        /// is shown to the user and also gives false.
        /// </summary>
        public bool OpenWorkBook(string fileName, Desktop sis)
        {
            bool validWb = false;
            try
            {
                if (File.Exists(fileName))
                {
                    // Excel is created by its ProgId rather than a compile-time type, so the
                    // automation object comes from whatever Excel is installed.
                    Excel.Application excelApp =
                        (Excel.Application)Interaction.CreateObject("Excel.Application");
                    Excel.Workbook wb = null;
                    try
                    {
                        // The second and third arguments are UpdateLinks false and ReadOnly true,
                        // so links are not refreshed and the workbook opens read-only.
                        wb = excelApp.Workbooks.Open(fileName,
                            false, true, Type.Missing, Type.Missing, Type.Missing, Type.Missing,
                            Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing,
                            Type.Missing, Type.Missing, Type.Missing);
                        if (wb.Worksheets.Count > 0)
                        {
                            Excel.Worksheet excelSheet = (Excel.Worksheet)wb.Worksheets[1];
                            // UsedRange covers the block that holds data, which need not start at
                            // A1, so these counts give its size rather than the last row or column
                            // number.
                            Excel.Range range = excelSheet.UsedRange;
                            this.colnum = range.Columns.Count;
                            this.rownum = range.Rows.Count;
                            if (((colnum > 0) && (rownum >0)))
                            {
                                FormAddressFileStructure form = new FormAddressFileStructure(excelSheet, this, sis);
                                form.StartPosition = FormStartPosition.CenterScreen;
                                // ShowDialog blocks until the form closes, so the worksheet it was
                                // given is still open while the form works with it; the finally
                                // block closes it only afterwards.
                                if (form.ShowDialog() == DialogResult.OK)
                                {
                                    this.fileName = fileName;
                                    validWb = true;
                                }
                                else
                                {
                                    this.fileName = null;
                                }
                            }
                            else
                            {
                                MapUtilities.ShowMessageDialog(sis, "There appears to be no data in the workbook.",
                                    MessageBoxButtons.OK, MessageBoxIcon.Warning);
                            }
                        }
                        else
                        {
                            MapUtilities.ShowMessageDialog(sis, "There appear to be no worksheets in the selected workbook.",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        }
                    }
                    catch (Exception ex)
                    {
                        MapUtilities.ShowMessageDialog(sis, ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    }
                    finally
                    {
                        //  Close the workbook, quit the Excel; otherwise it hangs around in memory
                        if (wb != null)
                        {
                            // Passing false closes without saving any changes.
                            wb.Close(false, Type.Missing, Type.Missing);
                        }
                        // Quit alone does not end Excel while .NET still holds COM references, so
                        // the application object is released and two collections around a wait for
                        // finalizers free the workbook, sheet and range wrappers that were never
                        // released explicitly.
                        excelApp.Quit();
                        if (Marshal.IsComObject(excelApp))
                            Marshal.FinalReleaseComObject(excelApp);
                        excelApp = null;
                        GC.Collect();
                        GC.WaitForPendingFinalizers();
                        GC.Collect();
                    }

                }
            }
            catch (Exception ex)
            {
                // Catches failures outside the inner block, such as CreateObject failing when
                // Excel cannot be started.
                MapUtilities.ShowMessageDialog(sis, ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            return validWb;
        }

        /// <summary>
        /// Converts a 1-based column number to letters, e.g. 28 gives first 1 and second 2, so "AB";
        /// 26 gives first 0, second 26, so "Z". Out-of-range numbers give an empty string.
        /// </summary>
        public string ExcelColRef(int colno)
        {
            //  Returns the column name for a given column number (1 to 702: 'A' to 'ZZ')
            if ((colno < 1) || (colno > 702))
            {
                return string.Empty;
            }
            else
            {
                // For 702, first = 701 / 26 = 26 and second = 702 - 676 = 26, giving "ZZ".
                int first = Convert.ToInt32((colno-1)/26);
                int second = colno - (first * 26);
                string firstLetter = string.Empty;
                if (first > 0)
                {
                    // 64 is one below the character code of 'A', so 1 maps to 'A' and 26 to 'Z'.
                    firstLetter = Convert.ToString((char)(first + 64));
                }
                string secondLetter = Convert.ToString((char)(second + 64));
                return firstLetter + secondLetter;
            }
        }

        /// <summary>
        /// Returns -1 for anything that is not one or two letters, such as "A1" or an empty string;
        /// a null argument makes Regex.IsMatch throw.
        /// </summary>
        public int ExcelColNo(string colRef)
        {
            //  Returns the column number for a given column name ('A' to 'ZZ')
            //  Excel formulas refer to cells by letter-number combination, so to use VBA
            //  to access a cell at a given location, we need to turn a letter into
            //  an integer. So, 'D' -> 4 and 'E' -> 5, for example...
            //  Only 1 and 2-letter names are handled here.

            int ret = -1;

            //define the regex to use to parse the string
            if (Regex.IsMatch(colRef, @"^[A-Za-z]{1,2}$", RegexOptions.IgnoreCase))
            {
                string sCol = colRef.ToUpper();
                int first = 0;
                int second = 0;

                if (colRef.Length == 2)
                {
                    // Subtracting 64 turns the upper-cased letters into 1 to 26, so lower-case
                    // input gives the same result.
                    first = (sCol[0] - 64);
                    second = (sCol[1] - 64);
                }
                else
                {
                    second = (sCol[0] - 64);
                }

                // For "AB" this is 1 * 26 + 2 = 28, and "ZZ" gives 702, the upper limit
                // ExcelColRef accepts, so the two methods invert each other.
                ret = (first * 26 + second);
            }
            return ret;
        }

        #endregion
    }
}

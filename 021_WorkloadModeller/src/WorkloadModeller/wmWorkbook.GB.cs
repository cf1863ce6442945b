/*
 * Opens an Excel file read-only through Office interop, decides which wmWorkbookType layout it
 * follows, and for a recognised layout reads its first sheet. A file is recognised only if its
 * first sheet is named "Matrix" and the title in G17 of that sheet matches one of three title
 * pairs. Each pair then needs further checks on the code names of the later sheets. A match sets
 * currentWorkbookType and, depending on the layout, rawModelName, includeDetails or startPoint,
 * then calls ReadSheetBlock with the first sheet and a layout-specific starting row. Once the
 * workbook is open, it is closed unsaved and Excel is quit and released in a finally block.
 */
using System;
using System.IO;
using ExcelIneropApplication = Microsoft.Office.Interop.Excel.Application;
using ExcelIneropWorkbook = Microsoft.Office.Interop.Excel.Workbook;
using ExcelIneropWorksheet = Microsoft.Office.Interop.Excel.Worksheet;
using System.Runtime.InteropServices;
using System.Globalization;

namespace WorkloadModeller
{
    public partial class wmWorkbook
    {
        public wmWorkbookType openWorkbook(string fileLocation)
        {
            // Starting at NotRecognized means every path that fails a check, without reassigning
            // the type, returns NotRecognized.
            filePath = fileLocation;
            currentWorkbookType = wmWorkbookType.NotRecognized;
            try
            {
                if (System.IO.File.Exists(filePath) == true)
                {
                    // Create an Excel workbook instance and open it from the predefined location
                    ExcelIneropApplication excelApp = new ExcelIneropApplication();
                    // The two extra arguments are the interop UpdateLinks and ReadOnly parameters,
                    // so links are not refreshed and the file cannot be modified by this call.
                    ExcelIneropWorkbook workbook = excelApp.Workbooks.Open(fileLocation, false, true);
                    try
                    {
                        // At least two sheets are needed because every recognised layout reads
                        // Worksheets[2]; interop collections are 1-based.
                        if (workbook.Worksheets.Count >= 2)
                        {
                            if (workbook.Worksheets[1].Name == "Matrix")
                            {
                                // The null-coalescing fallback keeps the comparisons below working
                                // on a string even when G17 is empty.
                                string title = Convert.ToString(workbook.Worksheets[1].Range("G17").Value) ?? string.Empty;
                                CompareInfo titleCompare = CultureInfo.CurrentCulture.CompareInfo;
                                // Comparison is culture-aware and ignores case, kana type and
                                // character width, so "MATRIX"-style capitalisation differences in
                                // the title still match.
                                CompareOptions titleOptions = CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth;
                                if (titleCompare.Compare(title, "Workload and Supporting Infrastructure Assets", titleOptions) == 0
                                    || titleCompare.Compare(title, "Rail Access and Charging Strategy", titleOptions) == 0)
                                {
                                    // Code names are checked rather than tab names, so renaming a
                                    // tab does not affect recognition. The workbook must have
                                    // exactly nine sheets.
                                    if (workbook.Worksheets.Count == 9
                                        && (workbook.Worksheets[2].CodeName == EmbeddedStringLoader.GetString(942360239)
                                            && workbook.Worksheets[3].CodeName == EmbeddedStringLoader.GetString(942360273)
                                            && workbook.Worksheets[4].CodeName == EmbeddedStringLoader.GetString(942360294)
                                            && workbook.Worksheets[5].CodeName == EmbeddedStringLoader.GetString(942360308)
                                            && workbook.Worksheets[6].CodeName == EmbeddedStringLoader.GetString(942360196)
                                            && workbook.Worksheets[7].CodeName == EmbeddedStringLoader.GetString(942360203)
                                            && workbook.Worksheets[8].CodeName == EmbeddedStringLoader.GetString(942360216)
                                            && workbook.Worksheets[9].CodeName == EmbeddedStringLoader.GetString(942387583)))
                                    {
                                        currentWorkbookType = wmWorkbookType.UtilisationByStation;
                                        // The data start row defaults to 6 and moves to 8 only
                                        // when the marker cell below holds the expected value. In
                                        // that case the model name is also read.
                                        int firstRow = 6;
                                        try
                                        {
                                            if (workbook.Worksheets[1].Range(EmbeddedStringLoader.GetString(942303015)).Value == EmbeddedStringLoader.GetString(942344537))
                                            {
                                                rawModelName = Convert.ToString(workbook.Worksheets[1].Range(EmbeddedStringLoader.GetString(942303016)).Value);
                                                firstRow = 8;
                                            }
                                        }
                                        catch
                                        {
                                            // Any failure while reading the marker or the name
                                            // clears rawModelName, and the default starting row is
                                            // kept.
                                            rawModelName = null;
                                        }
                                        ReadSheetBlock((ExcelIneropWorksheet)workbook.Sheets[1], firstRow);
                                    }
                                }
                                else if (titleCompare.Compare(title, EmbeddedStringLoader.GetString(942379848), titleOptions) == 0
                                    || titleCompare.Compare(title, EmbeddedStringLoader.GetString(942380230), titleOptions) == 0)
                                {
                                    if (workbook.Worksheets[2].CodeName == EmbeddedStringLoader.GetString(942379427))
                                    {
                                        currentWorkbookType = wmWorkbookType.AnalysisAttendanceByTargets;
                                        // includeDetails is true only when the cell on the second
                                        // sheet equals the expected text exactly. The title-style
                                        // case-insensitive rules do not apply here.
                                        includeDetails = workbook.Worksheets[2].Range(EmbeddedStringLoader.GetString(942307537)).Value == EmbeddedStringLoader.GetString(942386122);
                                        try
                                        {
                                            // A failure to read the model name is ignored, leaving
                                            // rawModelName as it was before the call.
                                            rawModelName = Convert.ToString(workbook.Worksheets[1].Range(EmbeddedStringLoader.GetString(942303016)).Value);
                                        }
                                        catch (Exception)
                                        {
                                        }
                                        ReadSheetBlock((ExcelIneropWorksheet)workbook.Sheets[1], 8);
                                    }
                                }
                                else if (titleCompare.Compare(title, EmbeddedStringLoader.GetString(942379916), titleOptions) == 0
                                    || titleCompare.Compare(title, EmbeddedStringLoader.GetString(942379778), titleOptions) == 0)
                                {
                                    if (workbook.Worksheets[2].CodeName == EmbeddedStringLoader.GetString(942379427))
                                    {
                                        currentWorkbookType = wmWorkbookType.AnalysisAttendanceByCoalescedTargets;
                                        try
                                        {
                                            rawModelName = Convert.ToString(workbook.Worksheets[1].Range(EmbeddedStringLoader.GetString(942303016)).Value);
                                        }
                                        catch (Exception)
                                        {
                                        }
                                        try
                                        {
                                            // startPoint is only read for this layout, and a read
                                            // failure leaves it unchanged.
                                            startPoint = Convert.ToString(workbook.Worksheets[1].Range(EmbeddedStringLoader.GetString(942307546)).Value);
                                        }
                                        catch (Exception)
                                        {
                                        }
                                        ReadSheetBlock((ExcelIneropWorksheet)workbook.Sheets[1], 9);
                                    }
                                }
                                else
                                {
                                    // This branch is reached only when the title matches none of
                                    // the three pairs. A title that matches but fails its
                                    // code-name check also stays NotRecognized, through the
                                    // earlier reset.
                                    currentWorkbookType = wmWorkbookType.NotRecognized;
                                }
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        // This also overrides a type that was already set if ReadSheetBlock
                        // throws, so a partly read workbook is reported as NotRecognized.
                        currentWorkbookType = wmWorkbookType.NotRecognized;
                        LastError = ex.Message;
                    }
                    finally
                    {
                        ((Microsoft.Office.Interop.Excel._Workbook)workbook).Close(false, Type.Missing, Type.Missing);
                        excelApp.Quit();
                        if (Marshal.IsComObject(excelApp))
                            _ = Marshal.FinalReleaseComObject(excelApp);
                        excelApp = null;
                        // Collecting twice around WaitForPendingFinalizers lets the released COM
                        // wrappers finalise, so the Excel process can exit.
                        GC.Collect();
                        GC.WaitForPendingFinalizers();
                        GC.Collect();
                    }
                }
                else
                {
                    // A missing file records the message and clears filePath, and the type stays
                    // NotRecognized.
                    LastError = string.Format("The file '{0}' is not recognized as a valid Module workbook", filePath);
                    filePath = null;
                }
            }
            catch (Exception)
            {
            }
            // The result is the layout found, or NotRecognized; the fields set above hold what was
            // read.
            return currentWorkbookType;
        }
    }
}

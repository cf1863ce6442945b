/*
 * Exports unit-utilisation results from this form into a new Excel workbook created through COM,
 * and keeps the form's option controls and saved profile settings in step. HandleExportClick
 * checks the chosen unit and options, asks for a save path and, when ModellerUtilities.ExportMode
 * is 0, deletes any existing file and calls SaveWorkbook. SaveWorkbook picks one of three
 * generators from the checked radio button, then saves in a format chosen from the path's ending.
 * GetPeriodCode and GetThresholdValue turn the interval combo and value box into numbers, with 0
 * and -1 meaning "no usable value". The change handlers write each choice to desktop profile
 * strings, and CollectSheetValues reads one cell across several worksheets through late-bound
 * helpers.
 */
using Talbenor.SIS.GisLink;
using Talbenor.SIS.GisLink.Library;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Microsoft.Office.Interop.Excel;
using WorkloadModeller;

namespace WorkloadModeller
{
    public partial class frmUnitUtilisation : System.Windows.Forms.Form
    {
        /// <summary>
        /// Calls a member on a COM object by name. Both InvokeMethod and GetProperty are passed, so
        /// the name resolves whether the object exposes it as a method or as a property that takes
        /// arguments.
        /// </summary>
        private static object InvokeLateBound(object target, string memberName, params object[] args)
        {
            return target.GetType().InvokeMember(memberName, BindingFlags.InvokeMethod | BindingFlags.GetProperty, null, target, args);
        }
        /// <summary>
        /// Reads a property that takes no arguments by name. It returns whatever the object
        /// reports, which may be null.
        /// </summary>
        private static object GetLateBoundProperty(object target, string memberName)
        {
            return target.GetType().InvokeMember(memberName, BindingFlags.GetProperty, null, target, null);
        }
        /// <summary>
        /// Builds a one-cell object on the sheet. The same (row, column) lookup runs twice, and the
        /// two results are passed as both arguments of the outer member, so the start and end are
        /// the same cell.
        /// </summary>
        private static object GetCellRange(object sheet, long row, int column)
        {
            return InvokeLateBound(sheet, EmbeddedStringLoader.GetString(942383176),
                InvokeLateBound(sheet, EmbeddedStringLoader.GetString(942295245), row, column),
                InvokeLateBound(sheet, EmbeddedStringLoader.GetString(942295245), row, column));
        }
        /// <summary>
        /// Reads the cell at (row, column) on worksheets 2 through 8 and returns every regex match
        /// found in them. Matches are kept in order of first appearance, compared case-sensitively,
        /// with duplicates dropped and entries joined by '\n'. For example, if sheet 2 yields
        /// "A","B" and sheet 3 yields "B","C", the result is "A\nB\nC". If nothing matches, the
        /// result is an empty string.
        /// </summary>
        private string CollectSheetValues(Workbook workbook, long row, int column)
        {
            int sheetIndex;
            StringBuilder result = new StringBuilder();
            string cellText, matchText;
            // Holds the matches already written, shared across all sheets, so a value found on a
            // later sheet is not added again.
            List<string> seen = new List<string>();
            for (sheetIndex = 2; sheetIndex <= 8; sheetIndex++)
            {
                cellText = string.Empty;
                // Any failure while reading a sheet, such as a missing sheet or a value that is
                // not a string, leaves cellText empty, so that sheet simply adds nothing.
                try
                {
                    // The chain below is walked only when this first property is non-null. The
                    // nested reads and the final member call are then cast to string.
                    if (GetLateBoundProperty(GetCellRange(workbook.Worksheets[sheetIndex], row, column), EmbeddedStringLoader.GetString(942389055)) != null)
                    {
                        cellText = (string)InvokeLateBound(GetLateBoundProperty(GetLateBoundProperty(GetCellRange(workbook.Worksheets[sheetIndex], row, column), EmbeddedStringLoader.GetString(942389055)), EmbeddedStringLoader.GetString(942295264)), EmbeddedStringLoader.GetString(942295249));
                    }
                }
                catch (Exception)
                {
                }
                if (!string.IsNullOrEmpty(cellText))
                {
                    foreach (object item in Regex.Matches(cellText, EmbeddedStringLoader.GetString(942295275)))
                    {
                        matchText = ((Match)(item)).Value;
                        if (!seen.Contains(matchText))
                        {
                            // A separator goes in only between entries, so the result has no
                            // leading or trailing '\n'.
                            if (result.Length > 0)
                            {
                                result.Append('\n');
                            }
                            result.Append(matchText);
                            seen.Add(matchText);
                        }
                    }
                }
            }
            return result.ToString();
        }
        /// <summary>
        /// Saves one of two fixed profile values under the same key, depending on whether the
        /// show-option box is now ticked.
        /// </summary>
        private void HandleDetailToggle(object sender, EventArgs e)
        {
            if (GetShowOptionCheckBox().Checked)
            {
                DesktopBridge.SetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942355687), EmbeddedStringLoader.GetString(942360601));
                return;
            }
            DesktopBridge.SetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942355687), EmbeddedStringLoader.GetString(942360668));
        }
        /// <summary>
        /// Validates the export request and either writes the workbook here or hands the request
        /// back through DialogResult. Each failed check shows a message and returns before any file
        /// is touched.
        /// </summary>
        private void HandleExportClick(object sender, EventArgs e)
        {
            string selection = Convert.ToString(GetUnitComboBox().SelectedItem);
            if (string.IsNullOrEmpty(selection))
            {
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942371853), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }
            string caption = string.Empty;
            // Compares case-insensitively, ignoring kana type and width. On a match, selection
            // becomes a fixed resource value and caption stays empty. Otherwise selection gets a
            // resource prefix, and caption is built from the already-prefixed selection, so the
            // caption contains that prefix too.
            if ((((CultureInfo.CurrentCulture.CompareInfo.Compare(selection.ToUpper(), EmbeddedStringLoader.GetString(942362082), (((CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType) | CompareOptions.IgnoreWidth)))
                        == 0))))
            {
                selection = EmbeddedStringLoader.GetString(942362110);
            }
            else
            {
                selection = EmbeddedStringLoader.GetString(942362020) + selection;
                caption = EmbeddedStringLoader.GetString(942387381) + selection;
            }
            string fileFilter = string.Empty;
            // Only the option-three branch needs a period and a numeric value. A period code of 0
            // means the interval combo did not match any known entry.
            if (GetOptionThreeRadio().Checked)
            {
                if (GetPeriodCode() == 0)
                {
                    ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942295174), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    return;
                }
                try
                {
                    // The parsed number is discarded; this call only checks that the text converts
                    // under the current culture. A negative value passes here, but
                    // GetThresholdValue later turns it into -1.
                    Convert.ToDouble(GetValueTextBox().Text);
                }
                catch (Exception)
                {
                    ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942295206), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    return;
                }
                // Each branch picks the file-type filter shown in the save dialog.
                fileFilter = EmbeddedStringLoader.GetString(942295111);
            }
            else if (GetOptionFourRadio().Checked)
            {
                fileFilter = EmbeddedStringLoader.GetString(942295131);
            }
            else
            {
                fileFilter = EmbeddedStringLoader.GetString(942295042);
            }
            // If the user cancels the dialog, nothing else happens. Otherwise the chosen path is
            // in FilePathLabel.Text, which every later step reads.
            if (!ModellerUtilities.ChooseSaveFile(gisDesktop, fileFilter, FilePathLabel))
            {
                return;
            }
            if ((int)ModellerUtilities.ExportMode == 0)
            {
                // An existing file is deleted before the workbook is saved. If deletion fails, the
                // error text is shown and the export stops.
                if ((File.Exists(FilePathLabel.Text)))
                {
                    try
                    {
                        File.Delete(FilePathLabel.Text);
                    }
                    catch (Exception ex)
                    {
                        AppUtilities.ShowAlert(string.Format(EmbeddedStringLoader.GetString(942372231), ex.Message), MessageBoxIcon.Exclamation);
                        return;
                    }
                }
                Cursor.Current = Cursors.WaitCursor;
                this.SaveWorkbook(selection, caption);
                Cursor.Current = Cursors.Default;
            }
            else
            {
                // When ExportMode is not 0, no workbook is written here; the form only reports OK
                // to whatever opened it.
                this.DialogResult = DialogResult.OK;
            }
        }
        /// <summary>
        /// Starts Excel through CreateObject and adds a blank workbook. One of three generators
        /// fills it according to the checked radio, and the result is saved to FilePathLabel.Text.
        /// The workbook is closed after the save attempt even if SaveAs failed.
        /// </summary>
        private void SaveWorkbook(string selection, string caption)
        {
            Workbook workbook = ((Microsoft.Office.Interop.Excel.Application)Microsoft.VisualBasic.Interaction.CreateObject("Excel.Application"))
                .Workbooks.Add(Type.Missing);
            string viewName, tableName, filteredView;
            if (GetOptionThreeRadio().Checked)
            {
                // When CreateFilteredView returns a view name, the generator reads from that view;
                // when it returns empty, the raw selection is used instead.
                viewName = ModellerUtilities.Database.CreateFilteredView(gisDesktop, selection, true, string.Empty);
                if (GetPanelCheckBox().Checked)
                {
                    // With the panel box ticked, this desktop integer is set to 0 for the duration
                    // of generation and set back to 1 afterwards (Convert.ToInt32 of false and
                    // true).
                    DesktopBridge.SafeSetInt(gisDesktop, 4, 0, EmbeddedStringLoader.GetString(942407635), Convert.ToInt32(false));
                }
                if (string.IsNullOrEmpty(viewName))
                {
                    this.GenerateUtilisationWorkbook(selection, GetPeriodCode(), GetOptionOneRadio().Checked, workbook, GetThresholdValue(), GetPanelCheckBox().Checked);
                }
                else
                {
                    this.GenerateUtilisationWorkbook
                        (viewName, GetPeriodCode(), GetOptionOneRadio().Checked, workbook, GetThresholdValue(), GetPanelCheckBox().Checked);
                    // The temporary view is dropped only when ModellerUtilities.ShowProgress is
                    // true.
                    if (ModellerUtilities.ShowProgress)
                    {
                        ModellerUtilities.Database.DropView(viewName);
                    }
                }
                if (GetPanelCheckBox().Checked)
                {
                    DesktopBridge.SafeSetInt(gisDesktop, 4, 0, EmbeddedStringLoader.GetString(942407635), Convert.ToInt32(true));
                }
                // The table name is a fixed prefix plus a name taken from the save path. Dropping
                // it before CreateTable lets a repeat export to the same path replace the earlier
                // table. The second CreateFilteredView call passes false and is dropped straight
                // after it has fed the table.
                tableName = EmbeddedStringLoader.GetString(942295075) + GetTableNameFromPath(FilePathLabel.Text);
                string sourceView = ModellerUtilities.Database.CreateFilteredView(gisDesktop, selection, false, string.Empty);
                ModellerUtilities.Database.DropTable(tableName);
                ModellerUtilities.Database.CreateTable(tableName, sourceView);
                ModellerUtilities.Database.DropView(sourceView);
                AppUtilities.ShowAlert(EmbeddedStringLoader.GetString(942295092) + tableName + EmbeddedStringLoader.GetString(942295490) + FilePathLabel.Text, MessageBoxIcon.Asterisk);
            }
            else
            {
                if (GetOptionFourRadio().Checked)
                {
                    filteredView = ModellerUtilities.Database.CreateFilteredView(gisDesktop, selection, true, string.Empty);
                    if (string.IsNullOrEmpty(filteredView))
                    {
                        this.ExportUtilisationSheets(selection, caption, workbook, GetShowOptionCheckBox().Checked);
                    }
                    else
                    {
                        this.ExportUtilisationSheets(filteredView, caption, workbook, GetShowOptionCheckBox().Checked);
                        if (ModellerUtilities.ShowProgress)
                        {
                            ModellerUtilities.Database.DropView(filteredView);
                        }
                    }
                    // The option-four branch follows the same view-or-selection fallback and
                    // conditional drop as option three, but without creating a table.
                    AppUtilities.ShowAlert(EmbeddedStringLoader.GetString(942295526), MessageBoxIcon.Asterisk);
                }
                else
                {
                    if (GetOptionFiveRadio().Checked)
                    {
                        this.BuildUtilisationReport(selection, caption, workbook, GetQueryDetailOption().Checked);
                    }
                    else
                    {
                        // Reached when none of options three, four or five is checked. The blank
                        // workbook is still saved below.
                        ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942295550), MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    }
                }
            }
            try
            {
                // A path ending in the resource suffix is saved as xlOpenXMLWorkbook, and any
                // other path as xlExcel5. Each branch also records a matching profile value.
                if ((FilePathLabel.Text.EndsWith(EmbeddedStringLoader.GetString(942357279))))
                {
                    workbook.SaveAs(FilePathLabel.Text, XlFileFormat.xlOpenXMLWorkbook, Type.Missing, Type.Missing, Type.Missing, Type.Missing, XlSaveAsAccessMode.xlNoChange, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
                    DesktopBridge.SetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942357127), EmbeddedStringLoader.GetString(942357161));
                }
                else
                {
                    workbook.SaveAs(FilePathLabel.Text, XlFileFormat.xlExcel5, Type.Missing, Type.Missing, Type.Missing, Type.Missing, XlSaveAsAccessMode.xlNoChange, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
                    DesktopBridge.SetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942357127), EmbeddedStringLoader.GetString(942357283));
                }
            }
            catch (Exception ex)
            {
                AppUtilities.ShowAlert(string.Format(EmbeddedStringLoader.GetString(942295440), ex.Message), MessageBoxIcon.Exclamation);
            }
            workbook.Close(Type.Missing, Type.Missing, Type.Missing);
        }
        /// <summary>
        /// Maps the first four characters of the selected interval, upper-cased, to 1, 5, 10, 15,
        /// 20, 30 or 60 by comparing them with seven resource strings in turn. Anything else, or
        /// any mode other than option three, gives 0. The selected item must be non-null and at
        /// least four characters long for Substring to succeed.
        /// </summary>
        private int GetPeriodCode()
        {
            int period = 0;
            if (GetOptionThreeRadio().Checked)
            {
                string prefix = GetIntervalComboBox().SelectedItem.ToString().Substring(0, 4).ToUpper();
                if ((CultureInfo.CurrentCulture.CompareInfo.Compare(prefix, EmbeddedStringLoader.GetString(942387316),
                    (CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType) | CompareOptions.IgnoreWidth)
                    == 0))
                {
                    period = 1;
                }
                else
                {
                    if ((CultureInfo.CurrentCulture.CompareInfo.Compare(prefix, EmbeddedStringLoader.GetString(942387327), (CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType) | CompareOptions.IgnoreWidth) == 0))
                    {
                        period = 5;
                    }
                    else
                    {
                        if ((CultureInfo.CurrentCulture.CompareInfo.Compare(prefix, EmbeddedStringLoader.GetString(942387202), (CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType) | CompareOptions.IgnoreWidth) == 0))
                        {
                            period = 10;
                        }
                        else
                        {
                            if ((CultureInfo.CurrentCulture.CompareInfo.Compare(prefix, EmbeddedStringLoader.GetString(942387221), (CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType) | CompareOptions.IgnoreWidth) == 0))
                            {
                                period = 15;
                            }
                            else
                            {
                                if ((CultureInfo.CurrentCulture.CompareInfo.Compare(prefix, EmbeddedStringLoader.GetString(942387224), (CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType) | CompareOptions.IgnoreWidth) == 0))
                                {
                                    period = 20;
                                }
                                else
                                {
                                    if ((CultureInfo.CurrentCulture.CompareInfo.Compare(prefix, EmbeddedStringLoader.GetString(942387235), (CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType) | CompareOptions.IgnoreWidth) == 0))
                                    {
                                        period = 30;
                                    }
                                    else
                                    {
                                        if ((CultureInfo.CurrentCulture.CompareInfo.Compare(prefix, EmbeddedStringLoader.GetString(942387254), (CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType) | CompareOptions.IgnoreWidth) == 0))
                                        {
                                            period = 60;
                                        }
                                        else
                                        {
                                            period = 0;
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return period;
        }
        /// <summary>
        /// Returns -1 unless option three is checked and the value box parses, under the current
        /// culture, to a number of zero or more. For example, "2.5" gives 2.5, while "-3" or "abc"
        /// give -1.
        /// </summary>
        private double GetThresholdValue()
        {
            double threshold = -1d;
            if (GetOptionThreeRadio().Checked)
            {
                double value = 0d;
                if ((double.TryParse(GetValueTextBox().Text, out value) && value >= 0d))
                {
                    threshold = value;
                }
            }
            return threshold;
        }
        /// <summary>
        /// Whichever of options three, four or five is checked decides the mode string. That same
        /// string is both saved to the profile and passed to ApplyModeControls, so the stored value
        /// and the enabled controls match. If none is checked, nothing changes.
        /// </summary>
        private void HandleSourceChanged(object sender, EventArgs e)
        {
            if (GetOptionThreeRadio().Checked)
            {
                DesktopBridge.SetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942355057), EmbeddedStringLoader.GetString(942354993));
                ApplyModeControls(EmbeddedStringLoader.GetString(942354993));
                return;
            }
            if (GetOptionFourRadio().Checked)
            {
                DesktopBridge.SetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942355057), EmbeddedStringLoader.GetString(942387329));
                ApplyModeControls(EmbeddedStringLoader.GetString(942387329));
                return;
            }
            if (GetOptionFiveRadio().Checked)
            {
                DesktopBridge.SetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942355057), EmbeddedStringLoader.GetString(942387351));
                ApplyModeControls(EmbeddedStringLoader.GetString(942387351));
            }
        }
        /// <summary>
        /// Enables a different set of controls for each of the three known mode strings. Option
        /// three enables the options panel, option four the show-option box, and option five the
        /// two query controls. Any other mode leaves the controls as they are and shows a message
        /// containing the mode text.
        /// </summary>
        private void ApplyModeControls(string mode)
        {
            string upperMode = (mode.ToUpper() ?? string.Empty);
            if ((CultureInfo.CurrentCulture.CompareInfo.Compare(upperMode, EmbeddedStringLoader.GetString(942354993), (CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType) | CompareOptions.IgnoreWidth) == 0))
            {
                OptionsPanel.Enabled = true;
                GetShowOptionCheckBox().Enabled = false;
                GetQueryOptionControl().Enabled = false;
                GetQueryDetailOption().Enabled = false;
                return;
            }
            if ((CultureInfo.CurrentCulture.CompareInfo.Compare(upperMode, EmbeddedStringLoader.GetString(942387329), (CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType) | CompareOptions.IgnoreWidth) == 0))
            {
                OptionsPanel.Enabled = false;
                GetShowOptionCheckBox().Enabled = true;
                GetQueryOptionControl().Enabled = false;
                GetQueryDetailOption().Enabled = false;
                return;
            }
            if ((CultureInfo.CurrentCulture.CompareInfo.Compare(upperMode, EmbeddedStringLoader.GetString(942387351), (CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType) | CompareOptions.IgnoreWidth) == 0))
            {
                OptionsPanel.Enabled = false;
                GetShowOptionCheckBox().Enabled = false;
                GetQueryOptionControl().Enabled = true;
                GetQueryDetailOption().Enabled = true;
                return;
            }
            ModellerUtilities.ShowMessage(string.Format(EmbeddedStringLoader.GetString(942295475), mode), MessageBoxButtons.OK, MessageBoxIcon.Hand);
        }
        /// <summary>
        /// An index of -1 means no unit is selected, so the saved unit and the tooltip are both
        /// cleared. Otherwise the unit text is stored, and the tooltip shows the text produced by
        /// ModellerUtilities.FormatDateRangeText for that unit.
        /// </summary>
        private void HandleSelectionChanged(object sender, EventArgs e)
        {
            if (GetUnitComboBox().SelectedIndex == -1)
            {
                DesktopBridge.SetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942371734), string.Empty);
                HelpTips.SetToolTip(GetUnitComboBox(), string.Empty);
                return;
            }
            DesktopBridge.SetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942371734), GetUnitComboBox().SelectedItem.ToString());
            HelpTips.SetToolTip(GetUnitComboBox(), ModellerUtilities.FormatDateRangeText(GetUnitComboBox().SelectedItem.ToString()));
        }
    }
}

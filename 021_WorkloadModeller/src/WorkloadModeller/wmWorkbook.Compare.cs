/*
 * Compares this workbook, as the base, with a list of scenario workbooks by copying each one's
 * sheet rows into a fresh SQLite working file and then writing an output workbook from that file.
 * Compare checks its inputs, builds the schema for the workbook type and reads the base as
 * scenario 0 and each listed scenario as 1 to n. Each of those reads opens the workbook in a new
 * Excel instance and passes it to an import method that opens its own connection through the
 * shared connection string. The import methods fill the recordedKeys and columnLabels fields,
 * which persist across calls, so the base must be read before the others. After the export step,
 * Compare clears the lookup tables, closes the connection and deletes the working file unless the
 * form asks to keep it.
 */
using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.Text;
using System.Windows.Forms;
using Excel = Microsoft.Office.Interop.Excel;
using System.IO;
using System.Runtime.InteropServices;
using System.Globalization;
using WorkloadModeller.Properties;

namespace WorkloadModeller
{
    /// <summary>
    /// Class that supports the Compare Workbooks functionality
    /// </summary>
    public partial class wmWorkbook
    {
        #region Compare method

        /// <summary>
        /// Perform comparison of scenarios given.
        /// </summary>
        public bool Compare(List<wmWorkbook> scenarios, string outputFile)
        {
            // success starts true and is only ever lowered, so one failed scenario does not stop
            // the rest from being read.
            bool success = true;
            if (scenarios.Count == 0)
            {
                this.LastError = "Cannot perform comparison with no scenarios selected.";
                return false;
            }
            // Every scenario's type must equal this workbook's current type; the first mismatch
            // returns before any file is touched.
            foreach (wmWorkbook scenario in scenarios)
            {
                if (scenario.workbookType != this.currentWorkbookType)
                {
                    this.LastError = "Cannot perform comparison with mixed scenario types.";
                    return false;
                }
            }
            // An existing output file is removed up front; if it cannot be deleted, the exception
            // text becomes LastError and nothing else runs.
            if (File.Exists(outputFile))
            {
                try
                {
                    File.Delete(outputFile);
                }
                catch (Exception ex)
                {
                    this.LastError = ex.Message;
                    return false;
                }
            }
            if (this.compareForm != null)
            {
                this.compareForm.setStatus("Creating database...");
            }
            // Statements are gathered first and run only once the connection is open; each schema
            // entry is a resource string placed after the words CREATE TABLE IF NOT EXISTS, so
            // each resource supplies the rest of that statement.
            List<string> statements = new List<string>();
            // An unlisted workbook type returns false here, before any working file is created.
            switch (this.workbookType)
            {
                case wmWorkbookType.AnalysisAttendanceByTargets:
                    statements.Add("PRAGMA auto_vacuum = 0;");
                    statements.Add(string.Format("{0} {1}", "CREATE TABLE IF NOT EXISTS", Resources.ComparsionsQuery1));
                    statements.Add(string.Format("{0} {1}", "CREATE TABLE IF NOT EXISTS", Resources.ComparsionsQuery2));
                    statements.Add(string.Format("{0} {1}", "CREATE TABLE IF NOT EXISTS", Resources.ComparsionsQuery3));
                    statements.Add(string.Format("{0} {1}", "CREATE TABLE IF NOT EXISTS", Resources.ComparsionsQuery4));
                    statements.Add(string.Format("{0} {1}", "CREATE TABLE IF NOT EXISTS", Resources.ComparsionsQuery5));
                    statements.Add(string.Format("{0} {1}", "CREATE TABLE IF NOT EXISTS", Resources.ComparsionsQuery6));
                    statements.Add(string.Format("{0} {1}", "CREATE TABLE IF NOT EXISTS", Resources.ComparsionsQuery7));
                    statements.Add(string.Format("{0} {1}", "CREATE TABLE IF NOT EXISTS", Resources.ComparsionsQuery8));
                    statements.Add(string.Format("{0} {1}", "CREATE TABLE IF NOT EXISTS", Resources.ComparsionsQuery9));
                    // Lookup tables are loaded only for this type, though ClearLookupTables runs
                    // for every type once the run has got past opening the working file.
                    this.LoadLookupTables();
                    break;
                case wmWorkbookType.UtilisationByStation:
                    statements.Add("DROP TABLE IF EXISTS ScenarioUtilisations;");
                    statements.Add("PRAGMA auto_vacuum = 0;");
                    statements.Add(string.Format("{0} {1}", "CREATE TABLE IF NOT EXISTS", Resources.ComparsionsQuery1));
                    statements.Add(string.Format("{0} {1}", "CREATE TABLE IF NOT EXISTS", Resources.ComparsionsQuery10));
                    statements.Add(string.Format("{0} {1}", "CREATE TABLE IF NOT EXISTS", Resources.ComparsionsQuery11));
                    statements.Add(string.Format("{0} {1}", "CREATE TABLE IF NOT EXISTS", Resources.ComparsionsQuery12));
                    statements.Add(string.Format("{0} {1}", "CREATE TABLE IF NOT EXISTS", Resources.ComparsionsQuery11));
                    break;
                case wmWorkbookType.AnalysisAttendanceByCoalescedTargets:
                    statements.Add("PRAGMA auto_vacuum = 0;");
                    statements.Add(string.Format("{0} {1}", "CREATE TABLE IF NOT EXISTS", Resources.ComparsionsQuery1));
                    statements.Add(string.Format("{0} {1}", "CREATE TABLE IF NOT EXISTS", Resources.ComparsionsQuery8));
                    break;
                default:
                    this.LastError = "Cannot perform comparison - unknown source type specified.";
                    return false;
            }
            // The working file name ends in a timestamp down to tenths of a second, so every run
            // gets its own file; lastSelection keeps the path until cleanup.
            this.lastSelection = ModellerUtilities.RoamingFolder + "\\scenariocomparisons" + DateTime.Now.ToString("yyyyMMddHHmmssf") + ".sqlite";
            // This one string is passed to every import call, and each call opens its own
            // connection to the same file while this connection stays open.
            string connectionString = ModellerUtilities.WrapInDelimiters(this.lastSelection);
            SQLiteConnection connection = new SQLiteConnection();
            connection.ConnectionString = connectionString;
            SQLiteCommand command = null;
            try
            {
                connection.Open();
                command = connection.CreateCommand();
                // Blank statements are skipped; the first failing statement ends the loop, shows a
                // message box and makes Compare return false.
                foreach (string statement in statements)
                {
                    if (!string.IsNullOrWhiteSpace(statement))
                    {
                        command.CommandText = statement;
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex2)
            {
                ModellerUtilities.ShowMessage("Error opening working database: " + ex2.Message, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                return false;
            }
            // Index 0 is always the base, this workbook itself; listed scenarios follow as 1, 2
            // and so on in list order, and the index is stored as TargetOrder in the rows written.
            int scenarioIndex = 0;
            // If the base cannot be read, no listed scenario is read and LastError records the
            // set-up failure.
            if (this.ExportScenario(this, connectionString, scenarioIndex))
            {
                foreach (wmWorkbook scenario in scenarios)
                {
                    scenarioIndex++;
                    // On a failure the loop goes on, so LastError ends up naming the last scenario
                    // that failed.
                    if (!this.ExportScenario(scenario, connectionString, scenarioIndex))
                    {
                        this.LastError = string.Format("Error calculating output for scenario number {0}", scenarioIndex);
                        success = false;
                    }
                }
                // The output workbook is written only when the base and every scenario were read
                // without error.
                if (success)
                {
                    if (this.compareForm != null)
                    {
                        this.compareForm.setStatus("Creating database...");
                    }
                    // The export writer is picked by type and is handed the command, which is
                    // still bound to the open working database.
                    switch (this.workbookType)
                    {
                        case wmWorkbookType.AnalysisAttendanceByTargets:
                            this.ExportWorkbook(command, scenarios, outputFile);
                            break;
                        case wmWorkbookType.UtilisationByStation:
                            this.ExportPerModelWorkbook(command, scenarios, outputFile);
                            break;
                        case wmWorkbookType.AnalysisAttendanceByCoalescedTargets:
                            this.ExportSummaryWorkbook(command, scenarios, outputFile);
                            break;
                        default:
                            this.LastError = "Cannot perform comparison - unknown source type specified.";
                            success = false;
                            break;
                    }
                }
            }
            else
            {
                this.LastError = "Error setting up comparison output";
                success = false;
            }
            // Cleanup runs on every path that reaches this point, whether or not the export step
            // ran.
            this.ClearLookupTables();
            command.Dispose();
            command = null;
            connection.Close();
            connection.Dispose();
            // The working file is kept only when a form exists and its retainDatabase flag is set,
            // in which case lastSelection still names it; any error while deleting is ignored and
            // does not change the result.
            try
            {
                if (this.compareForm != null)
                {
                    if (!this.compareForm.retainDatabase)
                    {
                        File.Delete(this.lastSelection);
                        this.lastSelection = null;
                    }
                }
                else
                {
                    File.Delete(this.lastSelection);
                    this.lastSelection = null;
                }
            }
            catch (Exception)
            {
            }
            // The form's status is set to null once the run ends.
            if (this.compareForm != null)
            {
                this.compareForm.setStatus(null);
            }
            return success;
        }

        #endregion

        #region Workbook-specific processing methods

        /// <summary>
        /// Work out what data is in this workbook, given
        /// the provided working database
        /// </summary>
        private bool ExportScenario(wmWorkbook scenario, string connectionString, int scenarioIndex)
        {
            // The status text tells the base (index 0) apart from the numbered scenarios.
            if (this.compareForm != null)
            {
                if (scenarioIndex == 0)
                {
                    this.compareForm.setStatus("Reading base scenario...");
                }
                else
                {
                    this.compareForm.setStatus(string.Format("Reading scenario number {0}...", scenarioIndex));
                }
            }
            bool result = true;
            // Excel is started through its ProgId rather than a typed constructor, so one fresh
            // instance serves each scenario and is quit again below; workbooks are never read
            // from an instance shared with the user.
            Excel.Application excelApp = (Excel.Application)Microsoft.VisualBasic.Interaction.CreateObject("Excel.Application");
            // By the Excel interop parameter order, the second and third arguments open the file
            // without updating links and read-only.
            Excel.Workbook workbook = excelApp.Workbooks.Open(scenario.fileLocation, false, true, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
            // The import method is chosen by the scenario's own type; an unknown type gives false
            // but still closes Excel below.
            switch (scenario.currentWorkbookType)
            {
                case wmWorkbookType.AnalysisAttendanceByTargets:
                    result = this.ImportTargetRows(workbook, connectionString, scenarioIndex);
                    break;
                case wmWorkbookType.UtilisationByStation:
                    result = this.ImportCoalescedSheets(workbook, connectionString, scenarioIndex);
                    break;
                case wmWorkbookType.AnalysisAttendanceByCoalescedTargets:
                    result = this.ImportUtilisationRows(workbook, connectionString, scenarioIndex);
                    break;
                default:
                    result = false;
                    break;
            }
            // Closing with false discards any changes; quitting, releasing the COM object and
            // running two collections around WaitForPendingFinalizers frees the runtime wrappers
            // still held for the workbook and its ranges, so the Excel process can end before the
            // next scenario starts its own.
            workbook.Close(false, Type.Missing, Type.Missing);
            excelApp.Quit();
            if (Marshal.IsComObject(excelApp))
                Marshal.FinalReleaseComObject(excelApp);
            excelApp = null;
            GC.Collect();
            GC.WaitForPendingFinalizers();
            GC.Collect();
            if (this.compareForm != null)
            {
                this.compareForm.setStatus(null);
            }
            return result;
        }

        private bool ImportTargetRows(Excel.Workbook workbook, string connectionString, int scenarioIndex)
        {
            // recordedKeys is started afresh only for the base, so later scenarios add to the
            // base's list; columnLabels is created once and kept from then on.
            if (scenarioIndex == 0)
            {
                this.recordedKeys = new List<CellLabel>();
            }
            if (this.columnLabels == null)
            {
                this.columnLabels = new List<string>();
            }
            bool result = true;
            SQLiteConnection connection = new SQLiteConnection();
            connection.ConnectionString = connectionString;
            try
            {
                connection.Open();
            }
            catch (Exception ex)
            {
                ModellerUtilities.ShowMessage("Error opening working database: " + ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                return false;
            }
            SQLiteCommand command = connection.CreateCommand();
            ModellerUtilities.ExecuteSqlNonQuery(command);
            // Rows are read from the second worksheet by absolute cell position, from sheet row 2
            // to the used range's row count, so row 1 is skipped and a sheet with one used row
            // adds nothing.
            Excel.Worksheet worksheet = (Excel.Worksheet)workbook.Worksheets[2];
            Excel.Range usedRange = worksheet.UsedRange;
            if (usedRange.Rows.Count > 1)
            {
                for (int i = 2; i <= usedRange.Rows.Count; i++)
                {
                    // The array has one slot more than there are used columns, so its last slot is
                    // never filled from the sheet.
                    string[] array = new string[usedRange.Columns.Count + 1];
                    for (int j = 1; j <= usedRange.Columns.Count; j++)
                    {
                        array[j - 1] = Convert.ToString(worksheet.Cells[i, j].Value);
                    }
                    // A row whose first cell is empty is skipped entirely.
                    if (!string.IsNullOrEmpty(array[0]))
                    {
                        string text = null;
                        string text2 = null;
                        string text3 = null;
                        string text4 = null;
                        string text5 = null;
                        // The kind returned here becomes the ColumnName value, and the five
                        // strings filled by ref become the numeric columns of the row.
                        string entryKind = this.ClassifyEntry(array[0], ref text, ref text2, ref text3, ref text4, ref text5);
                        string commandText = null;
                        // The match is culture-aware and ignores case, kana type and width; for
                        // Rota Zones entries the first nine characters of the label are cut, so a
                        // 12-character label keeps its last 3.
                        if (CultureInfo.CurrentCulture.CompareInfo.Compare(entryKind, "Rota Zones", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                        {
                            array[0] = array[0].Substring(9, array[0].Length - 9);
                        }
                        // Three row shapes: third and sixth cells blank gives an OutputLocations
                        // row with marker 1; third cell blank with a sixth cell gives one with
                        // marker 2 and the sixth cell's text; a filled third cell gives a
                        // ScenarioOutputLocations row.
                        if (string.IsNullOrWhiteSpace(array[2]))
                        {
                            if (string.IsNullOrWhiteSpace(array[5]))
                            {
                                // The second cell is overwritten with the marker before the
                                // insert, so the marker rather than the sheet value is stored and
                                // later used as the recorded key.
                                array[1] = "1";
                                // REPLACE overwrites an existing row only where the table's unique
                                // constraints clash, and otherwise inserts; the sheet row number
                                // is the ColumnOrder and the scenario index is the TargetOrder.
                                commandText = string.Format("REPLACE INTO \r\n                    \"OutputLocations\" (ColumnOrder,TargetOrder,TargetName,ColumnName,Category,SubCategories,Attended,NotAttendable,NotAttended,TotalTargets,TargetsAttendedPC) \r\n                    VALUES ({0}, {1}, '{2}', '{3}', '{4}', '{5}', {6}, {7}, {8}, {9}, {10})", new object[]
                                {
                                i,
                                scenarioIndex,
                                EscapeSqlText(array[0]),
                                EscapeSqlText(entryKind),
                                EscapeSqlText(array[1]),
                                EscapeSqlText(array[4]),
                                SqlNumericLiteral(text),
                                SqlNumericLiteral(text2),
                                SqlNumericLiteral(text3),
                                SqlNumericLiteral(text4),
                                SqlNumericLiteral(text5)
                                });
                            }
                            else
                            {
                                array[1] = "2";
                                commandText = string.Format("REPLACE     INTO \r\n                    \"OutputLocations\" (ColumnOrder,TargetOrder,TargetName,ColumnName,Team,Category,SubCategories,Attended,NotAttendable,NotAttended,TotalTargets,TargetsAttendedPC) \r\n                    VALUES ({0}, {1}, '{2}', '{3}', '{4}', '{5}', '{6}', {7}, {8}, {9}, {10}, {11})", new object[]
                                {
                                i,
                                scenarioIndex,
                                EscapeSqlText(array[0]),
                                EscapeSqlText(entryKind),
                                EscapeSqlText(array[1]),
                                EscapeSqlText(array[4]),
                                EscapeSqlText(array[5]),
                                SqlNumericLiteral(text),
                                SqlNumericLiteral(text2),
                                SqlNumericLiteral(text3),
                                SqlNumericLiteral(text4),
                                SqlNumericLiteral(text5)
                                });
                            }
                        }
                        else
                        {
                            // This is the fallback column position for a new target: one past the
                            // largest ColumnOrder already in ScenarioOutputLocations; in SQLite,
                            // MAX over no rows is NULL and NULL + 1 stays NULL.
                            string columnOrder = "(SELECT MAX(ColumnOrder) FROM ScenarioOutputLocations) + 1";
                            // A leading plus in the fourth cell switches the fallback to
                            // OutputLocations and is stripped, so "+5" is stored as 5.
                            if (array[3].StartsWith("+"))
                            {
                                columnOrder = "(SELECT MAX(ColumnOrder) FROM OutputLocations) + 1";
                                array[3] = array[3].Substring(1, array[3].Length - 1);
                            }
                            // A target already stored for this scenario keeps its column; a new one
                            // follows the base's Attained Jobs column where there is one, and
                            // otherwise goes where the placement above says.
                            StringBuilder stringBuilder = new StringBuilder(string.Format("REPLACE     INTO \r\n                    \"ScenarioOutputLocations\" (ColumnOrder,TargetOrder,TargetName,ColumnName,Scenario,Category,SubCategories,Attended,NotAttendable,NotAttended,TotalJobs,JobsAttendedPC,Team,Zone,Sector)\r\n                    VALUES ((CASE WHEN EXISTS(SELECT TargetName FROM ScenarioOutputLocations WHERE TargetName = '{0}' AND TargetOrder = {1}) THEN \r\n                        (SELECT ColumnOrder FROM ScenarioOutputLocations WHERE TargetName = '{0}' AND TargetOrder = {1}\r\n                        ) ELSE COALESCE((", EscapeSqlText(array[0]), scenarioIndex));
                            // With details on and an eighth cell present, a new target goes after
                            // the smallest base Attained Jobs column, otherwise after the largest;
                            // when no such base row exists the subquery is NULL and COALESCE falls
                            // back to the position chosen above.
                            if (this.includeDetails & !string.IsNullOrEmpty(array[7]))
                            {
                                stringBuilder.Append("SELECT MIN(ColumnOrder) FROM ScenarioOutputLocations WHERE Scenario='Base' AND TargetName='Attained Jobs' AND TargetOrder =1");
                            }
                            else
                            {
                                stringBuilder.Append("SELECT MAX(ColumnOrder) FROM ScenarioOutputLocations WHERE Scenario='Base' AND TargetName='Attained Jobs' AND TargetOrder =1");
                            }
                            // The CASE above is the row's ColumnOrder, so the sheet row number is not
                            // among the values.
                            stringBuilder.AppendFormat("\r\n                        ) + 1, {14}) END), '{1}', '{2}', '{3}', {4}, '{5}', '{6}', '{7}', {8}, {9}, {10}, {11}, {12}, '{13}', '')", new object[]
                            {
                            i,
                            scenarioIndex,
                            EscapeSqlText(array[0]),
                            EscapeSqlText(entryKind),
                            SqlNumericLiteral(array[1]),
                            EscapeSqlText(array[4]),
                            EscapeSqlText(array[5]),
                            EscapeSqlText(array[2]),
                            SqlNumericLiteral(array[3]),
                            SqlNumericLiteral(text),
                            SqlNumericLiteral(text2),
                            SqlNumericLiteral(text3),
                            SqlNumericLiteral(text4),
                            EscapeSqlText(text5),
                            columnOrder
                            });
                            // Under the same condition a second row of fixed values is joined by
                            // UNION, its first value taken from the eighth cell, so one statement
                            // writes both rows.
                            if (this.includeDetails & !string.IsNullOrEmpty(array[7]))
                            {
                                stringBuilder.AppendFormat(" UNION SELECT {0}, 'Attained Percentage', 1, 'Attained Jobs', 0, 100, 0., 0., 0, 100., 'Job(s) Attained', 0, 'Base', '', ''", SqlNumericLiteral(array[7]));
                            }
                            // The semicolon closes the statement built up across the appends.
                            stringBuilder.AppendFormat(";", new object[0]);
                            commandText = stringBuilder.ToString();
                        }
                        // One command object is reused, with its text replaced for each sheet row.
                        command.CommandText = commandText;
                        // A failing row sets LastError, which later failures overwrite, and clears
                        // result, but the loop carries on with the next row.
                        try
                        {
                            command.ExecuteNonQuery();
                            // The key pairs the second cell (or its marker) with the third cell as
                            // an integer, or -1 when it is blank; if the third cell is not an
                            // integer, int.Parse throws after the row has been written and the row
                            // counts as failed.
                            if (this.recordedKeys != null)
                            {
                                int num;
                                if (string.IsNullOrWhiteSpace(array[2]))
                                {
                                    num = -1;
                                }
                                else
                                {
                                    num = int.Parse(array[2]);
                                }
                                CellLabel item = new CellLabel(array[1], num);
                                // Whether a key counts as already present depends on CellLabel's
                                // equality.
                                if (!this.recordedKeys.Contains(item))
                                {
                                    this.recordedKeys.Add(item);
                                }
                            }
                        }
                        catch (Exception ex2)
                        {
                            this.LastError = ex2.Message;
                            result = false;
                        }
                        // This check sits outside the try, so a Key label is added to columnLabels
                        // once even when its row failed to insert.
                        if (CultureInfo.CurrentCulture.CompareInfo.Compare(entryKind, "Key", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0 && !this.columnLabels.Contains(array[0]))
                        {
                            this.columnLabels.Add(array[0]);
                        }
                    }
                }
            }
            if (command != null)
            {
                command.Dispose();
            }
            // The connection is closed per call, so each scenario's writes are finished before
            // Compare opens the next workbook.
            connection.Close();
            connection.Dispose();
            return result;
        }

        private bool ImportUtilisationRows(Excel.Workbook workbook, string connectionString, int scenarioIndex)
        {
            // As in the target import, only the base resets recordedKeys, and columnLabels
            // survives from earlier calls.
            if (scenarioIndex == 0)
            {
                this.recordedKeys = new List<CellLabel>();
            }
            if (this.columnLabels == null)
            {
                this.columnLabels = new List<string>();
            }
            bool result = true;
            SQLiteConnection connection = new SQLiteConnection();
            connection.ConnectionString = connectionString;
            try
            {
                connection.Open();
            }
            catch (Exception ex)
            {
                ModellerUtilities.ShowMessage("Error opening working database: " + ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                return false;
            }
            SQLiteCommand command = connection.CreateCommand();
            ModellerUtilities.ExecuteSqlNonQuery(command);
            // The same rules apply as above: second worksheet, sheet rows 2 up to the used range's
            // row count, and rows with an empty first cell skipped.
            Excel.Worksheet worksheet = (Excel.Worksheet)workbook.Worksheets[2];
            Excel.Range usedRange = worksheet.UsedRange;
            if (usedRange.Rows.Count > 1)
            {
                for (int i = 2; i <= usedRange.Rows.Count; i++)
                {
                    string[] array = new string[usedRange.Columns.Count + 1];
                    for (int j = 1; j <= usedRange.Columns.Count; j++)
                    {
                        array[j - 1] = Convert.ToString(worksheet.Cells[i, j].Value);
                    }
                    if (!string.IsNullOrEmpty(array[0]))
                    {
                        string entryKind = null;
                        // The comparison ignores case, so any casing of Rota Zones matches; every
                        // other label is classed as Key.
                        if (CultureInfo.CurrentCulture.CompareInfo.Compare(array[0].ToUpper(), "Rota Zones", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                        {
                            entryKind = "Rota Zones";
                        }
                        else
                        {
                            entryKind = "Key";
                        }
                        string commandText = null;
                        // A blank fourth cell gives a ScenarioUtilisations row with the second
                        // cell overwritten to 1 as its TargetName; otherwise a
                        // ScenarioOutputLocations row is written with the fourth cell as a quoted
                        // Attended value.
                        if (string.IsNullOrWhiteSpace(array[3]))
                        {
                            array[1] = "1";
                            // A plain INSERT, unlike REPLACE, fails the row if the table's unique
                            // constraints clash, and that failure is caught below.
                            commandText = string.Format("INSERT INTO ScenarioUtilisations (\r\n                    ColumnOrder, TargetOrder, TargetName, ColumnName, Scenario, Attended) \r\n                    VALUES ({0}, {1}, '{2}', '{3}', NULL, NULL)", new object[]
                            {
                            i,
                            scenarioIndex,
                            EscapeSqlText(array[1]),
                            EscapeSqlText(array[2])
                            });
                        }
                        else
                        {
                            commandText = string.Format("INSERT INTO ScenarioOutputLocations (\r\n                    ColumnOrder, TargetOrder, TargetName, ColumnName, Scenario, Attended) \r\n                    VALUES ({0}, {1}, '{2}', '{3}', NULL, '{4}')", new object[]
                            {
                            i,
                            scenarioIndex,
                            EscapeSqlText(array[1]),
                            EscapeSqlText(array[2]),
                            EscapeSqlText(array[3])
                            });
                        }
                        command.CommandText = commandText;
                        try
                        {
                            command.ExecuteNonQuery();
                            if (this.recordedKeys != null)
                            {
                                // Every key here carries 0 as its number, so keys differ only by
                                // the second cell.
                                CellLabel item = new CellLabel(array[1], 0);
                                if (!this.recordedKeys.Contains(item))
                                {
                                    this.recordedKeys.Add(item);
                                }
                            }
                        }
                        catch (Exception ex2)
                        {
                            this.LastError = ex2.Message;
                            result = false;
                        }
                        // Since only Rota Zones rows are not Key, almost every distinct first-cell
                        // label ends up in columnLabels.
                        if (CultureInfo.CurrentCulture.CompareInfo.Compare(entryKind, "Key", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0 && !this.columnLabels.Contains(array[0]))
                        {
                            this.columnLabels.Add(array[0]);
                        }
                    }
                }
            }
            if (command != null)
            {
                command.Dispose();
            }
            connection.Close();
            connection.Dispose();
            return result;
        }

        private bool ImportCoalescedSheets(Excel.Workbook workbook, string connectionString, int scenarioIndex)
        {
            bool result = true;
            SQLiteConnection connection = new SQLiteConnection();
            connection.ConnectionString = connectionString;
            try
            {
                connection.Open();
            }
            catch (Exception ex)
            {
                ModellerUtilities.ShowMessage("Error opening working database: " + ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                return false;
            }
            SQLiteCommand command = connection.CreateCommand();
            ModellerUtilities.ExecuteSqlNonQuery(command);
            // For the base the known column list starts empty; for later scenarios it is read from
            // the ColumnName column of the working database, and ImportSheet gets both this list
            // and the list of new names.
            List<string> columnNames = null;
            List<string> newColumnNames = new List<string>();
            if (scenarioIndex == 0)
            {
                columnNames = new List<string>();
            }
            else
            {
                columnNames = this.ReadStringColumn(command, "ColumnName");
            }
            // Sheets 2 through 9 are imported in order; the first failing sheet stops the loop,
            // leaving later sheets unread, but the column changes below still run.
            for (int i = 2; i <= 9; i++)
            {
                if (!this.ImportSheet(workbook, command, scenarioIndex, i, columnNames, newColumnNames))
                {
                    result = false;
                    break;
                }
            }
            // After the base, every name left in columnNames is dropped as a column of
            // ScenarioOutputLocations; after a later scenario, each name in newColumnNames is
            // added as an INT column; errors from these statements are not caught here.
            if (scenarioIndex == 0)
            {
                foreach (string columnName in columnNames)
                {
                    command.CommandText = string.Format("ALTER TABLE \"ScenarioOutputLocations\" DROP COLUMN {0};", QuoteSqlIdentifier(columnName));
                    command.ExecuteNonQuery();
                }
            }
            else
            {
                foreach (string newColumnName in newColumnNames)
                {
                    command.CommandText = string.Format("ALTER TABLE \"ScenarioOutputLocations\" ADD COLUMN {0} INT", QuoteSqlIdentifier(newColumnName));
                    command.ExecuteNonQuery();
                }
            }
            if (command != null)
            {
                command.Dispose();
            }
            connection.Close();
            connection.Dispose();
            return result;
        }

        /// <summary>
        /// Single quotes are doubled so the text can sit inside a '...' SQL literal, e.g. it's
        /// becomes it''s; null stays null, which string.Format writes as nothing, so a null cell in
        /// a quoted slot becomes ''.
        /// </summary>
        private static string EscapeSqlText(string value)
        {
            return value == null ? null : value.Replace("'", "''");
        }

        /// <summary>
        /// Gives a value ready to drop into SQL: null becomes NULL, text that parses as an
        /// invariant-culture number is passed through unchanged, and anything else is quoted and
        /// escaped.
        /// </summary>
        private static string SqlNumericLiteral(string value)
        {
            double number;
            if (value == null)
            {
                return "NULL";
            }
            // NumberStyles.Float accepts a sign, decimal point, exponent and surrounding spaces
            // but no thousands separator, so "12.5" and "1e3" pass as they are while "12,5"
            // becomes '12,5' and an empty string becomes ''.
            if (double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, out number))
            {
                return value;
            }
            return "'" + EscapeSqlText(value) + "'";
        }

        /// <summary>
        /// Wraps a column name in double quotes and doubles any quote inside it, so a"b becomes
        /// "a""b"; null gives the empty identifier "".
        /// </summary>
        private static string QuoteSqlIdentifier(string name)
        {
            return "\"" + (name ?? string.Empty).Replace("\"", "\"\"") + "\"";
        }

        #endregion
    }
}

/*
 * Drives several pages of the risk-mapping wizard and builds the expressions those pages feed
 * into. Two grids work as a pair: row i of dataGridViewOverlays (overlay, attribute, alias)
 * describes column i of dataGridViewItemDataTests, whose last column holds optional relative
 * values. The attribute-risk-plus steps fill combo columns with scanned attribute values, label
 * the columns with aliases, copy each data overlay into a temporary internal overlay with a score
 * column built by attributeRiskPlusFormula, and sum scores with attributeRiskPlusCollationFormula.
 * The quantity, link-related and route-cost pages load their controls from _sis profile strings on
 * Initialize, write them back on Commit, and recompute AllowNext after every relevant control
 * change.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using AeroWizard;
using Talbenor.SIS.GisLink;
using Talbenor.Routing;

namespace riskModeller
{
    public partial class FormRiskMapping : Form
    {
        /// <summary>
        /// Fills a combo column with the distinct trimmed values that sc.Formula gives over the
        /// overlay's items, starting with a blank entry. For cursor datasets the scan is limited to
        /// the display extent through a temporary rectangle locus. For a point dataset with status
        /// 0 that yields nothing, the data within the display extent is opened and the scan is
        /// repeated. The list is capped at _numDgColumnComboRows entries, and the temporary locus
        /// and progress form are removed before returning.
        /// </summary>
        private void setupDgvComboValues(DataGridViewComboBoxColumn cbCol, GisLinkAddIn.Overlay overlay, GisLinkAddIn.SchemaColumn sc)
        {
            //ideally this would be done in a new thread to prevent locking, but 
            //sis object is not thread safe
            cbCol.Items.Clear();
            // The blank entry lets a cell be left empty, and it counts toward the
            // _numDgColumnComboRows cap.
            cbCol.Items.Add("");
            string locusName = "";
            // The test ignores case, so any dataset class name containing "cursor" in any casing
            // takes the display-extent path.
            if (overlay.DatasetClass.ToUpper().Contains("CURSOR"))
            {
                Cursor.Current = Cursors.WaitCursor;
                _formProgress = new FormProgress(this, "Scanning for attribute values");
                _formProgress.Show();

                // All the work runs on the UI thread, so DoEvents gives the progress form a chance
                // to paint before the blocking calls.
                Application.DoEvents();


                //if we're scanning a cursor, limit to the current display view
                double x0 = 0;
                double y0 = 0;
                double x1 = 0;
                double y1 = 0;
                // If the display extent cannot be split into corners, no locus is created and
                // locusName stays empty.
                if (GisLinkAddIn.Utils.SplitExtent(_sis, _sis.GetDisplayExtent(), out x0, out y0, out x1, out y1))
                {
                    _sis.CreateRectLocus("displayLocus", x0, y0, x1, y1);
                    _sis.ChangeLocusTestMode("displayLocus", 2, 2);
                    locusName = "displayLocus";
                }
            }
            // The results go into the list named "list", which is reused below and emptied again
            // before the method ends.
            int numResults = _sis.ScanOverlay("list", overlay.OverlayNo, "", locusName);
            // This comparison is exact and case-sensitive, unlike the cursor test. Because this
            // class name contains no "cursor", this branch never follows the display-locus branch,
            // so the earlier _formProgress is not overwritten.
            if (numResults == 0 && overlay.DatasetClass == "ADbePointDts" && overlay.Status == 0)
            {
                Cursor.Current = Cursors.WaitCursor;
                _formProgress = new FormProgress(this, "Loading view point data");
                _formProgress.Show();

                Application.DoEvents();

                //auto-open overlay for point database			
                _sis.SetInt(5, overlay.OverlayNo, "_status&", 2); //disables auto-save & thus prompt to save if locked

                //most points DBs have 10m snap so enough to zoom to view extents but must impose a max scale cap 
                double x0 = 0;
                double y0 = 0;
                double x1 = 0;
                double y1 = 0;
                if (GisLinkAddIn.Utils.SplitExtent(_sis, _sis.GetDisplayExtent(), out x0, out y0, out x1, out y1))
                {
                    // The current display scale is passed as the scale limit, so only data around
                    // the visible area at this scale gets opened.
                    _sis.EnsureOpenWithin(x0, y0, 0, x1, y1, 0, _sis.GetFlt(4, 0, "_displayScale#"));
                }
                // Status is set back to 0 once the data is loaded, before the overlay is scanned a
                // second time.
                _sis.SetInt(5, overlay.OverlayNo, "_status&", 0);
                numResults = _sis.ScanOverlay("list", overlay.OverlayNo, "", locusName);
                // The progress form is closed and nulled here, so the shared cleanup at the end
                // finds nothing left to close.
                _formProgress.Close();
                _formProgress = null;
                Cursor.Current = Cursors.Default;
            }
            if (numResults > 0)
            {
                // Each listed item is evaluated with sc.Formula. The values come back as one
                // tab-joined string with null results written as "null", and the cursor and list
                // are released at once so their names are free for the next call.
                _sis.OpenListCursor("cursor", "list", sc.Formula);
                string cursorValues = _sis.GetCursorValues("cursor", 0, 0, "\t", "null");
                _sis.CloseCursor("cursor");
                _sis.EmptyList("list");
                string[] values = cursorValues.Split(new char[] { '\t' });
                // Example: "Oak\tAsh \tnull\tOak" gives the items "", "Oak", "Ash". Values are
                // trimmed before the duplicate check, and the "null" placeholders are skipped.
                for (int j = 0; j <= values.GetUpperBound(0); j++)
                {
                    if (values[j] != "null")
                    {
                        // A value that fails to add is silently skipped, and the loop goes on with
                        // the next one.
                        try
                        {
                            if (!cbCol.Items.Contains(values[j].Trim()))
                            {
                                // The cap is checked before each new value is added. With a cap of
                                // 3, the entries "", "Oak", "Ash" fill the list, so a third
                                // distinct value sets the exceeded flag and stops the loop.
                                if (cbCol.Items.Count == _numDgColumnComboRows)
                                {
                                    _numDgColumnComboRowsExceeded = true;
                                    break;
                                }

                                cbCol.Items.Add(values[j].Trim());
                            }
                        }
                        catch (Exception ex)
                        {
                        }
                    }
                }
            }
            // The display locus is deleted from the default NOL only when one was created for this
            // scan.
            if (locusName != "")
            {
                _sis.DeleteNolObject(GisLinkAddIn.Utils.NolNumber(_sis, _sis.GetStr(2, 0, "_DefaultNol$")), "ALocus", locusName);
            }

            // This closes the progress form opened by the cursor branch, which the point-data
            // branch does not close.
            if (_formProgress != null)
            {
                _formProgress.Close();
            }
            _formProgress = null;
            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// The last item-grid column holds the relative values and is shown only while the checkbox
        /// is ticked. An exception, such as indexing column -1 on an empty grid, is swallowed.
        /// </summary>
        private void checkBoxAttributeRiskPlusRelativeValues_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                dataGridViewItemDataTests.Columns[dataGridViewItemDataTests.Columns.Count - 1].Visible = checkBoxAttributeRiskPlusRelativeValues.Checked;
            }
            catch (Exception ex)
            {

            }
        }

        /// <summary>
        /// Switching the editing combo to DropDown style lets the user type a value that is not in
        /// the list. CellValidating then adds that value to the column's items.
        /// </summary>
        private void dataGridViewItemDataTests_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            try
            {
                if (e.Control.GetType().ToString().Contains("ComboBox"))
                {
                    ((ComboBox)e.Control).DropDownStyle = ComboBoxStyle.DropDown;
                }
            }
            catch (Exception ex)
            {

            }
        }

        /// <summary>
        /// e.ColumnIndex is used as the row index into dataGridViewOverlays, which relies on the
        /// one-to-one pairing of columns and overlay rows. Typed text that is not yet an item is
        /// added to the column's items before it is stored, so the combo cell accepts it. The
        /// relative-value column and the spatial reference overlay's columns are left alone.
        /// </summary>
        private void dataGridViewItemDataTests_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            try
            {
                if (e.ColumnIndex < dataGridViewItemDataTests.Columns.Count - 1)
                {   //not the relative value column
                    // A null Overlay cell makes this cast and Equals call throw, and the catch
                    // below ignores it.
                    if (!((GisLinkAddIn.Overlay)dataGridViewOverlays.Rows[e.ColumnIndex].Cells["Overlay"].Value).Equals((GisLinkAddIn.Overlay)comboBoxSpatialReferenceOverlay.SelectedItem))
                    {   //not the spatial reference overlay 

                        //test data overlay
                        DataGridViewComboBoxColumn cbo = (DataGridViewComboBoxColumn)dataGridViewItemDataTests.Columns[e.ColumnIndex];
                        if (cbo.Items.Contains(e.FormattedValue))
                        {
                            dataGridViewItemDataTests.Rows[e.RowIndex].Cells[e.ColumnIndex].Value = e.FormattedValue;
                        }
                        else
                        {
                            //add to combos manually
                            cbo.Items.Add(e.FormattedValue);
                            dataGridViewItemDataTests.Rows[e.RowIndex].Cells[e.ColumnIndex].Value = e.FormattedValue;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                //just ignore it
            }
        }

        /// <summary>
        /// Gives overlay rows letter aliases when the grid holds two or more distinct non-blank
        /// overlay names, and clears them otherwise. Rows that share an overlay name share an
        /// alias. Example: rows Roads, Pipes, Roads get ExcelColRef(1), ExcelColRef(2),
        /// ExcelColRef(1). A row with a blank name is not in the list, so IndexOf gives -1 and the
        /// row gets ExcelColRef(0).
        /// </summary>
        private void setupAliases()
        {
            List<string> names = new List<string>();
            //collect names of overlays
            foreach (DataGridViewRow row in dataGridViewOverlays.Rows)
            {
                if (row.Cells["Overlay"].Value != null)
                {
                    GisLinkAddIn.Overlay ol = (GisLinkAddIn.Overlay)row.Cells["Overlay"].Value;
                    if (!string.IsNullOrWhiteSpace(ol.Name) && !names.Contains(ol.Name))
                    {
                        names.Add(ol.Name);
                    }
                }
            }
            //if there is more than one (i.e. repetition needed) make aliases needed. Else reset
            if (names.Count > 1)
            {
                foreach (DataGridViewRow row in dataGridViewOverlays.Rows)
                {
                    if (row.Cells["Overlay"].Value != null)
                    {
                        GisLinkAddIn.Overlay ol = (GisLinkAddIn.Overlay)row.Cells["Overlay"].Value;
                        int index = names.IndexOf(ol.Name);
                        row.Cells["Alias"].Value = GisLinkAddIn.Utils.ExcelColRef(index + 1);
                    }
                }
                dataGridViewOverlays.Columns["Alias"].Visible = true;
            }
            else
            {
                //only one overlay selected. No need to display alias column
                foreach (DataGridViewRow row in dataGridViewOverlays.Rows)
                {
                    row.Cells["Alias"].Value = null;
                }
                dataGridViewOverlays.Columns["Alias"].Visible = false;
            }
            // Headers are rebuilt in both branches, so clearing the aliases also removes the
            // prefixes from the column headings.
            applyAliases();
        }

        /// <summary>
        /// Builds each test-column header from the paired overlay row. Example: alias "B" and
        /// attribute description "Depth" give "B.Depth"; no alias gives "Depth"; no attribute gives
        /// "??". The relative-value column is skipped, and the overlay grid must have at least
        /// ColumnCount - 1 rows.
        /// </summary>
        private void applyAliases()
        {
            //iterate the columns headers in the (horizontal) data item table and align labels with the selected overlay and attribute table 
            //apply column headers
            for (int i = 0; i < dataGridViewItemDataTests.ColumnCount - 1; i++)
            {
                string alias = (string)dataGridViewOverlays.Rows[i].Cells["Alias"].Value;
                if (!string.IsNullOrWhiteSpace(alias))
                {
                    alias += ".";
                }
                string columnName = "??";
                if (dataGridViewOverlays.Rows[i].Cells["Attribute"].Value != null)
                {
                    columnName = ((GisLinkAddIn.SchemaColumn)dataGridViewOverlays.Rows[i].Cells["Attribute"].Value).Description;
                }
                dataGridViewItemDataTests.Columns[i].HeaderText = alias + columnName;
            }
        }

        /// <summary>
        /// Collects the distinct overlays that have an attribute chosen, leaving out the spatial
        /// reference overlay. For each one that has an item list, it creates an internal overlay
        /// named "Temp: " plus the overlay name, copies the schema and items into it, and defines
        /// the score column named _columnNameStub + "#". dataOverlays returns the source overlays,
        /// while tempOverlays and tempOverlayNos return the mirrors in matching order. The method
        /// returns false if applying any score formula threw.
        /// </summary>
        private bool replicateDataOverlays(out List<GisLinkAddIn.Overlay> dataOverlays, out List<GisLinkAddIn.Overlay> tempOverlays, out List<int> tempOverlayNos)
        {
            bool success = true;
            //iterate over the selected data overlays
            dataOverlays = new List<GisLinkAddIn.Overlay>();
            tempOverlays = new List<GisLinkAddIn.Overlay>();
            tempOverlayNos = new List<int>();

            foreach (DataGridViewRow row in dataGridViewOverlays.Rows)
            {
                if (row.Cells["Overlay"].Value != null && row.Cells["Attribute"].Value != null)
                {
                    GisLinkAddIn.Overlay ol = (GisLinkAddIn.Overlay)row.Cells["Overlay"].Value;
                    if (!dataOverlays.Contains(ol) && !ol.Equals((GisLinkAddIn.Overlay)comboBoxSpatialReferenceOverlay.SelectedItem))
                    {
                        dataOverlays.Add(ol);
                    }
                }
            }

            foreach (GisLinkAddIn.Overlay ol in dataOverlays)
            {
                string originalList = getListOfItemsInDataOverlay(RiskType.AttributeRiskPlus, ol);
                if (originalList != null)
                {
                    //create mirror overlays for each selected overlay  
                    int nOverlay = _sis.GetInt(4, 0, "_nOverlay&");
                    string mirrorName = string.Format("Temp: {0}", ol.Name);
                    _sis.CreateInternalOverlay(mirrorName, nOverlay);

                    //copy schema from original to mirror
                    _sis.GetOverlaySchema(ol.OverlayNo, "DataOverlaySchema");
                    // The schema passes through a named schema object, which is deleted from the
                    // default NOL straight after so the name can be used again.
                    _sis.SetOverlaySchema(nOverlay, "DataOverlaySchema");
                    _sis.DeleteNolObject(GisLinkAddIn.Utils.NolNumber(_sis, _sis.GetStr(2, 0, "_DefaultNol$")), "ASchema", "DataOverlaySchema");

                    // The mirror is made the default overlay just before CopyListItems, which
                    // receives only the list name.
                    _sis.SetInt(4, 0, "_nDefaultOverlay&", nOverlay);
                    //transfer items from original overlay
                    _sis.CopyListItems(originalList);

                    tempOverlayNos.Add(nOverlay);
                    tempOverlays.Add(new GisLinkAddIn.Overlay(_sis, nOverlay));

                    //define score attribute on mirror overlays
                    try
                    {
                        // An empty formula means no test row applies to this overlay, so no score
                        // column is defined. The formula is built once for the test and again for
                        // the call.
                        if (attributeRiskPlusFormula(ol) != "")
                        {
                            _sis.SetListFormula(originalList, _columnNameStub + "#", attributeRiskPlusFormula(ol));
                        }
                    }
                    catch (Exception ex)
                    {
                        MessageBox.Show(new Form { TopMost = true }, string.Format("The following error was encountered calculating risk on overlay {0}:\n{1}",
                            ol.Name, ex.Message),
                            GisLinkAddIn.AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        success = false;
                    }
                    finally
                    {
                        // The source list is emptied whether or not the formula succeeded.
                        _sis.EmptyList(originalList);
                    }
                }
            }

            return success;
        }

        /// <summary>
        /// Builds one nested Iif expression that scores an item of specificOverlay from the test
        /// rows. Each applicable row becomes "Iif(condition,score," and the chain ends in 0, so the
        /// first matching row wins. Example with a string column Name and rows "Oak" (score 2) and
        /// "Ash" (score 3): "Iif(Ltrim(Rtrim(Name))='Oak',2,Iif(Ltrim(Rtrim(Name))='Ash',3,0))". It
        /// returns "" when no row applies.
        /// </summary>
        private string attributeRiskPlusFormula(GisLinkAddIn.Overlay specificOverlay)
        {
            //only consider columns where the overlay matches the spec overlay. This means the should be replicated in the same overlay with consistent column indexes
            string returnFormula = "";
            List<int> specColIndexes = new List<int>(); //less iterative to always output in same order no matter how many applicable columns

            // colIndex counts every overlay row, including rows that are skipped, so the indexes
            // stay aligned with the item-grid columns.
            int colIndex = 0;
            foreach (DataGridViewRow row in dataGridViewOverlays.Rows)
            {
                if (row.Cells["Overlay"].Value != null && row.Cells["Attribute"].Value != null)
                {
                    if (((GisLinkAddIn.Overlay)row.Cells["Overlay"].Value).Equals(specificOverlay))
                    {
                        specColIndexes.Add(colIndex);
                    }
                }
                colIndex++;
            }
            int numItemRows = dataGridViewItemDataTests.RowCount;
            if (numItemRows > 0 && specColIndexes.Count > 0)
            {
                int totalApplicable = 0;
                StringBuilder sbAllSubRules = new StringBuilder();
                //OK at this point we know something is defined
                for (int i = 0; i < numItemRows; i++)
                {
                    bool hasValidScore = true;
                    double iifScore = 1;
                    // With relative values on, a row whose last cell is empty or not a number
                    // under the current culture is skipped. With relative values off, every rule
                    // scores 1.
                    if (checkBoxAttributeRiskPlusRelativeValues.Checked)
                    {
                        //check if this rule has valid risk value 
                        if (dataGridViewItemDataTests.Rows[i].Cells[dataGridViewItemDataTests.ColumnCount - 1].Value != null)
                        {
                            if (!double.TryParse(dataGridViewItemDataTests.Rows[i].Cells[dataGridViewItemDataTests.ColumnCount - 1].Value.ToString(), out iifScore))
                            {
                                hasValidScore = false;
                            }
                        }
                        else
                        {
                            hasValidScore = false;
                        }
                    }
                    if (hasValidScore)
                    {
                        // The flag is reused here to mean that at least one of this overlay's
                        // cells holds non-blank text. A row with only blanks adds no rule.
                        hasValidScore = false;
                        //are there any values defined that are NOT null strings
                        string[] matchValues = new string[specColIndexes.Count];
                        for (int j = 0; j < specColIndexes.Count; j++)
                        {
                            if (dataGridViewItemDataTests.Rows[i].Cells[specColIndexes[j]].Value != null)
                            {
                                string cellText = dataGridViewItemDataTests.Rows[i].Cells[specColIndexes[j]].Value.ToString();
                                if (!string.IsNullOrWhiteSpace(cellText))
                                {
                                    matchValues[j] = cellText;
                                    hasValidScore = true;
                                }
                                else
                                {
                                    matchValues[j] = "";
                                }
                            }
                            else
                            {
                                matchValues[j] = "";
                            }
                        }
                        if (hasValidScore)
                        {
                            bool looksLikeString = false;
                            // This records whether a condition was already written, so the next
                            // one is joined with " AND ".
                            bool addUpUnprecededSubrules = false;
                            bool matchesOperatorFormat = false;
                            //sbOneSubrule for building the subrule for a discrete value
                            StringBuilder sbOneSubrule = new StringBuilder("Iif(");
                            for (int j = 0; j < specColIndexes.Count; ++j)
                            {

                                if (!string.IsNullOrWhiteSpace(matchValues[j])) //ignore null strings
                                {
                                    GisLinkAddIn.SchemaColumn sc = (GisLinkAddIn.SchemaColumn)dataGridViewOverlays.Rows[specColIndexes[j]].Cells["Attribute"].Value;
                                    if (addUpUnprecededSubrules)
                                    {
                                        sbOneSubrule.Append(" AND ");
                                    }
                                    // The condition depends on two tests. A string column whose
                                    // value matches the operator format uses comparisonRule as it
                                    // is. A string column without one uses a trimmed equality or
                                    // LIKE. A numeric column uses comparisonRule, and a numeric
                                    // value that does not match the format adds no condition text.
                                    looksLikeString = looksLikeStringValue(sc.Formula);
                                    string comparisonRule = null;
                                    matchesOperatorFormat = looksLikeNumericComparison(sc.Formula, matchValues[j], out comparisonRule);


                                    if (looksLikeString & matchesOperatorFormat) //risk value param is string with operators, so use the comparison as is
                                    {
                                        sbOneSubrule.Append(comparisonRule);

                                    }
                                    else if (looksLikeString) //risk value param is string w/out operators 
                                    {
                                        sbOneSubrule.Append("Ltrim(Rtrim(");
                                        sbOneSubrule.Append(sc.Formula);
                                        sbOneSubrule.Append("))");
                                        //has sql wildcards
                                        if (Regex.Matches(matchValues[j], @"[\*%]").Count > 0)
                                        {
                                            sbOneSubrule.Append(" LIKE ");
                                        }
                                        else
                                        {
                                            sbOneSubrule.Append("=");
                                        }
                                        sbOneSubrule.Append("'");
                                        sbOneSubrule.Append(matchValues[j]);
                                        sbOneSubrule.Append("'");

                                    }
                                    else if (matchesOperatorFormat) //risk value param is numeric 
                                    {
                                        sbOneSubrule.Append(comparisonRule);
                                    }
                                    addUpUnprecededSubrules = true;
                                }
                            }
                            // Invariant culture writes a score of 2.5 as "2.5" in every locale,
                            // followed by the comma that starts the else branch.
                            sbOneSubrule.AppendFormat(System.Globalization.CultureInfo.InvariantCulture, ",{0},", iifScore);
                            sbAllSubRules.Append(sbOneSubrule.ToString());
                            totalApplicable++;
                        }
                    }
                }

                // The trailing 0 is the value when no rule matches, and one ")" is added for each
                // Iif opened. With two rules the expression ends in ",0))".
                sbAllSubRules.Append("0");
                for (int i = 0; i < totalApplicable; i++)
                {
                    sbAllSubRules.Append(")");
                }
                // When no row produced a rule, the "0" that was built is dropped and "" is
                // returned.
                if (totalApplicable > 0)
                {
                    returnFormula = sbAllSubRules.ToString();
                }
            }

            return returnFormula;
        }

        /// <summary>
        /// Sums two kinds of terms with " + ". First, for each of the spatial reference overlay's
        /// columns whose cell text equals _GeoValueText, it adds iif(Exists('f'), ((f) * score),0),
        /// using VAL(f) for string attributes. Second, it adds one CalcInterior(Overlay('name')
        /// ,'stub#',1) term for each overlay in dataOverlays. Example: attribute Pop with score 2
        /// and one overlay N give "iif(Exists('Pop'), ((Pop) * 2),0)  + CalcInterior(Overlay('N')
        /// ,'stub#',1)". With neither kind of term the result is "".
        /// </summary>
        private string attributeRiskPlusCollationFormula(List<GisLinkAddIn.Overlay> dataOverlays)
        {
            StringBuilder formula = new StringBuilder();
            List<int> results = new List<int>();
            // This needs a selected spatial reference overlay, because Equals is called on it for
            // every qualifying row.
            GisLinkAddIn.Overlay selectedOverlay = (GisLinkAddIn.Overlay)comboBoxSpatialReferenceOverlay.SelectedItem;

            //only consider columns where the overlay matches the spec overlay. This means they should be replicated in the same overlay with consistent column indexes
            int colIndex = 0;
            foreach (DataGridViewRow row in dataGridViewOverlays.Rows)
            {
                if (row.Cells["Overlay"].Value != null && row.Cells["Attribute"].Value != null)
                {
                    if (selectedOverlay.Equals((GisLinkAddIn.Overlay)row.Cells["Overlay"].Value))
                    {
                        results.Add(colIndex);
                    }
                }
                colIndex++;
            }
            if (results.Count > 0)
            {
                for (int i = 0; i < dataGridViewItemDataTests.RowCount; i++)
                {
                    StringBuilder rowFormula = new StringBuilder("");
                    bool hasValidScore = true;
                    double iifScore = 1;
                    // The relative-value rule is the same as in attributeRiskPlusFormula: an
                    // unparsable or empty score drops the row, and with relative values off the
                    // score is 1.
                    if (checkBoxAttributeRiskPlusRelativeValues.Checked)
                    {
                        //check if this rule has valid risk value 
                        if (dataGridViewItemDataTests.Rows[i].Cells[dataGridViewItemDataTests.ColumnCount - 1].Value != null)
                        {
                            if (!double.TryParse(dataGridViewItemDataTests.Rows[i].Cells[dataGridViewItemDataTests.ColumnCount - 1].Value.ToString(), out iifScore))
                            {
                                hasValidScore = false;
                            }
                        }
                        else
                        {
                            hasValidScore = false;
                        }
                    }
                    if (hasValidScore)
                    {
                        for (int j = 0; j < results.Count; j++)
                        {
                            // Only cells whose text exactly equals _GeoValueText count. For those,
                            // the attribute's own value becomes the quantity that is multiplied by
                            // the score.
                            if (dataGridViewItemDataTests.Rows[i].Cells[results[j]].Value != null && dataGridViewItemDataTests.Rows[i].Cells[results[j]].Value.ToString() == _GeoValueText)
                            {
                                GisLinkAddIn.SchemaColumn sc = (GisLinkAddIn.SchemaColumn)dataGridViewOverlays.Rows[results[j]].Cells["Attribute"].Value;
                                if (rowFormula.Length > 0)
                                {
                                    rowFormula.Append(" + ");
                                }
                                //we need to see if the attribute value is of string or numeric type & cast it accordingly
                                rowFormula.AppendFormat("iif(Exists('{0}'), ", sc.Formula);
                                // VAL turns a string-typed attribute into a number before it is
                                // multiplied.
                                if (looksLikeStringValue(sc.Formula))
                                {
                                    rowFormula.AppendFormat(System.Globalization.CultureInfo.InvariantCulture, "(VAL({0}) * {1})", sc.Formula, iifScore);
                                }
                                else
                                {
                                    rowFormula.AppendFormat(System.Globalization.CultureInfo.InvariantCulture, "(({0}) * {1})", sc.Formula, iifScore);
                                }
                                rowFormula.Append(",0) ");
                            }
                        }
                    }

                    // A row's terms are joined before the row is added, so rows without a
                    // qualifying cell leave no stray " + ".
                    if (rowFormula.Length > 0)
                    {
                        if (formula.Length > 0)
                        {
                            formula.Append(" + ");
                        }
                        formula.Append(rowFormula.ToString());
                    }
                }
            }

            //if any data overlays have defined a score column then collate this info
            foreach (GisLinkAddIn.Overlay dataOl in dataOverlays)
            {
                if (formula.Length > 0)
                {
                    formula.Append(" + ");
                }
                formula.AppendFormat("CalcInterior(Overlay('{0}') ,'{1}',1)",
                    dataOl.Name,
                    _columnNameStub + "#");
            }
            return formula.ToString();
        }

        /// <summary>
        /// Restores the quantity page from the profile. The overlay combo preselects the stored
        /// name, and the area and attribute combos select the stored text or -1 when it is not
        /// found. Any earlier output overlay is deleted, and Next is re-evaluated.
        /// </summary>
        private void wizardPageQuantityRisk_Initialize(object sender, WizardPageInitEventArgs e)
        {
            wizardControl1.Title = "Quantity-related risk";

            //populate dropdowns
            GisLinkAddIn.Utils.PopulateOverlaysCombo(_sis, comboBoxQuantityRiskOverlay, 0, _sis.GetProfileStr("riskMapping::QuantityRisk::DataOverlayName$", ""));

            //area & attribute dropdowns updated when overlay changes                
            comboBoxQuantityRiskArea.SelectedIndex = comboBoxQuantityRiskArea.FindStringExact(_sis.GetProfileStr("riskMapping::QuantityRisk::CalculationArea$", ""));
            comboBoxQuantityRiskAttribute.SelectedIndex = comboBoxQuantityRiskAttribute.FindStringExact(_sis.GetProfileStr("riskMapping::QuantityRisk::CalculationAttribute$", ""));

            //remove old output overlay
            DeleteNewOutputOverlay();

            //switch on/off Next button if complete or not 
            enablePageQuantityRiskMoveNext();
        }

        /// <summary>
        /// The combo text is saved rather than the index, and Initialize reads it back with
        /// FindStringExact.
        /// </summary>
        private void wizardPageQuantityRisk_Commit(object sender, WizardPageConfirmEventArgs e)
        {
            _sis.SetProfileStr("riskMapping::QuantityRisk::DataOverlayName$", comboBoxQuantityRiskOverlay.Text);
            _sis.SetProfileStr("riskMapping::QuantityRisk::CalculationArea$", comboBoxQuantityRiskArea.Text);
            _sis.SetProfileStr("riskMapping::QuantityRisk::CalculationAttribute$", comboBoxQuantityRiskAttribute.Text);
        }

        private void comboBoxQuantityRiskOverlay_SelectedIndexChanged(object sender, EventArgs e)
        {
            enablePageQuantityRiskMoveNext();
        }

        /// <summary>
        /// AllowNext starts false, so any path that fails a check leaves Next disabled. Next needs
        /// an overlay plus one of three things: count mode, area mode with an area chosen, or
        /// attribute mode with an attribute chosen.
        /// </summary>
        private void enablePageQuantityRiskMoveNext()
        {
            wizardPageQuantityRisk.AllowNext = false;
            if (comboBoxQuantityRiskOverlay.SelectedIndex != -1)
            {
                if (radioButtonQuantityRiskCount.Checked)
                {
                    wizardPageQuantityRisk.AllowNext = true;
                }
                else if (radioButtonQuantityRiskArea.Checked && comboBoxQuantityRiskArea.SelectedIndex != -1)
                {
                    wizardPageQuantityRisk.AllowNext = true;
                }
                else if (radioButtonQuantityRiskAttribute.Checked && comboBoxQuantityRiskAttribute.SelectedIndex != -1)
                {
                    wizardPageQuantityRisk.AllowNext = true;
                }
            }
        }

        /// <summary>
        /// Count mode integerises the bands and disables both combos. The area and attribute
        /// handlers clear _integeriseBands and enable only their own combo. These handlers set
        /// their state without testing Checked.
        /// </summary>
        private void radioButtonQuantityRiskCount_CheckedChanged(object sender, EventArgs e)
        {
            _integeriseBands = true;
            comboBoxQuantityRiskArea.Enabled = false;
            comboBoxQuantityRiskAttribute.Enabled = false;
            enablePageQuantityRiskMoveNext();
        }

        private void radioButtonQuantityRiskArea_CheckedChanged(object sender, EventArgs e)
        {
            _integeriseBands = false;
            comboBoxQuantityRiskArea.Enabled = true;
            comboBoxQuantityRiskAttribute.Enabled = false;
            enablePageQuantityRiskMoveNext();
        }

        private void radioButtonQuantityRiskAttribute_CheckedChanged(object sender, EventArgs e)
        {
            _integeriseBands = false;
            comboBoxQuantityRiskArea.Enabled = false;
            comboBoxQuantityRiskAttribute.Enabled = true;
            enablePageQuantityRiskMoveNext();
        }

        private void comboBoxQuantityRiskArea_SelectedIndexChanged(object sender, EventArgs e)
        {
            enablePageQuantityRiskMoveNext();
        }

        private void comboBoxQuantityRiskAttribute_SelectedIndexChanged(object sender, EventArgs e)
        {
            enablePageQuantityRiskMoveNext();
        }

        /// <summary>
        /// Restores the link-related page. The snap distance defaults to "100" and the density unit
        /// to "Mile" when nothing is stored. Then the old output overlay is removed and Next is
        /// re-evaluated.
        /// </summary>
        private void wizardPageLinkRelatedRisk_Initialize(object sender, WizardPageInitEventArgs e)
        {
            wizardControl1.Title = "Link-related risk";

            //populate dropdowns
            GisLinkAddIn.Utils.PopulateOverlaysCombo(_sis, comboBoxLinkRelatedRiskOverlay, 0, _sis.GetProfileStr("riskMapping::LinkRelatedRisk::DataOverlayName$", ""));
            textBoxLinkRelatedSnapDistance.Text = _sis.GetProfileStr("riskMapping::LinkRelatedRisk::MaximumSnapDistance$", "100");

            //need this for profiles
            comboBoxDensityReportUnit.SelectedIndex = comboBoxDensityReportUnit.FindStringExact(_sis.GetProfileStr("riskMapping::LinkRelatedRisk::Density::Unit$", "Mile"));

            //remove old output overlay
            DeleteNewOutputOverlay();

            //switch on/off Next button if complete or not 
            enablePageLinkRelatedRiskMoveNext();
        }

        /// <summary>
        /// The density class, subclass and unit are saved only while the density report is ticked.
        /// Committing this page always sets _integeriseBands to true.
        /// </summary>
        private void wizardPageLinkRelatedRisk_Commit(object sender, WizardPageConfirmEventArgs e)
        {
            _sis.SetProfileStr("riskMapping::LinkRelatedRisk::DataOverlayName$", comboBoxLinkRelatedRiskOverlay.Text);
            _sis.SetProfileStr("riskMapping::LinkRelatedRisk::MaximumSnapDistance$", textBoxLinkRelatedSnapDistance.Text);
            if (checkBoxLinkRelatedDensityReport.Checked)
            {
                _sis.SetProfileStr("riskMapping::LinkRelatedRisk::Density::Class$", comboBoxDensityReportClass.Text);
                _sis.SetProfileStr("riskMapping::LinkRelatedRisk::Density::SubClass$", comboBoxDensityReportSubclass.Text);
                _sis.SetProfileStr("riskMapping::LinkRelatedRisk::Density::Unit$", comboBoxDensityReportUnit.Text);
            }
            _integeriseBands = true;
        }

        /// <summary>
        /// Next needs an overlay and a snap distance that parses as a double; zero or a negative
        /// value is not rejected. With the density report on, it also needs subclass index &lt;= 0
        /// or class index other than 0. Examples: class 0 with subclass 2 keeps Next off, class 0
        /// with subclass 0 or -1 allows it, and class 1 with any subclass allows it.
        /// </summary>
        private void enablePageLinkRelatedRiskMoveNext()
        {
            wizardPageLinkRelatedRisk.AllowNext = false;
            if (comboBoxLinkRelatedRiskOverlay.SelectedIndex != -1)
            {
                double maxSnap = 0;
                if (double.TryParse(textBoxLinkRelatedSnapDistance.Text, out maxSnap))
                {
                    if (checkBoxLinkRelatedDensityReport.Checked)
                    {
                        if (comboBoxDensityReportSubclass.SelectedIndex <= 0 || comboBoxDensityReportClass.SelectedIndex != 0)
                        {
                            wizardPageLinkRelatedRisk.AllowNext = true;
                        }
                    }
                    else
                    {
                        wizardPageLinkRelatedRisk.AllowNext = true;
                    }
                }
            }
        }

        /// <summary>
        /// A change of overlay reselects the stored class and subclass by exact text, or -1 when
        /// the text is not found, and then re-checks Next.
        /// </summary>
        private void comboBoxLinkRelatedRiskOverlay_SelectedIndexChanged(object sender, EventArgs e)
        {
            //need to repopulate class/subclass
            comboBoxDensityReportClass.SelectedIndex = comboBoxDensityReportClass.FindStringExact(_sis.GetProfileStr("riskMapping::LinkRelatedRisk::Density::Class$", ""));
            comboBoxDensityReportSubclass.SelectedIndex = comboBoxDensityReportSubclass.FindStringExact(_sis.GetProfileStr("riskMapping::LinkRelatedRisk::Density::SubClass$", ""));

            enablePageLinkRelatedRiskMoveNext();
        }

        private void textBoxLinkRelatedSnapDistance_TextChanged(object sender, EventArgs e)
        {
            enablePageLinkRelatedRiskMoveNext();
        }

        private void comboBoxDensityReportClass_SelectedIndexChanged(object sender, EventArgs e)
        {
            enablePageLinkRelatedRiskMoveNext();
        }

        private void comboBoxDensityReportSubclass_SelectedIndexChanged(object sender, EventArgs e)
        {
            enablePageLinkRelatedRiskMoveNext();
        }

        /// <summary>
        /// The density label, unit, class and subclass controls follow the checkbox. The Next rule
        /// also depends on it, so it is re-evaluated.
        /// </summary>
        private void checkBoxLinkRelatedDensityReport_CheckedChanged(object sender, EventArgs e)
        {
            labelLinkRelatedClass.Enabled = checkBoxLinkRelatedDensityReport.Checked;
            labelLinkRelatedSubClass.Enabled = checkBoxLinkRelatedDensityReport.Checked;
            comboBoxDensityReportUnit.Enabled = checkBoxLinkRelatedDensityReport.Checked;
            comboBoxDensityReportClass.Enabled = checkBoxLinkRelatedDensityReport.Checked;
            comboBoxDensityReportSubclass.Enabled = checkBoxLinkRelatedDensityReport.Checked;

            enablePageLinkRelatedRiskMoveNext();
        }

        /// <summary>
        /// Restores the route-cost page. The snap distance defaults to "100". The journey-penalty
        /// combo is filled from whichever from-points overlay ended up selected, the routing
        /// options are loaded, the old output overlay is removed, and Next is re-checked.
        /// </summary>
        private void wizardPageRouteCost_Initialize(object sender, WizardPageInitEventArgs e)
        {
            wizardControl1.Title = "Route cost risk";

            //populate dropdowns
            textBoxRouteCostSnapDistance.Text = _sis.GetProfileStr("riskMapping::RouteCostRisk::MaximumSnapDistance$", "100");
            GisLinkAddIn.Utils.PopulateOverlaysCombo(_sis, comboBoxRouteCostFromPointsOverlay, 0, _sis.GetProfileStr("riskMapping::RouteCostRisk::FromPointsOverlayName$", ""));
            populateNumericAttributeCombo(
                (GisLinkAddIn.Overlay)comboBoxRouteCostFromPointsOverlay.SelectedItem,
                comboBoxJourneyPenaltyStart,
                _sis.GetProfileStr("riskMapping::RouteCostRisk::JourneyPenaltyStart$", ""),
                false, true);

            PopulateRoutingCombo(comboBoxRoutingExpressionSelection, textBoxRoutingExpression);

            //remove old output overlay
            DeleteNewOutputOverlay();

            //switch on/off Next button if complete or not 
            enablePageRoutecostMoveNext();
        }

        /// <summary>
        /// Lists one RoutingOption for each stored expression except the SHORTEST_OSRM mode. It
        /// adds an OSRM option when a database path is stored, and always ends with a PASTE option
        /// whose expression is empty. The option whose Mode equals the stored expression type is
        /// then selected.
        /// </summary>
        private void PopulateRoutingCombo(ComboBox Cb, TextBox Tb)
        {
            Cb.Items.Clear();
            foreach (DataRow dr in new Expressions(_sis).GetExpressions().Rows)
            {
                if (dr["Mode"].ToString() != "SHORTEST_OSRM")
                {
                    RoutingOption opt = new RoutingOption(dr["Mode"].ToString(), dr["Expression"].ToString(), dr["Description"].ToString());
                    Cb.Items.Add(opt);
                }
            }

            string dBpath = _sis.GetProfileStr("RoutingTools::Osrm::Database$", "");
            if (!string.IsNullOrWhiteSpace(dBpath))
            {
                // Doubled braces in the format string give literal braces, and backslashes are
                // doubled for the JSON text. For example, the path a\b becomes
                // {"OSRM":{"File":"a\\b"}}.
                RoutingOption Osrm = new RoutingOption("OSRM", string.Format("{{\"OSRM\":{{\"File\":\"{0}\"}}}}", dBpath.Replace(@"\", @"\\")), "OSRM route costs");
                Cb.Items.Add(Osrm);
            }

            RoutingOption customOption = new RoutingOption("PASTE", "", "Paste into box below");
            Cb.Items.Add(customOption);

            int iSelect = -1;
            string sSelect = _sis.GetProfileStr("riskMapping::RouteCostRisk::RoutingExpressionType$", "");
            if (sSelect != "")
            {
                for (int i = 0; i < Cb.Items.Count; i++)
                {
                    if (((RoutingOption)Cb.Items[i]).Mode == sSelect)
                    {
                        iSelect = i;
                        break;
                    }
                }
            }
            // The index stays -1, leaving nothing selected, when no type is stored or no option
            // has that Mode.
            Cb.SelectedIndex = iSelect;

            _sis.GetProfileStr("riskMapping::RouteCostRisk::RoutingExpression$", "");
        }

        /// <summary>
        /// The saved overlay name, point id and penalty are combo text, which Initialize and the
        /// overlay handler later match against the stored values.
        /// </summary>
        private void wizardPageRouteCost_Commit(object sender, WizardPageConfirmEventArgs e)
        {
            _sis.SetProfileStr("riskMapping::RouteCostRisk::MaximumSnapDistance$", textBoxRouteCostSnapDistance.Text);
            _sis.SetProfileStr("riskMapping::RouteCostRisk::RoutingExpression$", textBoxRoutingExpression.Text);
            _sis.SetProfileStr("riskMapping::RouteCostRisk::FromPointsOverlayName$", comboBoxRouteCostFromPointsOverlay.Text);
            _sis.SetProfileStr("riskMapping::RouteCostRisk::FromPointId$", comboBoxRouteCostFromPointId.Text);
            _sis.SetProfileStr("riskMapping::RouteCostRisk::JourneyPenaltyStart$", comboBoxJourneyPenaltyStart.Text);
        }

        /// <summary>
        /// Next needs a from-points overlay and non-blank expression text. A file name is required
        /// only when CSV export is ticked. When the snap box is visible, its value must parse and
        /// be greater than 0: "0" keeps Next off and "25" allows it. A hidden snap box skips that
        /// check.
        /// </summary>
        private void enablePageRoutecostMoveNext()
        {
            wizardPageRouteCost.AllowNext = false;
            if (comboBoxRouteCostFromPointsOverlay.SelectedIndex != -1 && !string.IsNullOrWhiteSpace(textBoxRoutingExpression.Text))
            {
                if (!checkBoxRoutecostCsvExport.Checked || (checkBoxRoutecostCsvExport.Checked && !string.IsNullOrWhiteSpace(textBoxRouteCostCsvFile.Text)))
                {
                    if (textBoxRouteCostSnapDistance.Visible)
                    {
                        double testSnap = 0;
                        if (double.TryParse(textBoxRouteCostSnapDistance.Text, out testSnap))
                        {
                            if (testSnap > 0)
                            {
                                wizardPageRouteCost.AllowNext = true;
                            }
                        }
                    }
                    else
                    {
                        wizardPageRouteCost.AllowNext = true;
                    }
                }
            }
        }

        private void comboBoxRoutecostNetworkOverlay_SelectedIndexChanged(object sender, EventArgs e)
        {
            enablePageRoutecostMoveNext();
        }

        private void textBoxRouteCostSnapDistance_TextChanged(object sender, EventArgs e)
        {
            enablePageRoutecostMoveNext();
        }

        private void comboBoxRouteCostFromPointId_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The CSV export group is enabled only when both the point-id combo and the
            // geography-unit combo have an entry beyond the first selected.
            groupBoxCsvExport.Enabled = comboBoxRouteCostFromPointId.SelectedIndex > 0 && comboBoxGeographyUnitIdentifier.SelectedIndex > 0;
        }

        /// <summary>
        /// Changing the overlay refills the point-id and journey-penalty combos from the new
        /// overlay's attributes, reselecting the stored profile values, and then re-checks Next.
        /// </summary>
        private void comboBoxRouteCostFromPointsOverlay_SelectedIndexChanged(object sender, EventArgs e)
        {
            string itemName = _sis.GetProfileStr("riskMapping::RouteCostRisk::FromPointId$", "");
            GisLinkAddIn.Overlay ol = (GisLinkAddIn.Overlay)comboBoxRouteCostFromPointsOverlay.SelectedItem;
            populateAttributeCombo(ol, comboBoxRouteCostFromPointId, itemName, true, true, false);

            populateNumericAttributeCombo(
                (GisLinkAddIn.Overlay)comboBoxRouteCostFromPointsOverlay.SelectedItem,
                comboBoxJourneyPenaltyStart,
                _sis.GetProfileStr("riskMapping::RouteCostRisk::JourneyPenaltyStart$", ""),
                false, true);

            enablePageRoutecostMoveNext();
        }

        private void textBoxRoutingExpression_TextChanged(object sender, EventArgs e)
        {
            enablePageRoutecostMoveNext();
        }

        private void checkBoxRoutecostCsvExport_CheckedChanged(object sender, EventArgs e)
        {
            // The CSV file box and browse button follow the checkbox. Ticking it makes a file name
            // part of the Next rule.
            textBoxRouteCostCsvFile.Enabled = checkBoxRoutecostCsvExport.Checked;
            buttonRoutecostBrowseCsv.Enabled = checkBoxRoutecostCsvExport.Checked;
            enablePageRoutecostMoveNext();
        }
    }
}

/*
 * Computes and displays risk figures for a mapping form by working on items in a GIS session
 * through `_sis`, where lists, cursors, filters and loci are named objects that stay in the
 * session between calls. It works out a per-reference-item sample standard deviation of weighted
 * life-risk values, and builds a density report database from a list's cursor. It can also export
 * overlay points to a GeoJSON file and import it into a new overlay, or snap data items to their
 * nearest link and count them per link. The theme grid is built from `_columnValues`, `_minValue`
 * and `_maxValue`, and `_populatingGrid` makes the cell-change handler ignore writes made while
 * the grid is filled. `snapDataToLinks` creates the "linksFilter" that `getIdOfNearestLink` scans
 * with, so that filter must exist before any nearest-link search.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Dynamic;
using System.Data;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.Data.Odbc;
using Talbenor.SIS.GisLink;
using Talbenor.SIS.GisLink.Library;
using TextBox = System.Windows.Forms.TextBox;
using GisLinkAddIn;

namespace riskModeller
{
    public partial class FormRiskMapping : Form
    {
        /// <summary>
        /// Builds one expression that adds the selected fatality, casualty and rescue properties,
        /// each multiplied by its text box value when its check box is ticked or by 1 otherwise. It
        /// then computes the sample standard deviation of that expression for the overlay items
        /// inside each reference item and stores it on the reference item. Example: item values 2,
        /// 4 and 6 give mean 4, squared deviations 4 + 0 + 4 = 8, 8 / (3 - 1) = 4, so the result is
        /// 2.
        /// </summary>
        private void calculateLifeRiskStandardDeviations()
        {
            // Calculate single weighted expression for each overlay.
            bool isComboFatalitySelected = this.comboBoxLifeRiskFatalities.SelectedIndex > 0;
            string fatalityMultiplier = "1";
            string exprFatality = null;
            if (isComboFatalitySelected)
            {
                if (checkBoxLifeRiskFatalities.Checked)
                {
                    // The multiplier text is pasted into the expression unparsed, so it must be
                    // valid in the GIS expression language.
                    fatalityMultiplier = textBoxLifeRiskFatalities.Text;
                }

                SchemaColumn schemaColFat = (SchemaColumn)comboBoxLifeRiskFatalities.SelectedItem;
                // The exists guard makes items that lack the property contribute 0; for a formula
                // P and multiplier 2 the term reads iif(exists('P'), P * 2,0).
                exprFatality = "iif(exists('"+schemaColFat.Formula+"'), "+schemaColFat.Formula+" * "+fatalityMultiplier+",0)";
            }

            bool isComboCasualtySelected = comboBoxLifeRiskCasualties.SelectedIndex > 0;
            string casualtyMultiplier = "1";
            string exprCasualty = null;
            if (isComboCasualtySelected)
            {
                if (checkBoxLifeRiskCasualties.Checked)
                {
                    casualtyMultiplier = textBoxLifeRiskCasualties.Text;
                }

                SchemaColumn schemaColCas = (SchemaColumn)comboBoxLifeRiskCasualties.SelectedItem;
                exprCasualty = "iif(exists('" + schemaColCas.Formula + "'), "+schemaColCas.Formula+" * "+casualtyMultiplier+",0)";
            }

            bool isComboRescueSelected = comboBoxLifeRiskRescues.SelectedIndex > 0;
            string rescueMultiplier = "1";
            string exprRescue = null;
            if (isComboRescueSelected)
            {
                if (checkBoxLifeRiskRescues.Checked)
                {
                    rescueMultiplier = textBoxLifeRiskRescues.Text;
                }

                SchemaColumn schemaColRes = (SchemaColumn)comboBoxLifeRiskRescues.SelectedItem;
                exprRescue = "iif(exists('" + schemaColRes.Formula + "'), "+schemaColRes.Formula+" * "+rescueMultiplier+",0)";
            }

            // " + " is only written between terms that are present, and when no combo has a
            // selection the overall expression is an empty string.
            StringBuilder overlayFormula = new StringBuilder();
            if (isComboFatalitySelected)
            {
                overlayFormula.Append(exprFatality);
            }

            if (isComboCasualtySelected)
            {
                if (overlayFormula.Length > 0)
                {
                    overlayFormula.Append(" + ");
                }
                overlayFormula.Append(exprCasualty);
            }

            if (isComboRescueSelected)
            {
                if (overlayFormula.Length > 0)
                {
                    overlayFormula.Append(" + ");
                }
                overlayFormula.Append(exprRescue);
            }

            string exprOverall = overlayFormula.ToString();

            // Both names stay empty when the overlay has no filter or locus (the Get call throws),
            // and the scan then runs without one.
            string filterName = "";
            string locusName = "";

            Overlay lifeRiskOverlay = (Overlay)comboBoxLifeRiskOverlay.SelectedItem;
            try
            {
                _sis.GetOverlayFilter(lifeRiskOverlay.OverlayNo, "dataOverlay.Filter");
                filterName = "dataOverlay.Filter";
            }
            catch
            {
            }
            try
            {
                _sis.GetOverlayLocus(lifeRiskOverlay.OverlayNo, "dataOverlay.Locus");
                locusName = "dataOverlay.Locus";
            }
            catch
            {
            }

            // "ReferenceItems" must already be filled before this runs, and each entry gets its
            // own locus and result.
            int totalRefItems = _sis.GetListSize("ReferenceItems");
            // For each reference item...
            for (int i = 0; i < totalRefItems; i++)
            {
                // Opening the list entry makes that reference item current, so both the locus
                // built from it and the SetFlt/RemoveAtt calls at position 0,0 act on it.
                _sis.OpenList("ReferenceItems", i);
                // If building the locus throws, the reference item is skipped and any earlier
                // value on it is left as it was.
                bool makeGeogUnit = true;
                try
                {
                    // The "GeographyUnit" locus is rebuilt under the same name for every reference
                    // item, then combined with the overlay's own locus.
                    _sis.CreateLocusFromItem("GeographyUnit", 2, 2);
                    _sis.CombineLocus("GeographyUnit", locusName, "GeographyUnit", 1);
                    _sis.ChangeLocusTestMode("GeographyUnit", 2, 2);
                }
                catch (Exception)
                {
                    makeGeogUnit = false;
                }

                if (makeGeogUnit)
                {
                    // Scan overlay, filtering to only return items that lie within the locus built for the reference item. exprOverall calculates only the weighted numbers.
                    int totalItems = _sis.ScanOverlay("itemsInGeogUnit", lifeRiskOverlay.OverlayNo, filterName, "GeographyUnit");
                    // There's a scenario where a reference item might be bigger than a population item so you could have a single point within a reference unit.
                    // If that's the case don't do stdev calc as there's no point (also stdev calc would crash)
                    if (totalItems > 1)
                    {
                        // _s.createListExpr() returns a list of possibly null values. If the value is null the list will have a Flt 0 inserted. Can't change formula to use exists()
                        // as this locks the overlay and it can't be scanned.
                        _sis.OpenListCursor("cursor", "itemsInGeogUnit", exprOverall);
                        // Values come back comma-joined in list order, with "null" written for
                        // each missing value.
                        string values = _sis.GetCursorValues("cursor", 0, 0, ",", "null");
                        _sis.CloseCursor("cursor");

                        string[] listValues = values.Split(',');
                        List<double> myList = new List<double>();
                        double sumValues = 0d;

                        // Null entries count as 0 and still count toward the mean and the divisor,
                        // so every scanned item weighs in.
                        for (int p = 0; p < totalItems; p++)
                        {
                            double val = 0d;
                            if (listValues[p] != "null")
                            {
                                val = double.Parse(listValues[p], System.Globalization.CultureInfo.InvariantCulture);
                            }
                            myList.Add(val);
                            sumValues += val;
                        }

                        // Calculate Mean
                        double meanValue = sumValues / totalItems;

                        // Calculate Sum of Mean minus each Value squared.
                        double vals = 0d;
                        foreach (double val in myList)
                        {
                            double result = (meanValue - val);
                            vals = vals + (result * result);
                        }

                        // The divisor is n - 1 (sample deviation), and the totalItems > 1 guard
                        // above keeps it from being zero.
                        double sampleStandardDeviation = Math.Sqrt(vals / (totalItems - 1));
                        // The result goes into a float property named after `_columnNameStub` with
                        // a '#' suffix.
                        _sis.SetFlt(0, 0, _columnNameStub + "#", sampleStandardDeviation);
                    }
                    else if (_sis.EvaluateInt(0, 0, string.Format("Exists('{0}')", _columnNameStub + "#")) != 0)
                    {
                        // With zero or one item in the unit, a value left from an earlier run is
                        // removed instead of being overwritten.
                        _sis.RemoveAtt(_columnNameStub + "#");
                    }
                    // The scan list is only emptied when the scan put items into it.
                    if (totalItems > 0)
                    {
                        _sis.EmptyList("itemsInGeogUnit");
                    }
                }
            }
            // Delete locus
            try
            {
                // One shared locus name is used in every pass, so it is deleted once after the
                // loop, and a failure here is ignored.
                _sis.DeleteNolObject(GisLinkAddIn.Utils.NolNumber(_sis, _sis.GetStr(2, 0, "_DefaultNol$")), "ALocus", "GeographyUnit");
            }
            catch
            {

            }
        }
        /// <summary>
        /// Runs only when the density report box is ticked. It reads length, risk and optional
        /// class and subclass columns for every item of `listName` into a new database inside one
        /// transaction, then opens a report form on that database.
        /// </summary>
        private void createDensityReport(string listName)
        {
            if (checkBoxLinkRelatedDensityReport.Checked)
            {
                // Subclass without class is refused because the cursor column order below assumes
                // the subclass is column 3, which only holds when a class column sits at index 2.
                if (comboBoxDensityReportClass.SelectedIndex <= 0 && comboBoxDensityReportSubclass.SelectedIndex > 0)
                {
                    MessageBox.Show(new Form() { TopMost = true }, "Can't have a subclass without a main class", AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return;
                }
                // Work out the columns we need for the cursor.

                string densityCategory = null;
                string densitySubcategory = null;
                // Cursor columns are tab-separated in a fixed order: 0 length, 1 risk (the stub
                // property), 2 class, 3 subclass.
                StringBuilder cursorColumns = new StringBuilder("_length#");
                cursorColumns.AppendFormat("\t{0}#", _columnNameStub);

                if (comboBoxDensityReportClass.SelectedIndex > 0)
                {
                    SchemaColumn schema = (SchemaColumn)comboBoxDensityReportClass.SelectedItem;
                    cursorColumns.AppendFormat("\t{0}", schema.Formula);
                    densityCategory = schema.Description;
                }
                if (comboBoxDensityReportSubclass.SelectedIndex > 0)
                {
                    SchemaColumn schema = (SchemaColumn)comboBoxDensityReportSubclass.SelectedItem;
                    cursorColumns.AppendFormat("\t{0}", schema.Formula);
                    densitySubcategory = schema.Description;
                }

                _formProgress.Message = "Gathering density data";

                int progress = 0;
                _formProgress.progress = progress;
                _sis.OpenListCursor("densityCursor", listName, cursorColumns.ToString());
                // The database name is built from the local date and time down to the second, with
                // two-digit padded parts.
                DensityReportDatabase db = new DensityReportDatabase(string.Format("Density_{0}_{1:00}_{2:00}_{3:00}_{4:00}_{5:00}", DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, DateTime.Now.Hour, DateTime.Now.Minute, DateTime.Now.Second));
                db.Open();
                db.BeginTransaction();
                try
                {
                    // Each GetCursorValues call reads one column to the end of the cursor, so the
                    // cursor is rewound before every following column.
                    string lengths = _sis.GetCursorValues("densityCursor", 0, 0, "\t", "null");
                    _sis.MoveCursorToBegin("densityCursor");
                    string risks = _sis.GetCursorValues("densityCursor", 1, 0, "\t", "null");
                    string categories = "";
                    if (densityCategory != null)
                    {
                        _sis.MoveCursorToBegin("densityCursor");
                        categories = _sis.GetCursorValues("densityCursor", 2, 0, "\t", "null");
                    }
                    string subcategories = "";
                    if (densitySubcategory != null)
                    {
                        _sis.MoveCursorToBegin("densityCursor");
                        subcategories = _sis.GetCursorValues("densityCursor", 3, 0, "\t", "null");
                    }
                    string[] lengthsArray = lengths.Split('\t');
                    string[] risksArray = risks.Split('\t');
                    string[] categoryArray = categories.Split('\t');
                    string[] subcategoryArray = subcategories.Split('\t');
                    string thisCategory = "";
                    string thisSubcategory = "";

                    // Arrays are indexed by list position, and when no class or subclass is chosen
                    // their values stay "".
                    int items = _sis.GetListSize(listName);
                    for (int i = 0; i < items; i++)
                    {
                        if (densityCategory != null)
                        {
                            thisCategory = categoryArray[i];
                        }
                        if (densitySubcategory != null)
                        {
                            thisSubcategory = subcategoryArray[i];
                        }
                        // Risk values must parse as integers and lengths as doubles under the
                        // current culture, or the exception ends the loop and the transaction is
                        // rolled back.
                        db.InsertLinkSnapRecord(thisCategory, thisSubcategory, int.Parse(risksArray[i]), double.Parse(lengthsArray[i]));

                        // `progress` moves up by one when the percent done passes it; with 200
                        // items, i = 1 gives 0.5 > 0 and updates.
                        if (((double)i / (double)items) * 100d > progress)
                        {
                            _formProgress.progress = progress++;
                        }
                    }
                    // The commit only happens if every row was inserted; any exception rolls back
                    // everything written in this run.
                    db.CommitTransaction();
                }
                catch (Exception ex)
                {
                    MessageBox.Show(new Form() { TopMost = true }, String.Format("Error getting density data:\n{0}", ex.Message), AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Error);

                    db.RollbackTransaction();
                }
                finally
                {
                    // The cursor is closed whether the reads succeeded or not, so the same cursor
                    // name can be opened again later.
                    _sis.CloseCursor("densityCursor");
                }

                // The database is closed and the report shown even after a rollback.
                db.Close();
                FormDensityReport DensityRpt = new FormDensityReport(db, densityCategory, densitySubcategory, comboBoxDensityReportUnit.Text) { TopMost = true, StartPosition = FormStartPosition.CenterParent };
                DensityRpt.Show();
            }
        }

        /// <summary>
        /// Scans the overlay for non-empty items, applying the overlay's own filter and locus. It
        /// writes each item as a GeoJSON point with OriginalId, GeogId and Penalty properties and
        /// imports the file into the overlay number read from `_nOverlay&amp;`. Returns that
        /// overlay number, or -1 when no items were found or the import failed.
        /// </summary>
        private int createOverlayForMultiroute(int overlayNo, string idProperty, string penaltyProperty)
        {
            int result = -1;
            // Class tree filter that includes Item and excludes Empty.
            _sis.CreateClassTreeFilter("NotEmptyFilter", "+Item -Empty");

            string locusNameToCombineWith = "";
            string filterNameToCombineWith = "";

            try
            {
                _sis.GetOverlayFilter(overlayNo, "tempFilter");

                filterNameToCombineWith = "tempFilter";
            }
            catch
            {
            }
            try
            {
                _sis.GetOverlayLocus(overlayNo, "tempLocus");
                locusNameToCombineWith = "tempLocus";
            }
            catch
            {
            }

            // The overlay filter, if any, is combined into "NotEmptyFilter" so both rules apply
            // during the scan.
            _sis.CombineFilter("NotEmptyFilter", "NotEmptyFilter", filterNameToCombineWith, 1);

            int itemsAdded = _sis.ScanOverlay("Items", overlayNo, "NotEmptyFilter", locusNameToCombineWith);
            if (itemsAdded > 0)
            {
                OutputFile entryFile = new OutputFile("points.json");
                // Braces are doubled because String.Format would otherwise read them as
                // placeholders; the CRS name carries the session's `_epsg&` code.
                entryFile.Write(String.Format("{{\"type\": \"FeatureCollection\",\"crs\":{{\"type\":\"name\",\"properties\":{{\"name\":\"EPSG:{0}\"}}}},\"features\":[", _sis.GetInt(4, 0, "_epsg&")));
                bool bFirst = true;

                for (int i = 0; i < itemsAdded; i++)
                {
                    _sis.OpenList("Items", i);
                    // Uses the centroid when the item has one, otherwise its origin.
                    double x = _sis.EvaluateFlt(0, 0, "iif(exists('_centroidx#'),_centroidx#,_ox#)");
                    double y = _sis.EvaluateFlt(0, 0, "iif(exists('_centroidy#'),_centroidy#,_oy#)");

                    int id = _sis.GetInt(0, 0, "_id&");

                    string poiId = "";

                    // Empty string when `idProperty` is blank or the current item lacks it.
                    poiId = GetIdFromCurrentItem(idProperty);

                    double penalty = 0;
                    if (!string.IsNullOrWhiteSpace(penaltyProperty))
                    {

                        // Penalty is 0 when no penalty property is given or the item does not have
                        // it.
                        penalty = System.Convert.ToDouble(_sis.Evaluate(0, 0, String.Format("Iif(Exists('{0}'),{0} ,0)", penaltyProperty)));
                    }

                    // A comma goes before every feature except the first, keeping the JSON array
                    // valid.
                    if (!bFirst)
                    {
                        entryFile.Write(",");
                    }
                    bFirst = false;
                    // Values are formatted with the invariant culture, so the JSON numbers keep
                    // a dot. OriginalId holds the internal _id and GeogId holds the chosen
                    // property.
                    entryFile.Write(String.Format(System.Globalization.CultureInfo.InvariantCulture, "{{\"type\":\"Feature\",\"geometry\":{{\"type\":\"Point\",\"coordinates\":[{0},{1}]}},\"properties\":{{\"OriginalId\":\"{2}\",\"GeogId\":\"{3}\",\"Penalty\":\"{4}\"}}}}", x, y, id,poiId, penalty));
                }
                // Closes the features array and the FeatureCollection object.
                entryFile.Write("]}");
                entryFile.Close();

                // The item list is emptied before the import, so the session list is cleared
                // whether the import succeeds or not.
                _sis.EmptyList("Items");

                int overlayToRecieveItems = _sis.GetInt(4, 0, "_nOverlay&");
                try
                {
                    // The temp file is only deleted after a successful import; on failure it stays
                    // and the method returns -1.
                    _sis.ImportDataset(entryFile.FullFilePath, overlayToRecieveItems);

                    result = overlayToRecieveItems;

                    // Get rid of the temporary file
                    entryFile.Delete();
                }
                catch (Exception ex)
                {
                    MessageBox.Show(new Form() { TopMost = true }, string.Format("Unable to load json file: {0}", ex.Message), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }

            // Delete filters and locai we used
            _sis.DeleteNolObject(GisLinkAddIn.Utils.NolNumber(_sis, _sis.GetStr(2, 0, "_DefaultNol$")), "AFilter", "NotEmptyFilter");
            // Only the filter and locus that were actually obtained above are deleted;
            // "NotEmptyFilter" always exists, so it is deleted without a check.
            if (filterNameToCombineWith != "")
            {
                _sis.DeleteNolObject(GisLinkAddIn.Utils.NolNumber(_sis, _sis.GetStr(2, 0, "_DefaultNol$")), "AFilter", filterNameToCombineWith);
            }
            if (locusNameToCombineWith != "")
            {
                _sis.DeleteNolObject(GisLinkAddIn.Utils.NolNumber(_sis, _sis.GetStr(2, 0, "_DefaultNol$")), "ALocus", locusNameToCombineWith);
            }

            return result;
        }

        /// <summary>
        /// Reads a property of the current item as text, returning "" when the name is blank or the
        /// item does not have the property.
        /// </summary>
        private string GetIdFromCurrentItem(string IdProperty)
        {
            string result = "";

            if (!string.IsNullOrWhiteSpace(IdProperty))
            {
                // Evaluating exists first keeps the read from touching a property the item lacks.
                if (_sis.EvaluateStr(0,0, string.Format("iif(exists('{0}'),'T','F')",IdProperty))=="T")
                {
                    result = _sis.Evaluate(0, 0, IdProperty).ToString();
                }
            }

            return result;
        }
        /// <summary>
        /// Returns the selected column's formula, or "" when nothing is selected; unlike the
        /// life-risk combos, index 0 counts as a selection here.
        /// </summary>
        private string propertyFormula(ComboBox cb)
        {
            string s = "";
            if (cb.SelectedIndex != -1)
            {
                s = ((SchemaColumn)cb.SelectedItem).Formula;
            }
            return s;
        }
        /// <summary>
        /// Spaces become underscores, so "Road Length" gives "Road_Length"; returns "" when nothing
        /// is selected.
        /// </summary>
        private string propertyDescriptionString(ComboBox cb)
        {
            string s = "";
            if (cb.SelectedIndex != -1)
            {
                s = ((SchemaColumn)cb.SelectedItem).Description.Replace(" ", "_");
            }
            return s;
        }
        /// <summary>
        /// Sets the stub '#' value of every link in the output overlay to 0. It then snaps each
        /// item of the link-related data overlay to its nearest link within the snap distance and
        /// writes the number of items snapped to each link. Links that no item snapped to keep the
        /// value 0.
        /// </summary>
        private void snapDataToLinks()
        {
            // This "linksFilter" name is also used by `getIdOfNearestLink`, so it must be created
            // before any nearest-link search.
            _sis.CreateClassTreeFilter("linksFilter", "-Item +Link");
            if (_sis.ScanOverlay("linkItems", _outputOverlay, "linksFilter", "") > 0)
            {
                // Iterate over the data overlay...
                string msg = _formProgress.Message;
                _formProgress.Message = "Initialising link values";
                // Every link is set to 0 first, so counts from a previous run do not remain on
                // links that get no snaps now.
                _sis.SetListFlt("linkItems", string.Format("{0}#", _columnNameStub), 0);
                _sis.EmptyList("linkItems");

                _formProgress.Message = msg;

                if (_overlayFilter != "")
                {
                    // The output overlay's filter is merged into "linksFilter" after the reset, so
                    // the reset covered all links while snapping only uses links that pass the
                    // filter.
                    _sis.CombineFilter("linksFilter", "linksFilter", _overlayFilter, 1);
                }
                string dataItems = getListOfItemsInDataOverlay(RiskType.LinkRelatedRisk);
                if (dataItems != null)
                {
                    // We'll keep track of the link ids that are snapped to and the count with a dictionary
                    Dictionary<int, int> _snapCounts = new Dictionary<int, int>();

                    // Snap in increments of X parameter
                    double snapDistance = double.Parse(textBoxLinkRelatedSnapDistance.Text);
                    int itemAmount = _sis.GetListSize(dataItems);
                    int fraction = 0;
                    for (int i = 0; i < itemAmount; i++)
                    {
                        _sis.OpenList(dataItems, i);
                        double x = _sis.EvaluateFlt(0, 0, "iif(exists('_centroidx#'),_centroidx#,_ox#)");
                        double y = _sis.EvaluateFlt(0, 0, "iif(exists('_centroidy#'),_centroidy#,_oy#)");
                        int id = _sis.GetInt(0, 0, "_id&");
                        // `fraction` moves up by one whenever the percent done passes it.
                        if (((double)i / (double)itemAmount) * 100 > fraction)
                        {
                            _formProgress.progress = fraction++;
                        }
                        // -1 means no link was found within the snap distance, and that item is
                        // not counted.
                        int linkId = getIdOfNearestLink(x, y, snapDistance);
                        if (linkId != -1)
                        {
                            // Count it
                            int count = 0;
                            // Tally per link id; three items snapped to one link leave 3 in the
                            // dictionary for it.
                            if (_snapCounts.TryGetValue(linkId, out count))
                            {
                                // There's an existing entry already
                                count++;
                                _snapCounts[linkId] = count;
                            }
                            else
                            {
                                _snapCounts.Add(linkId, 1);
                            }
                        }
                    }
                    // This empty list lets the density graph work.
                    _sis.EmptyList(dataItems);

                    // "snapLocus" is rebuilt inside `getIdOfNearestLink` for every search, so it
                    // is deleted once after all items are done.
                    _sis.DeleteNolObject(GisLinkAddIn.Utils.NolNumber(_sis, _sis.GetStr(2, 0, "_DefaultNol$")), "ALocus", "snapLocus");
                    // Changing default overlay to that of the output one. The link ids match up to what is in the output overlay, not the selected network overlay.
                    _sis.SetInt(4, 0, "_nDefaultOverlay&", _outputOverlay);
                    // Apply the counts to the links
                    foreach (KeyValuePair<int, int> k in _snapCounts)
                    {
                        // Each link is opened by id, given its count, and saved with UpdateItem;
                        // without UpdateItem the new value would not be stored on the item.
                        _sis.OpenItem(k.Key);
                        _sis.SetFlt(0, 0, string.Format("{0}#", _columnNameStub), k.Value);

                        _sis.UpdateItem();
                    }
                }
                else
                {
                    MessageBox.Show(new Form() { TopMost = true }, "There are no items to snap to the network", AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    // Returns early when the data overlay gave no items, so link values stay at
                    // the 0 set above.
                    return;
                }
            }
            else
            {
                MessageBox.Show(new Form() { TopMost = true }, "There are no links to snap data to", AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }
        /// <summary>
        /// Gets the id of the nearest link from these co-ords within a search radius.
        /// On success returns the links id. On failure returns -1
        /// </summary>
        /// <param name="x">x ordinate</param>
        /// <param name="y">y ordinate</param>
        /// <param name="radius">search radius</param>
        /// <returns></returns>
        private int getIdOfNearestLink(double x, double y, double radius)
        {
            // Stays -1 unless some search ring finds a link whose closest point could be read.
            int id = -1;
            // Start at a small radius and add increment to it. If nothing found return -1
            int i = 0;
            double startRadius = 50d;
            double incRadius = 10d;
            double currentRadius = 0d;
            // Search radii run 10, 60, 110 and so on, each capped at `radius`; for radius 75 the
            // searches are 10, 60 and 75, then 110 > 75 ends the loop.
            while (currentRadius <= radius)
            {
                currentRadius = incRadius + ((double)i * startRadius);
                double searchRadius = currentRadius;
                if (searchRadius > radius)
                {
                    searchRadius = radius;
                }

                // The circle locus is recreated under the same name on each pass, then limited by
                // `_overlayLocus` when one is set.
                _sis.CreateCircleLocus("snapLocus", x, y, searchRadius);
                if (_overlayLocus != "")
                {
                    _sis.CombineLocus("snapLocus", "snapLocus", _overlayLocus, 1);
                }
                _sis.ChangeLocusTestMode("snapLocus", 2, 2);

                // Only links that pass "linksFilter" are scanned, and only those in the output
                // overlay.
                int itemAmount = _sis.ScanOverlay("links", _outputOverlay, "linksFilter", "snapLocus");
                if (itemAmount > 0)
                {
                    int shortestDistanceLinkId = -1;
                    double shortestDistance = Double.MaxValue;

                    // We've got some links in a radius, work out which is nearest
                    for (int c = 0; c < itemAmount; c++)
                    {
                        // Find the closest point to the link, so we've a start/end value.
                        _sis.OpenList("links", c);
                        try
                        {
                            // Gets the link's closest point within the current radius; an
                            // exception skips just that link.
                            string linkPt = _sis.GetClosestPt(x, y, searchRadius);
                            double linkX = 0d;
                            double linkY = 0d;
                            if (GisLinkAddIn.Utils.SplitPos(_sis, linkPt, out linkX, out linkY))
                            {
                                double dist = GisLinkAddIn.Utils.GetDistanceBetween2Points(x, y, linkX, linkY);
                                // Strict less-than means that when two links are equally close,
                                // the first one scanned is kept.
                                if (dist < shortestDistance)
                                {
                                    shortestDistanceLinkId = _sis.GetInt(0, 0, "_id&");
                                    shortestDistance = dist;
                                }
                            }

                        }
                        catch
                        {
                            // Distance apparently too far away, ignore this one.
                        }
                    }

                    // Empty items that are no longer needed
                    _sis.EmptyList("links");
                    // Have we a result?
                    if (shortestDistanceLinkId != -1)
                    {
                        id = shortestDistanceLinkId;
                        // Stops at the smallest ring that holds a usable link, so a link in a
                        // larger ring is never preferred.
                        break;
                    }
                }
                i++;
            }
            return id;
        }
        /// <summary>
        /// Gets all items within the desired overlay. Builds a list of items taking into account filter and locus of selected overlay.
        /// If there are no items null is returned.
        /// </summary>
        /// <param name="riskType">risk type</param>
        /// <param name="specificOverlay">Optional If passed in it will use this in prostedenance of the one selected in the comboOverlay box. This allows for instances where
        /// one of these forms wants to use items from an overlay that might subsequently be deleted. E.G. In dynamically calculating linkattribute risk again, the first time the
        /// user opens the form they will choose an overlay and the form will place items into a list. If they tweak their settings and click the going live button it will
        /// delete the overlay and recalculate it. This calculation needs to use the original overlay which now no longer exists.</param>
        /// <returns></returns>
        private string getListOfItemsInDataOverlay(RiskType riskType, Overlay specificOverlay = null)
        {
            // Returns "dataOverlayItems" when the scan found items, otherwise null.
            string listName = null;

            Overlay dataOverlay = null;
            string locus = "";
            string refArea = null;

            // Work out the overlay we're going to use. Then build a temporary locus or use the reference area to limit the items only to only what exists in them
            double x1 = 0d;
            double y1 = 0d;
            double x2 = 0d;
            double y2 = 0d;
            switch (riskType)
            {
                case RiskType.LinkRelatedRisk:
                    dataOverlay = (Overlay)comboBoxLinkRelatedRiskOverlay.SelectedItem;
                    break;
                case RiskType.AttributeRisk: // International
                    dataOverlay = (Overlay)comboBoxAttributeRiskOverlay.SelectedItem;
                    // For attribute risk, the locus is the bounding rectangle of all reference
                    // items, not their actual shapes.
                    refArea = _sis.GetListExtent("ReferenceItems");
                    GisLinkAddIn.Utils.SplitExtent(_sis, refArea, out x1, out y1, out x2, out y2);
                    _sis.CreateRectLocus("ReferenceLocus", x1, y1, x2, y2);
                    _sis.ChangeLocusTestMode("ReferenceLocus", 2, 2);
                    locus = "ReferenceLocus";
                    break;
                case RiskType.AttributeRiskPlus: // International
                    if (specificOverlay == null)
                    {
                        // `AttributeRiskPlus` requires the caller to pass the overlay.
                        throw new Exception("Specific overlay argument is null");
                    }
                    dataOverlay = specificOverlay;
                    refArea = _sis.GetListExtent("ReferenceItems");
                    GisLinkAddIn.Utils.SplitExtent(_sis, refArea, out x1, out y1, out x2, out y2);
                    _sis.CreateRectLocus("ReferenceLocus", x1, y1, x2, y2);
                    _sis.ChangeLocusTestMode("ReferenceLocus", 2, 2);
                    locus = "ReferenceLocus";
                    break;
                default:
                    MessageBox.Show(new Form() { TopMost = true }, "getListOfItemsInDataOverlay() not implemented", AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    break;

            }
            string filter = "";
            string overlayLocus = "";
            try
            {
                // Exceptions mean the overlay has no filter or locus, and the matching name then
                // stays "".
                _sis.GetOverlayFilter(dataOverlay.OverlayNo, "dataOverlay.Filter");
                filter = "dataOverlay.Filter";
            }
            catch
            {
            }
            try
            {
                _sis.GetOverlayLocus(dataOverlay.OverlayNo, "dataOverlay.Locus");
                overlayLocus = "dataOverlay.Locus";
            }
            catch
            {
            }
            string intermediateList = "dataOverlayItems";

            // No overlay locus: the reference locus is used alone. Both present: the reference
            // locus is combined into the overlay locus. Only an overlay locus: it is used as it
            // stands.
            if (overlayLocus == "" && locus != "")
            {
                overlayLocus = locus;
            }
            else if (overlayLocus != "" && locus != "")
            {
                _sis.CombineLocus(overlayLocus, overlayLocus, locus, 1);
            }
            // The list name is fixed, so later callers read and empty the same session list.
            int totalItems = _sis.ScanOverlay(intermediateList, dataOverlay.OverlayNo, filter, overlayLocus);
            if (totalItems > 0)
            {
                listName = intermediateList;
            }

            return listName;
        }

        /// <summary>
        /// Reads one property of every item in the list into a one-column double table, skipping
        /// nulls, and returns the smallest and largest values through min and max. If every value
        /// is null the table is empty and min stays double.MaxValue and max double.MinValue.
        /// </summary>
        private DataTable getColumnValues(string listName, string propertyName, out double min, out double max)
        {
            DataTable result = null;

            min = 0;
            max = 0;
            // The shared "cursor" name is closed before returning, so other methods can open it
            // again.
            _sis.OpenListCursor("cursor", listName, propertyName);
            string concatvalues = _sis.GetCursorValues("cursor", 0, 0, ",", "null");
            _sis.CloseCursor("cursor");

            string[] values = concatvalues.Split(',');

            result = new DataTable("values");
            DataColumn valueColumn = new DataColumn("value", typeof(double));
            result.Columns.Add(valueColumn);

            min = double.MaxValue;
            max = double.MinValue;
            for (int i = 0; i <= values.GetUpperBound(0); i++)
            {
                if (values[i] != "null")
                {
                    // Parsed with the invariant culture, so values must use a dot as the decimal
                    // separator.
                    double d = double.Parse(values[i], System.Globalization.CultureInfo.InvariantCulture);
                    if (d < min)
                    {
                        min = d;
                    }
                    if (d > max)
                    {
                        max = d;
                    }

                    result.Rows.Add(new object[] { d });
                }
            }
            return result;
        }
        /// <summary>
        /// populates grid with colour bands, value min seletion and item counts per band.
        /// </summary>
        private void setUpThemeGrid()
        {
            // `_populatingGrid` stays true until the end, so the cell-change handler ignores the
            // cell writes below.
            _jsonString = null;
            _populatingGrid = true;
            buttonSaveQuery.Enabled = false;
            dataGridViewTheme.Rows.Clear();

            if (_columnValues != null)
            {
                // Percentiles are computed first because the band counts further down read the
                // "percentile" column.
                if (comboBoxDivisions.SelectedItem.ToString() == "Percentiles")
                {
                    CalculatePercentiles();
                }

                _limitDecimalPlaces = _sis.GetProfileStr("riskMapping::Theme::LimitDecimalPlaces$", "no") == "yes";
                int dp = 0;
                int.TryParse(_sis.GetProfileStr("riskMapping::Theme::LimitDecimalPlacesTo$", ""), out dp);

                // `dpMultiplier` is 10 to the power of dp; dp 2 gives 100, and a missing or
                // unparsable setting gives dp 0 and a multiplier of 1.
                int dpMultiplier = 1;
                for (int i = 0; i < dp; i++)
                {
                    dpMultiplier *= 10;
                }

                if (comboBoxThemes.SelectedIndex != -1)
                {
                    themeDefinition theme = (themeDefinition)comboBoxThemes.SelectedItem;

                    double minValue = _minValue;
                    // Working on a copy keeps the zero-row deletions out of `_columnValues`.
                    DataTable workingData = _columnValues.Copy();

                    if (checkBoxIgnoreZeroValues.Checked)
                    {
                        minValue = double.MaxValue;
                        // Goes backwards so deleting rows does not shift the rows still to visit.
                        // With dp 2, a value of 0.004 truncates to 0 and is dropped, and the
                        // minimum is taken from the kept values.
                        for (int a = workingData.Rows.Count - 1; a >= 0; a--)
                        {
                            double valueData = (double)workingData.Rows[a]["value"];

                            if (_limitDecimalPlaces)
                            {
                                valueData = Math.Truncate(valueData * dpMultiplier) / dpMultiplier;
                            }

                            if (valueData == 0)
                            {
                                workingData.Rows[a].Delete();
                            }
                            else
                            {
                                if (valueData < minValue)
                                {
                                    minValue = valueData;
                                }
                            }
                        }
                    }
                    if (workingData.Rows.Count > 0)
                    {



                        // There is one more edge than there are colours, and band b covers values
                        // from bands[b] up to but not including bands[b + 1].
                        double[] bands = new double[theme.Colours.Count + 1];
                        double[] totalsPerBand = new double[theme.Colours.Count];

                        bands[0] = minValue;
                        if (_integeriseBands)
                        {
                            bands[0] = Math.Floor(minValue);
                        }

                        // The top edge is `_maxValue + 1` so the largest value still falls inside
                        // the last half-open band; a max of 9 gives 10 as the top edge.
                        bands[theme.Colours.Count] = _maxValue + 1;

                        DataTable ascendedTable = null;

                        if (comboBoxDivisions.SelectedItem.ToString() == "Equal Count")
                        {
                            ascendedTable = new DataView(workingData) { Sort = "value ASC" }.ToTable();
                        }

                        // Whole-number equal-count bands are only used for life risk and
                        // link-related risk.
                        if ((_formMode == RiskType.LifeRisk && _integeriseBands && comboBoxDivisions.SelectedItem.ToString() == "Equal Count") ||
                            (_formMode == RiskType.LinkRelatedRisk && _integeriseBands && comboBoxDivisions.SelectedItem.ToString() == "Equal Count"))
                        {
                            workOutIntegerBands(ascendedTable, theme.Colours.Count, ref bands);
                        }
                        else
                        {
                            if (comboBoxDivisions.SelectedItem.ToString() == "Equal Range")
                            {
                                for (int b = 1; b < theme.Colours.Count; b++)
                                {
                                    // Example: min 0, max 100 and 4 colours give inner edges 25,
                                    // 50 and 75.
                                    bands[b] = bands[0] + ((_maxValue - minValue) / theme.Colours.Count) * b;
                                }
                            }
                            else if (comboBoxDivisions.SelectedItem.ToString() == "Equal Count")
                            {
                                workOutDoubleBands(ascendedTable, theme.Colours.Count, ref bands);
                            }
                            else if (comboBoxDivisions.SelectedItem.ToString() == "Percentiles")
                            {
                                GetPercentileBands(theme.Colours.Count, ref bands);
                            }
                            else
                            {
                                MessageBox.Show(new Form() { TopMost = true }, "Theme ranges not set up", AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Error);
                            }

                            if (_integeriseBands)
                            {
                                // Inner edges are floored; the lowest edge was already floored
                                // above and the top edge is left as it is.
                                if (comboBoxDivisions.SelectedItem.ToString() == "Equal Count" || comboBoxDivisions.SelectedItem.ToString() == "Equal Range")
                                {
                                    for (int b = 1; b < theme.Colours.Count; b++)
                                    {
                                        bands[b] = Math.Floor(bands[b]);
                                    }
                                }
                            }
                        }

                        if (_limitDecimalPlaces && !_integeriseBands)
                        {
                            if (int.TryParse(_sis.GetProfileStr("riskMapping::Theme::LimitDecimalPlacesTo$", ""), out dp))
                            {
                                // The loop stops before the top edge, so the `_maxValue + 1` bound
                                // is never truncated.
                                for (int i = 0; i < theme.Colours.Count; i++)
                                {
                                    bands[i] = Math.Truncate(bands[i] * dpMultiplier) / dpMultiplier;
                                }
                            }
                        }

                        for (int b = 0; b < theme.Colours.Count; b++)
                        {
                            if (comboBoxDivisions.SelectedItem.ToString() == "Equal Range" || comboBoxDivisions.SelectedItem.ToString() == "Equal Count")
                            {
                                // Edges are written into the filter text with the invariant culture,
                                // as the filter's numbers need a dot.
                                DataRow[] rows = workingData.Select(string.Format(System.Globalization.CultureInfo.InvariantCulture, "value >= {0} AND value < {1}", bands[b], bands[b + 1]));
                                // Counts use the same half-open ranges as the edges, so each value
                                // is counted in exactly one band between bands[0] and the top
                                // edge.
                                totalsPerBand[b] = rows.Length;
                            }
                            else if (comboBoxDivisions.SelectedItem.ToString() == "Percentiles")
                            {
                                // Band calcs use whole percentages so all data is included in the graph
                                DataRow[] rows = workingData.Select(string.Format(System.Globalization.CultureInfo.InvariantCulture, "percentile >= {0} AND percentile < {1}", bands[b], bands[b + 1]));
                                // The percentile edges are compared against the "percentile"
                                // column, not the raw value.
                                totalsPerBand[b] = rows.Length;
                            }
                            else
                            {
                                MessageBox.Show(new Form() { TopMost = true }, "Theme ranges not set up", AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Error);
                            }
                        }

                        for (int b = 0; b < theme.Colours.Count; b++)
                        {
                            // The grid was cleared at the start, so i equals b here.
                            int i = dataGridViewTheme.Rows.Count;
                            DataGridViewRow row = new DataGridViewRow();
                            dataGridViewTheme.Rows.Add(row);
                            dataGridViewTheme.Rows[i].Cells[0].Value = theme.ColourTitle(b);
                            dataGridViewTheme.Rows[i].Cells[0].Style.BackColor = System.Drawing.Color.FromArgb(theme.R[b], theme.G[b], theme.B[b]);
                            dataGridViewTheme.Rows[i].Cells[1].Value = FormatDecPlaces(bands[i], _limitDecimalPlaces, dp);
                            // The last row has no max cell because its upper edge is the hidden
                            // `_maxValue + 1`.
                            if (b < theme.Colours.Count - 1)
                            {
                                dataGridViewTheme.Rows[i].Cells[2].Value = FormatDecPlaces(bands[i + 1], _limitDecimalPlaces, dp);
                            }

                            // Share of kept rows, to one decimal; 5 of 40 rows shows "12.5".
                            dataGridViewTheme.Rows[i].Cells[3].Value = string.Format("{0:0.0}", (totalsPerBand[i] / workingData.Rows.Count) * 100d);
                            dataGridViewTheme.Rows[i].Cells[4].Value = totalsPerBand[i].ToString();
                        }
                        dataGridViewTheme.ClearSelection();
                    }
                }
                // Saving stays disabled while the grid is empty.
                buttonSaveQuery.Enabled = dataGridViewTheme.RowCount > 0;


                // Now we've changed the grid recalculate the formula
                _jsonString = createJson();

            }
            _populatingGrid = false;
        }

        /// <summary>
        /// Uses a fixed-point format string such as "F2", so 3.14159 gives "3.14". With decimals
        /// not limited, or with integer bands, the default double formatting is used.
        /// </summary>
        private string FormatDecPlaces(double Value, bool LimitDecimals, int DecPlaces)
        {
            if (LimitDecimals && !_integeriseBands)
            {
                return Value.ToString(String.Format("F{0}", DecPlaces));
            }

            return Value.ToString();
        }


        // Deals with user entering a new valid value to update the grid and graph
        private void dataGridViewTheme_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
          
            // Skips the writes made by `setUpThemeGrid`, which would otherwise recount every band
            // while it is being built.
            if (!_populatingGrid)
            {
                if(e.RowIndex != -1)                    // -1 is returned when when adding a new row at the bottom of the grid
                { 
                    if (e.ColumnIndex == 1) // Only handle the min value column
                    {
                        // In percentile mode, edges typed into the grid are compared with the
                        // "percentile" column instead of raw values.
                        string useColumn = "value";
                        if (comboBoxDivisions.SelectedItem.ToString() == "Percentiles")
                        {
                            useColumn = "percentile";
                        }

                        // Calculate based on Min
                        double minValue;
                        // Parsing uses the current culture, and the cell texts are pasted straight
                        // into the Select filter strings below.
                        if (double.TryParse(Convert.ToString(dataGridViewTheme.Rows[e.RowIndex].Cells[1].Value), out minValue))
                        {
                            DataRow[] rows = null;
                            // Every row except the last counts values up to its max cell; the last
                            // row has no max, so it counts everything at or above its min.
                            if (e.RowIndex < dataGridViewTheme.RowCount - 1)
                            {
                                rows = _columnValues.Select(useColumn + " >= " + dataGridViewTheme.Rows[e.RowIndex].Cells[1].Value + " AND " + useColumn + " < " + dataGridViewTheme.Rows[e.RowIndex].Cells[2].Value);
                            }
                            else
                            {
                                rows = _columnValues.Select(useColumn + " >= " + dataGridViewTheme.Rows[e.RowIndex].Cells[1].Value);
                            }
                            // Percentages here divide by the row count of `_columnValues`, not the
                            // zero-filtered copy used when the grid was built.
                            dataGridViewTheme.Rows[e.RowIndex].Cells[3].Value = string.Format("{0:0.0}", ((double)rows.Length / _columnValues.Rows.Count) * 100d);
                            dataGridViewTheme.Rows[e.RowIndex].Cells[4].Value = rows.Length.ToString();
                            // Update item above's description to auto include its max value. If it's a null number let error handling deal with it
                            if (e.RowIndex > 0)
                            {
                                // The row above gets this min as its new max and is recounted, so
                                // adjacent bands stay next to each other.
                                dataGridViewTheme.Rows[e.RowIndex - 1].Cells[2].Value = dataGridViewTheme.Rows[e.RowIndex].Cells[1].Value;

                                rows = _columnValues.Select(useColumn + " >= " + dataGridViewTheme.Rows[e.RowIndex - 1].Cells[1].Value + " AND " + useColumn + " < " + dataGridViewTheme.Rows[e.RowIndex - 1].Cells[2].Value);
                                dataGridViewTheme.Rows[e.RowIndex - 1].Cells[3].Value = string.Format("{0:0.0}", ((double)rows.Length / _columnValues.Rows.Count) * 100d);
                                dataGridViewTheme.Rows[e.RowIndex - 1].Cells[4].Value = rows.Length.ToString();
                            }
                        }
                        else
                        {
                            // Error handling
                            dataGridViewTheme.Rows[e.RowIndex].Cells[3].Value = "";
                            // Clears both count cells so a count for a number that was not
                            // accepted is not left showing.
                            dataGridViewTheme.Rows[e.RowIndex].Cells[4].Value = "";
                            MessageBox.Show(new Form() { TopMost = true }, "Invalid number entered as Min value", AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        }
                    }
                }
            }
        }
    }
}

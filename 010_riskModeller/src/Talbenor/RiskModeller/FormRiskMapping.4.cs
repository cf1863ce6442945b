/*
 * Turns range wording into filter expressions, builds colour range themes on a results overlay
 * through gs, prepares that overlay (optionally by substituting polygons for points), and
 * serialises the form's mapping settings to JSON. ThemeResults is the central path. For a new
 * overlay it first writes each gz row's value and colour into list items and saves the jg
 * thresholds to the profile. In every case it removes earlier range themes on gu + "c" before
 * building a new one from the selected RiskClassSet and the jg rows. PrepareResultsOverlay and
 * PolySubFilteredCopy set gt, gv, gw and polygonSubstitution.Active, which ThemeResults, OnReset
 * and CurrentSettings read afterwards. The profile keys NewOverlayMode0 to NewOverlayMode4 are
 * shared between theming and CurrentSettings.
 */
using System;
using System.Data;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;

using Talbenor.SIS.GisLink.Library;
using Newtonsoft.Json;

namespace Talbenor.RiskModeller
{
    ///////////////////////////////////////////////////////////////////////////
    /// <summary>
    /// Provides a form to define a risk mapping
    /// </summary>
    /// 
    public partial class FormRiskMapping : System.Windows.Forms.Form
    {
        ///////////////////////////////////////////////////////////////////////
        // PRIVATE METHODS
        ///////////////////////////////////////////////////////////////////////
        private bool ProcessExpressionText2(string prop, string text, out string result)
        {
            // result starts as null, so callers get null whenever the method returns false.
            result = null;

            StringBuilder sb;
            bool processed = false;
            Match match;

            // op1 must be from, after or over, followed by a token captured as second; then op2
            // must be upto, before, to or under, followed by a token captured as first. A token is
            // any run of non-whitespace, and IgnoreCase also accepts forms such as "FROM" or
            // "Under". For example, "from 10 upto 20" gives op1 "from", second "10", op2 "upto"
            // and first "20". Regex.Match finds the first occurrence anywhere in the text.
            match = Regex.Match(text, @"\s*(?<op1>from|after|over)\s+(?<second>[^\s]+)(\s+(?<op2>[uU]pto|before|to|[uU]nder))\s+(?<first>[^\s]+)", RegexOptions.IgnoreCase);
            // A failed match yields an empty string for every group, which is what the flag tests
            // below compare against.
            string first = match.Groups["first"].Value;
            string second = match.Groups["second"].Value;
            string op1 = match.Groups["op1"].Value;
            string op2 = match.Groups["op2"].Value;

            bool isRange = first != string.Empty && second != string.Empty && op1 == string.Empty && op2 == string.Empty;
            // isRange2 needs all four groups filled, which is the two-sided form that builds an
            // AND of two comparisons.
            bool isRange2 = first != string.Empty && second != string.Empty && op1 != string.Empty && op2 != string.Empty;

            if (isRange || isRange2)
            {
                string refName = prop;

                // When IsEligibleFormula accepts the property name, the name is wrapped in square
                // brackets (Score becomes [Score]); otherwise the bare name is used.
                if (IsEligibleFormula(prop)) refName = string.Format("[{0}]", prop);

                sb = new StringBuilder();

                // Parentheses are added only around the two-sided form, so the AND stays grouped
                // as one term.
                if (isRange2)
                    sb.Append("(");

                sb.Append(refName);
                // ComparisonOperator returns its operator already padded with spaces, so no
                // spacing is appended here.
                sb.Append(ComparisonOperator(op1));
                sb.Append(second);

                // Trace for "from 10 upto 20" on an eligible property Score: "([Score] >= 10 AND
                // [Score] <= 20)".
                if (isRange2)
                {
                    sb.Append(" AND ");
                    sb.Append(refName);
                    sb.Append(ComparisonOperator(op2));
                    sb.Append(first);
                    sb.Append(")");
                }

                result = sb.ToString();
                processed = true;
            }
            else
            {
                // see if it's just a scalar number, rather than an expression
                double test2;

                // Fallback for a lone number. TryParse uses the current culture, and the output
                // uses prop without brackets, so "5" on Score becomes "Score = 5". Text that fits
                // neither form leaves result null and returns false.
                if (double.TryParse(text, out test2))
                {
                    result = string.Format("{0} = {1}", prop, text);
                    processed = true;
                }
            }

            return processed;
        }
        ///////////////////////////////////////////////////////////////////////
        private static string ComparisonOperator(string op)
        {
            // Lower-casing first lets mixed-case keywords captured by the case-insensitive regex
            // map here, so "Upto" gives " <= ". An unknown word gives an empty string, so nothing
            // is placed between the name and the value.
            switch (op.ToLowerInvariant())
            {
                // from is an inclusive lower bound; after and over are strict lower bounds.
                case "from": return " >= ";
                case "after":
                case "over": return " > ";
                // upto and to are inclusive upper bounds; before and under are strict upper
                // bounds.
                case "upto":
                case "to": return " <= ";
                case "before":
                case "under": return " < ";
                default: return string.Empty;
            }
        }
        ///////////////////////////////////////////////////////////////////////
        private void SaveTheme()
        {
            // save the ranges defined in the grid to the profile

            StringBuilder sb = new StringBuilder();

            // Reads column 1 of every jg row in order; each of those cells must hold a value,
            // because a null would throw on ToString.
            for (int i = 0; i < jg.RowCount; i++)
            {
                sb.Append(jg.Rows[i].Cells[1].Value.ToString());
                sb.Append(',');
            }

            // -99999 is appended after the last value, so three rows holding 0, 10 and 50 produce
            // "0,10,50,-99999".
            sb.Append("-99999");

            // The profile key carries the row count (NewOverlayList3 for three rows), so lists of
            // different lengths are kept under separate keys.
            gs.SetProfileStr(string.Format("NewOverlayList{0}", jg.RowCount), sb.ToString());
        }
        ///////////////////////////////////////////////////////////////////////
        private void ThemeResults(bool newOverlay)
        {
            // write theme settings and apply to the results overlay

            if (jh.SelectedIndex == -1)
            {
                // The owner form is created TopMost so the message box stays above other windows.
                MessageBox.Show(new Form() { TopMost = true }, "No type is selected!", AppName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }

            // When newOverlay is true, values and colours are written to the items and the
            // thresholds are saved first. When it is false, only the theme on the gu + "c" field
            // is rebuilt.
            if (newOverlay)
            {
                // 1. write the whole numeric rescan results table to the overlay
                int errors = 0;
                // Position r in list "default" is paired with row r of gz, so both must be in the
                // same order and gz needs at least as many rows as the list.
                for (int r = 0; r < gs.GetListSize("default"); r++)
                {
                    gs.OpenList("default", r);
                    try
                    {
                        // Two fields are written per item. gu plus a resource suffix receives
                        // ItemValue, cast straight to double, so the column must already hold
                        // doubles. gu + "c" receives ItemColour converted to int.
                        gs.SetFlt(0, 0, gu + StringResources.GetString(1242252425), (double)(gz.Rows[r]["ItemValue"]));
                        gs.SetInt(0, 0, gu + "c", Convert.ToInt32(gz.Rows[r]["ItemColour"]));
                        gs.UpdateItem();
                    }
                    catch
                    {
                        // A failure on one item is counted and skipped, so the remaining items are
                        // still written.
                        errors++;
                    }
                }

                GisLinkAddIn.Overlay referenceOverlay = (GisLinkAddIn.Overlay)ia.SelectedItem;
                // Schema columns for the two fields are added only when the overlay selected in ia
                // has Status 3, the same status PrepareResultsOverlay demands before writing into
                // a reference overlay.
                if (referenceOverlay.Status == 3)
                {
                    referenceOverlay.AddSchemaColumn(gu + StringResources.GetString(1242252425));
                    referenceOverlay.AddSchemaColumn(gu + "c");
                }

                //SAVE THE THEME LIST AS A PROFILE
                SaveTheme();
            }

            // Range themes already on gu + "c" are removed before the new one is inserted, so
            // repeated runs don't stack themes on that field.
            AddDefaultText();
            RemoveRangeThemes();

            // construct a current overlay range theme
            bool ignoreZeros = gs.GetProfileStr("NewOverlayMode0", "Yes") == "Yes";
            // jh must hold RiskClassSet objects; the label count of the selected set fixes the
            // number of class entries.
            RiskClassSet riskClasses = (RiskClassSet)jh.SelectedItem;
            int unique = riskClasses.GetLabels().Count;
            // One extra entry is reserved for "No dataset" when jo is checked and profile
            // NewOverlayMode0 is "Yes" (its default); with 5 labels the theme gets 6 entries.
            if (jo.Checked && ignoreZeros) unique++;
            if (newOverlay)
            {
                // A new overlay is themed on the value field with a title ending in "
                // Classification"; otherwise the theme is on gu + "c". Underscores in gu become
                // spaces, so Life_Risk gives "Life Risk Classification".
                gs.CreateRangeTheme(gu + StringResources.GetString(1242252425), unique);
                gs.SetStr(13, 0, StringResources.GetString(1242254390), gu.Replace("_", " ") + " Classification");
            }
            else
            {
                gs.CreateRangeTheme(gu + "c", unique);
                gs.SetStr(13, 0, StringResources.GetString(1242254390), gu.Replace("_", " "));
            }

            gs.SetStr(13, 0, StringResources.GetString(1242266630), StringResources.GetString(1242261093));

            // n runs separately from t because the optional "No dataset" entry takes index 0 and
            // shifts every class entry up by one.
            int n = 0;   // list index counter
            if (jo.Checked && ignoreZeros)
            {
                // add entry for "no dataset"
                gs.SetFlt(14, n, StringResources.GetString(1242254424), 0.0);
                // The "No dataset" entry is bound to 0.0 and uses "No dataset" as both its label
                // and its style name.
                gs.SetStr(14, n, StringResources.GetString(1242266687), "No dataset");
                gs.SetStr(14, n, StringResources.GetString(1242266630), "No dataset");
                gs.SetStr(14, n, StringResources.GetString(1242254390), StringResources.GetString(1242254414));
                n++;
            }

            // NewOverlayMode3 set to "Yes" gives even an existing overlay value-range legend text
            // instead of class names.
            bool DeleteBlank = gs.GetProfileStr("NewOverlayMode3", "No") == "Yes";
            for (int t = 0; t < riskClasses.GetLabels().Count; t++)
            {
                // The style from the class set is the default; it may be replaced below depending
                // on the risk type in gr.
                string tname = riskClasses.GetStyles()[t];

                string penFlags = gs.GetProfileStr("NewOverlayMode2", string.Empty);
                switch (gr)
                {
                    case RiskType.LifeRisk:
                    case RiskType.AttributeRisk:
                    case RiskType.QuantityRisk:
                    case RiskType.RouteCost:
                    case RiskType.AttributeRiskPlus:
                        // For these risk types, a profile pen style other than
                        // "Auto_scalepenwidth" replaces the style of every class.
                        if (penFlags != "Auto_scalepenwidth") tname = penFlags;
                        break;

                    case RiskType.LinkRelatedRisk:
                        // NewOverlayMode1 is parsed as the pen width (default 0.25) and
                        // NewOverlayMode4 chooses fixed width. double.Parse throws if the stored
                        // width isn't numeric.
                        double penWidth = double.Parse(gs.GetProfileStr("NewOverlayMode1", "0.25"));
                        bool fixedWidth = gs.GetProfileStr("NewOverlayMode4", "Yes") == "Yes";
                        tname = riskClasses.GetPenStyle(t, penWidth, fixedWidth);
                        break;
                }

                // Row t of jg supplies the threshold for class t, so jg needs a row for every
                // label, and its column 1 text must parse as a double.
                gs.SetFlt(14, n, StringResources.GetString(1242254424), double.Parse(jg.Rows[t].Cells[1].Value.ToString()));
                gs.SetStr(14, n, StringResources.GetString(1242266687), riskClasses.GetLabels()[t]);
                gs.SetStr(14, n, StringResources.GetString(1242266630), tname);

                if (DeleteBlank || newOverlay)
                {
                    // Legend text depends on position. The first row uses column 2 with ">=". A
                    // middle row with cells 10 and 20 gives "10   to   under 20". The last row
                    // uses column 1 with "or over". A set with one class takes only the first-row
                    // form.
                    if (t == 0)
                    {
                        gs.SetStr(14, n, StringResources.GetString(1242254390), string.Format("{0}   >=  ", jg.Rows[t].Cells[2].Value.ToString()));
                    }
                    else if (t < riskClasses.GetLabels().Count - 1)
                    {
                        gs.SetStr(14, n, StringResources.GetString(1242254390), string.Format("{0}   to   under {1}", jg.Rows[t].Cells[1].Value.ToString(), jg.Rows[t].Cells[2].Value.ToString()));
                    }
                    else
                    {
                        gs.SetStr(14, n, StringResources.GetString(1242254390), string.Format("{0}   or over", jg.Rows[t].Cells[1].Value.ToString()));
                    }
                }
                else
                {
                    // Otherwise the legend shows the class name from the set.
                    gs.SetStr(14, n, StringResources.GetString(1242254390), riskClasses.GetName(t));
                }
                n++;
            }

            // The theme is stored under the name gu and inserted at position owi_len, the value
            // RemoveRangeThemes reads as the theme count, which places it after the existing
            // themes.
            gs.StoreTheme(gu);
            gs.InsertOverlayTheme(gt, gu, gs.GetInt(5, gt, "owi_len"));

            // Once the theme is inserted, the stored object named gu is deleted, addressed through
            // the number NolNumber derives from pwi_seg.
            gs.DeleteNolObject(GisLinkAddIn.Utils.NolNumber(gs, gs.GetStr(2, 0, "pwi_seg")), "default", gu);

            // With polygon substitution active, the overlay also gets Sth3_maxspc and
            // sth3_attribute set, and a label theme is added after the range theme.
            if (polygonSubstitution.Active)
            {
                gs.SetFlt(5, gt, "Sth3_maxspc", 1000000);
                gs.SetStr(5, gt, "sth3_attribute", "No dataset");
                AddLabelTheme();
            }
        }

        ///////////////////////////////////////////////////////////////////////

        private void AddLabelTheme()
        {
            // Label features to follow this current overlay range theme

            gs.CreateLabelTheme(string.Format("*** label values for: {0}", gu));

            // Convert.ToInt32(true) writes 1.
            gs.SetInt(13, 0, StringResources.GetString(1242255083), Convert.ToInt32(true));
            gs.SetInt(13, 0, StringResources.GetString(1242254855), 6);

            gs.SetStr(13, 0, StringResources.GetString(1242254390), "U_NAME");
            // The label theme is stored under a fixed resource name and inserted after the themes
            // already present, so it follows the range theme.
            gs.StoreTheme(StringResources.GetString(1242254890));
            gs.InsertOverlayTheme(gt, StringResources.GetString(1242254890), gs.GetInt(5, gt, "owi_len"));
        }

        ///////////////////////////////////////////////////////////////////////
        private void RemoveRangeThemes()
        {
            // remove existing range themes of this property from the results overlay
            int themeCount = gs.GetInt(5, gt, "owi_len");
            if (themeCount > 0)
            {
                // Walks from the last index down, so removing a theme doesn't shift the index of
                // one not yet checked.
                for (int th = themeCount - 1; th > -1; th--)
                {
                    // Each theme is copied into the stored name "tempTheme" and loaded so its
                    // style and field can be read.
                    gs.GetOverlayTheme(gt, "tempTheme", th);
                    gs.LoadTheme("tempTheme");
                    // Only Range themes on the gu + "c" field are removed; themes of any other
                    // style or field stay.
                    if (gs.GetStr(13, 0, "lni_nstyle") == "Range" && gs.GetStr(13, 0, StringResources.GetString(1242247553)) == gu + "c")
                    {
                        gs.RemoveOverlayTheme(gt, th);
                    }
                }
                // The temporary stored theme is deleted once after the loop; with no themes it was
                // never created, and this step is skipped.
                gs.DeleteNolObject(GisLinkAddIn.Utils.NolNumber(gs, gs.GetStr(2, 0, "pwi_seg")), "default", "tempTheme");
            }
        }

        ///////////////////////////////////////////////////////////////////////
        private void ThemeSettings(object sender, System.EventArgs e)
        {
            // Both profile values are captured before the dialog, so the grid is refreshed only
            // when the dialog changed one of them.
            string modeName = gs.GetProfileStr(StringResources.GetString(1242254301), "No");
            string modeThreshold = gs.GetProfileStr("NewOverlayMode1", string.Empty);

            // ShowDialog blocks until the settings form closes; that form receives gs, gr and the
            // negation of hc.
            new FormThemeSettings(gs, gr, !hc) { StartPosition = FormStartPosition.CenterParent }.ShowDialog();

            if (modeName != gs.GetProfileStr(StringResources.GetString(1242254301), "No")
                || modeThreshold != gs.GetProfileStr("NewOverlayMode1", string.Empty))
            {
                RefreshRiskGrid();
            }
        }
        ///////////////////////////////////////////////////////////////////////
        private void AddDefaultText()
        {
            // A null, empty or whitespace hm writes nothing.
            if (!string.IsNullOrWhiteSpace(hm))
            {
                // The target overlay number is read from gt's ref_useroverlay, and hm is stored in
                // that overlay's gu + "owi_details" string.
                int overlayNo = gs.GetInt(5, gt, "ref_useroverlay");
                gs.SetStr(6, overlayNo, gu + "owi_details", hm);
            }
        }

        ///////////////////////////////////////////////////////////////////////
        private void ExportCSV(object sender, System.EventArgs e)
        {
            // Only null counts as no data here, so an empty hm still produces an empty file.
            if (hm != null)
            {
                System.Windows.Forms.SaveFileDialog exportDialog = new System.Windows.Forms.SaveFileDialog();
                exportDialog.Title = "Save as CSV file";
                exportDialog.OverwritePrompt = true;
                exportDialog.Filter = "CSV Files (*.csv)|*.csv|All Files (*.*)|*.*";
                // The suggested file name is gu with ".csv" appended.
                exportDialog.FileName = gu + ".csv";
                if (exportDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {
                    System.IO.StreamWriter tw = null;
                    try
                    {
                        tw = System.IO.File.CreateText(exportDialog.FileName);
                        // hm is written as it is, with no conversion.
                        tw.Write(hm);
                    }
                    catch (Exception ex)
                    {
                        System.Windows.Forms.MessageBox.Show(new Form() { TopMost = true }, string.Format("Error exporting to file {0} - {1}", exportDialog.FileName, ex.Message), AppName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    }
                    finally
                    {
                        // The writer is closed in finally, so the file is released even after a
                        // write error.
                        if (tw != null)
                            tw.Close();
                    }
                }
            }
            else
            {
                System.Windows.Forms.MessageBox.Show(new Form() { TopMost = true }, "No data available for CSV file export", AppName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }
        }
        ///////////////////////////////////////////////////////////////////////
        private void RebuildThemeItems(Talbenor.SIS.GisLink.Library.Desktop desktop)
        {
            // pass the theme items through the storage database to apply the zero value option
            StorageDatabase database = new StorageDatabase(StringResources.GetString(1242247670), desktop);
            // gz is passed through a temporary StorageDatabase and replaced by what QueryTable
            // returns for the jo setting; the database is deleted afterwards.
            database.ImportRows(gz);
            gz = database.QueryTable(jo.Checked);
            database.DeleteDatabase();
        }
        ///////////////////////////////////////////////////////////////////////
        private void LoadThresholdDefaults(int classCount, ref double[] thresholds)
        {
            string profileValue = string.Empty;
            // Defaults exist only for 3, 5 or 7 classes; any other count throws ArgumentException.
            switch (classCount)
            {
                case 3:
                    profileValue = gs.GetProfileStr(StringResources.GetString(1242247648), StringResources.GetString(1242247477));
                    break;

                case 5:
                    profileValue = gs.GetProfileStr(StringResources.GetString(1242247459), StringResources.GetString(1242247540));
                    break;

                case 7:
                    profileValue = gs.GetProfileStr(StringResources.GetString(1242247528), StringResources.GetString(1242247357));
                    break;

                default:
                    throw new ArgumentException(StringResources.GetString(1242247391));
            }

            // The profile value is a comma-separated list, so "0,10,20" fills thresholds[0] to
            // thresholds[2] with 0, 10 and 20. The array must be at least as long as the list, and
            // each part must parse as a double in the current culture.
            string[] parts = profileValue.Split(new char[] { ',' });
            for (int i = 0; i <= parts.GetUpperBound(0); i++)
            {
                thresholds[i] = double.Parse(parts[i]);
            }
        }
        ///////////////////////////////////////////////////////////////////////
        private void CanvasUI_Load(object sender, System.EventArgs e)
        {
        }
        ///////////////////////////////////////////////////////////////////////
        private void FormRiskMapping_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // removes the results overlay if the mapping has not been calculated
            if (!hi)
            {
                // When hi is false, OnReset runs; it acts only for a new overlay.
                OnReset();
            }
        }
        ///////////////////////////////////////////////////////////////////////
        private void OnReset()
        {
            // removes the results overlay if the mapping has not been calculated
            if (ic.Checked && gt != -1)
            {
                // Removal happens only when ic, saved as NewOverlay in CurrentSettings, is checked
                // and gt still holds an overlay number.
                gs.RemoveOverlay(gt);
                // Setting -1 makes any later call, such as a reset followed by closing the form,
                // do nothing.
                gt = -1;
            }
        }

        ///////////////////////////////////////////////////////////////////////
        private void PrepareResultsOverlay()
        {
            // All outputs start cleared, so a failure below leaves nothing from a previous run in
            // gt, gv or gw.
            gt = -1;
            polygonSubstitution.Active = false;
            gv = string.Empty;
            gw = string.Empty;

            try
            {
                // If either lookup throws, the exception is swallowed and gv or gw stays empty;
                // both are passed on to the scan below.
                gs.GetOverlayFilter(selectedOverlay.OverlayNo, StringResources.GetString(1242252300));
                gv = StringResources.GetString(1242252300);
            }
            catch { }

            try
            {
                gs.GetOverlayLocus(selectedOverlay.OverlayNo, StringResources.GetString(1242252370));
                gw = StringResources.GetString(1242252370);
            }
            catch { }

            if (id.Checked)
            {
                // Writing into the reference overlay requires Status 3; otherwise an exception
                // reaches the caller.
                if (selectedOverlay.Status != 3) throw new System.Exception("Reference overlay status is not editable!");
                // The gu + "c" column is added unless ig is visible.
                if (!ig.Visible)
                    selectedOverlay.AddSchemaColumn(gu + "c");
                // The reference overlay becomes the results overlay, and none of the copying below
                // runs.
                gt = selectedOverlay.OverlayNo;
                return;
            }

            // The value read from lna_number becomes the number of a new internal overlay named
            // after the risk type.
            gt = gs.GetInt(4, 0, "lna_number");
            gs.CreateInternalOverlay(loader.RiskTypeName(gr), (short)gt);

            // gt is written to the int setting named by this resource. PolySubFilteredCopy sets
            // the same key to a destination before each CopyListItems call.
            gs.SetInt(4, 0, StringResources.GetString(1242257517), gt);
            gy = new FormProgress(this, "Generating New Overlay");
            gy.Show();
            // DoEvents lets the progress form paint before the long work starts.
            System.Windows.Forms.Application.DoEvents();

            // When CanDoOn accepts the selected overlay's name, polygon substitution replaces the
            // plain scan-and-copy.
            if (polygonSubstitution.CanDoOn(gs, selectedOverlay.Name))
            {
                PolySubFilteredCopy(gt);
            }
            else if (gs.ScanOverlay(StringResources.GetString(1242247215), selectedOverlay.OverlayNo, gv, gw) > 0)
            {
                // Items scanned from the selected overlay with gv and gw are copied and the
                // working list is then emptied.
                gs.CopyListItems(StringResources.GetString(1242247215));
                gs.EmptyList(StringResources.GetString(1242247215));
            }
            // PolySubFilteredCopy writes gy.Message, so gy must be shown while it runs; it is
            // closed and cleared only afterwards.
            gy.Close();
            gy = null;
        }
        ///////////////////////////////////////////////////////////////////////
        private void PolySubFilteredCopy(int targetOverlayNo)
        {
            string pointList = StringResources.GetString(1242247269);

            // save the target overlay's test value and give it a timestamped one
            string sourceOverlayFilter = gs.GetStr(5, targetOverlayNo, "nwi_testvalue");
            // The time is appended as hh:mm:ss, so "abc" becomes "abc03:15:42". The stamped value
            // later fills the circle scan formula, and the original is restored at the end.
            string stampedOverlayFilter = sourceOverlayFilter + DateTime.Now.ToString("hh:mm:ss");
            gs.SetStr(5, targetOverlayNo, "nwi_testvalue", stampedOverlayFilter);

            // create an overlay that has the risk results and the polygon substitution
            int resultsOverlayNo = gs.GetInt(4, 0, "lna_number");
            // The name gets hhmmss appended, for example Results031542. The same name appears in
            // the polygon scan condition "{name} > 0" and the list formula "{name} = 0".
            var dataOverlayName = "Results" + DateTime.Now.ToString("hhmmss");
            gs.CreateInternalOverlay(dataOverlayName, resultsOverlayNo);
            // lna_number is read again after the creation, giving a second number for the filtered
            // copy of the point overlay.
            var dataOverlayNo = gs.GetInt(4, 0, "lna_number");

            // filter points from the reference point overlay
            if (!string.IsNullOrWhiteSpace(polygonSubstitution.PointOverlayFilter))
            {
                // The point filter is applied to the reference overlay only around
                // CreateFilteredOverlay and is then set back to gv.
                gs.SetOverlayFilter(selectedOverlay.OverlayNo, polygonSubstitution.PointOverlayFilter);
            }
            gs.CreateFilteredOverlay(selectedOverlay.OverlayNo, dataOverlayNo, string.Empty, polygonSubstitution.PointOverlaySpatialFilter);
            if (!string.IsNullOrWhiteSpace(polygonSubstitution.PointOverlayFilter))
            {
                gs.SetOverlayFilter(selectedOverlay.OverlayNo, gv);
            }

            // If the filtered copy holds no points, the whole block below is skipped and only the
            // cleanup runs.
            gs.CreateListFromOverlay(dataOverlayNo, pointList);

            if (gs.GetListSize(pointList) > 0)
            {
                // The destination is set to resultsOverlayNo before the points are copied.
                gs.SetInt(4, 0, StringResources.GetString(1242257517), resultsOverlayNo);
                gs.CopyListItems(pointList);

                // parse lists extent
                string listExtent = gs.GetListExtent(pointList);
                double xmin, ymin, zmin, xmax, ymax, zmax;
                // z bounds are read, but only x and y build the rectangle locus.
                GisLinkAddIn.Utils.SplitExtent(gs, listExtent, out xmin, out ymin, out zmin, out xmax, out ymax, out zmax);

                gs.CreateRectLocus("poly_var_locus", xmin, ymin, xmax, ymax);
                // The rectangle locus limits the polygon copy below to the area covered by the
                // points.
                gs.ChangeLocusTestMode("poly_var_locus", 2, 2);

                gs.EmptyList(pointList);

                gy.Message = "Fill polygons with colours...";

                // filter corresponding polygons from the polygon overlay
                int polygonOverlayNo = gs.GetInt(4, 0, "lna_number");
                // The PolygonOverlay name is resolved to a number, polygons inside poly_var_locus
                // are copied into a new overlay numbered from lna_number, and the polygon filter
                // is set on that copy afterwards.
                gs.CreateFilteredOverlay(GisLinkAddIn.Utils.OverlayNo(gs, polygonSubstitution.PolygonOverlay), polygonOverlayNo, string.Empty, "poly_var_locus");
                if (!string.IsNullOrWhiteSpace(polygonSubstitution.PolygonOverlayFilter))
                {
                    gs.SetOverlayFilter(polygonOverlayNo, polygonSubstitution.PolygonOverlayFilter);
                }

                // scan polygons holding a result and copy them to the target
                gs.ScanOverlay("polygons2", polygonOverlayNo, string.Format("{0} > 0", dataOverlayName), string.Empty);
                if (gs.GetListSize("polygons2") > 0)
                {
                    // save values to target
                    gs.SetInt(4, 0, StringResources.GetString(1242257517), targetOverlayNo);
                    gs.CopyListItems("polygons2");
                    gs.EmptyList("polygons2");
                }

                if (polygonSubstitution.CreateCircle)
                {
                    // if required create new circles with given radius around the point overlay, apply to target overlay
                    int q = gs.ScanOverlay(pointList, resultsOverlayNo, string.Format(StringResources.GetString(1242247990), stampedOverlayFilter), string.Empty);
                    if (q > 0)
                    {
                        gy.Message = "New circles being created...";

                        gs.SetInt(4, 0, StringResources.GetString(1242257517), targetOverlayNo);

                        // create new circle for each point overlay element
                        for (int f = 0; f < q; f++)
                        {
                            gs.OpenList(pointList, f);

                            // Each circle uses the item's itm_mapx, itm_mapy and itm_lastdist
                            // together with CircleRadius, and goes to the target set just above.
                            gs.CreateCircle(
                                gs.GetFlt(0, 0, "itm_mapx"),
                                gs.GetFlt(0, 0, "itm_mapy"),
                                gs.GetFlt(0, 0, "itm_lastdist"),
                                polygonSubstitution.CircleRadius);
                        }

                        gs.EmptyList(pointList);
                    }
                }

                // Every target item is listed, and the formula "{name} = 0" is written into
                // uwi_polygons2 before the list is emptied.
                gs.CreateListFromOverlay(targetOverlayNo, "polygons2");
                gs.SetListFormula("polygons2", "uwi_polygons2", string.Format("{0} = 0", dataOverlayName));
                gs.EmptyList("polygons2");

                // copy the remaining result items to the target
                gs.CreateListFromOverlay(resultsOverlayNo, pointList);
                if (gs.GetListSize(pointList) > 0)
                {
                    gy.Message = "Reset others to blank...";

                    gs.SetInt(4, 0, StringResources.GetString(1242257517), targetOverlayNo);

                    gs.CopyListItems(pointList);
                    gs.EmptyList(pointList);
                }

                // clean up
                gs.RemoveOverlay(polygonOverlayNo);
            }

            // remove the working overlays and restore the target's test value
            gs.RemoveOverlay(dataOverlayNo);
            // Both working overlays are removed whether or not points were found; the polygon
            // overlay exists only inside the block and is removed there.
            gs.RemoveOverlay(resultsOverlayNo);
            // The target's original test value is restored over the stamped one.
            gs.SetStr(5, targetOverlayNo, "nwi_testvalue", sourceOverlayFilter);
            // This state is set even when no points were found. Active true makes ThemeResults add
            // the label theme, and gv "none" and gw poly_var_locus replace the values
            // PrepareResultsOverlay looked up.
            polygonSubstitution.Active = true;
            gv = "none";
            gw = "poly_var_locus";
        }

        //////////////////////////////////////////////////////////////////////
        /// <summary>
        /// Returns the current settings as a serialized JSON string.
        /// </summary>
        private string CurrentSettings()
        {
            // Property is stored as gu + "c", the field that RemoveRangeThemes and OnReset work
            // on.
            var settings = new MappingSettings()
            {
                RiskType = loader.RiskTypeName(gr),
                Property = gu + "c",
                ReferenceOverlay = ia.Text,
                NewOverlay = ic.Checked,
                PolygonSubstitution = polygonSubstitution.Active,
            };

            // Polygon substitution fields are filled only when it is active; otherwise they keep
            // their defaults.
            if (settings.PolygonSubstitution)
            {
                settings.PointOverlayFilter = polygonSubstitution.PointOverlayFilter;
                settings.PointOverlaySpatialFilter = polygonSubstitution.PointOverlaySpatialFilter;
                settings.PolygonOverlay = polygonSubstitution.PolygonOverlay;
                settings.PolygonOverlayFilter = polygonSubstitution.PolygonOverlayFilter;
                settings.CreateCircles = polygonSubstitution.CreateCircle;
                settings.CircleRadius = polygonSubstitution.CircleRadius;
            }

            // ma is enabled for every handled risk type; any other type disables it and returns
            // null.
            ma.Enabled = true;

            switch (gr)
            {
                case RiskType.AttributeRiskPlus:
                    settings.DataOverlayAttributes = new List<DataOverlayAttribute>();
                    // The loop stops one short of RowCount, leaving out the last grid row. Cell 0
                    // of each row must be non-null; cell 2 is optional.
                    for (int i = 0; i < ls.RowCount - 1; i++)
                    {
                        var overlayAttribute = new DataOverlayAttribute();
                        overlayAttribute.Overlay = ls.Rows[i].Cells[0].Value.ToString();
                        if (ls.Rows[i].Cells[2].Value != null)
                            overlayAttribute.Property = ls.Rows[i].Cells[2].Value.ToString();

                        settings.DataOverlayAttributes.Add(overlayAttribute);
                    }
                    settings.ShowRelativeValuesColumn = lr.Checked;

                    // Serialise Item Tests
                    var rowCount = lq.RowCount;
                    var colCount = lq.ColumnCount;

                    // Each lq row becomes an ItemTest whose Values holds one string per column,
                    // with null cells as empty strings, so positions stay aligned with columns.
                    settings.ItemTests = new List<ItemTest>();
                    for (var r = 0; r < rowCount - 1; ++r)
                    {
                        var itemTestRow = new List<string>();

                        for (var c = 0; c < colCount; ++c)
                        {
                            if (lq.Rows[r].Cells[c].Value is null)
                                itemTestRow.Add(string.Empty);
                            else
                                itemTestRow.Add(lq.Rows[r].Cells[c].Value.ToString());
                        }

                        settings.ItemTests.Add(new ItemTest()
                        {
                            Values = itemTestRow.ToArray(),
                        });
                    }
                    break;

                // AttributeRisk reads a fixed four columns of ke, whatever its column count.
                case RiskType.AttributeRisk:
                    settings.DataOverlay = kj.Text;
                    settings.DataAttribute1 = kh.Text;

                    // additional properties are optional
                    if (ks.SelectedIndex > 0) settings.DataAttribute2 = ks.Text;
                    // A SelectedIndex of 0 is treated like no selection, so only later entries are
                    // saved.
                    if (kq.SelectedIndex > 0) settings.DataAttribute3 = kq.Text;

                    settings.ShowRelativeValuesColumn = kf.Checked;

                    // Serialise Item Tests
                    rowCount = ke.RowCount;
                    colCount = 4;

                    settings.ItemTests = new List<ItemTest>();
                    for (var r = 0; r < rowCount - 1; ++r)
                    {
                        var itemTestRow = new List<string>();

                        for (var c = 0; c < colCount; ++c)
                        {
                            if (ke.Rows[r].Cells[c].Value is null)
                                itemTestRow.Add(string.Empty);
                            else
                                itemTestRow.Add(ke.Rows[r].Cells[c].Value.ToString());
                        }

                        settings.ItemTests.Add(new ItemTest()
                        {
                            Values = itemTestRow.ToArray(),
                        });
                    }
                    break;

                // Each of the three optional properties is saved with its weighting only when its
                // combo index is above 0.
                case RiskType.LifeRisk:
                    settings.DataOverlay = iv.Text;

                    // additional properties are optional
                    if (iu.SelectedIndex > 0)
                    {
                        settings.FatalitiesProperty = iu.Text;
                        settings.FatalitiesWeighted = il.Checked;
                        settings.FatalitiesWeightBy = iy.Text;
                    }
                    if (it.SelectedIndex > 0)
                    {
                        settings.CasualtiesProperty = it.Text;
                        settings.CasualtiesWeighted = ik.Checked;
                        settings.CasualtiesWeightBy = ix.Text;
                    }
                    if (ir.SelectedIndex > 0)
                    {
                        settings.RescuesProperty = ir.Text;
                        settings.RescuesWeighted = ij.Checked;
                        settings.RescuesWeightBy = iw.Text;
                    }

                    // The first checked of je, jd, jc and mf decides Calculation; if none is
                    // checked, Calculation is left unset.
                    if (je.Checked)
                    {
                        settings.Calculation = "FilterCount";
                    }
                    else if (jd.Checked)
                    {
                        settings.Calculation = "FilterArea";
                        settings.CalculationArea = jb.Text;
                    }
                    else if (jc.Checked)
                    {
                        settings.Calculation = "FilterProperty";
                        settings.CalculationProperty = ja.Text;
                    }
                    else if (mf.Checked)
                    {
                        settings.Calculation = StringResources.GetString(1242247912);
                    }
                    break;

                case RiskType.QuantityRisk:
                    settings.DataOverlay = jw.Text;

                    // Same pattern as LifeRisk, with three options instead of four.
                    if (kc.Checked)
                    {
                        settings.Calculation = "FilterCount";
                    }
                    else if (kb.Checked)
                    {
                        settings.Calculation = "FilterArea";
                        settings.CalculationArea = jz.Text;
                    }
                    else if (ka.Checked)
                    {
                        settings.Calculation = "FilterProperty";
                        settings.CalculationProperty = jy.Text;
                    }
                    break;

                case RiskType.LinkRelatedRisk:
                    settings.DataOverlay = jr.Text;
                    settings.SnapDistance = jt.Text;
                    // Density unit and classes are saved only when lj is checked.
                    settings.DensityReport = lj.Checked;

                    if (lj.Checked)
                    {
                        settings.DensityUnit = li.Text;
                        settings.DensityClass = lh.Text;
                        settings.DensitySubClass = lg.Text;
                    }
                    break;

                case RiskType.RouteCost:
                    settings.GeographyUnitId = kt.Text;
                    settings.DataOverlay = kl.Text;
                    settings.DataId = kv.Text;
                    settings.PenaltyStart = ly.Text;
                    // PenaltyEnd comes from the profile (empty by default), and SnapDistance is
                    // SisRoutingSnapRadius as text.
                    settings.PenaltyEnd = gs.GetProfileStr("RiskPlus_RouteCostPenaltyEnd", "");
                    settings.SnapDistance = SisRoutingSnapRadius.ToString();
                    settings.RoutingType = RoutingEngine;
                    settings.RoutingExpression = RoutingExpressionName;
                    settings.CsvExport = lb.Checked;

                    // The export file name is saved only when lb is checked.
                    if (lb.Checked)
                    {
                        settings.ExportFile = kz.Text;
                    }
                    break;

                default:
                    // Reached for any risk type not listed above.
                    ma.Enabled = false;
                    return null;
            }

            // Common theming options:
            if (jh.SelectedIndex != -1)
            {
                // The theme name and division are saved only when a selection exists; otherwise
                // they stay unset.
                settings.ThemeName = jh.SelectedItem.ToString();
            }

            if (ji.SelectedIndex != -1)
            {
                settings.ThemeDivision = ji.SelectedItem.ToString();
            }

            settings.ThemeIgnoreZeroValues = jo.Checked;
            settings.ThemeLimitDecimalPlaces = hl;

            // NewOverlayMode1 is stored as the decimal-place limit only when hl is set and the
            // value parses as an int, so "2" gives 2 while "0.25" is skipped.
            if (hl && int.TryParse(gs.GetProfileStr("NewOverlayMode1", string.Empty), out _))
                settings.ThemeLimitDecimalPlacesTo = int.Parse(gs.GetProfileStr("NewOverlayMode1", string.Empty));

            // The "Yes" strings become bools using the same defaults ThemeResults uses.
            settings.ThemeBlankZeroValues = gs.GetProfileStr("NewOverlayMode0", "Yes") == "Yes";
            settings.ThemePenStyle = gs.GetProfileStr("NewOverlayMode2", string.Empty);
            // The same NewOverlayMode1 key is parsed as a double for ThemePenWidth, defaulting to
            // 0.25; a non-numeric value throws here.
            settings.ThemePenWidth = double.Parse(gs.GetProfileStr("NewOverlayMode1", "0.25"));
            settings.ThemePenFixedWidth = gs.GetProfileStr("NewOverlayMode4", "Yes") == "Yes";
            settings.ThemeLabelRangesWithValues = gs.GetProfileStr("NewOverlayMode3", "No") == "Yes";

            // also try to parse these to check the structure is valid json
            var settingsJson = JsonConvert.SerializeObject(settings);
            try
            {
                // The round trip's result is discarded and any exception is caught and ignored, so
                // the serialised JSON is returned either way.
                JsonConvert.DeserializeObject<MappingSettings>(settingsJson);
            }
            catch (Exception)
            {
            }

            return settingsJson;
        }
    }
}

/*
 * Drives the `desktop` GIS object through temporary filters, loci and lists, all named by resource
 * strings, to build the data behind a risk map and to fill the class grid. ImportOverlayRecords
 * writes the items an overlay scan finds to a temporary file and imports that file as a dataset.
 * AssignLinkRiskClasses uses ApplyRiskFilter and FindNearestOverlayIndex to count, for each
 * overlay item, the links that lie nearest to it, and stores those counts on the items.
 * RefreshRiskGrid turns the single-column `dataTable` into class boundaries, per-class counts and
 * grid rows through the Compute*Breaks helpers, and OnRiskCellValueChanged keeps neighbouring rows
 * consistent when a lower bound is edited. Temporary desktop objects share fixed names across
 * calls, so each caller empties or deletes them once it has finished with them.
 */
using AeroWizard;
using Talbenor.RoutingTools.Common;
using Talbenor.SIS.GisLink.Library;
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using GisLinkAddIn;

namespace Talbenor.RiskModeller
{
    public partial class FormRiskMapping : Form
    {
        /// <summary>
        /// Scans overlay x under a class-tree filter, combined with the overlay's own filter when
        /// it has one, and writes one formatted record per hit to a temporary output file. Each
        /// record holds two float expressions, an integer attribute, the text of expression y and
        /// the numeric value of expression z. The file is then imported as a dataset. The result is
        /// the number the import went into, or -1 when the scan finds nothing or the import throws.
        /// </summary>
        private int ImportOverlayRecords(int x, string y, string z) 
        {
            // Stays -1 unless ImportDataset returns without throwing.
            int nolNo = -1;

            this.desktop.CreateClassTreeFilter(StringResources.GetString(1242252947), StringResources.GetString(1242252942));

            string text = string.Empty;
            string locus = string.Empty;
            // GetOverlayFilter throws when the overlay cannot supply a filter. The empty catch
            // then leaves `locus` empty, so CombineFilter receives an empty name and the cleanup
            // below does not delete it.
            try
            {
                this.desktop.GetOverlayFilter(x, StringResources.GetString(1242252987));
                locus = StringResources.GetString(1242252987);
            }
            catch { }
            // Same pattern for the overlay locus. `text` stays empty on failure, so ScanOverlay
            // runs without a locus and no locus is deleted afterwards.
            try
            {
                this.desktop.GetOverlayLocus(x, StringResources.GetString(1242252970));
                text = StringResources.GetString(1242252970);
            }
            catch { }

            // The class-tree filter is both the target and the first source, so it is narrowed in
            // place by the overlay filter.
            this.desktop.CombineFilter(StringResources.GetString(1242252947), StringResources.GetString(1242252947), locus, 1);
            // Returns the number of matching items placed in the named list. Each item is opened
            // by index in the loop below.
            int num = this.desktop.ScanOverlay(StringResources.GetString(1242253018), x, StringResources.GetString(1242252947), text);
            if (num > 0)
            {
                OutputFile outputFile = new OutputFile(StringResources.GetString(1242253006), this.desktop);
                outputFile.Write(string.Format(StringResources.GetString(1242267058), this.desktop.GetInt(4, 0, StringResources.GetString(1242266886))));
                // Suppresses the separator before the first record, so separators appear only
                // between records: three records give two separators.
                bool flag = true;
                for (int i = 0; i < num; i++)
                {
                    this.desktop.OpenList(StringResources.GetString(1242253018), i);
                    double num2 = this.desktop.EvaluateFlt(0, 0, StringResources.GetString(1242253048));
                    double num3 = this.desktop.EvaluateFlt(0, 0, StringResources.GetString(1242252810));
                    int @int = this.desktop.GetInt(0, 0, StringResources.GetString(1242251353));
                    string text2 = string.Empty;
                    text2 = this.EvaluateOverlayText(y);
                    double num4 = 0.0;
                    if (!string.IsNullOrWhiteSpace(z))
                    {
                        object obj = this.desktop.Evaluate(0, 0, string.Format(StringResources.GetString(1242252868), z));
                        num4 = Convert.ToDouble(obj);
                    }
                    if (!flag)
                    {
                        outputFile.Write(StringResources.GetString(1242266933));
                    }
                    flag = false;
                    outputFile.Write(string.Format(StringResources.GetString(1242252900), num2, num3, @int, text2, num4));
                }
                // The closing text is written and the file closed before the import, so
                // ImportDataset reads a finished file.
                outputFile.Write(StringResources.GetString(1242266860));
                outputFile.Close();
                // Emptying the list right after the loop frees the name for the next scan that
                // uses it.
                this.desktop.EmptyList(StringResources.GetString(1242253018));
                int nolNo2 = this.desktop.GetInt(4, 0, StringResources.GetString(1242266647));
                try
                {
                    // Delete runs only after a successful import, so a failed import leaves the
                    // file on disk and nolNo at -1.
                    this.desktop.ImportDataset(outputFile.FullFilePath, nolNo2);
                    nolNo = nolNo2;
                    outputFile.Delete();
                }
                catch (Exception ex)
                {
                    MessageBox.Show(new Form { TopMost = true }, string.Format(StringResources.GetString(1242253584), ex.Message), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                }
            }
            // Cleanup runs whether or not the scan found anything. It removes the class-tree
            // filter, then the copied overlay filter and locus only when they were created above.
            this.desktop.DeleteNolObject(Utils.NolNumber(this.desktop, this.desktop.GetStr(2, 0, StringResources.GetString(1242267422))), StringResources.GetString(1242259627), StringResources.GetString(1242252947));
            if (locus != string.Empty)
            {
                this.desktop.DeleteNolObject(Utils.NolNumber(this.desktop, this.desktop.GetStr(2, 0, StringResources.GetString(1242267422))), StringResources.GetString(1242259627), locus);
            }
            if (text != string.Empty)
            {
                this.desktop.DeleteNolObject(Utils.NolNumber(this.desktop, this.desktop.GetStr(2, 0, StringResources.GetString(1242267422))), StringResources.GetString(1242267403), text);
            }

            return nolNo;
        }

        /// <summary>
        /// Returns the evaluated value of expression x as text, but only when evaluating a
        /// resource-formatted check on x yields a specific resource string. Otherwise, including
        /// for a blank x, it returns an empty string.
        /// </summary>
        private string EvaluateOverlayText(string x) 
        {
            string result = string.Empty;
            if (!string.IsNullOrWhiteSpace(x) &&
                this.desktop.EvaluateStr(0, 0, string.Format(StringResources.GetString(1242253628), x)) == StringResources.GetString(1242253663))
            {
                result = this.desktop.Evaluate(0, 0, x).ToString();
            }
            return result;
        }

        /// <summary>
        /// Returns the Formula of the SchemaColumn selected in x, or an empty string when nothing
        /// is selected.
        /// </summary>
        private string GetColumnFormula(ComboBox x)
        {
            string result = string.Empty;
            if (x.SelectedIndex != -1)
            {
                result = ((SchemaColumn)x.SelectedItem).Formula;
            }
            return result;
        }

        /// <summary>
        /// Returns the selected column's Description with spaces turned into underscores, so "Road
        /// Width" becomes "Road_Width". It returns an empty string when nothing is selected.
        /// </summary>
        private string GetColumnDescription(ComboBox x)
        {
            string result = string.Empty;
            if (x.SelectedIndex != -1)
			{
                result = ((SchemaColumn)x.SelectedItem).Description.Replace(' ', '_');
            }
            return result;
        }

        /// <summary>
        /// Resets a per-item float attribute named baseName plus a suffix to 0 on every overlay
        /// item under a class-tree filter. It then finds, for each link returned by
        /// ApplyRiskFilter, the nearest overlay item within the distance typed into
        /// linkValueTextBox, and writes back how many links chose each item. A warning box is shown
        /// instead when the overlay scan or the link filter finds nothing.
        /// </summary>
        private void AssignLinkRiskClasses()
        {
            this.desktop.CreateClassTreeFilter(StringResources.GetString(1242251756), StringResources.GetString(1242251550));
            if (this.desktop.ScanOverlay(StringResources.GetString(1242253639), this.overlayNumber, StringResources.GetString(1242251756), string.Empty) > 0)
            {
                // The progress message is swapped out while the attribute is reset and then
                // restored.
                string message = this.progressForm.Message;
                this.progressForm.Message = StringResources.GetString(1242253687);
                // Zeroing every matched item first means items that no link chooses end with 0
                // rather than an old count, because the update loop below touches only items that
                // have at least one link.
                this.desktop.SetListFlt(StringResources.GetString(1242253639), this.baseName + StringResources.GetString(1242262033), 0.0);
                this.desktop.EmptyList(StringResources.GetString(1242253639));
                this.progressForm.Message = message;

                // overlayFilter is combined only after the reset. The reset therefore covers
                // everything under the class-tree filter, while the scans in
                // FindNearestOverlayIndex use the narrowed filter of the same name.
                if (this.overlayFilter != string.Empty)
                {
                    this.desktop.CombineFilter(StringResources.GetString(1242251756), StringResources.GetString(1242251756), this.overlayFilter, 1);
                }
                string text = this.ApplyRiskFilter(RiskType.LinkRelatedRisk, null);
                if (text != null)
                {
                    Dictionary<int, int> dictionary = new Dictionary<int, int>();
                    // double.Parse throws on text that is not a number. The value becomes the
                    // largest search radius passed to FindNearestOverlayIndex.
                    double num = double.Parse(this.linkValueTextBox.Text);
                    int listSize = this.desktop.GetListSize(text);
                    int num2 = 0;
                    for (int i = 0; i < listSize; i++)
                    {
                        this.desktop.OpenList(text, i);
                        double num3 = this.desktop.EvaluateFlt(0, 0, StringResources.GetString(1242253048));
                        double num4 = this.desktop.EvaluateFlt(0, 0, StringResources.GetString(1242252810));
                        this.desktop.GetInt(0, 0, StringResources.GetString(1242251353));
                        // num2 rises by at most one per link, so the bar trails the true
                        // percentage. With 50 links, i=1 gives 2% and reports 0, then i=2 gives 4%
                        // and reports 1.
                        double num5 = (double)i / listSize * 100.0;
                        if (num5 > num2)
                        {
                            this.progressForm.progress = num2++;
                        }
                        // -1 means no overlay item was found within the radius, so the link is not
                        // counted.
                        int num6 = this.FindNearestOverlayIndex(num3, num4, num);
                        if (num6 != -1)
                        {
                            int num7;
                            // Keys are the integer attribute read from the nearest overlay item;
                            // values are link counts. For example, three links nearest to item 12
                            // give dictionary[12] = 3.
                            if (dictionary.TryGetValue(num6, out num7))
                            {
                                num7++;
                                dictionary[num6] = num7;
                            }
                            else
                            {
                                dictionary.Add(num6, 1);
                            }
                        }
                    }
                    this.desktop.EmptyList(text);

                    // Removes the circle locus that FindNearestOverlayIndex leaves behind after
                    // its last scan.
                    this.desktop.DeleteNolObject(Utils.NolNumber(this.desktop, this.desktop.GetStr(2, 0, StringResources.GetString(1242267422))), StringResources.GetString(1242267403), StringResources.GetString(1242253460));
                    // Stores overlayNumber in a desktop integer setting before the items are
                    // opened by the keys collected from that overlay.
                    this.desktop.SetInt(4, 0, StringResources.GetString(1242257517), this.overlayNumber);
                    foreach (KeyValuePair<int, int> current in dictionary)
                    {
                        // Each item is opened, its float attribute set to the link count, and then
                        // committed with UpdateItem.
                        this.desktop.OpenItem(current.Key);
                        this.desktop.SetFlt(0, 0, this.baseName + StringResources.GetString(1242262033), (double)current.Value);
                        this.desktop.UpdateItem();
                    }
                }
                else
                {
                    MessageBox.Show(new Form { TopMost = true }, StringResources.GetString(1242253444), AppName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    return;
                }
            }
            else
            {
                MessageBox.Show(new Form { TopMost = true }, StringResources.GetString(1242253524), AppName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }
        }

        /// <summary>
        /// Searches outward from point (x, y) in circles of radius 10, 60, 110 and so on, capped at
        /// z. At the first radius whose scan yields a usable item, it returns the integer attribute
        /// of the item whose closest point is nearest to (x, y). It returns -1 when no radius up to
        /// z gives one. For z=100 the radii are 10, 60 and 100; for z=5 there is a single scan at
        /// 5.
        /// </summary>
        private int FindNearestOverlayIndex(double x, double y, double z)
        {
            int result = -1;

            int num = 0;
            double num2 = 0.0;
            // The test uses the radius from the previous pass. The pass whose computed radius
            // first exceeds z still runs once with the radius capped at z, and then the loop ends.
            while (num2 <= z)
            {
                num2 = 10.0 + (double)num * 50.0;
                double num3 = num2;
                if (num3 > z)
                {
                    num3 = z;
                }
                this.desktop.CreateCircleLocus(StringResources.GetString(1242253460), x, y, num3);
                // When a locus name is set, it is combined into the circle so that only items
                // inside both are scanned.
                if (this.locusName != string.Empty)
                {
                    this.desktop.CombineLocus(StringResources.GetString(1242253460), StringResources.GetString(1242253460), this.locusName, 1);
                }
                this.desktop.ChangeLocusTestMode(StringResources.GetString(1242253460), 2, 2);
                // Scans the overlay under the class-tree filter prepared by AssignLinkRiskClasses,
                // limited to the circle.
                int num4 = this.desktop.ScanOverlay(StringResources.GetString(1242253567), this.overlayNumber, StringResources.GetString(1242251756), StringResources.GetString(1242253460));
                if (num4 > 0)
                {
                    int num5 = -1;
                    // Starts at double.MaxValue so the first valid distance always becomes the
                    // best so far.
                    double num6 = 1.7976931348623157E+308;
                    for (int i = 0; i < num4; i++)
                    {
                        this.desktop.OpenList(StringResources.GetString(1242253567), i);
                        // Any exception from GetClosestPt or from splitting the position skips
                        // that item without ending the search.
                        try
                        {
                            string pos = this.desktop.GetClosestPt(x, y, num3);
                            double num8;
                            double num9;
                            double po;
                            // The item is measured only when SplitPos returns true.
                            if (Utils.SplitPos(this.desktop, pos, out num8, out num9, out po))
                            {
                                double distanceBetween2Points = Utils.GetDistanceBetween2Points(x, y, num8, num9);
                                // Strict less-than means that, on equal distances, the item opened
                                // earlier in the list wins.
                                if (distanceBetween2Points < num6)
                                {
                                    num5 = this.desktop.GetInt(0, 0, StringResources.GetString(1242251353));
                                    num6 = distanceBetween2Points;
                                }
                            }
                        }
                        catch { }
                    }
                    this.desktop.EmptyList(StringResources.GetString(1242253567));
                    // Ends the search at the first radius that produced an item, so larger circles
                    // are never scanned.
                    if (num5 != -1)
                    {
                        result = num5;
                        break;
                    }
                }

                num++;
            }
            return result;
        }

        /// <summary>
        /// Chooses an overlay by risk type: the link combo for link risk, the attribute combo for
        /// attribute risk, or the y argument for AttributeRiskPlus. For the two attribute types it
        /// also builds a rectangle locus from the extent of a named list. It scans that overlay
        /// with the overlay's own filter and its combined locus, and returns the result list name,
        /// or null when nothing matched.
        /// </summary>
        private string ApplyRiskFilter(RiskType x, Overlay y)
        {
            string result;
            Overlay overlay = null;
            string text = string.Empty;

            switch (x)
            {
                case RiskType.LinkRelatedRisk:
                    overlay = (Overlay)this.linkOverlayCombo.SelectedItem;
                    break;

                case RiskType.AttributeRisk:
                    {
                        overlay = (Overlay)this.attributeOverlayCombo2.SelectedItem;
                        string listExtent = this.desktop.GetListExtent(StringResources.GetString(1242262258));
                        double num;
                        double num2;
                        double num3;
                        double num4;
                        double num5;
                        double num6;
                        // SplitExtent yields six numbers. The rectangle is built from the first,
                        // second, fourth and fifth of them.
                        Utils.SplitExtent(this.desktop, listExtent, out num, out num2, out num3, out num4, out num5, out num6);
                        this.desktop.CreateRectLocus(StringResources.GetString(1242253539), num, num2, num4, num5);
                        this.desktop.ChangeLocusTestMode(StringResources.GetString(1242253539), 2, 2);
                        text = StringResources.GetString(1242253539);
                        break;
                    }
                case RiskType.AttributeRiskPlus:
                    {
                        if (y == null)
                        {
                            // AttributeRiskPlus needs the caller to supply the overlay, and throws
                            // with a resource message when it is missing.
                            throw new Exception(StringResources.GetString(1242253342));
                        }
                        overlay = y;
                        string listExtent2 = this.desktop.GetListExtent(StringResources.GetString(1242262258));
                        double num2;
                        double num;
                        double num8;
                        double num3;
                        double num5;
                        double num7;
                        // The same six outputs under different local names. The rectangle again
                        // takes the first, second, fourth and fifth positions, matching the
                        // AttributeRisk case.
                        Utils.SplitExtent(this.desktop, listExtent2, out num, out num2, out num8, out num3, out num5, out num7);
                        this.desktop.CreateRectLocus(StringResources.GetString(1242253539), num, num2, num3, num5);
                        this.desktop.ChangeLocusTestMode(StringResources.GetString(1242253539), 2, 2);
                        text = StringResources.GetString(1242253539);
                        break;
                    }
                default:
                    MessageBox.Show(new Form { TopMost = true }, StringResources.GetString(1242253350), AppName, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    break;
            }

            string locus = string.Empty;
            string text2 = string.Empty;
            try
            {
                this.desktop.GetOverlayFilter(overlay.OverlayNo, StringResources.GetString(1242253426));
                locus = StringResources.GetString(1242253426);
            }
            catch { }
            try
            {
                this.desktop.GetOverlayLocus(overlay.OverlayNo, StringResources.GetString(1242254229));
                text2 = StringResources.GetString(1242254229);
            }
            catch { }

            string text3 = StringResources.GetString(1242254221);
            // With no overlay locus, the rectangle is used alone. When both exist, the rectangle
            // is merged into the overlay locus. For link risk there is no rectangle, so only the
            // overlay locus, if any, applies.
            if (text2 == string.Empty && text != string.Empty)
            {
                text2 = text;
            }
            else if (text2 != string.Empty && text != string.Empty)
            {
                this.desktop.CombineLocus(text2, text2, text, 1);
            }
            // `locus` holds the overlay filter name here and is passed in the filter position.
            if (this.desktop.ScanOverlay(text3, overlay.OverlayNo, locus, text2) > 0)
            {
                result = text3;
            }
            else
            {
                // Null tells AssignLinkRiskClasses that there is nothing to count.
                result = null;
            }
            return result;
        }

        /// <summary>
        /// Reads every value of expression y for list x through a temporary cursor and returns a
        /// one-column table of doubles. It reports the smallest value in z and the largest in a.
        /// Entries equal to one resource marker string are skipped, so "3,1,&lt;marker&gt;,7" gives
        /// rows 3, 1 and 7 with z=1 and a=7.
        /// </summary>
        private DataTable LoadCursorValues(string x, string y, out double z, out double a)
        {
            DataTable result = null;
            this.desktop.OpenListCursor(StringResources.GetString(1242257435), x, y);
            string cursorValues = this.desktop.GetCursorValues(StringResources.GetString(1242257435), 0, 0, StringResources.GetString(1242266933), StringResources.GetString(1242257462));
            this.desktop.CloseCursor(StringResources.GetString(1242257435));

            // The cursor text is split on commas. Each remaining piece is parsed with
            // double.Parse, which throws on non-numeric text.
            string[] array = cursorValues.Split(new char[]{','});
            result = new DataTable(StringResources.GetString(1242254266));
            DataColumn column = new DataColumn(StringResources.GetString(1242254249), typeof(double));
            result.Columns.Add(column);
            // The starting extremes are the opposite limits. If every entry is skipped, the table
            // is empty, z stays double.MaxValue and a stays double.MinValue.
            z = double.MaxValue;
            a = double.MinValue;
            for (int i = 0; i <= array.GetUpperBound(0); i++)
            {
                if (array[i] != StringResources.GetString(1242257462))
                {
                    double num = double.Parse(array[i]);
                    if (num < z)
                    {
                        z = num;
                    }
                    if (num > a)
                    {
                        a = num;
                    }
                    result.Rows.Add(new object[]
                    {
                        num
                    });
                }
            }
            return result;
        }

        /// <summary>
        /// Rebuilds classGrid from dataTable and the selected class set. It optionally drops zero
        /// values, computes class boundaries using the method picked in defaultMappingCombo, counts
        /// the values in each class, and writes one row per class. It ends by rebuilding
        /// filterSummary.
        /// </summary>
        private void RefreshRiskGrid()
        {
            this.filterSummary = null;
            // isInitialised stays true while the grid is refilled, so OnRiskCellValueChanged
            // ignores these changes. It is cleared again at the end of the method.
            this.isInitialised = true;
            this.addRuleButton.Enabled = false;
            this.classGrid.Rows.Clear();
            if (this.dataTable != null)
            {
                if (this.defaultMappingCombo.SelectedItem.ToString() == StringResources.GetString(1242259300))
                {
                    this.PrepareCustomBreaks(this.desktop);
                }

                this.isTopologyChecked = (this.desktop.GetProfileStr(StringResources.GetString(1242254301), StringResources.GetString(1242262613)) == StringResources.GetString(1242262766));
                // num3 = 10^num, where num is a digit count from the profile. "2" gives 100;
                // unparseable or negative text leaves num3 at 1.
                int num3 = 1;
                int num;
                int.TryParse(this.desktop.GetProfileStr(StringResources.GetString(1242254306), string.Empty), out num);
                for (int i = 0; i < num; i++)
                {
                    num3 *= 10;
                }
                if (this.classSetCombo.SelectedIndex != -1)
                {
                    FormRiskMapping.RiskClassSet classSet = (FormRiskMapping.RiskClassSet)this.classSetCombo.SelectedItem;
                    // The lower boundary defaults to lowerBound. When zeros are excluded, it
                    // becomes the smallest remaining non-zero value.
                    double val = this.lowerBound;
                    DataTable workTable = this.dataTable.Copy();
                    if (this.excludeZeroCheck.Checked)
                    {
                        val = double.MaxValue;
                        // Walking from the end keeps the remaining indices valid when Delete
                        // removes a row from the copy.
                        for (int j = workTable.Rows.Count - 1; j >= 0; j--)
                        {
                            double num2 = (double)workTable.Rows[j][StringResources.GetString(1242254249)];
                            if (this.isTopologyChecked)
                            {
                                // Truncates toward zero to num decimals only for this comparison.
                                // With num=2, 0.004 counts as zero and its row is dropped; 1.239
                                // is compared as 1.23.
                                num2 = Math.Truncate(num2 * num3) / num3;
                            }

                            if (num2 == 0)
                            {
                                workTable.Rows[j].Delete();
                            }
                            else if (num2 < val)
                            {
                                val = num2;
                            }
                        }
                    }
                    if (workTable.Rows.Count > 0)
                    {
                        // array holds one more entry than there are classes (the lower and upper
                        // boundary of every class); array2 holds one count per class.
                        double[] array = new double[classSet.GetClasses().Count + 1];
                        double[] array2 = new double[classSet.GetClasses().Count];
                        array[0] = val;
                        if (this.isBasisNone)
                        {
                            array[0] = Math.Floor(val);
                        }
                        // The top boundary is maximumCost + 1 so that the largest value still
                        // falls inside the last class.
                        array[classSet.GetClasses().Count] = this.maximumCost + 1.0;
                        DataTable dataTable2 = null;
                        if (this.defaultMappingCombo.SelectedItem.ToString() == StringResources.GetString(1242254141))
                        {
                            // A sorted copy is built only for this mapping choice. The equal-count
                            // and quantile helpers read rows by position and depend on this
                            // ordering.
                            dataTable2 = new DataView(workTable)
                            {
                                Sort = StringResources.GetString(1242254127)
                            }.ToTable();
                        }
                        // Both halves require isBasisNone and the same mapping choice; they differ
                        // only in the risk type, life or link.
                        if ((this.riskType == RiskType.LifeRisk && this.isBasisNone && this.defaultMappingCombo.SelectedItem.ToString() == StringResources.GetString(1242254141)) || (this.riskType == RiskType.LinkRelatedRisk && this.isBasisNone && this.defaultMappingCombo.SelectedItem.ToString() == StringResources.GetString(1242254141)))
                        {
                            this.ComputeEqualCountBreaks(dataTable2, classSet.GetClasses().Count, ref array);
                        }
                        else
                        {
                            if (this.defaultMappingCombo.SelectedItem.ToString() == StringResources.GetString(1242255815))
                            {
                                for (int k = 1; k < classSet.GetClasses().Count; k++)
                                {
                                    // Evenly spaced boundaries. With val=0, maximumCost=100 and 4
                                    // classes they are 0, 25, 50 and 75, and the top boundary is
                                    // 101.
                                    array[k] = array[0] + (this.maximumCost - val) / classSet.GetClasses().Count * k;
                                }
                            }
                            else if (this.defaultMappingCombo.SelectedItem.ToString() == StringResources.GetString(1242254141))
                            {
                                this.ComputeQuantileBreaks(dataTable2, classSet.GetClasses().Count, ref array);
                            }
                            else if (this.defaultMappingCombo.SelectedItem.ToString() == StringResources.GetString(1242259300))
                            {
                                this.ComputeCustomBreaks(classSet.GetClasses().Count, ref array);
                            }
                            else
                            {
                                MessageBox.Show(new Form { TopMost = true }, StringResources.GetString(1242254175), AppName, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                            }
                            // For these two mapping choices the inner boundaries are floored when
                            // isBasisNone is set, so 25.6 becomes 25.
                            if (this.isBasisNone)
                            {
                                if (this.defaultMappingCombo.SelectedItem.ToString() == StringResources.GetString(1242254141) || this.defaultMappingCombo.SelectedItem.ToString() == StringResources.GetString(1242255815))
                                {
                                    for (int l = 1; l < classSet.GetClasses().Count; l++)
                                    {
                                        array[l] = Math.Floor(array[l]);
                                    }
                                }
                            }
                        }
                        // num is parsed again from the same profile entry. The truncation covers
                        // every lower boundary but not the top one.
                        if (this.isTopologyChecked && !this.isBasisNone && int.TryParse(this.desktop.GetProfileStr(StringResources.GetString(1242254306), string.Empty), out num))
                        {
                            for (int m = 0; m < classSet.GetClasses().Count; m++)
                            {
                                array[m] = Math.Truncate(array[m] * num3) / num3;
                            }
                        }
                        // Counts workTable rows between consecutive boundaries using a resource
                        // filter format. The mapping choice served by ComputeCustomBreaks uses a
                        // different filter format.
                        for (int n = 0; n < classSet.GetClasses().Count; n++)
                        {
                            if (this.defaultMappingCombo.SelectedItem.ToString() == StringResources.GetString(1242255815) || this.defaultMappingCombo.SelectedItem.ToString() == StringResources.GetString(1242254141))
                            {
                                array2[n] = (double)workTable.Select(string.Format(StringResources.GetString(1242254205), array[n], array[n + 1])).Length;
                            }
                            else if (this.defaultMappingCombo.SelectedItem.ToString() == StringResources.GetString(1242259300))
                            {
                                array2[n] = (double)workTable.Select(string.Format(StringResources.GetString(1242253982), array[n], array[n + 1])).Length;
                            }
                            else
                            {
                                MessageBox.Show(new Form { TopMost = true }, StringResources.GetString(1242254175), AppName, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                            }
                        }

                        // One grid row per class: the class name, a colour from the class set's
                        // RGB lists, the lower bound, the upper bound (left empty on the last
                        // row), the percentage and the count. rowCount equals num4 because the
                        // grid was cleared first.
                        for (int num4 = 0; num4 < classSet.GetClasses().Count; num4++)
                        {
                            int rowCount = this.classGrid.Rows.Count;
                            DataGridViewRow dataGridViewRow = new DataGridViewRow();
                            this.classGrid.Rows.Add(dataGridViewRow);
                            this.classGrid.Rows[rowCount].Cells[0].Value = classSet.GetClass(num4);
                            this.classGrid.Rows[rowCount].Cells[0].Style.BackColor = Color.FromArgb(classSet.GetReds()[num4], classSet.GetGreens()[num4], classSet.GetBlues()[num4]);
                            this.classGrid.Rows[rowCount].Cells[1].Value = this.FormatValue(array[rowCount], this.isTopologyChecked, num);
                            if (num4 < classSet.GetClasses().Count - 1)
                            {
                                this.classGrid.Rows[rowCount].Cells[2].Value = this.FormatValue(array[rowCount + 1], this.isTopologyChecked, num);
                            }
                            // Percentage of the filtered rows, so 5 of 20 rows shows 25, laid out
                            // by a resource format.
                            this.classGrid.Rows[rowCount].Cells[3].Value = string.Format(StringResources.GetString(1242253997), array2[rowCount] / workTable.Rows.Count * 100.0);
                            this.classGrid.Rows[rowCount].Cells[4].Value = array2[rowCount].ToString();
                        }
                        this.classGrid.ClearSelection();
                    }
                }
                // The add-rule button is enabled only when at least one class row was written.
                this.addRuleButton.Enabled = (this.classGrid.RowCount > 0);
                this.filterSummary = this.BuildFilterSummary();
            }
            this.isInitialised = false;
        }

        /// <summary>
        /// When y is true and isBasisNone is false, the value is formatted with a resource format
        /// built from the digit count z. Otherwise default ToString is used.
        /// </summary>
        private string FormatValue(double x, bool y, int z)
		{
            if (y && !this.isBasisNone)
            {
                return x.ToString(string.Format(StringResources.GetString(1242254035), z));
            }
            return x.ToString();
        }

        /// <summary>
        /// When the user edits a lower bound in column 1, this recounts that class and copies the
        /// new value into the previous row's upper bound, then recounts that row too. Counts and
        /// percentages here are taken from the full dataTable rather than the zero-filtered copy
        /// used in RefreshRiskGrid.
        /// </summary>
        private void OnRiskCellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (!this.isInitialised)
            {
                if (e.RowIndex != -1)
                {
                    if (e.ColumnIndex == 1)
                    {
                        string arg = StringResources.GetString(1242254249);
                        // The column name in the filter changes for the mapping choice that also
                        // selects ComputeCustomBreaks.
                        if (this.defaultMappingCombo.SelectedItem.ToString() == StringResources.GetString(1242259300))
                        {
                            arg = StringResources.GetString(1242254020);
                        }
                        if (double.TryParse(this.classGrid.Rows[e.RowIndex].Cells[1].Value.ToString(), out _))
                        {
                            DataRow[] array = null;
                            // The last row has no upper bound, so it uses a one-sided filter from
                            // its lower bound upward.
                            if (e.RowIndex < this.classGrid.RowCount - 1)
                            {
                                array = this.dataTable.Select(string.Format(StringResources.GetString(1242254071), arg, this.classGrid.Rows[e.RowIndex].Cells[1].Value, this.classGrid.Rows[e.RowIndex].Cells[2].Value));
                            }
                            else
                            {
                                array = this.dataTable.Select(string.Format(StringResources.GetString(1242253844), arg, this.classGrid.Rows[e.RowIndex].Cells[1].Value));
                            }
                            this.classGrid.Rows[e.RowIndex].Cells[3].Value = string.Format(StringResources.GetString(1242253997), (double)array.Length / this.dataTable.Rows.Count * 100.0);
                            this.classGrid.Rows[e.RowIndex].Cells[4].Value = array.Length.ToString();
                            // Row 0 has no previous row to adjust.
                            if (e.RowIndex > 0)
                            {
                                this.classGrid.Rows[e.RowIndex - 1].Cells[2].Value = this.classGrid.Rows[e.RowIndex].Cells[1].Value;
                                array = this.dataTable.Select(string.Format(StringResources.GetString(1242254071), arg, this.classGrid.Rows[e.RowIndex - 1].Cells[1].Value, this.classGrid.Rows[e.RowIndex - 1].Cells[2].Value));
                                this.classGrid.Rows[e.RowIndex - 1].Cells[3].Value = string.Format(StringResources.GetString(1242253997), (double)array.Length / this.dataTable.Rows.Count * 100.0);
                                this.classGrid.Rows[e.RowIndex - 1].Cells[4].Value = array.Length.ToString();
                            }
                        }
                        else
                        {
                            // Non-numeric input clears the count cells and warns the user without
                            // changing the neighbouring row.
                            this.classGrid.Rows[e.RowIndex].Cells[3].Value = string.Empty;
                            this.classGrid.Rows[e.RowIndex].Cells[4].Value = string.Empty;
                            MessageBox.Show(new Form { TopMost = true }, StringResources.GetString(1242253831), AppName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Fills z with y lower boundaries so the classes hold roughly equal row counts. Values are
        /// treated as integers, rounded by Convert.ToInt32, and x must be sorted so that its first
        /// and last rows give the minimum and maximum.
        /// </summary>
        private void ComputeEqualCountBreaks(DataTable x, int y, ref double[] z)
        {
            if (x != null)
            {
                if (x.Rows.Count > 0)
                {
                    int num = Convert.ToInt32(x.Rows[0][StringResources.GetString(1242254249)]);
                    int num2 = Convert.ToInt32(x.Rows[x.Rows.Count - 1][StringResources.GetString(1242254249)]);
                    // Row 0 holds each integer from the minimum to the maximum; row 1 holds how
                    // many table rows the resource filter matches for that integer. list keeps
                    // only the integers that have rows.
                    int[,] array = new int[2, num2 - num + 1];
                    List<int> list = new List<int>();
                    if (num == num2)
                    {
                        list.Add(num);
                    }
                    else
                    {
                        for (int i = 0; i < num2 - num + 1; i++)
                        {
                            array[0, i] = num + i;
                            DataRow[] array2 = x.Select(string.Format(StringResources.GetString(1242253865), num + i));
                            array[1, i] = array2.Length;
                            if (array2.Length != 0)
                            {
                                list.Add(num + i);
                            }
                        }
                    }
                    // With no more distinct values than classes, each value becomes a boundary,
                    // followed by consecutive integers. For values {2, 2, 5} and y=4, z gets 2, 5,
                    // 6 and 7.
                    if (list.Count <= y)
                    {
                        int num3 = 1;
                        for (int j = 0; j < y; j++)
                        {
                            if (j < list.Count)
                            {
                                z[j] = (double)list[j];
                            }
                            else
                            {
                                z[j] = (double)(list[list.Count - 1] + num3++);
                            }
                        }
                    }
                    else
                    {
                        z[0] = (double)array[0, 0];
                        int num4 = 0;
                        int num5 = 0;
                        for (int k = 1; k < y; k++)
                        {
                            // Target size for class k is the rows still unassigned divided by the
                            // classes left, rounded. For 10 rows and y=3, k=1 gives 3.
                            int num6 = Convert.ToInt32((double)(x.Rows.Count - num4) / (double)(y + 1 - k));
                            int l = 0;
                            int num7 = num5;
                            // Adds bin counts until the target is reached, and the boundary
                            // becomes the next bin's value. For values 1, 1, 2, 3, 3, 3 with y=2,
                            // the target is 3; bins 1 and 2 supply it, so z[1] is 3. The walk
                            // stops at the last bin.
                            while (l < num6)
                            {
                                l += array[1, num7];
                                if (num7 == array.GetUpperBound(1))
                                {
                                    break;
                                }
                                num4 += array[1, num7];
                                num7++;
                            }
                            z[k] = (double)array[0, num7];
                            num5 = num7;
                        }
                    }
                }
            }
        }

		/// <summary>
		/// Fills z with y lower boundaries taken at evenly spaced positions in the sorted table x.
		/// z[0] is the first value.
		/// </summary>
		private void ComputeQuantileBreaks(DataTable x, int y, ref double[] z)
		{
            if (x != null)
            {
                if (x.Rows.Count > 0)
                {
                    z[0] = (double)x.Rows[0][StringResources.GetString(1242254249)];
                    int num = 0;
                    for (int i = 1; i < y; i++)
                    {
                        // Spreads the remaining rows over the remaining classes using integer
                        // division. For 6 rows and y=2, the first boundary is picked at position
                        // (6-0-1)/2 = 2.
                        int num2 = num + (x.Rows.Count - num - 1) / (y + 1 - i);
                        double num3 = (double)x.Rows[num2][StringResources.GetString(1242254249)];
                        double num4 = num3;
                        // Steps forward past values that do not exceed the previous boundary, so
                        // that boundaries stay distinct while the end is not reached. For values
                        // 0, 0, 0, 0, 5, 6 it moves from position 2 to position 4 and picks 5.
                        while (num3 <= num4 && num3 <= z[i - 1] && num2 < x.Rows.Count - 1)
                        {
                            num2++;
                            num3 = (double)x.Rows[num2][StringResources.GetString(1242254249)];
                        }
                        z[i] = num3;
                        num = num2;
                    }
                }
            }
        }

        /// <summary>
        /// Joins up to three terms with '+', one for each column combo whose index is above 0. Each
        /// term combines the overlay name, the column formula, an optional custom factor and a
        /// closing piece. The area option wraps the sum with a factor of 1,000,000, or 2,589,988.11
        /// when the lowered unit text matches a resource string. The property option wraps it with
        /// the life field's formula. With neither option, the plain sum is returned.
        /// </summary>
        private string BuildLinkExpression()
        {
            string result = string.Empty;
            Overlay overlay = (Overlay)this.overlayCombo2.SelectedItem;
            StringBuilder stringBuilder = new StringBuilder();
            // Index 0 counts as no column selected, so that combo adds no term.
            if (this.firstColumnCombo.SelectedIndex > 0)
            {
                SchemaColumn schemaColumn = (SchemaColumn)this.firstColumnCombo.SelectedItem;
                stringBuilder.AppendFormat(StringResources.GetString(1242253915), overlay.Name, schemaColumn.Formula);
                if (this.firstColumnCustomCheck.Checked)
                {
                    stringBuilder.AppendFormat(StringResources.GetString(1242253934), this.firstColumnCustomBox.Text);
                }
                stringBuilder.AppendFormat(StringResources.GetString(1242254739));
            }
            if (this.secondColumnCombo.SelectedIndex > 0)
            {
                if (stringBuilder.Length > 0)
                {
                    stringBuilder.Append('+');
                }
                SchemaColumn schemaColumn = (SchemaColumn)this.secondColumnCombo.SelectedItem;
                stringBuilder.AppendFormat(StringResources.GetString(1242253915), overlay.Name, schemaColumn.Formula);
                if (this.secondColumnCustomCheck.Checked)
                {
                    stringBuilder.AppendFormat(StringResources.GetString(1242253934), this.secondColumnCustomBox.Text);
                }
                stringBuilder.AppendFormat(StringResources.GetString(1242254739));
            }
            if (this.thirdColumnCombo.SelectedIndex > 0)
            {
                if (stringBuilder.Length > 0)
                {
                    stringBuilder.Append('+');
                }
                SchemaColumn schemaColumn = (SchemaColumn)this.thirdColumnCombo.SelectedItem;
                stringBuilder.AppendFormat(StringResources.GetString(1242253915), overlay.Name, schemaColumn.Formula);
                // The third column's custom factor depends on the third column's checkbox.
                if (this.thirdColumnCustomCheck.Checked)
                {
                    stringBuilder.AppendFormat(StringResources.GetString(1242253934), this.thirdColumnCustomBox.Text);
                }
                stringBuilder.AppendFormat(StringResources.GetString(1242254739));
            }

            // The area option is checked first and returns at once, so the property option applies
            // only when the area option is not checked.
            if (this.calculationAreaRadio.Checked)
            {
                double num = 1000000.0;
                if (this.quantityFieldCombo.Text.ToLower() == StringResources.GetString(1242254747))
                {
                    num = 2589988.11;
                }
                StringBuilder stringBuilder2 = new StringBuilder();
                stringBuilder2.Append('(');
                stringBuilder2.Append(stringBuilder.ToString());
                stringBuilder2.AppendFormat(StringResources.GetString(1242254732), num);
                result = stringBuilder2.ToString();
                return result;
            }
            if (this.calculationPropertyRadio.Checked)
            {
                SchemaColumn schemaColumn = (SchemaColumn)this.lifeFieldCombo.SelectedItem;
                StringBuilder stringBuilder2 = new StringBuilder();
                stringBuilder2.Append('(');
                stringBuilder2.Append(stringBuilder.ToString());
                stringBuilder2.AppendFormat(StringResources.GetString(1242254779), schemaColumn.Formula);
                result = stringBuilder2.ToString();
                return result;
            }
            result = stringBuilder.ToString();
            return result;
        }

		/// <summary>
		/// Builds a single term from the attribute overlay's name. It is returned plain, wrapped
		/// with the area factor, or wrapped with the selected column's formula, depending on which
		/// radio button is checked. With none checked, the result is an empty string.
		/// </summary>
		private string BuildAttributeExpression()
		{
            string result = string.Empty;
            Overlay overlay = (Overlay)this.attributeOverlayCombo.SelectedItem;
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.AppendFormat(StringResources.GetString(1242254767), overlay.Name);
            if (this.attributePlainRadio.Checked)
            {
                result = stringBuilder.ToString();
            }
            else
            {
                if (this.attributeUnitRadio.Checked)
                {
                    double num = 1000000.0;
                    if (this.attributeUnitCombo.Text.ToLower() == StringResources.GetString(1242254747))
                    {
                        num = 2589988.11;
                    }
                    StringBuilder stringBuilder2 = new StringBuilder();
                    stringBuilder2.Append('(');
                    stringBuilder2.Append(stringBuilder.ToString());
                    stringBuilder2.AppendFormat(StringResources.GetString(1242254732), num);
                    result = stringBuilder2.ToString();
                }
                else
                {
                    if (this.attributeColumnRadio.Checked)
                    {
                        SchemaColumn schemaColumn = (SchemaColumn)this.attributeColumnCombo.SelectedItem;
                        StringBuilder stringBuilder2 = new StringBuilder();
                        stringBuilder2.Append('(');
                        stringBuilder2.Append(stringBuilder.ToString());
                        stringBuilder2.AppendFormat(StringResources.GetString(1242254779), schemaColumn.Formula);
                        result = stringBuilder2.ToString();
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Turns each attribute grid row, apart from the last, into one nested clause. A clause is
        /// a resource opening, the row's conditions joined by a connector, and then the row's
        /// value. After the clauses come a trailing "0" and one ')' per clause, so two rows end in
        /// "0))". An empty string is returned when no row produced a clause.
        /// </summary>
        private string BuildCriteriaFilter()
        {
            string result = string.Empty;
            int num = this.attributeGrid.RowCount - 1;
            if (num > 0)
            {
                // The last grid column holds the value, so only the others map to criteria
                // columns. The first combo counts from index 0; the second and third count only
                // above index 0.
                SchemaColumn[] array = new SchemaColumn[this.attributeGrid.ColumnCount - 1];
                if (this.criteriaColumn1Combo.SelectedIndex > -1)
                {
                    array[0] = (SchemaColumn)this.criteriaColumn1Combo.SelectedItem;
                }
                if (this.criteriaColumn2Combo.SelectedIndex > 0)
                {
                    array[1] = (SchemaColumn)this.criteriaColumn2Combo.SelectedItem;
                }
                if (this.criteriaColumn3Combo.SelectedIndex > 0)
                {
                    array[2] = (SchemaColumn)this.criteriaColumn3Combo.SelectedItem;
                }
                int num2 = 0;
                StringBuilder stringBuilder = new StringBuilder();
                for (int i = 0; i < num; i++)
                {
                    bool flag = true;
                    double num3 = 1.0;
                    // With the no-go option on, a row whose last cell is empty or not numeric is
                    // skipped. With it off, every row's value stays 1.0.
                    if (this.noGoEnabledCheck.Checked)
                    {
                        if (this.attributeGrid.Rows[i].Cells[this.attributeGrid.ColumnCount - 1].Value != null)
                        {
                            if (!double.TryParse(this.attributeGrid.Rows[i].Cells[this.attributeGrid.ColumnCount - 1].Value.ToString(), out num3))
                            {
                                flag = false;
                            }
                        }
                        else
                        {
                            flag = false;
                        }
                    }
                    if (flag)
                    {
                        string[] array2 = new string[this.attributeGrid.ColumnCount - 1];
                        for (int j = 0; j < this.attributeGrid.ColumnCount - 1; j++)
                        {
                            if (this.attributeGrid.Columns[j].Visible)
                            {
                                if (this.attributeGrid.Rows[i].Cells[j].Value != null)
                                {
                                    array2[j] = this.attributeGrid.Rows[i].Cells[j].Value.ToString();
                                }
                                else
                                {
                                    array2[j] = string.Empty;
                                }
                            }
                        }
                        if (array2[0] != string.Empty || array2[1] != string.Empty || array2[2] != string.Empty)
                        {
                            bool flag2 = false;
                            bool flag3 = false;
                            bool flag4 = false;
                            StringBuilder stringBuilder2 = new StringBuilder(StringResources.GetString(1242258378));
                            for (int k = 0; k < this.attributeGrid.ColumnCount - 1; k++)
                            {
                                if (!string.IsNullOrWhiteSpace(array2[k]))
                                {
                                    // flag3 puts the connector only before the second and later
                                    // conditions.
                                    if (flag3)
                                    {
                                        stringBuilder2.Append(StringResources.GetString(1242258431));
                                    }
                                    flag2 = this.IsEligibleFormula(array[k].Formula);
                                    string data;
                                    flag4 = this.TryBuildCondition(array[k].Formula, array2[k], out data);
                                    // An eligible formula with a built condition uses that
                                    // condition. An eligible formula without one falls back to
                                    // comparing the formula with the quoted cell text, using a
                                    // resource operator when the regex matches and '=' otherwise.
                                    // A non-eligible formula adds the built condition only if
                                    // there is one.
                                    if (flag2 && flag4)
                                    {
                                        stringBuilder2.Append(data);
                                    }
                                    else if (flag2)
                                    {
                                        stringBuilder2.Append(StringResources.GetString(1242258403));
                                        stringBuilder2.Append(array[k].Formula);
                                        stringBuilder2.Append(StringResources.GetString(1242258204));
                                        if (Regex.Matches(array2[k], StringResources.GetString(1242258183)).Count > 0)
                                        {
                                            stringBuilder2.Append(StringResources.GetString(1242258187));
                                        }
                                        else
                                        {
                                            stringBuilder2.Append('=');
                                        }
                                        stringBuilder2.Append('\'');
                                        stringBuilder2.Append(array2[k]);
                                        stringBuilder2.Append('\'');
                                    }
                                    else
                                    {
                                        if (flag4)
                                        {
                                            stringBuilder2.Append(data);
                                        }
                                    }
                                    flag3 = true;
                                }
                            }
                            stringBuilder2.AppendFormat(StringResources.GetString(1242258238), num3);
                            stringBuilder.Append(stringBuilder2.ToString());
                            num2++;
                        }
                    }
                }
                stringBuilder.Append('0');
                for (int l = 0; l < num2; l++)
                {
                    stringBuilder.Append(')');
                }
                // The builder already holds "0" even when no clause was made, so num2 decides
                // whether the result stays empty.
                if (num2 > 0)
                {
                    result = stringBuilder.ToString();
                }
            }
            return result;
        }

        /// <summary>
        /// True only when x contains one resource string and its upper-cased form does not contain
        /// another.
        /// </summary>
        private bool IsEligibleFormula(string x)
        {
            bool result = false;
            if (x.Contains(StringResources.GetString(1242262249)) && !x.ToUpper().Contains(StringResources.GetString(1242254838)))
            {
                result = true;
            }
            return result;
        }
	}
}

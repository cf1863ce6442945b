/*
 * Builds a grid of rectangular cells over an extent chosen in the dialog and loads it into the GIS
 * desktop as a new overlay. On load the form restores earlier choices from profile strings. setOk
 * enables the OK button only while an extent mode is chosen and a cell size is entered. Clicking
 * OK runs getExtent and getGridSize, saves the settings and snaps the extent outward to whole
 * cells. After the user confirms, it writes the cells as a GeoJSON FeatureCollection file, imports
 * that file, styles and renames the new overlay, and can delete cells that touch none of the
 * selected items.
 */
using GisLinkAddIn;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace riskModeller
{
    /// <summary>
    /// Dialog that owns one grid run from start to finish; every GIS read and edit goes through the
    /// Desktop passed in.
    /// </summary>
    public class FormGrid : Form
    {
        // object type used to read system wide settings
        private const int SystemObjectType = 2;

        /// <summary>
        /// Desktop handle used for all GIS calls in this form, including those made through Utils;
        /// it is set once in the constructor.
        /// </summary>
        private Talbenor.SIS.GisLink.Library.Desktop _sis;
        /// <summary>
        /// Set by getExtent in overlay mode and appended to the new overlay's name, so it only has
        /// a value after getExtent has run in that mode.
        /// </summary>
        private string _selectedOverlayName;
        /// <summary>
        /// Placeholder put in the polygon name combo on load; buttonOk_Click treats text still
        /// equal to it as no name chosen.
        /// </summary>
        private string _comboboxText = "Enter or select grid name";

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Button buttonClose;
        private System.Windows.Forms.Button buttonOk;
        private System.Windows.Forms.GroupBox groupBoxExtent;
        private System.Windows.Forms.CheckBox checkBoxPolygonIntersect;
        private System.Windows.Forms.ComboBox comboBoxOverlay;
        private System.Windows.Forms.RadioButton radioButtonExtentPolygon;
        private System.Windows.Forms.RadioButton radioButtonExtentOverlay;
        private System.Windows.Forms.RadioButton radioButtonExtentWindow;
        private System.Windows.Forms.GroupBox groupBoxCellSize;
        private System.Windows.Forms.ComboBox comboBoxCellSize;
        private System.Windows.Forms.ComboBox comboBoxPolygonName;

        /// <summary>
        /// Only stores the Desktop; the GIS is first queried in FormGrid_Load, once the controls
        /// exist.
        /// </summary>
        public FormGrid(Talbenor.SIS.GisLink.Library.Desktop sis)
        {
            this.InitializeComponent();
            this._sis = sis;
        }

        private void FormGrid_Load(object sender, EventArgs e)
        {
            // The window option is offered only when the runtime environment's class is a map
            // display window.
            radioButtonExtentWindow.Enabled = _sis.GetStr((int)Talbenor.SIS.GisLink.Library.NolAttributeId.RuntimeEnv, 0, @"_class$") == @"SisWndDisplay";
            if (_sis.GetNumSel() > 0)
            {
                // Opens the last selected item so that its string attributes can fill the polygon
                // name combo.
                _sis.OpenSel(_sis.GetNumSel() - 1);
                Utils.PopulateStringAttributesComboFromCurrentItem(_sis, comboBoxPolygonName);
            }
            // With nothing selected, the selected-items mode and the intersect option stay
            // disabled.
            radioButtonExtentPolygon.Enabled = _sis.GetNumSel() > 0;
            checkBoxPolygonIntersect.Enabled = _sis.GetNumSel() > 0;

            Utils.PopulateOverlaysCombo(_sis, comboBoxOverlay, 1, _sis.GetProfileStr(@"riskMapping::Grid::OverlayName$", ""));

            // Restores the saved extent mode. A saved mode whose radio button is disabled, or an
            // unknown value, leaves no button checked, so OK stays disabled until the user picks
            // one.
            switch (_sis.GetProfileStr(@"riskMapping::Grid::Extent$", "CurrentWindow").ToUpper())
            {
                case "CURRENTWINDOW":
                    if (radioButtonExtentWindow.Enabled) radioButtonExtentWindow.Checked = true;
                    break;

                case "OVERLAY":
                    // Checking this raises CheckedChanged, which enables the overlay combo; setOk
                    // still requires an overlay to be selected.
                    radioButtonExtentOverlay.Checked = true;
                    break;

                case "CURRENTITEM":
                    if (radioButtonExtentPolygon.Enabled) radioButtonExtentPolygon.Checked = true;
                    break;
            }

            // Stored as the literal "true" or "false"; any other text reads as unchecked.
            checkBoxPolygonIntersect.Checked = _sis.GetProfileStr(@"riskMapping::Grid::IntersectPolygon$", "false") == "true";

            // Assigning Text raises TextChanged, which also calls setOk.
            comboBoxCellSize.Text = _sis.GetProfileStr(@"riskMapping::Grid::CellSize$", "1km");

            // Replaces the designer text with the placeholder that buttonOk_Click compares
            // against.
            comboBoxPolygonName.Text = _comboboxText;

            // Final check once every control is set, since the event-driven calls above can run
            // before all values are restored.
            setOk();
        }

        /// <summary>
        /// Persists only the settings of the checked mode, so a saved overlay name or intersect
        /// flag survives a run in another mode; the cell size is always stored. It is called after
        /// validation but before the confirmation prompt, so the settings are kept even if the user
        /// answers No.
        /// </summary>
        private void saveSettings()
        {
            if (radioButtonExtentWindow.Checked)
            {
                _sis.SetProfileStr(@"riskMapping::Grid::Extent$", "CurrentWindow");
            }
            else if (radioButtonExtentOverlay.Checked)
            {
                _sis.SetProfileStr(@"riskMapping::Grid::Extent$", "Overlay");
                _sis.SetProfileStr(@"riskMapping::Grid::OverlayName$", comboBoxOverlay.Text);
            }
            else if (radioButtonExtentPolygon.Checked)
            {
                _sis.SetProfileStr(@"riskMapping::Grid::Extent$", "CurrentItem");
                if (checkBoxPolygonIntersect.Checked)
                    _sis.SetProfileStr(@"riskMapping::Grid::IntersectPolygon$", "true");
                else
                    _sis.SetProfileStr(@"riskMapping::Grid::IntersectPolygon$", "false");
            }

            _sis.SetProfileStr(@"riskMapping::Grid::CellSize$", comboBoxCellSize.Text);
        }

        /// <summary>
        /// Converts the cell size text to metres for each axis and returns false when neither
        /// pattern matches. A single size applies to both axes: "1km" gives 1000 x 1000, and "500"
        /// or "500m" gives 500 x 500. Matching ignores case, including the "x" separator.
        /// </summary>
        private bool getGridSize(out int gridX, out int gridY)
        {
            bool success = false;
            gridX = 0;
            gridY = 0;

            if (!string.IsNullOrWhiteSpace(comboBoxCellSize.Text))
            {
                // First pattern: one whole number with an optional km or m unit and optional
                // whitespace around.
                Match stringMatch = Regex.Match(comboBoxCellSize.Text, @"^\s*(?<size>\d+)\s*(?<unit>(km|m)?)\s*$", RegexOptions.IgnoreCase);
                if (stringMatch.Success)
                {
                    int convert = 1;
                    if (stringMatch.Groups["unit"].Value.ToUpper() == "KM") convert = 1000;
                    gridX = (Convert.ToInt32(stringMatch.Groups["size"].Value)) * convert;
                    gridY = gridX;
                    success = true;
                }
                else
                {
                    // Second pattern: two whole numbers joined by x, each with an optional unit.
                    stringMatch = Regex.Match(comboBoxCellSize.Text, @"^\s*(?<sizeX>\d+)\s*(?<unitX>(km|m)?)\s*x\s*(?<sizeY>\d+)\s*(?<unitY>(km|m)?)\s*$", RegexOptions.IgnoreCase);
                    if (stringMatch.Success)
                    {
                        int convertX = 1;
                        int convertY = 1;

                        // When only one side has a unit, that unit's factor applies to both sides:
                        // "2km x 3" gives 2000 x 3000, and "4 x 500m" gives 4 x 500. With no unit
                        // on either side both values are plain metres, so "5 x 3" gives 5 x 3.
                        if (stringMatch.Groups["unitX"].Value != "" || stringMatch.Groups["unitY"].Value != "")
                        {
                            if (stringMatch.Groups["unitX"].Value != "" && stringMatch.Groups["unitY"].Value != "")
                            {
                                if (stringMatch.Groups["unitX"].Value.ToUpper() == "KM") convertX = 1000;
                                if (stringMatch.Groups["unitY"].Value.ToUpper() == "KM") convertY = 1000;
                            }
                            else if (stringMatch.Groups["unitX"].Value != "")
                            {
                                if (stringMatch.Groups["unitX"].Value.ToUpper() == "KM") convertX = 1000;
                                convertY = convertX;
                            }
                            else
                            {
                                if (stringMatch.Groups["unitY"].Value.ToUpper() == "KM") convertY = 1000;
                                convertX = convertY;
                            }
                        }

                        gridX = Convert.ToInt32(stringMatch.Groups["sizeX"].Value) * convertX;
                        gridY = Convert.ToInt32(stringMatch.Groups["sizeY"].Value) * convertY;
                        success = true;
                    }
                }
            }

            return success;
        }

        // get clipping extent from map window, overlay or polygon item
        private bool getExtent(out double x1, out double y1, out double x2, out double y2)
        {
            bool success = false;
            x1 = 0;
            y1 = 0;
            x2 = 0;
            y2 = 0;
            string extent = null;

            // Only the checked option decides the source. If it yields nothing, extent stays null
            // and the method returns false.
            if (radioButtonExtentWindow.Checked)
            {
                extent = _sis.GetDisplayExtent();
            }
            else if (radioButtonExtentOverlay.Checked && comboBoxOverlay.SelectedIndex != -1)
            {
                int datasetNo = 1;
                Overlay overlay = (Overlay)comboBoxOverlay.SelectedItem;
                _selectedOverlayName = overlay.Name;
                if (datasetNo != 0)
                {
                    try
                    {
                        // A failed lookup warns the user and leaves extent null, so buttonOk_Click
                        // also shows its extent prompt.
                        extent = _sis.GetDatasetExtent(overlay.DatasetNo);
                    }
                    catch
                    {
                        MessageBox.Show(new Form { TopMost = true }, @"Unable to get extent of overlay's dataset", AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    }
                }
            }
            else if (radioButtonExtentPolygon.Enabled && radioButtonExtentPolygon.Checked)
            {
                // Builds a temporary named list from the current selection only to read its
                // combined extent, then empties it.
                _sis.CreateListFromSelection(@"selectedItems");
                extent = _sis.GetListExtent(@"selectedItems");
                _sis.EmptyList(@"selectedItems");
            }

            if (extent != null)
            {
                // Utils.SplitExtent turns the extent string into the four coordinates, and its
                // result becomes this method's result.
                success = Utils.SplitExtent(_sis, extent, out x1, out y1, out x2, out y2);
            }

            return success;
        }

        private void buttonClose_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Answering No at the prompt leaves the form open with nothing written. After Yes the form
        /// closes whether the import succeeds or fails.
        /// </summary>
        private void buttonOk_Click(object sender, EventArgs e)
        {
            double x1 = 0;
            double y1 = 0;
            double x2 = 0;
            double y2 = 0;

            if (getExtent(out x1, out y1, out x2, out y2))
            {
                int gridX = 0;
                int gridY = 0;

                // A parsed size of zero, such as "0m", is rejected here, before the divisions
                // below.
                if (getGridSize(out gridX, out gridY) && gridX > 0 && gridY > 0)
                {
                    saveSettings();

                    // Snaps the extent outward to multiples of the cell size so that cell edges
                    // fall on round coordinates. For example, x1 = 1234 and x2 = 5678 with 1000 m
                    // cells give startX 1000, endX 6000 and numCellsX 5.
                    double startX = Math.Floor(x1 / gridX) * gridX;
                    double startY = Math.Floor(y1 / gridY) * gridY;
                    double endX = Math.Ceiling(x2 / gridX) * gridX;
                    double endY = Math.Ceiling(y2 / gridY) * gridY;
                    int numCellsX = Convert.ToInt32((endX - startX) / gridX);
                    int numCellsY = Convert.ToInt32((endY - startY) / gridY);
                    int numCells = numCellsX * numCellsY;

                    string initialMessage = "a";
                    // With intersect filtering, cells may be deleted later, so the count shown is
                    // only the initial grid.
                    if (radioButtonExtentPolygon.Checked && checkBoxPolygonIntersect.Checked)
                    {
                        initialMessage = "an initial";
                    }

                    string confirm = $"OK to create {initialMessage} grid of {numCells} cells ({numCellsX}x{numCellsY})";

                    if (MessageBox.Show(new Form { TopMost = true }, confirm, AssemblyInfo.Title, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                    {
                        Cursor.Current = Cursors.WaitCursor;

                        OutputFile outputFile = new OutputFile("grid.json");

                        // Opens the FeatureCollection and names, as its crs, the EPSG code that
                        // the runtime environment reports.
                        outputFile.Write($"{{\"type\": \"FeatureCollection\",\"crs\":{{\"type\":\"name\",\"properties\":{{\"name\":\"EPSG:{_sis.GetInt((int)Talbenor.SIS.GisLink.Library.NolAttributeId.RuntimeEnv, 0, @"_epsg&")}\"}}}},\"features\":[");

                        // OS references are computed only for square cells of 10000, 5000, 1000 or
                        // 500 metres.
                        bool didGetOSRef = (gridX == gridY) && (gridX == 10000 || gridX == 5000 || gridX == 1000 || gridX == 500); // Great Britain only !

                        string cellName = null;
                        bool first = true;

                        // Cells are written column by column: the outer loop walks x and the inner
                        // loop walks y. Column and Row are the 1-based x and y indices.
                        for (int x = 0; x < numCellsX; x++)
                        {
                            double x1Cell = startX + (x * gridX);
                            double x2Cell = x1Cell + gridX;

                            for (int y = 0; y < numCellsY; y++)
                            {
                                double y1Cell = startY + (y * gridY);
                                double y2Cell = y1Cell + gridY;

                                // A comma before every feature except the first keeps the features
                                // array valid JSON.
                                if (!first) outputFile.Write(",");
                                first = false;

                                if (didGetOSRef)
                                {
                                    cellName = Utils.GetOsTileRef(x1Cell, y1Cell, gridX);
                                    // Cells outside the national grid get a null name, which
                                    // interpolates as an empty OSRef string. When references are
                                    // off, cellName stays null for every cell.
                                    if (cellName == @"Outside National Grid") cellName = null;
                                }

                                // Each cell is a closed ring of five points that starts and ends
                                // at (x1Cell, y1Cell).
                                outputFile.Write($"{{\"type\":\"Feature\",\"geometry\":{{\"type\":\"Polygon\",\"coordinates\":[[[{x1Cell},{y1Cell}],[{x2Cell},{y1Cell}],[{x2Cell},{y2Cell}],[{x1Cell},{y2Cell}],[{x1Cell},{y1Cell}]]]}},\"properties\":{{\"OSRef\":\"{cellName}\",\"Row\":{y + 1},\"Column\":{x + 1}}}}}");
                            }
                        }

                        outputFile.Write("]}");
                        outputFile.Close();

                        // The overlay count is read before importing. It is used as the position
                        // for ImportDataset and as the dataset index in the styling and naming
                        // calls below.
                        int nOverlay = _sis.GetInt((int)Talbenor.SIS.GisLink.Library.NolAttributeId.RuntimeEnv, 0, @"_nOverlay&");

                        try
                        {
                            // add in a new overlay
                            _sis.ImportDataset(outputFile.FullFilePath, nOverlay);

                            // set a default rendering
                            _sis.SetStr((int)Talbenor.SIS.GisLink.Library.NolAttributeId.Dataset, nOverlay, @"_pen$", @"Gray");
                            _sis.SetStr((int)Talbenor.SIS.GisLink.Library.NolAttributeId.Dataset, nOverlay, @"_brush$", @"Blank");

                            // change name
                            string newName = $"{comboBoxCellSize.Text} Grid";
                            // The name joins the cell size text with the extent source, for
                            // example "1km Grid - window".
                            if (radioButtonExtentWindow.Checked)
                            {
                                newName += " - window";
                            }
                            if (radioButtonExtentOverlay.Checked)
                            {
                                newName += $" - {_selectedOverlayName}";
                            }
                            if (radioButtonExtentPolygon.Checked)
                            {
                                // A blank name, or one still equal to the placeholder, falls back
                                // to a generic suffix.
                                if (string.IsNullOrWhiteSpace(comboBoxPolygonName.Text) || comboBoxPolygonName.Text == _comboboxText)
                                    newName += " - Selected item(s)";
                                else
                                    newName += $" - {comboBoxPolygonName.Text}";
                            }
                            _sis.SetStr((int)Talbenor.SIS.GisLink.Library.NolAttributeId.Dataset, nOverlay, @"_name$", newName);

                            // Keeps only cells that touch at least one selected item. Each item is
                            // scanned against all grid cells, its hits are added to
                            // CellsToKeepList, and the remaining cells are deleted.
                            if (radioButtonExtentPolygon.Checked && checkBoxPolygonIntersect.Checked)
                            {
                                // list all grid cells
                                _sis.CreateListFromOverlay(nOverlay, @"AllGridCellsList");

                                // loop through selected polygons
                                for (int i = 0; i < _sis.GetNumSel(); i++)
                                {
                                    // Makes selected item i current for the locus and scan calls
                                    // that follow.
                                    _sis.OpenSel(i);

                                    // create locus to speed up intersection tests
                                    _sis.CreateLocusFromItem(@"PolygonLocus", 2, 2);

                                    int intersectingCells = _sis.ScanList(@"CellsIntersectingItemList", @"AllGridCellsList", "", @"PolygonLocus");

                                    if (intersectingCells > 0)
                                    {
                                        _sis.CombineLists(@"CellsToKeepList", @"CellsToKeepList", @"CellsIntersectingItemList", (int)Talbenor.SIS.GisLink.Library.SetCombination.Add);
                                    }
                                }

                                // Deletion runs only when at least one cell intersected none of
                                // the items.
                                if (_sis.GetListSize(@"CellsToKeepList") < _sis.GetListSize(@"AllGridCellsList"))
                                {
                                    // find cells to delete
                                    _sis.CombineLists(@"CellsToDelete", @"AllGridCellsList", @"CellsToKeepList", (int)Talbenor.SIS.GisLink.Library.SetCombination.Difference);

                                    _sis.Delete(@"CellsToDelete");
                                }

                                _sis.EmptyList(@"AllGridCellsList");
                                _sis.EmptyList(@"CellsToKeepList");
                                // The locus is removed from the default NOL named in the system
                                // settings object.
                                _sis.DeleteNolObject(Utils.NolNumber(_sis, _sis.GetStr(SystemObjectType, 0, @"_DefaultNol$")), @"ALocus", @"PolygonLocus");
                            }

                            // The GeoJSON file is deleted only after the import and the edits
                            // above succeed.
                            outputFile.Delete();
                        }
                        catch (Exception exception)
                        {
                            // Any failure in import, styling or filtering ends here; finally still
                            // restores the cursor and closes the form.
                            MessageBox.Show(new Form { TopMost = true }, $"Unable to load grid file: {exception.Message}", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        }
                        finally
                        {
                            Cursor.Current = Cursors.Default;
                            Close();
                        }
                    }
                }
                else
                {
                    MessageBox.Show(new Form { TopMost = true }, "Please select or enter grid cell size", AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
            }
            else
            {
                MessageBox.Show(new Form { TopMost = true }, "Please select how grid extent will be calculated", AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// The size text is only checked for being non-blank here; it is parsed when OK is clicked.
        /// </summary>
        private void setOk()
        {
            bool enabled = false;

            if ((radioButtonExtentPolygon.Checked || (radioButtonExtentOverlay.Checked && comboBoxOverlay.SelectedIndex > -1) || radioButtonExtentWindow.Checked) &&
                !string.IsNullOrWhiteSpace(comboBoxCellSize.Text))
            {
                enabled = true;
            }

            buttonOk.Enabled = enabled;
        }

        private void radioButtonExtentOverlay_CheckedChanged(object sender, EventArgs e)
        {
            // Every radio and combo handler re-runs setOk; this one also enables the overlay list
            // only in overlay mode.
            comboBoxOverlay.Enabled = radioButtonExtentOverlay.Checked;

            setOk();
        }

        private void radioButtonExtentPolygon_CheckedChanged(object sender, EventArgs e)
        {
            // The intersect option and the polygon name apply only to the selected-items mode.
            checkBoxPolygonIntersect.Enabled = radioButtonExtentPolygon.Checked;
            comboBoxPolygonName.Enabled = radioButtonExtentPolygon.Checked;

            setOk();
        }

        private void radioButtonExtentWindow_CheckedChanged(object sender, EventArgs e)
        {
            setOk();
        }

        private void comboBoxCellSize_TextChanged(object sender, EventArgs e)
        {
            setOk();
        }

        private void comboBoxOverlay_SelectedIndexChanged(object sender, EventArgs e)
        {
            setOk();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The overlay combo is a drop-down list, so a selection is always one of the items that
        /// getExtent casts to Overlay.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormGrid));
            this.buttonClose = new System.Windows.Forms.Button();
            this.buttonOk = new System.Windows.Forms.Button();
            this.groupBoxExtent = new System.Windows.Forms.GroupBox();
            this.comboBoxPolygonName = new System.Windows.Forms.ComboBox();
            this.checkBoxPolygonIntersect = new System.Windows.Forms.CheckBox();
            this.comboBoxOverlay = new System.Windows.Forms.ComboBox();
            this.radioButtonExtentPolygon = new System.Windows.Forms.RadioButton();
            this.radioButtonExtentOverlay = new System.Windows.Forms.RadioButton();
            this.radioButtonExtentWindow = new System.Windows.Forms.RadioButton();
            this.groupBoxCellSize = new System.Windows.Forms.GroupBox();
            this.comboBoxCellSize = new System.Windows.Forms.ComboBox();
            this.groupBoxExtent.SuspendLayout();
            this.groupBoxCellSize.SuspendLayout();
            this.SuspendLayout();
            //
            // buttonClose
            //
            this.buttonClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonClose.Location = new System.Drawing.Point(161, 247);
            this.buttonClose.Name = "buttonClose";
            this.buttonClose.Size = new System.Drawing.Size(75, 23);
            this.buttonClose.TabIndex = 0;
            this.buttonClose.Text = "Close";
            this.buttonClose.UseVisualStyleBackColor = true;
            this.buttonClose.Click += new System.EventHandler(this.buttonClose_Click);
            //
            // buttonOk
            //
            this.buttonOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonOk.Location = new System.Drawing.Point(80, 247);
            this.buttonOk.Name = "buttonOk";
            this.buttonOk.Size = new System.Drawing.Size(75, 23);
            this.buttonOk.TabIndex = 1;
            this.buttonOk.Text = "OK";
            this.buttonOk.UseVisualStyleBackColor = true;
            this.buttonOk.Click += new System.EventHandler(this.buttonOk_Click);
            //
            // groupBoxExtent
            //
            this.groupBoxExtent.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBoxExtent.Controls.Add(this.comboBoxPolygonName);
            this.groupBoxExtent.Controls.Add(this.checkBoxPolygonIntersect);
            this.groupBoxExtent.Controls.Add(this.comboBoxOverlay);
            this.groupBoxExtent.Controls.Add(this.radioButtonExtentPolygon);
            this.groupBoxExtent.Controls.Add(this.radioButtonExtentOverlay);
            this.groupBoxExtent.Controls.Add(this.radioButtonExtentWindow);
            this.groupBoxExtent.Location = new System.Drawing.Point(13, 13);
            this.groupBoxExtent.Name = "groupBoxExtent";
            this.groupBoxExtent.Size = new System.Drawing.Size(224, 167);
            this.groupBoxExtent.TabIndex = 2;
            this.groupBoxExtent.TabStop = false;
            this.groupBoxExtent.Text = "Extent";
            //
            // comboBoxPolygonName
            //
            this.comboBoxPolygonName.Enabled = false;
            this.comboBoxPolygonName.FormattingEnabled = true;
            this.comboBoxPolygonName.Location = new System.Drawing.Point(29, 136);
            this.comboBoxPolygonName.Name = "comboBoxPolygonName";
            this.comboBoxPolygonName.Size = new System.Drawing.Size(184, 21);
            this.comboBoxPolygonName.TabIndex = 5;
            this.comboBoxPolygonName.Text = "set in form load";
            //
            // checkBoxPolygonIntersect
            //
            this.checkBoxPolygonIntersect.AutoSize = true;
            this.checkBoxPolygonIntersect.Enabled = false;
            this.checkBoxPolygonIntersect.Location = new System.Drawing.Point(29, 112);
            this.checkBoxPolygonIntersect.Name = "checkBoxPolygonIntersect";
            this.checkBoxPolygonIntersect.Size = new System.Drawing.Size(181, 17);
            this.checkBoxPolygonIntersect.TabIndex = 4;
            this.checkBoxPolygonIntersect.Text = "Keep only cells intersecting items";
            this.checkBoxPolygonIntersect.UseVisualStyleBackColor = true;
            //
            // comboBoxOverlay
            //
            this.comboBoxOverlay.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.comboBoxOverlay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxOverlay.Enabled = false;
            this.comboBoxOverlay.FormattingEnabled = true;
            this.comboBoxOverlay.Location = new System.Drawing.Point(29, 63);
            this.comboBoxOverlay.Name = "comboBoxOverlay";
            this.comboBoxOverlay.Size = new System.Drawing.Size(184, 21);
            this.comboBoxOverlay.TabIndex = 3;
            this.comboBoxOverlay.SelectedIndexChanged += new System.EventHandler(this.comboBoxOverlay_SelectedIndexChanged);
            //
            // radioButtonExtentPolygon
            //
            this.radioButtonExtentPolygon.AutoSize = true;
            this.radioButtonExtentPolygon.Location = new System.Drawing.Point(7, 88);
            this.radioButtonExtentPolygon.Name = "radioButtonExtentPolygon";
            this.radioButtonExtentPolygon.Size = new System.Drawing.Size(94, 17);
            this.radioButtonExtentPolygon.TabIndex = 2;
            this.radioButtonExtentPolygon.TabStop = true;
            this.radioButtonExtentPolygon.Text = "Selected items";
            this.radioButtonExtentPolygon.UseVisualStyleBackColor = true;
            this.radioButtonExtentPolygon.CheckedChanged += new System.EventHandler(this.radioButtonExtentPolygon_CheckedChanged);
            //
            // radioButtonExtentOverlay
            //
            this.radioButtonExtentOverlay.AutoSize = true;
            this.radioButtonExtentOverlay.Location = new System.Drawing.Point(7, 43);
            this.radioButtonExtentOverlay.Name = "radioButtonExtentOverlay";
            this.radioButtonExtentOverlay.Size = new System.Drawing.Size(61, 17);
            this.radioButtonExtentOverlay.TabIndex = 1;
            this.radioButtonExtentOverlay.TabStop = true;
            this.radioButtonExtentOverlay.Text = "Overlay";
            this.radioButtonExtentOverlay.UseVisualStyleBackColor = true;
            this.radioButtonExtentOverlay.CheckedChanged += new System.EventHandler(this.radioButtonExtentOverlay_CheckedChanged);
            //
            // radioButtonExtentWindow
            //
            this.radioButtonExtentWindow.AutoSize = true;
            this.radioButtonExtentWindow.Location = new System.Drawing.Point(7, 20);
            this.radioButtonExtentWindow.Name = "radioButtonExtentWindow";
            this.radioButtonExtentWindow.Size = new System.Drawing.Size(121, 17);
            this.radioButtonExtentWindow.TabIndex = 0;
            this.radioButtonExtentWindow.TabStop = true;
            this.radioButtonExtentWindow.Text = "Current map window";
            this.radioButtonExtentWindow.UseVisualStyleBackColor = true;
            this.radioButtonExtentWindow.CheckedChanged += new System.EventHandler(this.radioButtonExtentWindow_CheckedChanged);
            //
            // groupBoxCellSize
            //
            this.groupBoxCellSize.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBoxCellSize.Controls.Add(this.comboBoxCellSize);
            this.groupBoxCellSize.Location = new System.Drawing.Point(14, 188);
            this.groupBoxCellSize.Name = "groupBoxCellSize";
            this.groupBoxCellSize.Size = new System.Drawing.Size(222, 50);
            this.groupBoxCellSize.TabIndex = 3;
            this.groupBoxCellSize.TabStop = false;
            this.groupBoxCellSize.Text = "Grid cell size";
            //
            // comboBoxCellSize
            //
            this.comboBoxCellSize.FormattingEnabled = true;
            this.comboBoxCellSize.Items.AddRange(new object[] {
            "500m",
            "1km",
            "10km"});
            this.comboBoxCellSize.Location = new System.Drawing.Point(6, 19);
            this.comboBoxCellSize.Name = "comboBoxCellSize";
            this.comboBoxCellSize.Size = new System.Drawing.Size(102, 21);
            this.comboBoxCellSize.TabIndex = 0;
            this.comboBoxCellSize.TextChanged += new System.EventHandler(this.comboBoxCellSize_TextChanged);
            //
            // FormGrid
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(248, 282);
            this.Controls.Add(this.groupBoxCellSize);
            this.Controls.Add(this.groupBoxExtent);
            this.Controls.Add(this.buttonOk);
            this.Controls.Add(this.buttonClose);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "FormGrid";
            this.Text = "Create a grid";
            this.Load += new System.EventHandler(this.FormGrid_Load);
            this.groupBoxExtent.ResumeLayout(false);
            this.groupBoxExtent.PerformLayout();
            this.groupBoxCellSize.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}

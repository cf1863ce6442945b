/*
 * Runs a batch of route calculations from every address in a spreadsheet to one or more school
 * locations. The addresses become points in a new desktop overlay, each point gets one cost field
 * per location, and the lowest cost per address is written to a new workbook and can also be drawn
 * as route features. FormBatch_Load reads the settings, the database connection and saved profile
 * choices, and the file, school and location pickers decide when btnGenerateRoutes is enabled. Its
 * click handler calls CreateAddressOverlay, then ProcessSchoolLocation once per location, then
 * SaveResultsWorkbook and PopulateRoadsFeatures. Per-location field names come from a string-table
 * template formatted with a 1-based location number, so the order of the locations list links all
 * these steps.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using System.Xml;
using Microsoft.VisualBasic;

using Talbenor.SIS.GisLink.Library;
using Talbenor.Routing;
using Excel = Microsoft.Office.Interop.Excel;

namespace Talbenor.RoutesToSchool
{
    public class FormBatch : Form
    {
        /// <summary>
        /// Supplies SIS, from which the desktop is taken over; its SelectedPoint is cleared when
        /// the form loads.
        /// </summary>
        private Loader loader;
        /// <summary>
        /// Taken over in the constructor and disposed in FormBatch_FormClosing.
        /// PopulateRoadsFeatures replaces it with a fresh takeover after a redraw, so no other
        /// reference to it may be kept across that call.
        /// </summary>
        private Desktop desktop;
        private ClassDatabase database;
        /// <summary>
        /// Null when the data file is missing, fails to load, or either numeric setting fails to
        /// parse; GetAllLocations and PopulateRoadsFeatures read table and field names from it.
        /// </summary>
        private XmlDocument settings;
        /// <summary>
        /// Parsed from the settings document at load; passed to MultiRoute and to both
        /// TryFindNearestPoint calls.
        /// </summary>
        private double distanceSetting;
        /// <summary>
        /// Parsed from the settings document at load; passed to MultiRoute as its speed argument.
        /// </summary>
        private double speedSetting;
        /// <summary>
        /// Set only when OpenWorkBook succeeds and null otherwise. Its row count, header flag and
        /// column numbers drive the row loop in CreateAddressOverlay.
        /// </summary>
        private ClassAddressFile addressFile;
        /// <summary>
        /// Filled by btnGenerateRoutes_Click. Position k in this list is location number k+1 in the
        /// per-location field names written by ProcessSchoolLocation and read by
        /// SaveResultsWorkbook and PopulateRoadsFeatures, so its order must not change between
        /// those calls.
        /// </summary>
        private List<ClassLocation> locations;
        /// <summary>
        /// Starts as the value given by ValidateProfileSelection at load, is overwritten from
        /// SpatialFilterCombo for each round-trip location, and is then passed to MultiRoute and
        /// MeasureRoute.
        /// </summary>
        private string spatialFilter;
        private IContainer components;
        private Button btnClose;
        private GroupBox grpDatabase;
        private ComboBox cboLocations;
        private ComboBox cboSchools;
        private Button btnGetFile;
        private Label lblDatabaseFile;
        private GroupBox grpRoutingType;
        private RadioButton rdoRoundTrip;
        private RadioButton rdoOneWay;
        private Button btnGenerateRoutes;
        private GroupBox grpBatchDataFile;
        private Button btnInputFile;
        private TextBox lblBatchDataFile;
        private CheckBox chkShowAllRoutes;
        private Label lblProgress;
        private ToolTip toolTip;
        private Label lblSpatialFilterPath;
        internal Label FilterLabel;
        internal ComboBox SpatialFilterCombo;

        /// <summary>
        /// Builds the controls first, then takes over a desktop that stays owned by this form until
        /// it closes.
        /// </summary>
        public FormBatch(Loader loader)
        {
            this.InitializeComponent();
            this.loader = loader;
            this.desktop = loader.SIS.TakeoverDesktop();
        }

        /// <summary>
        /// Load order matters. Settings are read first, then the gazetteer check, then the database
        /// and combos, then the saved mode and show-routes choices, and finally the spatial filter.
        /// A gazetteer failure stops everything after it.
        /// </summary>
        private void FormBatch_Load(object sender, EventArgs e)
        {
            string fileName = MapUtilities.GetDataFilePath();

            if (File.Exists(fileName))
            {
                this.settings = new XmlDocument();
                try
                {
                    this.settings.Load(fileName);

                    // Double.Parse uses the current culture. Any exception from loading or parsing
                    // lands in the catch below, which shows the message and sets settings back to
                    // null.
                    this.distanceSetting = Double.Parse(MapUtilities.GetXmlNodeText(this.settings, StringTable.GetString(931811491)));
                    this.speedSetting = Double.Parse(MapUtilities.GetXmlNodeText(this.settings, StringTable.GetString(931811486)));
                }
                catch (Exception ex)
                {
                    MapUtilities.ShowMessageDialog(this.desktop, String.Format(StringTable.GetString(931811575), ex.Message),
                      MessageBoxButtons.OK, MessageBoxIcon.Error);
                    this.settings = null;
                }
            }
            else
            {
                MapUtilities.ShowMessageDialog(this.desktop, String.Format(StringTable.GetString(931811539), fileName),
                  MessageBoxButtons.OK, MessageBoxIcon.Error);
                this.settings = null;
            }
            // On failure the address-file button is disabled and the method returns early, so the
            // database, routing mode and spatial filter are never set up for this session.
            if (!MapUtilities.LoadGazetteerDefinitions(this.desktop))
            {
                MapUtilities.ShowMessageDialog(this.desktop, StringTable.GetString(931812147),
                  MessageBoxButtons.OK, MessageBoxIcon.Error);
                this.btnInputFile.Enabled = false;
                return;
            }

            // An empty profile value means no saved connection, so the school combos stay empty
            // until btnGetFile_Click picks a file.
            string conString = this.desktop.GetProfileStr(StringTable.GetString(931812114), String.Empty);
            if (conString != String.Empty)
            {
                this.database = new ClassDbAccess(conString, this.desktop);
                // A null Connection means the connection failed; the label and the combos are then
                // left untouched.
                if (this.database.Connection != null)
                {
                    this.lblDatabaseFile.Text = MapUtilities.ExtractPathSegment(conString);
                    this.toolTip.SetToolTip(this.lblDatabaseFile, conString);
                    MapUtilities.PopulateSchoolCombos(this.settings, this.database, this.cboSchools, this.cboLocations, false);
                }
            }

            // The default value equals the compared value, so round trip is chosen when no profile
            // entry exists. Setting Checked raises CheckedChanged, which runs SetRoutingType and
            // writes the choice back to the profile.
            if (this.desktop.GetProfileStr(StringTable.GetString(931812168), StringTable.GetString(931812257)) == StringTable.GetString(931812257))
            {
                this.rdoRoundTrip.Checked = true;
            }
            else
            {
                this.rdoOneWay.Checked = true;
            }

            this.loader.SelectedPoint = null;
            MapUtilities.RegisterDataFile(this.desktop);

            // Uses the same pattern as the mode: with no profile entry the comparison is true and
            // the box starts checked.
            this.chkShowAllRoutes.Checked = (this.desktop.GetProfileStr(StringTable.GetString(931812277), StringTable.GetString(931812242)) == StringTable.GetString(931812242));

            // ValidateProfileSelection also fills spatialFilter through its out parameter. If it
            // fails, the form closes before the filter combo is loaded.
            if (!MapUtilities.ValidateProfileSelection(this.desktop, out this.spatialFilter))
            {
                this.Close();
                return;
            }
            RoutingExpressions.LoadSpatialFilters(this.desktop, this.SpatialFilterCombo, true, this.spatialFilter);
            // The path label only appears when a filter is set; SetRoutingType greys it out in
            // one-way mode.
            if (!String.IsNullOrWhiteSpace(this.spatialFilter))
            {
                this.lblSpatialFilterPath.Text = String.Format(StringTable.GetString(931812324), this.spatialFilter);
                this.lblSpatialFilterPath.Visible = true;
            }
        }

        /// <summary>
        /// Releases the desktop taken over in the constructor, or the one PopulateRoadsFeatures
        /// took over last.
        /// </summary>
        private void FormBatch_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (this.desktop != null)
            {
                this.desktop.Dispose();
            }
        }

        private void btnClose_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Picks a database file, opens it, saves its path in the profile on success, and rebuilds
        /// the school and location combos from it.
        /// </summary>
        private void btnGetFile_Click(object sender, EventArgs e)
        {
            OpenFileDialog fileDialog = new OpenFileDialog();

            string filePath = this.desktop.GetProfileStr(StringTable.GetString(931812114), String.Empty);
            if (! String.IsNullOrWhiteSpace(filePath))
            {
                // The starting folder is the saved path cut at the last occurrence of a
                // string-table separator. For example, with a backslash separator, a saved path of
                // C:\Data\x.db gives C:\Data.
                fileDialog.InitialDirectory = filePath.Substring(0, filePath.LastIndexOf(StringTable.GetString(931812338)));
            }

            fileDialog.CheckFileExists = true;
            fileDialog.CheckPathExists = true;
            fileDialog.Multiselect = false;
            fileDialog.Filter = StringTable.GetString(931812298);
            if (fileDialog.ShowDialog() == DialogResult.OK)
            {
                // The new ClassDbAccess replaces any earlier one even when it fails. The combos
                // are repopulated in both branches, so a failed open clears what came from the
                // previous database.
                this.database = new ClassDbAccess(fileDialog.FileName, this.desktop);
                if (this.database.Connection != null)
                {
                    this.lblDatabaseFile.Text = MapUtilities.ExtractPathSegment(fileDialog.FileName);
                    this.toolTip.SetToolTip(this.lblDatabaseFile, fileDialog.FileName);
                    this.desktop.SetProfileStr(StringTable.GetString(931812114), fileDialog.FileName);
                }
                else
                {
                    this.lblDatabaseFile.Text = StringTable.GetString(931811878);
                    this.toolTip.SetToolTip(this.lblDatabaseFile, null);
                }

                MapUtilities.PopulateSchoolCombos(this.settings, this.database, this.cboSchools, this.cboLocations, false);
            }
        }

        /// <summary>
        /// Items[SelectedIndex] is cast to ClassSchool, so the combo must hold only ClassSchool
        /// items.
        /// </summary>
        private void cboSchools_SelectedIndexChanged(object sender, EventArgs e)
        {
            ClassSchool school = (ClassSchool)this.cboSchools.Items[this.cboSchools.SelectedIndex];
            // When the school reference equals one particular string-table value, the location
            // combo is hidden. GetAllLocations and GetDestinationDescription treat that same value
            // as a separate case.
            this.cboLocations.Visible = school.SchoolReference != StringTable.GetString(931812383);
            MapUtilities.PopulateLocationCombo(this.settings, this.database, this.cboSchools, this.cboLocations);
        }

        private void rdoRoundTrip_CheckedChanged(object sender, EventArgs e)
        {
            this.SetRoutingType();
        }

        private void rdoOneWay_CheckedChanged(object sender, EventArgs e)
        {
            this.SetRoutingType();
        }

        /// <summary>
        /// Saves the mode under the profile key that FormBatch_Load reads back. The spatial filter
        /// controls are enabled only for round trip, because only that branch of
        /// ProcessSchoolLocation and PopulateRoadsFeatures uses the filter.
        /// </summary>
        private void SetRoutingType()
        {
            if (this.rdoRoundTrip.Checked)
            {
                this.desktop.SetProfileStr(StringTable.GetString(931812168), StringTable.GetString(931812257));
                this.lblSpatialFilterPath.ForeColor = Color.Red;
                this.FilterLabel.Enabled = true;
                this.SpatialFilterCombo.Enabled = true;
            }
            else
            {
                this.desktop.SetProfileStr(StringTable.GetString(931812168), StringTable.GetString(931811849));
                this.lblSpatialFilterPath.ForeColor = Color.Gray;
                this.FilterLabel.Enabled = false;
                this.SpatialFilterCombo.Enabled = false;
            }
        }

        /// <summary>
        /// Opens the chosen workbook through ClassAddressFile. Generate stays disabled unless the
        /// workbook opens and a location beyond index 0 is selected;
        /// cboLocations_SelectedIndexChanged applies the same rule.
        /// </summary>
        private void btnInputFile_Click(object sender, EventArgs e)
        {
            OpenFileDialog fileDialog = new OpenFileDialog();
            fileDialog.CheckFileExists = true;
            fileDialog.CheckPathExists = true;
            fileDialog.Multiselect = false;
            fileDialog.Filter = StringTable.GetString(931811864);
            fileDialog.Title = StringTable.GetString(931811962);
            if (fileDialog.ShowDialog() == DialogResult.OK)
            {
                this.addressFile = new ClassAddressFile();
                if (this.addressFile.OpenWorkBook(fileDialog.FileName, this.desktop))
                {
                    this.lblBatchDataFile.Text = MapUtilities.ExtractPathSegment(fileDialog.FileName);
                    this.toolTip.SetToolTip(this.lblBatchDataFile, fileDialog.FileName);
                    this.btnGenerateRoutes.Enabled = (this.addressFile != null && this.cboLocations.SelectedIndex > 0);
                }
                else
                {
                    this.lblBatchDataFile.Text = StringTable.GetString(931811935);
                    this.toolTip.SetToolTip(this.lblBatchDataFile, null);
                    // Clearing addressFile on failure keeps a stale workbook from being used by
                    // btnGenerateRoutes_Click.
                    this.addressFile = null;
                    this.btnGenerateRoutes.Enabled = false;
                }
            }
        }

        private void cboLocations_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Index 0 counts as no selection, so both a usable address file and a location at
            // index 1 or higher are needed.
            this.btnGenerateRoutes.Enabled = (this.addressFile != null && this.cboLocations.SelectedIndex > 0);
        }

        /// <summary>
        /// Ties the batch together: it resolves the location list, builds the address overlay, adds
        /// per-location cost fields, writes the workbook, and then keeps or removes the overlay
        /// depending on chkShowAllRoutes.
        /// </summary>
        private void btnGenerateRoutes_Click(object sender, EventArgs e)
        {
            // Index 0 counts as no school, the same rule the location combo uses.
            if (this.cboSchools.SelectedIndex <= 0)
            {
                MapUtilities.ShowMessageDialog(this.desktop, StringTable.GetString(931812030), MessageBoxButtons.OK,
                  MessageBoxIcon.Warning);
                return;
            }

            ClassSchool school = (ClassSchool)this.cboSchools.Items[this.cboSchools.SelectedIndex];
            ClassLocation location = (ClassLocation)this.cboLocations.Items[this.cboLocations.SelectedIndex];

            // One string-table location reference stands for every location, and then the list
            // comes from a database query. Otherwise the single chosen location is used and given
            // the school name as its owner.
            if (location.LocationReference == StringTable.GetString(931811975))
            {
                this.locations = this.GetAllLocations();
            }
            else
            {
                this.locations = new List<ClassLocation>();
                location.OwningSchoolName = school.SchoolName;
                this.locations.Add(location);
            }

            if (this.locations.Count > 0)
            {
                // Returns -1 when the file is missing or no rows could be added, which leads to
                // the warning in the else branch.
                int addressOverlayID = this.CreateAddressOverlay(this.addressFile.FileName);
                if (addressOverlayID >= 0)
                {
                    // This list holds the overlay's address items and is passed to
                    // ProcessSchoolLocation as listName; it is emptied once every location has
                    // been processed.
                    this.desktop.CreateListFromOverlay(addressOverlayID, StringTable.GetString(931811990));
                    // Pre-incremented, so the first location gets field number 1. This matches the
                    // k+1 numbering in SaveResultsWorkbook and PopulateRoadsFeatures.
                    int fieldID = 0;
                    foreach (ClassLocation item in this.locations)
                    {
                        fieldID++;
                        ProcessSchoolLocation(addressOverlayID,
                            item,
                          StringTable.GetString(931811990),
                          fieldID);
                    }
                    this.desktop.EmptyList(StringTable.GetString(931811990));

                    // An empty path skips both the workbook and the route drawing, but the overlay
                    // is still removed below when the box is unchecked.
                    string outputFile = MapUtilities.PromptSaveFilePath(this.desktop);
                    if (! String.IsNullOrWhiteSpace(outputFile))
                    {
                        // The workbook is written from the per-location fields before
                        // PopulateRoadsFeatures deletes items and applies a new schema to the
                        // overlay.
                        this.SaveResultsWorkbook(outputFile, school.SchoolName, addressOverlayID);
                        if (this.chkShowAllRoutes.Checked)
                        {
                            this.PopulateRoadsFeatures(school.SchoolName, addressOverlayID);
                        }
                    }
                    // With show-all unchecked the address overlay is discarded once results are
                    // saved. With it checked, the overlay stays on the map.
                    if (! this.chkShowAllRoutes.Checked)
                    {
                        this.desktop.RemoveOverlay(addressOverlayID);
                    }
                }
                else
                {
                    MapUtilities.ShowMessageDialog(this.desktop, StringTable.GetString(931812066), MessageBoxButtons.OK,
                      MessageBoxIcon.Warning);
                    return;
                }
            }
            else
            {
                MapUtilities.ShowMessageDialog(this.desktop, StringTable.GetString(931812033), MessageBoxButtons.OK,
                  MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Creates a new internal overlay named by GetOverlayName and adds one point per non-header
        /// spreadsheet row. It returns the overlay's number, or -1 when the file is missing or no
        /// row was added; in that case the overlay is removed again.
        /// </summary>
        private int CreateAddressOverlay(
      string fileName)
        {
            int addressOverlayID = -1;
            if (!String.IsNullOrWhiteSpace(fileName) && File.Exists(fileName))
            {

                // The integer read here becomes both the new overlay's position and the returned
                // ID. The other key then makes it the overlay that CreatePoint writes into.
                int activeOverlay = this.desktop.GetInt(4, 0, StringTable.GetString(931814698));

                this.desktop.CreateInternalOverlay(this.GetOverlayName(), (short)activeOverlay);
                this.desktop.SetInt(4, 0, StringTable.GetString(931814715), activeOverlay);
                // This desktop property is set to false for the whole row loop and set back to
                // true in the finally block, even when reading fails.
                this.desktop.SetInt(4, 0, StringTable.GetString(931814659), Convert.ToInt32(false));

                int validAddresses = 0;
                try
                {
                    // Late-bound Excel automation. The instance is always quit and released in the
                    // finally block below.
                    Excel.Application applicationClass = (Excel.Application)Interaction.CreateObject("Excel.Application");
                    Excel.Workbook workBookClass = null;

                    try
                    {
                        // The third argument opens the workbook read-only and the second skips
                        // link updates, so the source file is not changed.
                        workBookClass = applicationClass.Workbooks.Open(fileName, false, true, Type.Missing, Type.Missing,
                                            Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing,
                                            Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
                        Cursor.Current = Cursors.WaitCursor;
                        if (workBookClass.Worksheets.Count > 0)
                        {
                            Excel.Worksheet worksheet = (Excel.Worksheet)workBookClass.Worksheets[1];
                            // The row and column counts come from ClassAddressFile, not from the
                            // worksheet, so only the first worksheet is read and only up to that
                            // count.
                            if (addressFile.RowCount > 0 && addressFile.ColumnCount > 0)
                            {
                                // When this profile value is empty, the gazetteer lookup is
                                // skipped and rows without usable coordinates fall through as
                                // unmatched.
                                string cellData = this.desktop.GetProfileStr(StringTable.GetString(931813121), String.Empty);
                                // Excel rows are 1-based, so rows 1 to RowCount are read, and row
                                // 1 is skipped when the file has a header.
                                for (int rowIndex = 1; rowIndex < addressFile.RowCount + 1; rowIndex++)
                                {
                                    if (!(rowIndex == 1 && addressFile.HasHeaderRow))
                                    {
                                        double xc = 0.0;
                                        double yc = 0.0;
                                        bool validExcelAddress = false;
                                        string addressText = null;
                                        string matchedAddress = null;
                                        if (worksheet.Cells[rowIndex, addressFile.AddressColumn].Value != null)
                                        {
                                            addressText = worksheet.Cells[rowIndex, addressFile.AddressColumn].Value.ToString();
                                        }
                                        // Explicit coordinates win when both columns are
                                        // configured and both cells parse. For example, cells
                                        // 412345 and 287654 give a point at those values and no
                                        // gazetteer lookup.
                                        if (addressFile.Xcolumn > 0 && addressFile.Ycolumn > 0)
                                        {
                                            if (worksheet.Cells[rowIndex, addressFile.Xcolumn].Value != null && worksheet.Cells[rowIndex, addressFile.Ycolumn].Value != null)
                                            {
                                                string xText = worksheet.Cells[rowIndex, addressFile.Xcolumn].Value.ToString();
                                                string yText = worksheet.Cells[rowIndex, addressFile.Ycolumn].Value.ToString();

                                                if (Double.TryParse(xText, out xc) && Double.TryParse(yText, out yc))
                                                {
                                                    validExcelAddress = true;
                                                }
                                            }
                                        }
                                        if (!validExcelAddress && addressFile.AddressColumn > 0 && cellData != String.Empty)
                                        {
                                            matchedAddress = null;
                                            // A value in the postcode column is used as the lookup
                                            // key. When that column is missing or the cell is
                                            // empty, the key is extracted from the address text by
                                            // ParsePostcode.
                                            if (addressFile.PostcodeColumn > 0)
                                            {
                                                if (worksheet.Cells[rowIndex, addressFile.PostcodeColumn].Value != null)
                                                {
                                                    matchedAddress = worksheet.Cells[rowIndex, addressFile.PostcodeColumn].Value.ToString();
                                                }
                                                else
                                                {
                                                    matchedAddress = ParsePostcode(addressText);
                                                }
                                            }
                                            else
                                            {
                                                matchedAddress = ParsePostcode(addressText);
                                            }
                                            // A lookup needs both a key and address text;
                                            // otherwise the row stays unmatched.
                                            if (!String.IsNullOrWhiteSpace(matchedAddress) && !String.IsNullOrWhiteSpace(addressText))
                                            {
                                                // Each result row is read as easting, northing and
                                                // address text in columns 0, 1 and 2. matchedAddress
                                                // is cleared so that it is only set again when a
                                                // candidate wins.
                                                DataTable result = Loader.AddressGaz.Database.FindAddressesForPostCode(Loader.AddressGaz, Loader.AddressField.Name, matchedAddress, false);
                                                matchedAddress = null;
                                                if (result.Rows.Count > 0)
                                                {
                                                    double xcMax = 0.0;
                                                    double ycMax = 0.0;
                                                    string label = null;

                                                    // Split the input so it can be checked by street, number etc.
                                                    List<string> testTokens = this.TokensFromAddress(addressText);

                                                    // Loop through all matched addresses and count
                                                    // the number of matches for the address splits
                                                    int matchMax = 0;
                                                    string candidateAddress;
                                                    // Keeps the candidate with the most shared tokens.
                                                    // The comparison is strict, so on a tie the earlier
                                                    // row wins, and because matchMax starts at 0, a
                                                    // candidate with no shared token is never chosen.
                                                    for (int i = 0; i < result.Rows.Count; i++)
                                                    {
                                                        candidateAddress = null;
                                                        double newEasting = Convert.ToDouble(result.Rows[i].ItemArray[0]);
                                                        double newNorthing = Convert.ToDouble(result.Rows[i].ItemArray[1]);
                                                        candidateAddress = result.Rows[i].ItemArray[2].ToString();

                                                        List<string> resultTokens = this.TokensFromAddress(candidateAddress);
                                                        int matches = this.MatchCount(resultTokens, testTokens);
                                                        if (matches > matchMax)
                                                        {
                                                            xcMax = newEasting;
                                                            ycMax = newNorthing;
                                                            label = candidateAddress;
                                                            matchMax = matches;
                                                        }
                                                    }
                                                    // No winning candidate leaves the row unmatched,
                                                    // even though the gazetteer returned rows.
                                                    if (matchMax > 0)
                                                    {
                                                        xc = xcMax;
                                                        yc = ycMax;
                                                        validExcelAddress = true;
                                                        matchedAddress = label;
                                                    }
                                                }
                                            }
                                            else
                                            {
                                                matchedAddress = null;
                                            }
                                        }
                                        if (validExcelAddress)
                                        {
                                            // Each matched row becomes a point carrying its
                                            // 1-based row number, the original address text and
                                            // the gazetteer text that won.
                                            desktop.CreatePoint(xc, yc, 0.0, String.Empty, 0.0, 1.0);
                                            desktop.SetInt(0, 0, StringTable.GetString(931814675), rowIndex);
                                            if (!String.IsNullOrWhiteSpace(addressText))
                                            {
                                                desktop.SetStr(0, 0, StringTable.GetString(931814758), addressText);
                                            }
                                            if (!String.IsNullOrWhiteSpace(matchedAddress))
                                            {
                                                desktop.SetStr(0, 0, StringTable.GetString(931814773), matchedAddress);
                                            }
                                            desktop.UpdateItem();
                                            validAddresses++;
                                        }
                                        else
                                        {
                                            // An unmatched row still gets a point, at 0,0, with a
                                            // fixed string-table marker in the matched-address
                                            // field, and it is counted too. validAddresses
                                            // therefore counts every row processed.
                                            // PopulateRoadsFeatures skips points with a zero
                                            // coordinate.
                                            desktop.CreatePoint(0.0, 0.0, 0.0, String.Empty, 0.0, 1.0);
                                            desktop.SetInt(0, 0, StringTable.GetString(931814675), rowIndex);
                                            if (!String.IsNullOrWhiteSpace(addressText))
                                            {
                                                desktop.SetStr(0, 0, StringTable.GetString(931814758), addressText);
                                            }
                                            desktop.SetStr(0, 0, StringTable.GetString(931814773), StringTable.GetString(931814723));
                                            desktop.UpdateItem();
                                            validAddresses++;
                                        }
                                    }
                                }
                            }
                        }
                    }
                    catch (Exception)
                    {
                        // Resetting the count before rethrowing makes the outer catch lead to the
                        // overlay being removed. The finally block still runs first and closes
                        // Excel.
                        validAddresses = 0;
                        throw;
                    }
                    finally
                    {
                        // The workbook is closed without saving, then Excel is quit and its COM
                        // object fully released. The double collect runs finalizers so the Excel
                        // process can exit.
                        if (workBookClass != null)
                            ((Excel._Workbook)workBookClass).Close(false, Type.Missing, Type.Missing);
                        applicationClass.Quit();

                        if (Marshal.IsComObject(applicationClass))
                            Marshal.FinalReleaseComObject(applicationClass);
                        applicationClass = null;
                        GC.Collect();
                        GC.WaitForPendingFinalizers();
                        GC.Collect();
                        // Restores the desktop property that was set to false before the loop.
                        this.desktop.SetInt(4, 0, StringTable.GetString(931814659), Convert.ToInt32(true));
                        Cursor.Current = Cursors.Default;
                    }
                }
                catch (Exception ex)
                {
                    MapUtilities.ShowMessageDialog(this.desktop, ex.Message, MessageBoxButtons.OK,
                      MessageBoxIcon.Warning);
                }
                // Any failure, or a sheet with no usable rows, leaves the count at 0, so the
                // half-built overlay is removed and -1 is returned.
                if (validAddresses > 0)
                {
                    addressOverlayID = activeOverlay;
                }
                else
                {
                    this.desktop.RemoveOverlay(activeOverlay);
                }
            }

            return addressOverlayID;
        }

        /// <summary>
        /// Upper-cases the text, splits it on commas and then spaces, and drops blanks and
        /// duplicates. For example, "12 High Street, Town" gives 12, HIGH, STREET, TOWN; the empty
        /// piece before TOWN is skipped. A null input throws.
        /// </summary>
        private List<string> TokensFromAddress(string inputValue)
        {
            List<string> resultTokens = new List<string>();
            foreach (string item in inputValue.ToUpper().Split(','))
            {
                foreach (string splitItem in item.Split(' '))
                {
                    if (!String.IsNullOrWhiteSpace(splitItem) && !resultTokens.Contains(splitItem.Trim()))
                    {
                        resultTokens.Add(splitItem.Trim());
                    }
                }
            }

            return resultTokens;
        }

        /// <summary>
        /// Counts the tokens of address1 that also occur in address2. TokensFromAddress removes
        /// duplicates from both lists, so each shared token counts once; for example, 12 HIGH
        /// STREET TOWN against 12 HIGH ROAD TOWN gives 3.
        /// </summary>
        private int MatchCount(
      List<string> address1,
      List<string> address2)
        {
            int matches = 0;

            foreach (string address in address1)
            {
                if ((address2.Contains(address)))
                {
                    matches++;
                }
            }

            return matches;
        }

        /// <summary>
        /// Returns the named group from the first match of a string-table pattern, ignoring case.
        /// Null or empty input, or no match, returns null.
        /// </summary>
        private string ParsePostcode(
        string inputValue)
        {
            string postCode = null;
            if (String.IsNullOrEmpty(inputValue))
            {
                return postCode;
            }
            Match first = Regex.Match(inputValue, StringTable.GetString(931814828), RegexOptions.IgnoreCase);
            if (first.Success)
            {
                postCode = first.Groups[StringTable.GetString(931814785)].ToString();
            }

            return postCode;
        }

        /// <summary>
        /// Builds one SQL query from table and field names held in the settings and turns each
        /// result row into a ClassLocation with its owning school name. Any case not covered, or a
        /// failing query, returns an empty list.
        /// </summary>
        private List<ClassLocation> GetAllLocations()
        {
            List<ClassLocation> tmpLocations = new List<ClassLocation>();

            string locationTypesTable = MapUtilities.GetXmlNodeText(this.settings, StringTable.GetString(931814800));
            string schoolLocationTable = MapUtilities.GetXmlNodeText(this.settings, StringTable.GetString(931814850));
            string schoolTable = MapUtilities.GetXmlNodeText(this.settings, StringTable.GetString(931814410));
            string schoolLocationTypeField = MapUtilities.GetXmlNodeText(this.settings, StringTable.GetString(931814515));
            string schoolReferenceField = MapUtilities.GetXmlNodeText(this.settings, StringTable.GetString(931814584));
            string schoolNameField = MapUtilities.GetXmlNodeText(this.settings, StringTable.GetString(931814627));
            string locationNameField = MapUtilities.GetXmlNodeText(this.settings, StringTable.GetString(931815201));
            string referenceField = MapUtilities.GetXmlNodeText(this.settings, StringTable.GetString(931815274));
            string locationTypeAssignField = MapUtilities.GetXmlNodeText(this.settings, StringTable.GetString(931815340));
            string postCodeField = MapUtilities.GetXmlNodeText(this.settings, StringTable.GetString(931815324));
            string xField = MapUtilities.GetXmlNodeText(this.settings, StringTable.GetString(931815374));
            string yField = MapUtilities.GetXmlNodeText(this.settings, StringTable.GetString(931814973));
            string locationTypeNameField = MapUtilities.GetXmlNodeText(this.settings, StringTable.GetString(931815022));
            string locationTypeIdField = MapUtilities.GetXmlNodeText(this.settings, StringTable.GetString(931814997));

            string selectedSchool = null;
            ClassSchool school = (ClassSchool)this.cboSchools.Items[this.cboSchools.SelectedIndex];
            ClassLocation location = (ClassLocation)this.cboLocations.Items[this.cboLocations.SelectedIndex];
            // The special school reference takes a group from the school name with a string-table
            // pattern and uses a different query template, which receives all fourteen names plus
            // that group.
            if (school.SchoolReference == StringTable.GetString(931812383))
            {
                string matchedCloseClause = Regex.Match(school.SchoolName, StringTable.GetString(931812370), RegexOptions.IgnoreCase).Groups[StringTable.GetString(931812465)].ToString();
                selectedSchool = (String.Format(StringTable.GetString(931815040),
                  locationTypesTable,
                  schoolLocationTable,
                  schoolTable,
                  schoolLocationTypeField,
                  schoolReferenceField,
                  schoolNameField,
                  locationNameField,
                  referenceField,
                  locationTypeAssignField,
                  postCodeField,
                  xField,
                  yField,
                  locationTypeNameField,
                  locationTypeIdField,
                  matchedCloseClause));
            }
            else if (location.LocationReference == StringTable.GetString(931811975))
            {
                // For the all-locations entry the school reference is put into the query with
                // single quotes doubled, the usual SQL escaping for a quoted literal. A null
                // reference becomes an empty string.
                selectedSchool = (String.Format(StringTable.GetString(931813816),
                  locationTypesTable,
                  schoolLocationTable,
                  schoolTable,
                  schoolLocationTypeField,
                  schoolReferenceField,
                  schoolNameField,
                  locationNameField,
                  referenceField,
                  (school.SchoolReference ?? String.Empty).Replace("'", "''")));
            }
            if (!String.IsNullOrWhiteSpace(selectedSchool))
            {
                DataTable Results;
                try
                {
                    // A failing query shows its message and returns an empty list.
                    // btnGenerateRoutes_Click then reports that no locations were found.
                    Results = this.database.RunQuery(selectedSchool);
                }
                catch (Exception ex)
                {
                    MapUtilities.ShowMessageDialog(this.desktop, ex.Message, MessageBoxButtons.OK,
                      MessageBoxIcon.Warning);
                    return tmpLocations;
                }

                if (Results.Rows.Count > 0)
                {
                    foreach (DataRow Row in Results.Rows)
                    {
                        location = new ClassLocation(Row[StringTable.GetString(931813500)].ToString(), Row[StringTable.GetString(931813452)].ToString(),
                          Convert.ToDouble(Row[StringTable.GetString(931811747)]), Convert.ToDouble(Row[StringTable.GetString(931811597)]));
                        location.OwningSchoolName = Row[StringTable.GetString(931813471)].ToString();
                        tmpLocations.Add(location);
                    }
                }
            }
            return tmpLocations;
        }

        private void chkShowAllRoutes_CheckedChanged(object sender, EventArgs e)
        {
            // Writes one of two string-table values under the same key that FormBatch_Load reads
            // to restore the check box.
            string value = StringTable.GetString(931813544);
            if (this.chkShowAllRoutes.Checked)
            {
                value = StringTable.GetString(931812242);
            }
            this.desktop.SetProfileStr(StringTable.GetString(931812277), value);
        }

        /// <summary>
        /// Adds location number fieldID to the address items in listName: it stores the location
        /// name in a fieldID-named field and writes a per-address cost. In one-way mode the cost is
        /// a straight-line distance; in round trip it is a MultiRoute cost.
        /// </summary>
        private void ProcessSchoolLocation(
      int addressOverlayID,
      ClassLocation location,
      string listName,
      int fieldID)
        {
            Cursor.Current = Cursors.WaitCursor;
            // The location point is created in the address overlay. Its ID and dataset are read
            // back so MultiRoute can later be given this point's index in the combined list.
            this.desktop.SetInt(4, 0, StringTable.GetString(931814715), addressOverlayID);
            this.desktop.CreatePoint(location.Easting, location.Northing, 0, String.Empty, 0, 1);
            this.desktop.SetStr(0, 0, StringTable.GetString(931813537), location.OwningSchoolName);
            this.desktop.SetStr(0, 0, StringTable.GetString(931813555), location.LocationName);
            this.desktop.UpdateItem();

            int originId = this.desktop.GetInt(0, 0, StringTable.GetString(931813535));
            int dataset = this.desktop.GetDataset();
            this.desktop.AddToList(StringTable.GetString(931813522));

            if (rdoOneWay.Checked)
            {
                // Stores the location name in the field that PopulateRoadsFeatures and
                // SaveResultsWorkbook look up for this location number.
                this.desktop.SetListStr(listName, String.Format(StringTable.GetString(931813603), fieldID), location.LocationName);
                // Opens each address item in turn and writes its straight-line distance to the
                // location into the fieldID-named cost field.
                for (int i = 0; i < this.desktop.GetListSize(listName); i++)
                {
                    this.desktop.OpenList(listName, i);
                    double newEasting = this.desktop.GetFlt(0, 0, StringTable.GetString(931813583));
                    double newNorthing = this.desktop.GetFlt(0, 0, StringTable.GetString(931813570));
                    this.desktop.SetFlt(0, 0, String.Format(StringTable.GetString(931813589), fieldID), MapUtilities.DistanceBetween(newEasting, newNorthing,
                      location.Easting, location.Northing));
                    this.desktop.UpdateItem();
                }
            }
            else
            {
                // Index 0 of the filter combo means no filter, so the empty string is stored and
                // passed on.
                this.spatialFilter = String.Empty;
                if (this.SpatialFilterCombo.SelectedIndex > 0)
                {
                    this.spatialFilter = this.SpatialFilterCombo.SelectedItem.ToString();
                }
                this.desktop.SetProfileStr(StringTable.GetString(931814177), this.spatialFilter);
                // Combines the address list and the single location point into one list.
                // FindListIndex then finds where the location point sits in it, and MultiRoute
                // uses that position as its origin.
                this.desktop.CombineLists(StringTable.GetString(931814172), listName, StringTable.GetString(931813522), (int)SetCombination.Add);
                int listRouteID = MapUtilities.FindListIndex(this.desktop, StringTable.GetString(931814172),
                  originId, dataset);
                string routeResults = null;

                // Saves the current overlay so it can be restored. A temporary route overlay is
                // made current while MultiRoute runs and is always removed in the finally block.
                int previousOverlay = this.desktop.GetInt(4, 0, StringTable.GetString(931814715));
                int routeOverlay = this.desktop.GetInt(4, 0, StringTable.GetString(931814698));
                this.desktop.CreateInternalOverlay(StringTable.GetString(931814253), (short)routeOverlay);
                this.desktop.SetInt(4, 0, StringTable.GetString(931814715), routeOverlay);
                // A copy of the combined list is used to write costs back, so the entries
                // MultiRoute reports on can be opened by index.
                this.desktop.CombineLists(StringTable.GetString(931814261), StringTable.GetString(931814172), StringTable.GetString(931814172), (int)SetCombination.Add);
                try
                {
                    // Routes from the location point to every item in the combined list, using the
                    // speed and distance from the settings and the chosen spatial filter.
                    routeResults = this.desktop.MultiRoute(StringTable.GetString(931814172), listRouteID,
                      this.desktop.GetListSize(StringTable.GetString(931814172)),
                      this.speedSetting, this.distanceSetting, StringTable.GetString(931814216), StringTable.GetString(931814239), this.spatialFilter);
                    // Costs are only read when the result starts with a string-table prefix.
                    // Otherwise no cost fields are written for this location, and any exception is
                    // ignored.
                    if (routeResults.StartsWith(StringTable.GetString(931814311)))
                    {
                        this.desktop.SetListStr(listName, String.Format(StringTable.GetString(931813603), fieldID), location.LocationName);
                        Regex linestring = new Regex(StringTable.GetString(931814335));
                        foreach (Match match in linestring.Matches(routeResults))
                        {
                            int index = Convert.ToInt32(match.Groups[StringTable.GetString(931814398)].Value);
                            // Each regex match yields a list index and a cost. The origin's own
                            // entry is skipped, so the location point gets no cost field.
                            if (index != listRouteID)
                            {
                                string cost = match.Groups[StringTable.GetString(931814391)].Value;
                                this.desktop.OpenList(StringTable.GetString(931814261), index);
                                this.desktop.SetFlt(0, 0, String.Format(StringTable.GetString(931813589), fieldID), Double.Parse(cost));
                                this.desktop.UpdateItem();
                            }
                        }
                    }
                }
                catch (Exception)
                {
                }
                finally
                {
                    // These lists are emptied and the route overlay removed even when routing
                    // fails, so the next location starts clean. The previous overlay is only
                    // restored when it was 0 or more.
                    this.desktop.EmptyList(StringTable.GetString(931814172));
                    this.desktop.EmptyList(StringTable.GetString(931813522));
                    this.desktop.EmptyList(StringTable.GetString(931814261));
                    this.desktop.RemoveOverlay(routeOverlay);
                    if (previousOverlay >= 0)
                    {
                        this.desktop.SetInt(4, 0, StringTable.GetString(931814715), previousOverlay);
                    }
                }
            }
            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// For each address point with coordinates, finds its lowest-cost location and records a
        /// line or measured route to it through UpdateObject. It then deletes some items, applies a
        /// twelve-column schema to the overlay and, if any route was stored, redraws and re-takes
        /// the desktop.
        /// </summary>
        private void PopulateRoadsFeatures(string schoolName, int addressOverlayID)
        {
            Cursor.Current = Cursors.WaitCursor;
            bool validRoad = false;

            //  Open Address overlay
            this.desktop.SetInt(4, 0, StringTable.GetString(931814715), addressOverlayID);

            // Scans the address overlay into a named list and visits each item by index.
            int featureCount = this.desktop.ScanOverlay(StringTable.GetString(931814143), addressOverlayID, StringTable.GetString(931814092), String.Empty);
            for (int j = 0; j < featureCount; j++)
            {
                this.desktop.OpenList(StringTable.GetString(931814143), j);
                double xcCurrent = this.desktop.GetFlt(0, 0, StringTable.GetString(931813583));
                double ycCurrent = this.desktop.GetFlt(0, 0, StringTable.GetString(931813570));
                // Skips the 0,0 points that CreateAddressOverlay gives to unmatched rows, and any
                // point lying on an axis.
                if (xcCurrent != 0 && ycCurrent != 0)
                {
                    string addressID = this.desktop.GetStr(0, 0, StringTable.GetString(931814758));
                    double xcLowest = 0.0;
                    double ycLowest = 0.0;
                    double costLowest;
                    // The item's field names are split on spaces, so a location's cost counts only
                    // if its fieldID-named field exists. 999999999 is the starting lowest cost.
                    string[] locFields = this.desktop.GetStr(0, 0, StringTable.GetString(931814101)).Split(' ');

                    // Find the lowest cost between the address and the locations
                    costLowest = 999999999.0;
                    string locationName = null;
                    // Location number k+1 pairs a cost field with a name field. After each step,
                    // the coordinates are looked up again for the current lowest-cost name. With
                    // costs 800 and 650, location 2 wins and its easting and northing are used;
                    // with no cost fields the name stays null and the coordinates stay 0,0.
                    for (int k = 0; k < this.locations.Count; k++)
                    {
                        double routeCost = 0.0;
                        string newLocField = String.Format(StringTable.GetString(931813589), (k + 1));
                        string locationRouteField = String.Format(StringTable.GetString(931813603), (k + 1));
                        if (locFields.Contains(newLocField))
                        {
                            routeCost = this.desktop.GetFlt(0, 0, newLocField);
                            if (routeCost < costLowest)
                            {
                                costLowest = routeCost;
                                locationName = this.desktop.GetStr(0, 0, locationRouteField);
                            }
                        }
                        // Find the location coordinates for this address
                        foreach (ClassLocation location in this.locations)
                        {
                            if (location.LocationName == locationName)
                            {
                                xcLowest = location.Easting;
                                ycLowest = location.Northing;
                                break;
                            }
                        }
                    }

                    double cost = 0.0;
                    // One-way mode stores a straight line from the address to the chosen location
                    // and takes its cost from a property read from the new line. Round trip
                    // measures a route over the network.
                    if (rdoOneWay.Checked)
                    {
                        this.desktop.MoveTo(xcCurrent, ycCurrent, 0);
                        this.desktop.LineTo(xcLowest, ycLowest, 0);
                        this.desktop.StoreAsLine();
                        cost = this.desktop.GetFlt(0, 0, StringTable.GetString(931814216));

                        this.UpdateObject(addressID, xcCurrent,
                          ycCurrent, schoolName, locationName, xcLowest, ycLowest, cost);
                        validRoad = true;
                    }
                    else
                    {
                        double pointACurrentEasting = 0;
                        double pointACurrentNorthing = 0;
                        double pointBLowestEasting = 0;
                        double pointBLowestNorthing = 0;
                        // Both ends are moved to the nearest points found within distanceSetting.
                        // If either search fails, no route is measured for this address.
                        if (MapUtilities.TryFindNearestPoint(this.desktop, this.distanceSetting, xcCurrent, ycCurrent, out pointACurrentEasting,
                            out pointACurrentNorthing, out _) &&
                            MapUtilities.TryFindNearestPoint(this.desktop, this.distanceSetting, xcLowest, ycLowest, out pointBLowestEasting,
                            out pointBLowestNorthing, out _))
                        {
                            // Shows progress as item number j+1 of featureCount. Refresh repaints
                            // the label at once, because this loop runs on the UI thread.
                            lblProgress.Text = String.Format(StringTable.GetString(931808639), (j + 1), featureCount);
                            lblProgress.Visible = true;
                            lblProgress.Refresh();
                            try
                            {
                                // A failing MeasureRoute is ignored, so that address gets no route
                                // fields and validRoad is not set by it.
                                cost = this.desktop.MeasureRoute(
                                    pointACurrentEasting, pointACurrentNorthing, 0,
                                    pointBLowestEasting, pointBLowestNorthing, 0,
                                    StringTable.GetString(931814216),
                                    StringTable.GetString(931814239), this.spatialFilter, Convert.ToInt32(true));

                                this.UpdateObject(addressID, xcCurrent,
                                  ycCurrent, schoolName, locationName, xcLowest, ycLowest, cost);
                                validRoad = true;
                            }
                            catch (Exception)
                            {
                            }
                            lblProgress.Visible = false;
                        }
                    }
                }
            }

            // After the loop, overlay items matching a second string-table filter are gathered and
            // deleted.
            if (this.desktop.ScanOverlay(StringTable.GetString(931808596), addressOverlayID, StringTable.GetString(931808681), String.Empty) > 0)
            {
                this.desktop.Delete(StringTable.GetString(931808596));
            }

            // Sets a string property on the overlay itself to a value taken from the settings
            // document.
            this.desktop.SetStr(5, addressOverlayID, StringTable.GetString(931808692), MapUtilities.GetXmlNodeText(this.settings, StringTable.GetString(931808648)));

            // The schema columns use the same twelve field keys, in the same order, that
            // UpdateObject writes. A field added to one must be added to the other.
            this.desktop.LoadSchema(String.Empty);
            this.desktop.InsertSchemaColumn(StringTable.GetString(931808658), 0);
            this.desktop.InsertSchemaColumn(StringTable.GetString(931808766), 1);
            this.desktop.InsertSchemaColumn(StringTable.GetString(931808715), 2);
            this.desktop.InsertSchemaColumn(StringTable.GetString(931813537), 3);
            this.desktop.InsertSchemaColumn(StringTable.GetString(931808720), 4);
            this.desktop.InsertSchemaColumn(StringTable.GetString(931808318), 5);
            this.desktop.InsertSchemaColumn(StringTable.GetString(931808269), 6);
            this.desktop.InsertSchemaColumn(StringTable.GetString(931808284), 7);
            this.desktop.InsertSchemaColumn(StringTable.GetString(931808365), 8);
            this.desktop.InsertSchemaColumn(StringTable.GetString(931808383), 9);
            this.desktop.InsertSchemaColumn(StringTable.GetString(931808324), 10);
            this.desktop.InsertSchemaColumn(StringTable.GetString(931808337), 11);
            this.desktop.StoreSchema(StringTable.GetString(931808421));
            this.desktop.SetOverlaySchema(addressOverlayID, StringTable.GetString(931808421));

            // The desktop is disposed after the redraw and a new one taken over, so this.desktop
            // refers to a new object once this method returns.
            if (validRoad)
            {
                this.desktop.Redraw(1);
                this.desktop.Dispose();
                this.desktop = this.loader.SIS.TakeoverDesktop();
            }

            Cursor.Current = Cursors.Default;

        }

        /// <summary>
        /// Writes twelve fields into the item the desktop has open: a time stamp, address, both
        /// coordinate pairs, school, location and the cost in four forms. For example, a cost of
        /// 2500 is stored as 2500 and as 2.5 after dividing by 1000, plus two values from
        /// MetresToMiles, the second multiplied by 1760.
        /// </summary>
        private void UpdateObject(
          string addressID,
          double xcCurrent,
          double ycCurrent,
          string schoolName,
          string locationName,
          double xcLowest,
          double ycLowest,
          double cost)
        {
            // DateTime.Now is formatted with a string-table pattern, so the time written is local
            // time.
            this.desktop.SetStr(0, 0, StringTable.GetString(931808337), DateTime.Now.ToString(StringTable.GetString(931808435)));
            this.desktop.SetStr(0, 0, StringTable.GetString(931808658), addressID);
            this.desktop.SetFlt(0, 0, StringTable.GetString(931808766), xcCurrent);
            this.desktop.SetFlt(0, 0, StringTable.GetString(931808715), ycCurrent);
            this.desktop.SetStr(0, 0, StringTable.GetString(931813537), schoolName);
            this.desktop.SetStr(0, 0, StringTable.GetString(931808720), locationName);
            this.desktop.SetFlt(0, 0, StringTable.GetString(931808318), xcLowest);
            this.desktop.SetFlt(0, 0, StringTable.GetString(931808269), ycLowest);
            this.desktop.SetStr(0, 0, StringTable.GetString(931808284), String.Format(StringTable.GetString(931808544), cost));
            this.desktop.SetStr(0, 0, StringTable.GetString(931808365), String.Format(StringTable.GetString(931808564), cost / 1000));
            this.desktop.SetStr(0, 0, StringTable.GetString(931808383), String.Format(StringTable.GetString(931808564), cost * MapUtilities.MetresToMiles));
            this.desktop.SetStr(0, 0, StringTable.GetString(931808324), String.Format(StringTable.GetString(931808544), cost * MapUtilities.MetresToMiles * 1760));
            this.desktop.UpdateItem();
        }


        /// <summary>
        /// The overlay name depends on the routing mode and on the school and location text from
        /// GetDestinationDescription.
        /// </summary>
        private string GetOverlayName()
        {
            string result = null;
            ClassSchool school = (ClassSchool)this.cboSchools.Items[this.cboSchools.SelectedIndex];
            ClassLocation location = (ClassLocation)this.cboLocations.Items[this.cboLocations.SelectedIndex];

            StringBuilder stringBuilder = new StringBuilder();
            string destination = this.GetDestinationDescription();

            if (rdoRoundTrip.Checked)
            {
                stringBuilder.AppendFormat(StringTable.GetString(931808412),
                  destination
                );
            }
            else
            {
                stringBuilder.AppendFormat(StringTable.GetString(931808488),
                 destination
                );
            }

            // Returns null, instead of an empty string, when the formatted text is empty.
            if (stringBuilder.Length > 0)
            {
                result = stringBuilder.ToString();
            }
            return result;
        }

        /// <summary>
        /// For the special school reference, the first two characters of the school name are
        /// dropped; for example, a five-character name gives its last three. Otherwise the school
        /// name is used, plus the location name unless the all-locations entry is selected.
        /// </summary>
        private string GetDestinationDescription()
        {
            StringBuilder stringBuilder = new StringBuilder();
            ClassSchool school = (ClassSchool)this.cboSchools.Items[this.cboSchools.SelectedIndex];
            if (school.SchoolReference == StringTable.GetString(931812383))
            {
                // Needs a school name of at least two characters, or Append throws.
                stringBuilder.Append(school.SchoolName, 2, school.SchoolName.Length - 2);
            }
            else
            {
                stringBuilder.Append(school.SchoolName);
                ClassLocation location = (ClassLocation)this.cboLocations.Items[this.cboLocations.SelectedIndex];
                if (location.LocationReference != StringTable.GetString(931811975))
                {
                    stringBuilder.AppendFormat(StringTable.GetString(931808463), location.LocationName);
                }
            }
            return stringBuilder.ToString();
        }

        /// <summary>
        /// Removes the characters matched by a string-table pattern and caps the result at 31
        /// characters, the longest worksheet name Excel accepts. Empty or blank input, before or
        /// after the removal, gives a string-table default.
        /// </summary>
        private string GetLabel(
        string value)
        {
            string label = StringTable.GetString(931808476);
            if (!String.IsNullOrWhiteSpace(value))
            {
                string tmpString = Regex.Replace(value, StringTable.GetString(931808465), String.Empty);
                if (!String.IsNullOrWhiteSpace(tmpString))
                {
                    // A 40-character school name keeps its first 31 characters.
                    if (tmpString.Length > 31)
                    {
                        label = tmpString.Substring(0, 31);
                    }
                    else
                    {
                        label = tmpString;
                    }
                }
            }
            return label;
        }

        /// <summary>
        /// Writes one row per address item in the overlay to a new workbook, with a twelve-column
        /// header row, the address, the lowest-cost location and its cost in four forms, and saves
        /// it to fileName. Any exception is shown as a warning.
        /// </summary>
        private void SaveResultsWorkbook(
      string fileName,
      string school,
      int addressOverlayID)
        {
            try
            {
                Excel.Application excelApp = (Excel.Application)Interaction.CreateObject("Excel.Application");
                Excel.Workbook workbook = excelApp.Workbooks.Add(Type.Missing);
                Excel.Worksheet worksheet = (Excel.Worksheet)workbook.Worksheets[1];
                // The sheet is named from the school through GetLabel, which keeps the name within
                // Excel's length limit.
                worksheet.Name = this.GetLabel(school);
                int row = 1;
                worksheet.Cells[row, 1] = StringTable.GetString(931811601);
                worksheet.Cells[row, 2] = StringTable.GetString(931814342);
                worksheet.Cells[row, 3] = StringTable.GetString(931814358);
                worksheet.Cells[row, 4] = StringTable.GetString(931813926);
                worksheet.Cells[row, 5] = StringTable.GetString(931813936);
                worksheet.Cells[row, 6] = StringTable.GetString(931813918);
                worksheet.Cells[row, 7] = StringTable.GetString(931813990);
                worksheet.Cells[row, 8] = StringTable.GetString(931813966);
                worksheet.Cells[row, 9] = StringTable.GetString(931813978);
                worksheet.Cells[row, 10] = StringTable.GetString(931814055);
                worksheet.Cells[row, 11] = StringTable.GetString(931814031);
                worksheet.Cells[row, 12] = StringTable.GetString(931814039);
                row++;
                // Uses the same list name and filter as PopulateRoadsFeatures, and the list is
                // emptied once all rows are written.
                int count = desktop.ScanOverlay(StringTable.GetString(931814143), addressOverlayID, StringTable.GetString(931814092), String.Empty);
                for (int index = 0; index < count; index++)
                {
                    this.desktop.OpenList(StringTable.GetString(931814143), index);
                    string[] strValue = desktop.GetStr(0, 0, StringTable.GetString(931814101)).Split(' ');
                    // The lowest cost is chosen the same way as in PopulateRoadsFeatures. The
                    // 999999999 starting value is checked below to tell when no location cost
                    // exists for this address.
                    double lowCost = 999999999.0;
                    string locationName = null;
                    double coOrdX = 0.0;
                    double coOrdY = 0.0;
                    for (int jndex = 0; jndex < this.locations.Count; jndex++)
                    {
                        double cost = 0.0;
                        string newLocField = String.Format(StringTable.GetString(931813589), (jndex + 1));
                        string locationRouteField = String.Format(StringTable.GetString(931813603), (jndex + 1));
                        // Check the list of locations against the list of field names
                        if (strValue.Contains(newLocField))
                        {
                            cost = this.desktop.GetFlt(0, 0, newLocField);
                            if (cost < lowCost)
                            {
                                lowCost = cost;
                                locationName = this.desktop.GetStr(0, 0, locationRouteField);
                            }
                        }
                        foreach (ClassLocation tempLocation in this.locations)
                        {
                            if (tempLocation.LocationName == locationName)
                            {
                                coOrdX = tempLocation.Easting;
                                coOrdY = tempLocation.Northing;
                                break;
                            }
                        }
                    }
                    worksheet.Cells[row, 1] = desktop.GetStr(0, 0, StringTable.GetString(931814758));
                    worksheet.Cells[row, 2] = desktop.GetFlt(0, 0, StringTable.GetString(931813583));
                    worksheet.Cells[row, 3] = desktop.GetFlt(0, 0, StringTable.GetString(931813570));
                    worksheet.Cells[row, 4] = school;
                    worksheet.Cells[row, 5] = locationName;
                    worksheet.Cells[row, 6] = coOrdX;
                    worksheet.Cells[row, 7] = coOrdY;
                    // Addresses with no cost field get a string-table placeholder in all four cost
                    // columns. Columns 10 and 11 hold the 1760-multiplied value and then the
                    // MetresToMiles value, in the reverse of UpdateObject's order.
                    if (lowCost != 999999999.0)
                    {
                        worksheet.Cells[row, 8] = String.Format(StringTable.GetString(931808544), lowCost);
                        worksheet.Cells[row, 9] = String.Format(StringTable.GetString(931808564), lowCost / 1000);
                        worksheet.Cells[row, 10] = String.Format(StringTable.GetString(931808544), lowCost * MapUtilities.MetresToMiles * 1760);
                        worksheet.Cells[row, 11] = String.Format(StringTable.GetString(931808564), lowCost * MapUtilities.MetresToMiles);
                    }
                    else
                    {
                        worksheet.Cells[row, 8] = StringTable.GetString(931808523);
                        worksheet.Cells[row, 9] = StringTable.GetString(931808523);
                        worksheet.Cells[row, 10] = StringTable.GetString(931808523);
                        worksheet.Cells[row, 11] = StringTable.GetString(931808523);
                    }

                    // The matched-address column is filled only when that field exists on the
                    // item, so it stays empty for items without it.
                    if (strValue.Contains(StringTable.GetString(931814773)))
                    {
                        worksheet.Cells[row, 12] = desktop.GetStr(0, 0, StringTable.GetString(931814773));
                    }
                    row++;
                }
                if (count > 0)
                {
                    desktop.EmptyList(StringTable.GetString(931814143));
                }
                // The file is saved, the workbook closed, Excel quit, and then the sheet, workbook
                // and application released in that order.
                worksheet.Columns.AutoFit();
                ((Excel._Workbook)workbook).SaveAs(fileName, Type.Missing, Type.Missing, Type.Missing, Type.Missing,
                  Type.Missing, Excel.XlSaveAsAccessMode.xlNoChange, Type.Missing, Type.Missing,
                  Type.Missing, Type.Missing, Type.Missing);
                ((Excel._Workbook)workbook).Close(Type.Missing, Type.Missing, Type.Missing);
                excelApp.Quit();
                this.ReleaseObject(worksheet);
                this.ReleaseObject(workbook);
                this.ReleaseObject(excelApp);
            }
            catch (Exception ex)
            {
                MapUtilities.ShowMessageDialog(this.desktop, ex.Message, MessageBoxButtons.OK,
                  MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Releases a COM wrapper when the object is one and reports any failure in a message
        /// dialog. A garbage collection runs whether or not the release worked.
        /// </summary>
        private void ReleaseObject(
      object o)
        {
            try
            {
                if (Marshal.IsComObject(o))
                    Marshal.ReleaseComObject(o);
                o = null;
            }
            catch (Exception e)
            {
                o = null;
                MapUtilities.ShowMessageDialog(this.desktop, StringTable.GetString(931808515) + e.ToString(),
                  MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            finally
            {
                GC.Collect();
            }
        }

        /// <summary>
        /// Disposes the designer components container. The desktop is released separately, in
        /// FormBatch_FormClosing.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds and places every control and wires each event handler used above. Control names
        /// and captions come from the string table, and btnGenerateRoutes starts disabled until a
        /// file and a location are chosen.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(FormBatch));
            this.btnClose = new Button();
            this.grpDatabase = new GroupBox();
            this.cboLocations = new ComboBox();
            this.cboSchools = new ComboBox();
            this.btnGetFile = new Button();
            this.lblDatabaseFile = new Label();
            this.grpRoutingType = new GroupBox();
            this.lblSpatialFilterPath = new Label();
            this.rdoRoundTrip = new RadioButton();
            this.rdoOneWay = new RadioButton();
            this.btnGenerateRoutes = new Button();
            this.grpBatchDataFile = new GroupBox();
            this.lblBatchDataFile = new TextBox();
            this.btnInputFile = new Button();
            this.chkShowAllRoutes = new CheckBox();
            this.lblProgress = new Label();
            this.toolTip = new ToolTip(this.components);
            this.FilterLabel = new Label();
            this.SpatialFilterCombo = new ComboBox();
            this.grpDatabase.SuspendLayout();
            this.grpRoutingType.SuspendLayout();
            this.grpBatchDataFile.SuspendLayout();
            this.SuspendLayout();
            //
            // btnClose
            //
            this.btnClose.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.btnClose.Location = new Point(326, 359);
            this.btnClose.Name = StringTable.GetString(931812899);
            this.btnClose.Size = new Size(70, 25);
            this.btnClose.TabIndex = 14;
            this.btnClose.Text = StringTable.GetString(931812877);
            this.btnClose.UseVisualStyleBackColor = true;
            this.btnClose.Click += new EventHandler(this.btnClose_Click);
            //
            // grpDatabase
            //
            this.grpDatabase.Controls.Add(this.cboLocations);
            this.grpDatabase.Controls.Add(this.cboSchools);
            this.grpDatabase.Controls.Add(this.btnGetFile);
            this.grpDatabase.Controls.Add(this.lblDatabaseFile);
            this.grpDatabase.Location = new Point(12, 111);
            this.grpDatabase.Name = StringTable.GetString(931809085);
            this.grpDatabase.Size = new Size(383, 110);
            this.grpDatabase.TabIndex = 15;
            this.grpDatabase.TabStop = false;
            this.grpDatabase.Text = StringTable.GetString(931809034);
            //
            // cboLocations
            //
            this.cboLocations.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboLocations.FormattingEnabled = true;
            this.cboLocations.Location = new Point(4, 83);
            this.cboLocations.Name = StringTable.GetString(931809055);
            this.cboLocations.Size = new Size(373, 21);
            this.cboLocations.TabIndex = 3;
            this.cboLocations.SelectedIndexChanged += new EventHandler(this.cboLocations_SelectedIndexChanged);
            //
            // cboSchools
            //
            this.cboSchools.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboSchools.FormattingEnabled = true;
            this.cboSchools.Location = new Point(4, 49);
            this.cboSchools.Name = StringTable.GetString(931809126);
            this.cboSchools.Size = new Size(373, 21);
            this.cboSchools.TabIndex = 2;
            this.cboSchools.SelectedIndexChanged += new EventHandler(this.cboSchools_SelectedIndexChanged);
            //
            // btnGetFile
            //
            this.btnGetFile.Location = new Point(290, 15);
            this.btnGetFile.Name = StringTable.GetString(931809139);
            this.btnGetFile.Size = new Size(87, 23);
            this.btnGetFile.TabIndex = 1;
            this.btnGetFile.Text = StringTable.GetString(931809118);
            this.btnGetFile.UseVisualStyleBackColor = true;
            this.btnGetFile.Click += new EventHandler(this.btnGetFile_Click);
            //
            // lblDatabaseFile
            //
            this.lblDatabaseFile.AutoSize = true;
            this.lblDatabaseFile.Location = new Point(7, 20);
            this.lblDatabaseFile.Name = StringTable.GetString(931809192);
            this.lblDatabaseFile.Size = new Size(111, 13);
            this.lblDatabaseFile.TabIndex = 0;
            this.lblDatabaseFile.Text = StringTable.GetString(931811878);
            //
            // grpRoutingType
            //
            this.grpRoutingType.Controls.Add(this.FilterLabel);
            this.grpRoutingType.Controls.Add(this.SpatialFilterCombo);
            this.grpRoutingType.Controls.Add(this.lblSpatialFilterPath);
            this.grpRoutingType.Controls.Add(this.rdoRoundTrip);
            this.grpRoutingType.Controls.Add(this.rdoOneWay);
            this.grpRoutingType.Location = new Point(12, 227);
            this.grpRoutingType.Name = StringTable.GetString(931809204);
            this.grpRoutingType.Size = new Size(382, 97);
            this.grpRoutingType.TabIndex = 16;
            this.grpRoutingType.TabStop = false;
            this.grpRoutingType.Text = StringTable.GetString(931809176);
            //
            // lblSpatialFilterPath
            //
            this.lblSpatialFilterPath.AutoSize = true;
            this.lblSpatialFilterPath.Font = new Font(StringTable.GetString(931812930), 8.25f, FontStyle.Bold, GraphicsUnit.Point, (byte)0);
            this.lblSpatialFilterPath.ForeColor = Color.Red;
            this.lblSpatialFilterPath.Location = new Point(262, 47);
            this.lblSpatialFilterPath.Name = StringTable.GetString(931809249);
            this.lblSpatialFilterPath.Size = new Size(70, 13);
            this.lblSpatialFilterPath.TabIndex = 3;
            this.lblSpatialFilterPath.Text = StringTable.GetString(931809229);
            this.lblSpatialFilterPath.Visible = false;
            //
            // rdoRoundTrip
            //
            this.rdoRoundTrip.AutoSize = true;
            this.rdoRoundTrip.Location = new Point(10, 43);
            this.rdoRoundTrip.Name = StringTable.GetString(931809246);
            this.rdoRoundTrip.Size = new Size(233, 17);
            this.rdoRoundTrip.TabIndex = 1;
            this.rdoRoundTrip.TabStop = true;
            this.rdoRoundTrip.Text = StringTable.GetString(931808805);
            this.rdoRoundTrip.UseVisualStyleBackColor = true;
            this.rdoRoundTrip.CheckedChanged += new EventHandler(this.rdoRoundTrip_CheckedChanged);
            //
            // rdoOneWay
            //
            this.rdoOneWay.AutoSize = true;
            this.rdoOneWay.Location = new Point(10, 20);
            this.rdoOneWay.Name = StringTable.GetString(931808790);
            this.rdoOneWay.Size = new Size(170, 17);
            this.rdoOneWay.TabIndex = 0;
            this.rdoOneWay.TabStop = true;
            this.rdoOneWay.Text = StringTable.GetString(931808884);
            this.rdoOneWay.UseVisualStyleBackColor = true;
            this.rdoOneWay.CheckedChanged += new EventHandler(this.rdoOneWay_CheckedChanged);
            //
            // btnGenerateRoutes
            //
            this.btnGenerateRoutes.Enabled = false;
            this.btnGenerateRoutes.Location = new Point(12, 359);
            this.btnGenerateRoutes.Name = StringTable.GetString(931808940);
            this.btnGenerateRoutes.Size = new Size(118, 23);
            this.btnGenerateRoutes.TabIndex = 17;
            this.btnGenerateRoutes.Text = StringTable.GetString(931808951);
            this.btnGenerateRoutes.UseVisualStyleBackColor = true;
            this.btnGenerateRoutes.Click += new EventHandler(this.btnGenerateRoutes_Click);
            //
            // grpBatchDataFile
            //
            this.grpBatchDataFile.Controls.Add(this.lblBatchDataFile);
            this.grpBatchDataFile.Controls.Add(this.btnInputFile);
            this.grpBatchDataFile.Location = new Point(12, 13);
            this.grpBatchDataFile.Name = StringTable.GetString(931808926);
            this.grpBatchDataFile.Size = new Size(383, 86);
            this.grpBatchDataFile.TabIndex = 19;
            this.grpBatchDataFile.TabStop = false;
            this.grpBatchDataFile.Text = StringTable.GetString(931811601);
            //
            // lblBatchDataFile
            //
            this.lblBatchDataFile.BorderStyle = BorderStyle.None;
            this.lblBatchDataFile.Location = new Point(4, 19);
            this.lblBatchDataFile.Multiline = true;
            this.lblBatchDataFile.Name = StringTable.GetString(931808996);
            this.lblBatchDataFile.ReadOnly = true;
            this.lblBatchDataFile.Size = new Size(255, 60);
            this.lblBatchDataFile.TabIndex = 1;
            this.lblBatchDataFile.Text = StringTable.GetString(931811935);
            //
            // btnInputFile
            //
            this.btnInputFile.Location = new Point(265, 13);
            this.btnInputFile.Name = StringTable.GetString(931808973);
            this.btnInputFile.Size = new Size(112, 24);
            this.btnInputFile.TabIndex = 0;
            this.btnInputFile.Text = StringTable.GetString(931808981);
            this.btnInputFile.UseVisualStyleBackColor = true;
            this.btnInputFile.Click += new EventHandler(this.btnInputFile_Click);
            //
            // chkShowAllRoutes
            //
            this.chkShowAllRoutes.AutoSize = true;
            this.chkShowAllRoutes.Location = new Point(12, 336);
            this.chkShowAllRoutes.Margin = new Padding(2);
            this.chkShowAllRoutes.Name = StringTable.GetString(931807551);
            this.chkShowAllRoutes.Size = new Size(81, 17);
            this.chkShowAllRoutes.TabIndex = 20;
            this.chkShowAllRoutes.Text = StringTable.GetString(931807495);
            this.chkShowAllRoutes.UseVisualStyleBackColor = true;
            this.chkShowAllRoutes.CheckedChanged += new EventHandler(this.chkShowAllRoutes_CheckedChanged);
            //
            // lblProgress
            //
            this.lblProgress.AutoSize = true;
            this.lblProgress.Location = new Point(98, 337);
            this.lblProgress.Name = StringTable.GetString(931807504);
            this.lblProgress.Size = new Size(114, 13);
            this.lblProgress.TabIndex = 21;
            this.lblProgress.Text = StringTable.GetString(931807612);
            this.lblProgress.Visible = false;
            //
            // FilterLabel
            //
            this.FilterLabel.AutoSize = true;
            this.FilterLabel.Location = new Point(29, 69);
            this.FilterLabel.Name = StringTable.GetString(931807555);
            this.FilterLabel.Size = new Size(60, 13);
            this.FilterLabel.TabIndex = 6;
            this.FilterLabel.Text = StringTable.GetString(931807571);
            //
            // SpatialFilterCombo
            //
            this.SpatialFilterCombo.DropDownStyle = ComboBoxStyle.DropDownList;
            this.SpatialFilterCombo.FormattingEnabled = true;
            this.SpatialFilterCombo.Location = new Point(102, 66);
            this.SpatialFilterCombo.Name = StringTable.GetString(931807676);
            this.SpatialFilterCombo.Size = new Size(206, 21);
            this.SpatialFilterCombo.TabIndex = 5;
            //
            // FormBatch
            //
            this.AutoScaleDimensions = new SizeF(6f, 13f);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(408, 396);
            this.Controls.Add(this.lblProgress);
            this.Controls.Add(this.chkShowAllRoutes);
            this.Controls.Add(this.grpBatchDataFile);
            this.Controls.Add(this.btnGenerateRoutes);
            this.Controls.Add(this.grpRoutingType);
            this.Controls.Add(this.grpDatabase);
            this.Controls.Add(this.btnClose);
            this.Icon = (Icon)resources.GetObject(StringTable.GetString(931811424));
            this.Name = StringTable.GetString(931807627);
            this.Text = StringTable.GetString(931807643);
            this.FormClosing += new FormClosingEventHandler(this.FormBatch_FormClosing);
            this.Load += new EventHandler(this.FormBatch_Load);
            this.grpDatabase.ResumeLayout(false);
            this.grpDatabase.PerformLayout();
            this.grpRoutingType.ResumeLayout(false);
            this.grpRoutingType.PerformLayout();
            this.grpBatchDataFile.ResumeLayout(false);
            this.grpBatchDataFile.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}

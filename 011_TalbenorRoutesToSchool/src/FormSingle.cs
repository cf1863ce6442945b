/*
 * A dialog that measures the distance from one chosen address point to a school location, either
 * as a straight line or along a road network, shows it in metres, kilometres, yards and miles, and
 * can draw the route on the map. On load it reads numeric limits from an XML settings file, opens
 * the database named in the profile and restores the route mode and drawing option from profile
 * strings. The point comes from the gazetteer dialogs through the shared loader, and the
 * destination comes from two combo boxes. showRouteButton_Click either routes to one location, or
 * gathers every matching location with FindAllLocations and routes to the first of them. The
 * desktop object lives in a field and is disposed and taken over again around child dialogs and
 * after each drawn route, so every call must go through the current field value.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Xml;

namespace Talbenor.RoutesToSchool
{
    public class FormSingle : Form
    {
        /// <summary>
        /// Shared with the child dialogs; its SelectedPoint carries the origin (address, easting,
        /// northing) and is the only source of the origin here.
        /// </summary>
        Loader loader;
        /// <summary>
        /// Replaced many times during the form's life and null while FormGazetteerResults or
        /// FormPlot is open; FormSingle_FormClosing checks for null before disposing it.
        /// </summary>
        Talbenor.SIS.GisLink.Library.Desktop desktop;
        ClassDatabase database;
        /// <summary>
        /// Null when the settings file is missing or fails to load or parse; the numeric fields
        /// below then keep their default of 0.
        /// </summary>
        System.Xml.XmlDocument settings;
        /// <summary>
        /// Upper bound for the doubling search radius in FindNearestNetworkPoint, also passed to
        /// MultiRoute. When it is 0 the radius loop starts at 10, runs no pass, and every network
        /// snap fails.
        /// </summary>
        double maxSearchDistance;
        double routeLimit;
        /// <summary>
        /// Result of the last multi-location search, handed as is to FormShowAllDistances; cleared
        /// at the start of each showRouteButton_Click.
        /// </summary>
        List<ClassLocation> locations;
        /// <summary>
        /// Starts as the value returned by ValidateProfileSelection, then each network route
        /// overwrites it with the filter combo choice, or empty when the first entry is selected.
        /// </summary>
        string spatialFilter;

        public FormSingle(Loader loader)
        {
            // The designer controls must exist before the desktop is taken over, because later
            // handlers touch both.
            this.InitializeComponent();
            this.loader = loader;
            this.desktop = loader.SIS.TakeoverDesktop();
        }

        /// <summary>
        /// Startup sequence: settings first, then gazetteer definitions, database, saved route mode
        /// and drawing flag, and finally the profile selection check, which can close the form. A
        /// gazetteer failure returns early, so the database, route mode and filter steps are
        /// skipped and only point selection is disabled.
        /// </summary>
        private void FormSingle_Load(object sender, EventArgs e)
        {
            string dataFilePath = MapUtilities.GetDataFilePath();
            if(System.IO.File.Exists(dataFilePath))
            {
                this.settings = new System.Xml.XmlDocument();
                try
                {
                    this.settings.Load(dataFilePath);
                    // Both limits are parsed with double.Parse, so a missing or non-numeric node
                    // throws into the catch below, which reports the message and drops the whole
                    // settings document.
                    this.maxSearchDistance = double.Parse(MapUtilities.GetXmlNodeText(this.settings, StringTable.GetString(931811491)));
                    this.routeLimit = double.Parse(MapUtilities.GetXmlNodeText(this.settings, StringTable.GetString(931811486)));
                }
                catch(System.Exception ex)
                {
                    MapUtilities.ShowMessageDialog(this.desktop, string.Format(StringTable.GetString(931811575), ex.Message), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
                    this.settings = null;
                }
            }
            else
            {
                MapUtilities.ShowMessageDialog(this.desktop, string.Format(StringTable.GetString(931811539), dataFilePath), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
                this.settings = null;
            }
            if(!MapUtilities.LoadGazetteerDefinitions(this.desktop))
            {
                MapUtilities.ShowMessageDialog(this.desktop, StringTable.GetString(931812147), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
                this.selectPointButton.Enabled = false;
                return;
            }
            // An empty profile value means no database has been chosen yet; the combos then stay
            // unfilled until selectTableButton_Click.
            string databasePath = this.desktop.GetProfileStr(StringTable.GetString(931812114), string.Empty);
            if(databasePath != string.Empty)
            {
                this.database = new ClassDbAccess(databasePath, this.desktop);
                // A null Connection means the open failed; the label and combos are then left as
                // the designer set them.
                if(this.database.Connection != null)
                {
                    this.schoolTableLabel.Text = MapUtilities.ExtractPathSegment(databasePath);
                    this.toolTip.SetToolTip(this.schoolTableLabel, databasePath);
                    MapUtilities.PopulateSchoolCombos(this.settings, this.database, this.schoolComboBox, this.locationComboBox, true);
                }
            }
            // The default passed to GetProfileStr is the same string it is compared with, so an
            // absent profile entry selects road network mode. Setting Checked fires
            // CheckedChanged, and UpdateRouteMode writes the mode straight back to the profile.
            if(this.desktop.GetProfileStr(StringTable.GetString(931812168), StringTable.GetString(931812257)) == StringTable.GetString(931812257))
                this.roadNetworkRadioButton.Checked = true;
            else
                this.directLineRadioButton.Checked = true;
            // Clearing the shared point keeps showRouteButton disabled until a new point is picked
            // in this session.
            this.loader.SelectedPoint = null;
            MapUtilities.RegisterDataFile(this.desktop);
            // As with the route mode, the default equals the compared value, so the box starts
            // checked when no profile entry exists; the assignment also rewrites the profile
            // through singleLinesCheckBox_CheckedChanged.
            this.singleLinesCheckBox.Checked = this.desktop.GetProfileStr(StringTable.GetString(931820119), StringTable.GetString(931812242)) == StringTable.GetString(931812242);
            // A false result closes the form at once, so the filter combo is never filled in that
            // case.
            if(!MapUtilities.ValidateProfileSelection(this.desktop, out this.spatialFilter))
            {
                this.Close();
                return;
            }
            Routing.RoutingExpressions.LoadSpatialFilters(this.desktop, this.filterComboBox, true, this.spatialFilter);
            // The label shows the spatial filter that came from the profile; UpdateRouteMode greys
            // it in direct line mode.
            if(!string.IsNullOrWhiteSpace(this.spatialFilter))
            {
                this.spatialFilterLabel.Text = string.Format(StringTable.GetString(931812324), this.spatialFilter);
                this.spatialFilterLabel.Visible = true;
            }
        }

        /// <summary>
        /// The desktop can be null here when the form closes while a child dialog holds the
        /// desktop.
        /// </summary>
        private void FormSingle_FormClosing(object sender, FormClosingEventArgs e)
        {
            if(this.desktop != null)
                this.desktop.Dispose();
        }

        private void selectPointButton_Click(object sender, EventArgs e)
        {
            // The search dialog fills Loader.AddressResults; the results dialog is shown only if
            // it returned OK and produced at least one row.
            FormSearchGazetteer formSearchGazetteer = new FormSearchGazetteer(this.desktop) {
                StartPosition = FormStartPosition.CenterParent
            };
            if(formSearchGazetteer.ShowDialog() == DialogResult.OK && Loader.AddressResults.Rows.Count > 0)
            {
                // This form's desktop is released for as long as the results dialog runs, because
                // that dialog works through the loader rather than this instance; a fresh desktop
                // is taken over afterwards whatever the dialog returned.
                this.desktop.Dispose();
                this.desktop = null;
                FormGazetteerResults formGazetteerResults = new FormGazetteerResults(this.loader) {
                    StartPosition = FormStartPosition.CenterParent
                };
                if(formGazetteerResults.ShowDialog() == DialogResult.OK)
                {
                    // On OK the results dialog has set loader.SelectedPoint, whose address is
                    // shown here.
                    this.addressTextBox.Text = this.loader.SelectedPoint.Address;
                }
                this.desktop = this.loader.SIS.TakeoverDesktop();
            }
            // Runs even when the search was cancelled, so the button always matches the current
            // point and combo state.
            this.UpdateShowRouteButton();
        }

        private void closeButton_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        private void selectTableButton_Click(object sender, EventArgs e)
        {
            // Picks a database file, opens it, and remembers its path in the profile only when the
            // connection succeeds.
            OpenFileDialog openFileDialog = new OpenFileDialog();
            string databasePath = this.desktop.GetProfileStr(StringTable.GetString(931812114), string.Empty);
            if(!string.IsNullOrWhiteSpace(databasePath))
                openFileDialog.InitialDirectory = databasePath.Substring(0, databasePath.LastIndexOf(StringTable.GetString(931812338)));
            openFileDialog.CheckFileExists = true;
            openFileDialog.CheckPathExists = true;
            openFileDialog.Multiselect = false;
            openFileDialog.Filter = StringTable.GetString(931812298);
            if(openFileDialog.ShowDialog() == DialogResult.OK)
            {
                this.database = new ClassDbAccess(openFileDialog.FileName, this.desktop);
                if(this.database.Connection != null)
                {
                    this.schoolTableLabel.Text = MapUtilities.ExtractPathSegment(openFileDialog.FileName);
                    this.toolTip.SetToolTip(this.schoolTableLabel, openFileDialog.FileName);
                    this.desktop.SetProfileStr(StringTable.GetString(931812114), openFileDialog.FileName);
                }
                else
                {
                    this.schoolTableLabel.Text = StringTable.GetString(931811878);
                    this.toolTip.SetToolTip(this.schoolTableLabel, null);
                }
                // Called on success and failure alike, so the combos are rebuilt from whatever the
                // new database object yields.
                MapUtilities.PopulateSchoolCombos(this.settings, this.database, this.schoolComboBox, this.locationComboBox, true);
            }
        }

        private void schoolComboBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            // A school whose reference equals the marker value has no location combo; every other
            // school needs a location chosen before routing.
            ClassSchool classSchool = (ClassSchool)this.schoolComboBox.Items[this.schoolComboBox.SelectedIndex];
            this.locationComboBox.Visible = classSchool.SchoolReference != StringTable.GetString(931812383);
            MapUtilities.PopulateLocationCombo(this.settings, this.database, this.schoolComboBox, this.locationComboBox);
            this.UpdateShowRouteButton();
        }

        private void locationComboBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            this.UpdateShowRouteButton();
        }

        /// <summary>
        /// Index 0 of both combos does not count as a choice. For example, with a point chosen,
        /// school index 2 and the location combo hidden, the button is enabled; with the location
        /// combo visible at index 0 it stays disabled.
        /// </summary>
        private void UpdateShowRouteButton()
        {
            this.showRouteButton.Enabled = (this.loader.SelectedPoint != null && this.schoolComboBox.SelectedIndex > 0 && (!this.locationComboBox.Visible || this.locationComboBox.Visible && this.locationComboBox.SelectedIndex > 0));
        }

        /// <summary>
        /// Validates the point and selection, then routes either to one explicit location or to the
        /// first of a list of locations from FindAllLocations. The button for all distances appears
        /// only when more than one location was found.
        /// </summary>
        private void showRouteButton_Click(object sender, EventArgs e)
        {
            // A negative distance makes ShowDistance blank every output box and hide the copy and
            // all-distances buttons before any new result is shown.
            this.ShowDistance(-1.0);
            if(this.locations != null)
            {
                this.locations.Clear();
            }
            if(this.loader.SelectedPoint == null)
            {
                MapUtilities.ShowMessageDialog(this.desktop, StringTable.GetString(931820208), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
                return;
            }
            if(this.schoolComboBox.SelectedIndex <= 0)
            {
                MapUtilities.ShowMessageDialog(this.desktop, StringTable.GetString(931812030), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
                return;
            }
            ClassSchool classSchool = (ClassSchool)this.schoolComboBox.Items[this.schoolComboBox.SelectedIndex];
            // Marker school: every location matching it is gathered, and the first entry after
            // FindAllLocations' Sort is routed and drawn.
            if(classSchool.SchoolReference == StringTable.GetString(931812383))
            {
                this.locations = this.FindAllLocations();
                if(this.locations.Count == 0)
                    MapUtilities.ShowMessageDialog(this.desktop, string.Format(StringTable.GetString(931820176), classSchool.getTag), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
                if(this.locations.Count > 0)
                    this.ShowRoute(this.locations[0].OwningSchoolName, this.locations[0].LocationName, this.locations[0].Easting, this.locations[0].Northing, this.singleLinesCheckBox.Checked);
                if(this.locations.Count > 1)
                {
                    this.showAllDistancesButton.Visible = true;
                    return;
                }
            }
            else
            {
                // Unlike UpdateShowRouteButton, this also rejects index 0 of a visible location
                // combo with a message.
                if(this.locationComboBox.SelectedIndex < 1)
                {
                    MapUtilities.ShowMessageDialog(this.desktop, StringTable.GetString(931820283), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
                    return;
                }
                ClassLocation classLocation = (ClassLocation)this.locationComboBox.Items[this.locationComboBox.SelectedIndex];
                // A location whose reference equals this marker asks for every location of the
                // chosen school rather than one.
                if(classLocation.LocationReference == StringTable.GetString(931811975))
                {
                    this.locations = this.FindAllLocations();
                    if(this.locations.Count == 0)
                        MapUtilities.ShowMessageDialog(this.desktop, StringTable.GetString(931820254), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
                    if(this.locations.Count > 0)
                        this.ShowRoute(this.locations[0].OwningSchoolName, this.locations[0].LocationName, this.locations[0].Easting, this.locations[0].Northing, this.singleLinesCheckBox.Checked);
                    if(this.locations.Count > 1)
                    {
                        this.showAllDistancesButton.Visible = true;
                        return;
                    }
                }
                else
                    this.ShowRoute(classSchool.SchoolName, classLocation.LocationName, classLocation.Easting, classLocation.Northing, this.singleLinesCheckBox.Checked);
            }
        }

        /// <summary>
        /// Computes the distance from the selected point to (easting, northing) and, when drawRoute
        /// is set, stores a line or network route in a new internal overlay named by
        /// GetOverlayName. The distance stays 0 whenever a network step fails; ShowDistance then
        /// blanks the name boxes set just before it, so the result area ends up empty.
        /// </summary>
        private void ShowRoute(string schoolName, string locationName, double easting, double northing, bool drawRoute)
        {
            double distance = 0.0;
            int overlay = this.desktop.GetInt(4, 0, StringTable.GetString(931814698));
            if(drawRoute)
            {
                // The overlay is created before any drawing, so the stored line or route lands in
                // it; on a route failure it is removed again in the catch below.
                this.desktop.CreateInternalOverlay(this.GetOverlayName(), (short)overlay);
                this.desktop.SetInt(4, 0, StringTable.GetString(931814715), overlay);
                this.desktop.SetStr(5, overlay, StringTable.GetString(931808692), MapUtilities.GetXmlNodeText(this.settings, StringTable.GetString(931808648)));
                this.desktop.SetInt(5, overlay, StringTable.GetString(931822854), -1);
            }
            bool routeDrawn = false;
            if(this.directLineRadioButton.Checked)
            {
                if(drawRoute)
                {
                    // Direct line: a two-point line from the origin to the destination is stored,
                    // and its length is read back from the stored item as the distance.
                    this.desktop.MoveTo(this.loader.SelectedPoint.Easting, this.loader.SelectedPoint.Northing, 0.0);
                    this.desktop.LineTo(easting, northing, 0.0);
                    this.desktop.StoreAsLine();
                    distance = this.desktop.GetFlt(0, 0, StringTable.GetString(931814216));
                    this.SetRouteAttributes(schoolName, locationName, easting, northing, distance);
                    routeDrawn = true;
                }
                else
                    distance = MapUtilities.DistanceBetween(this.loader.SelectedPoint.Easting, this.loader.SelectedPoint.Northing, easting, northing);
            }
            else
            {
                // The filter comes from the combo on every network route, index 0 meaning none,
                // and is saved to the profile before routing.
                this.spatialFilter = string.Empty;
                if(this.filterComboBox.SelectedIndex > 0)
                    this.spatialFilter = this.filterComboBox.SelectedItem.ToString();
                this.desktop.SetProfileStr(StringTable.GetString(931814177), this.spatialFilter);
                double originX;
                double originY;
                double originOffset;
                // Both ends are first snapped to the nearest network point; a failure at either
                // end shows its own message and leaves the distance at 0.
                if(this.FindNearestNetworkPoint(this.loader.SelectedPoint.Easting, this.loader.SelectedPoint.Northing, out originX, out originY, out originOffset))
                {
                    double destinationX;
                    double destinationY;
                    double destinationOffset;
                    if(this.FindNearestNetworkPoint(easting, northing, out destinationX, out destinationY, out destinationOffset))
                    {
                        try
                        {
                            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                            // The route is measured between the snapped points, not the original
                            // coordinates, so the result excludes the gap from each end to the
                            // network; Convert.ToInt32 turns the drawRoute flag into 1 or 0.
                            distance = this.desktop.MeasureRoute(originX, originY, 0.0, destinationX, destinationY, 0.0, StringTable.GetString(931814216), StringTable.GetString(931814239), this.spatialFilter, System.Convert.ToInt32(drawRoute));
                            if(drawRoute)
                            {
                                this.SetRouteAttributes(schoolName, locationName, easting, northing, distance);
                                routeDrawn = true;
                            }
                        }
                        catch(System.Exception)
                        {
                            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                            MapUtilities.ShowMessageDialog(this.desktop, StringTable.GetString(931822955), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
                            if(drawRoute)
                                this.desktop.RemoveOverlay(overlay);
                        }
                        // Reached after both success and failure, so the wait cursor never
                        // outlives this block.
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                    }
                    else
                        MapUtilities.ShowMessageDialog(this.desktop, StringTable.GetString(931822960), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
                }
                else
                    MapUtilities.ShowMessageDialog(this.desktop, StringTable.GetString(931823011), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
            }
            if(routeDrawn)
            {
                // Zooms to the extent of the drawn route plus a fixed margin of 25 map units on
                // each side; for example, an extent of (1000, 2000) to (1500, 2600) becomes a view
                // of (975, 1975) to (1525, 2625).
                double minX = 0.0;
                double minY = 0.0;
                double maxX = 0.0;
                double maxY = 0.0;
                double z = 0.0;
                string extent = this.desktop.GetExtent();
                // The extent's two z values go into the same variable, which is never used.
                this.desktop.SplitExtent(out minX, out minY, out z, out maxX, out maxY, out z, extent);
                double margin = 25.0;
                this.desktop.SetViewExtent(minX - margin, minY - margin, 0.0, maxX + margin, maxY + margin, 0.0);
                this.desktop.Redraw(1);
                // After the redraw the desktop is released and taken over again, so any later call
                // uses the new instance.
                this.desktop.Dispose();
                this.desktop = this.loader.SIS.TakeoverDesktop();
            }
            this.schoolNameTextBox.Text = schoolName;
            this.locationNameTextBox.Text = locationName;
            this.ShowDistance(distance);
        }

        /// <summary>
        /// Builds the overlay name from GetSpecimenDescription and GetDestinationDescription. With
        /// no description it picks one of two formats by route mode; otherwise a single format
        /// holding both parts. Returns null only if the chosen format yields an empty string.
        /// </summary>
        private string GetOverlayName()
        {
            string result = null;
            System.Text.StringBuilder stringBuilder = new System.Text.StringBuilder();
            string specimen = this.GetSpecimenDescription(true);
            string destination = this.GetDestinationDescription();
            if(string.IsNullOrWhiteSpace(specimen))
            {
                if(this.roadNetworkRadioButton.Checked)
                    stringBuilder.AppendFormat(StringTable.GetString(931823084), destination);
                else
                    stringBuilder.AppendFormat(StringTable.GetString(931808488), destination);
            }
            else
            {
                stringBuilder.AppendFormat(StringTable.GetString(931823103), specimen, destination);
            }
            if(stringBuilder.Length > 0)
                result = stringBuilder.ToString();
            return result;
        }

        /// <summary>
        /// Joins street number and locality with one space, then appends the reference, wrapped in
        /// an opening string and ')' when text precedes it. For example, "12", "Hill" and "R1" give
        /// "12 Hill", then the opener, "R1" and ")". Returns null when every part is blank, and the
        /// reference alone is returned bare.
        /// </summary>
        private string GetSpecimenDescription(bool includeReference)
        {
            string result = null;
            System.Text.StringBuilder stringBuilder = new System.Text.StringBuilder();
            if(!string.IsNullOrWhiteSpace(this.streetNoTextBox.Text))
                stringBuilder.Append(this.streetNoTextBox.Text);
            if(!string.IsNullOrWhiteSpace(this.localityTextBox.Text))
            {
                if(stringBuilder.Length > 0)
                    stringBuilder.Append(' ');
                stringBuilder.Append(this.localityTextBox.Text);
            }
            if(includeReference && !string.IsNullOrWhiteSpace(this.referenceTextBox.Text))
            {
                bool bracketed = false;
                if(stringBuilder.Length > 0)
                {
                    bracketed = true;
                    // The bracket opener is added only when something precedes the reference, and
                    // the closing ')' follows the same flag.
                    stringBuilder.Append(StringTable.GetString(931823048));
                }
                stringBuilder.Append(this.referenceTextBox.Text);
                if(bracketed)
                    stringBuilder.Append(')');
            }
            if(stringBuilder.Length > 0)
                result = stringBuilder.ToString();
            return result;
        }

        /// <summary>
        /// For a marker school the name is used without its first two characters, for example
        /// "xyNorth" gives "North", which requires a name of at least two characters. Otherwise the
        /// school name is followed by the formatted location name unless the location is the marker
        /// for all locations.
        /// </summary>
        private string GetDestinationDescription()
        {
            System.Text.StringBuilder stringBuilder = new System.Text.StringBuilder();
            ClassSchool classSchool = (ClassSchool)this.schoolComboBox.Items[this.schoolComboBox.SelectedIndex];
            if(classSchool.SchoolReference == StringTable.GetString(931812383))
                stringBuilder.Append(classSchool.SchoolName, 2, classSchool.SchoolName.Length - 2);
            else
            {
                stringBuilder.Append(classSchool.SchoolName);
                ClassLocation classLocation = (ClassLocation)this.locationComboBox.Items[this.locationComboBox.SelectedIndex];
                if(classLocation.LocationReference != StringTable.GetString(931811975))
                    stringBuilder.AppendFormat(StringTable.GetString(931808463), classLocation.LocationName);
            }
            return stringBuilder.ToString();
        }

        /// <summary>
        /// Any distance of 0 or less clears the result fields and hides both result buttons; a
        /// positive distance in metres fills all four units. For example, 2500 m gives 2.5 km, the
        /// metres box gets 2500 through the metres format, and yards are the miles figure times
        /// 1760.
        /// </summary>
        private void ShowDistance(double distance)
        {
            if(distance <= 0.0)
            {
                this.kmTextBox.Text = string.Empty;
                this.metresTextBox.Text = string.Empty;
                this.milesTextBox.Text = string.Empty;
                this.yardsTextBox.Text = string.Empty;
                this.schoolNameTextBox.Text = string.Empty;
                this.locationNameTextBox.Text = string.Empty;
                this.showAllDistancesButton.Visible = false;
                // Only a positive distance brings the copy button back; the all-distances button
                // is shown only by showRouteButton_Click.
                this.copyButton.Visible = false;
                return;
            }
            this.kmTextBox.Text = string.Format(StringTable.GetString(931808564), distance / 1000.0);
            this.metresTextBox.Text = string.Format(StringTable.GetString(931808544), distance);
            this.milesTextBox.Text = string.Format(StringTable.GetString(931808564), distance * MapUtilities.MetresToMiles);
            this.yardsTextBox.Text = string.Format(StringTable.GetString(931808544), distance * MapUtilities.MetresToMiles * 1760.0);
            this.copyButton.Visible = true;
        }

        /// <summary>
        /// Finds the network point nearest (x, y) by scanning circles whose radius doubles from 10
        /// up to maxSearchDistance; the first radius that yields any candidate decides the result.
        /// For example, with a limit of 100 the radii tried are 10, 20, 40 and 80. Returns false
        /// with zeroed outputs when no radius finds a usable item.
        /// </summary>
        private bool FindNearestNetworkPoint(double x, double y, out double nearestX, out double nearestY, out double nearestDistance)
        {
            bool result = false;
            nearestX = 0.0;
            nearestY = 0.0;
            nearestDistance = 0.0;
            for(double radius = 10.0; radius <= this.maxSearchDistance; radius *= 2.0)
            {
                // Each pass rebuilds the same named circular locus at the current radius before
                // scanning.
                this.desktop.CreateCircleLocus(StringTable.GetString(931823041), x, y, radius);
                this.desktop.ChangeLocusTestMode(StringTable.GetString(931823041), 2, 2);
                int count = this.desktop.Scan(StringTable.GetString(931822647), StringTable.GetString(931809518), StringTable.GetString(931814239), StringTable.GetString(931823041));
                if(count > 0)
                {
                    double bestX = 0.0;
                    double bestY = 0.0;
                    // Sentinel distance: a candidate wins only if it is nearer than this, and the
                    // check after the loop uses the same number to tell whether anything was
                    // found.
                    double bestDistance = 9.9999999E+07;
                    for(int i = 0; i < count; i++)
                    {
                        this.desktop.OpenList(StringTable.GetString(931822647), i);
                        try
                        {
                            // Items whose attribute equals the given string contribute their own
                            // stored coordinates; all other items contribute the closest point
                            // found within the current radius.
                            if(this.desktop.GetStr(0, 0, StringTable.GetString(931822592)) == StringTable.GetString(931822614))
                            {
                                double pointX = this.desktop.GetFlt(0, 0, StringTable.GetString(931813583));
                                double pointY = this.desktop.GetFlt(0, 0, StringTable.GetString(931813570));
                                double pointDistance = 0.0;
                                pointDistance = MapUtilities.DistanceBetween(x, y, pointX, pointY);
                                if(pointDistance < bestDistance)
                                {
                                    bestDistance = pointDistance;
                                    bestX = pointX;
                                    bestY = pointY;
                                }
                            }
                            else
                            {
                                string closestPt = this.desktop.GetClosestPt(x, y, radius);
                                if(!string.IsNullOrWhiteSpace(closestPt))
                                {
                                    double closestX = 0.0;
                                    double closestY = 0.0;
                                    double closestZ = 0.0;
                                    double closestDistance = 0.0;
                                    this.desktop.SplitPos(out closestX, out closestY, out closestZ, closestPt);
                                    closestDistance = MapUtilities.DistanceBetween(x, y, closestX, closestY);
                                    if(closestDistance < bestDistance)
                                    {
                                        bestDistance = closestDistance;
                                        bestX = closestX;
                                        bestY = closestY;
                                    }
                                }
                            }
                        }
                        catch
                        {
                        }
                    }
                    // The scan list is emptied after every pass that found items, before either
                    // returning or widening the radius.
                    this.desktop.EmptyList(StringTable.GetString(931822647));
                    if(bestDistance < 9.9999999E+07)
                    {
                        nearestX = bestX;
                        nearestY = bestY;
                        nearestDistance = bestDistance;
                        result = true;
                        break;
                    }
                }
            }
            return result;
        }

        private void directLineRadioButton_CheckedChanged(object sender, EventArgs e)
        {
            this.UpdateRouteMode();
        }

        private void roadNetworkRadioButton_CheckedChanged(object sender, EventArgs e)
        {
            this.UpdateRouteMode();
        }

        /// <summary>
        /// Saves the chosen mode to the profile and enables the filter controls only for road
        /// network routing; the filter label turns red or grey to match.
        /// </summary>
        private void UpdateRouteMode()
        {
            if(this.roadNetworkRadioButton.Checked)
            {
                this.desktop.SetProfileStr(StringTable.GetString(931812168), StringTable.GetString(931812257));
                this.spatialFilterLabel.ForeColor = System.Drawing.Color.Red;
                this.filterLabel.Enabled = true;
                this.filterComboBox.Enabled = true;
                return;
            }
            this.desktop.SetProfileStr(StringTable.GetString(931812168), StringTable.GetString(931811849));
            this.spatialFilterLabel.ForeColor = System.Drawing.Color.Gray;
            this.filterLabel.Enabled = false;
            this.filterComboBox.Enabled = false;
        }

        /// <summary>
        /// Writes the route details onto the item the desktop has just stored: a timestamp, the
        /// description without the reference, the reference on its own, the origin address and
        /// coordinates, the destination names and coordinates, and the distance in four units. The
        /// blank description and reference are skipped. UpdateItem at the end commits these values,
        /// so it must stay last.
        /// </summary>
        private void SetRouteAttributes(string schoolName, string locationName, double easting, double northing, double distance)
        {
            this.desktop.SetStr(0, 0, StringTable.GetString(931808337), System.DateTime.Now.ToString(StringTable.GetString(931808435)));
            string specimen = this.GetSpecimenDescription(false);
            if(!string.IsNullOrWhiteSpace(specimen))
                this.desktop.SetStr(0, 0, StringTable.GetString(931822697), specimen);
            if(!string.IsNullOrWhiteSpace(this.referenceTextBox.Text))
                this.desktop.SetStr(0, 0, StringTable.GetString(931822714), this.referenceTextBox.Text);
            this.desktop.SetStr(0, 0, StringTable.GetString(931808658), this.loader.SelectedPoint.Address);
            this.desktop.SetFlt(0, 0, StringTable.GetString(931808766), this.loader.SelectedPoint.Easting);
            this.desktop.SetFlt(0, 0, StringTable.GetString(931808715), this.loader.SelectedPoint.Northing);
            this.desktop.SetStr(0, 0, StringTable.GetString(931813537), schoolName);
            this.desktop.SetStr(0, 0, StringTable.GetString(931808720), locationName);
            this.desktop.SetFlt(0, 0, StringTable.GetString(931808318), easting);
            this.desktop.SetFlt(0, 0, StringTable.GetString(931808269), northing);
            this.desktop.SetStr(0, 0, StringTable.GetString(931808284), string.Format(StringTable.GetString(931808544), distance));
            // The unit conversions match ShowDistance, so the stored attributes equal the numbers
            // shown in the dialog.
            this.desktop.SetStr(0, 0, StringTable.GetString(931808365), string.Format(StringTable.GetString(931808564), distance / 1000.0));
            this.desktop.SetStr(0, 0, StringTable.GetString(931808383), string.Format(StringTable.GetString(931808564), distance * MapUtilities.MetresToMiles));
            this.desktop.SetStr(0, 0, StringTable.GetString(931808324), string.Format(StringTable.GetString(931808544), distance * MapUtilities.MetresToMiles * 1760.0));
            this.desktop.UpdateItem();
        }

        /// <summary>
        /// Loads table and field names from settings, queries every location for the marker school
        /// or for the chosen school, and returns them with a distance each, sorted by
        /// ClassLocation's own ordering. Any other selection builds no query and returns an empty
        /// list. Query errors are shown and yield the empty list.
        /// </summary>
        private List<ClassLocation> FindAllLocations()
        {
            List<ClassLocation> list = new List<ClassLocation>();
            string locationTypesTable = MapUtilities.GetXmlNodeText(settings, StringTable.GetString(931814800));
            string schoolLocationTable = MapUtilities.GetXmlNodeText(settings, StringTable.GetString(931814850));
            string schoolTable = MapUtilities.GetXmlNodeText(settings, StringTable.GetString(931814410));
            string schoolLocationTypeField = MapUtilities.GetXmlNodeText(settings, StringTable.GetString(931814515));
            string schoolReferenceField = MapUtilities.GetXmlNodeText(settings, StringTable.GetString(931814584));
            string schoolNameField = MapUtilities.GetXmlNodeText(settings, StringTable.GetString(931814627));
            string locationNameField = MapUtilities.GetXmlNodeText(settings, StringTable.GetString(931815201));
            string referenceField = MapUtilities.GetXmlNodeText(settings, StringTable.GetString(931815274));
            string locationTypeAssignField = MapUtilities.GetXmlNodeText(settings, StringTable.GetString(931815340));
            string postCodeField = MapUtilities.GetXmlNodeText(settings, StringTable.GetString(931815324));
            string xField = MapUtilities.GetXmlNodeText(settings, StringTable.GetString(931815374));
            string yField = MapUtilities.GetXmlNodeText(settings, StringTable.GetString(931814973));
            string locationTypeNameField = MapUtilities.GetXmlNodeText(settings, StringTable.GetString(931815022));
            string locationTypeIdField = MapUtilities.GetXmlNodeText(settings, StringTable.GetString(931814997));
            string query = null;
            ClassSchool classSchool = (ClassSchool)this.schoolComboBox.Items[this.schoolComboBox.SelectedIndex];
            ClassLocation classLocation = (ClassLocation)this.locationComboBox.Items[this.locationComboBox.SelectedIndex];
            if(classSchool.SchoolReference == StringTable.GetString(931812383))
            {
                // The school name is matched against a pattern and one named group is taken; if
                // nothing matches, the group value is an empty string and that goes into the
                // query.
                string value = System.Text.RegularExpressions.Regex.Match(classSchool.SchoolName, StringTable.GetString(931812370), System.Text.RegularExpressions.RegexOptions.IgnoreCase).Groups[StringTable.GetString(931812465)].ToString();
                // Single quotes are doubled so the value can sit inside a quoted SQL literal; for
                // example, O'Neil becomes O''Neil.
                query = string.Format(StringTable.GetString(931815040), new object[]
                {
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
                    value.Replace("'", "''")
                });
            }
            else
            {
                if(classLocation.LocationReference == StringTable.GetString(931811975))
                {
                    query = string.Format(StringTable.GetString(931813816), new object[]
                    {
                        locationTypesTable, 
                        schoolLocationTable, 
                        schoolTable, 
                        schoolLocationTypeField, 
                        schoolReferenceField, 
                        schoolNameField, 
                        locationNameField, 
                        referenceField, 
                        (classSchool.SchoolReference ?? string.Empty).Replace("'", "''")
                    });
                }
            }
            if(!string.IsNullOrWhiteSpace(query))
            {
                System.Data.DataTable dataTable;
                try
                {
                    dataTable = this.database.RunQuery(query);
                }
                catch(System.Exception ex)
                {
                    MapUtilities.ShowMessageDialog(this.desktop, ex.Message, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
                    return list;
                }
                if(dataTable.Rows.Count > 0)
                {
                    // Direct line mode needs no desktop work: each row's distance is the straight
                    // line from the selected point.
                    if(this.directLineRadioButton.Checked)
                    {
                        foreach(System.Data.DataRow dataRow in dataTable.Rows)
                        {
                            ClassLocation location = new ClassLocation(dataRow[StringTable.GetString(931813500)].ToString(), dataRow[StringTable.GetString(931813452)].ToString(), System.Convert.ToDouble(dataRow[StringTable.GetString(931811747)]), System.Convert.ToDouble(dataRow[StringTable.GetString(931811597)]));
                            location.OwningSchoolName = dataRow[StringTable.GetString(931813471)].ToString();
                            location.Distance = MapUtilities.DistanceBetween(this.loader.SelectedPoint.Easting, this.loader.SelectedPoint.Northing, System.Convert.ToDouble(dataRow[StringTable.GetString(931811747)]), System.Convert.ToDouble(dataRow[StringTable.GetString(931811597)]));
                            list.Add(location);
                        }
                    }
                    else
                    {
                        // Network mode: every row becomes a point in a temporary overlay and is
                        // added to a list, then the origin point is added last and its index in
                        // that list is found for MultiRoute.
                        int pointOverlay = this.desktop.GetInt(4, 0, StringTable.GetString(931814698));
                        this.desktop.CreateInternalOverlay(StringTable.GetString(931822666), (short)pointOverlay);
                        this.desktop.SetInt(4, 0, StringTable.GetString(931814715), pointOverlay);
                        int originId = -1;
                        int originIndex = -1;
                        int dataset = -1;
                        foreach(System.Data.DataRow dataRow in dataTable.Rows)
                        {
                            this.desktop.CreatePoint(System.Convert.ToDouble(dataRow[StringTable.GetString(931811747)]), System.Convert.ToDouble(dataRow[StringTable.GetString(931811597)]), 0.0, string.Empty, 0.0, 1.0);
                            this.desktop.SetStr(0, 0, StringTable.GetString(931822679), dataRow[StringTable.GetString(931813500)].ToString());
                            this.desktop.SetStr(0, 0, StringTable.GetString(931813537), dataRow[StringTable.GetString(931813471)].ToString());
                            this.desktop.SetStr(0, 0, StringTable.GetString(931813555), dataRow[StringTable.GetString(931813452)].ToString());
                            this.desktop.UpdateItem();
                            this.desktop.AddToList(StringTable.GetString(931814172));
                        }
                        this.desktop.CreatePoint(this.loader.SelectedPoint.Easting, this.loader.SelectedPoint.Northing, 0.0, string.Empty, 0.0, 1.0);
                        originId = this.desktop.GetInt(0, 0, StringTable.GetString(931813535));
                        dataset = this.desktop.GetDataset();
                        this.desktop.AddToList(StringTable.GetString(931814172));
                        originIndex = MapUtilities.FindListIndex(this.desktop, StringTable.GetString(931814172), originId, dataset);
                        int previousOverlay = this.desktop.GetInt(4, 0, StringTable.GetString(931814715));
                        int routeOverlay = this.desktop.GetInt(4, 0, StringTable.GetString(931814698));
                        // A second temporary overlay receives the routing output; the previous
                        // overlay setting is read first so the finally block can restore it.
                        this.desktop.CreateInternalOverlay(StringTable.GetString(931814253), (short)routeOverlay);
                        this.desktop.SetInt(4, 0, StringTable.GetString(931814715), routeOverlay);
                        // The list is combined with itself into a second list, so the route
                        // results can be read back by index there.
                        this.desktop.CombineLists(StringTable.GetString(931814261), StringTable.GetString(931814172), StringTable.GetString(931814172), (int)Talbenor.SIS.GisLink.Library.SetCombination.Add);
                        string routeResult = null;
                        this.spatialFilter = string.Empty;
                        if(this.filterComboBox.SelectedIndex > 0)
                            this.spatialFilter = this.filterComboBox.SelectedItem.ToString();
                        try
                        {
                            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                            // Routes from the origin index to every point in the list; the count
                            // is the number of rows plus one for the origin.
                            routeResult = this.desktop.MultiRoute(StringTable.GetString(931814172), originIndex, dataTable.Rows.Count + 1, this.routeLimit, this.maxSearchDistance, StringTable.GetString(931814216), StringTable.GetString(931814239), this.spatialFilter);
                            // Only a result starting with the expected prefix is parsed; any other
                            // result leaves the list empty with no message, while an exception
                            // shows a message.
                            if(routeResult.StartsWith(StringTable.GetString(931814311)))
                            {
                                System.Text.RegularExpressions.Regex regex = new System.Text.RegularExpressions.Regex(StringTable.GetString(931814335));
                                foreach(System.Text.RegularExpressions.Match match in regex.Matches(routeResult))
                                {
                                    int index = System.Convert.ToInt32(match.Groups[StringTable.GetString(931814398)].Value);
                                    // The origin's own entry is skipped; each other match opens
                                    // the list item at that index and rebuilds a location from its
                                    // stored attributes and the matched distance.
                                    if(index != originIndex)
                                    {
                                        string distanceText = match.Groups[StringTable.GetString(931814391)].Value;
                                        this.desktop.OpenList(StringTable.GetString(931814261), index);
                                        ClassLocation location = new ClassLocation(this.desktop.GetStr(0, 0, StringTable.GetString(931822679)), this.desktop.GetStr(0, 0, StringTable.GetString(931813555)), this.desktop.GetFlt(0, 0, StringTable.GetString(931813583)), this.desktop.GetFlt(0, 0, StringTable.GetString(931813570)));
                                        location.OwningSchoolName = this.desktop.GetStr(0, 0, StringTable.GetString(931813537));
                                        // double.Parse uses the current culture, and a failure
                                        // here falls into the catch, which shows the routing
                                        // message and keeps locations added so far.
                                        location.Distance = double.Parse(distanceText);
                                        list.Add(location);
                                    }
                                }
                            }
                        }
                        catch(System.Exception)
                        {
                            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                            MapUtilities.ShowMessageDialog(this.desktop, StringTable.GetString(931822955), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
                        }
                        finally
                        {
                            // Runs on success and failure alike: both lists are emptied and the
                            // routing overlay is removed before the previous overlay setting is
                            // restored when it was 0 or more.
                            this.desktop.EmptyList(StringTable.GetString(931814172));
                            this.desktop.EmptyList(StringTable.GetString(931814261));
                            this.desktop.RemoveOverlay(routeOverlay);
                            if(previousOverlay >= 0)
                                this.desktop.SetInt(4, 0, StringTable.GetString(931814715), previousOverlay);
                            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                        }
                        // The point overlay is removed after the finally block, so an exception
                        // escaping that block would leave it in place.
                        this.desktop.RemoveOverlay(pointOverlay);
                    }
                    // Sorting happens in both modes, so callers take index 0 as the first result.
                    list.Sort();
                }
            }
            return list;
        }

        private void showAllDistancesButton_Click(object sender, EventArgs e)
        {
            // The form receives the same list object held in locations, not a copy, along with the
            // description including its reference.
            FormShowAllDistances formShowAllDistances = new FormShowAllDistances(this.locations, this.GetSpecimenDescription(true)) {
                StartPosition = FormStartPosition.CenterParent
            };
            formShowAllDistances.ShowDialog();
        }

        private void plotButton_Click(object sender, EventArgs e)
        {
            // The desktop is released while the plot dialog runs and a new one is taken over when
            // it closes, whatever the dialog returned.
            this.desktop.Dispose();
            this.desktop = null;
            FormPlot formPlot = new FormPlot(this.loader, this.settings) {
                StartPosition = FormStartPosition.CenterParent
            };
            formPlot.ShowDialog();
            this.desktop = this.loader.SIS.TakeoverDesktop();
        }

        /// <summary>
        /// Stores one of two profile strings; FormSingle_Load reads it back with the checked value
        /// as default.
        /// </summary>
        private void singleLinesCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            string value = StringTable.GetString(931813544);
            if(this.singleLinesCheckBox.Checked)
                value = StringTable.GetString(931812242);
            this.desktop.SetProfileStr(StringTable.GetString(931820119), value);
        }

        /// <summary>
        /// Builds clipboard text from the description, separator, school name, separator and
        /// location name, then appends the four displayed distances in the order metres, km, yards,
        /// miles through one format string.
        /// </summary>
        private void copyButton_Click(object sender, EventArgs e)
        {
            System.Text.StringBuilder stringBuilder = new System.Text.StringBuilder();
            string specimen = this.GetSpecimenDescription(true);
            if(!string.IsNullOrWhiteSpace(specimen))
            {
                stringBuilder.Append(specimen);
                stringBuilder.Append(StringTable.GetString(931822752));
            }
            if(!string.IsNullOrWhiteSpace(this.schoolNameTextBox.Text))
                stringBuilder.Append(this.schoolNameTextBox.Text);
            if(!string.IsNullOrWhiteSpace(this.locationNameTextBox.Text))
            {
                stringBuilder.Append(StringTable.GetString(931822752));
                stringBuilder.Append(this.locationNameTextBox.Text);
            }
            stringBuilder.AppendFormat(StringTable.GetString(931822777), new object[]
            {
                this.metresTextBox.Text,
                this.kmTextBox.Text,
                this.yardsTextBox.Text,
                this.milesTextBox.Text
            });
            System.Windows.Forms.Clipboard.SetText(stringBuilder.ToString());
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // Only the designer container is disposed here; the desktop is released separately in
            // FormSingle_FormClosing.
            if(disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates and places the controls and wires their handlers. showRouteButton starts
        /// disabled, and the all-distances button, copy button and spatial filter label start
        /// hidden, so only later handlers can enable or show them.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new Container();
            System.ComponentModel.ComponentResourceManager componentResourceManager = new System.ComponentModel.ComponentResourceManager(typeof(FormSingle));
            this.originGroupBox = new System.Windows.Forms.GroupBox();
            this.addressTextBox = new System.Windows.Forms.TextBox();
            this.selectPointButton = new System.Windows.Forms.Button();
            this.specimenGroupBox = new System.Windows.Forms.GroupBox();
            this.localityTextBox = new System.Windows.Forms.TextBox();
            this.localityLabel = new System.Windows.Forms.Label();
            this.streetNoTextBox = new System.Windows.Forms.TextBox();
            this.streetNoLabel = new System.Windows.Forms.Label();
            this.referenceTextBox = new System.Windows.Forms.TextBox();
            this.referenceLabel = new System.Windows.Forms.Label();
            this.destinationGroupBox = new System.Windows.Forms.GroupBox();
            this.locationComboBox = new System.Windows.Forms.ComboBox();
            this.schoolComboBox = new System.Windows.Forms.ComboBox();
            this.selectTableButton = new System.Windows.Forms.Button();
            this.schoolTableLabel = new System.Windows.Forms.Label();
            this.showRouteButton = new System.Windows.Forms.Button();
            this.plotButton = new System.Windows.Forms.Button();
            this.metresTextBox = new System.Windows.Forms.TextBox();
            this.metresLabel = new System.Windows.Forms.Label();
            this.kmTextBox = new System.Windows.Forms.TextBox();
            this.kmLabel = new System.Windows.Forms.Label();
            this.milesTextBox = new System.Windows.Forms.TextBox();
            this.milesLabel = new System.Windows.Forms.Label();
            this.yardsTextBox = new System.Windows.Forms.TextBox();
            this.yardsLabel = new System.Windows.Forms.Label();
            this.closeButton = new System.Windows.Forms.Button();
            this.routeFindingGroupBox = new System.Windows.Forms.GroupBox();
            this.spatialFilterLabel = new System.Windows.Forms.Label();
            this.roadNetworkRadioButton = new System.Windows.Forms.RadioButton();
            this.directLineRadioButton = new System.Windows.Forms.RadioButton();
            this.schoolNameTextBox = new System.Windows.Forms.TextBox();
            this.locationNameTextBox = new System.Windows.Forms.TextBox();
            this.showAllDistancesButton = new System.Windows.Forms.Button();
            this.singleLinesCheckBox = new System.Windows.Forms.CheckBox();
            this.copyButton = new System.Windows.Forms.Button();
            this.toolTip = new System.Windows.Forms.ToolTip(this.components);
            this.filterLabel = new System.Windows.Forms.Label();
            this.filterComboBox = new System.Windows.Forms.ComboBox();
            this.originGroupBox.SuspendLayout();
            this.specimenGroupBox.SuspendLayout();
            this.destinationGroupBox.SuspendLayout();
            this.routeFindingGroupBox.SuspendLayout();
            this.SuspendLayout();
            // 
            // originGroupBox
            // 
            this.originGroupBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.originGroupBox.Controls.Add(this.addressTextBox);
            this.originGroupBox.Controls.Add(this.selectPointButton);
            this.originGroupBox.Location = new System.Drawing.Point(12, 13);
            this.originGroupBox.Name = StringTable.GetString(931808926);
            this.originGroupBox.Size = new System.Drawing.Size(383, 136);
            this.originGroupBox.TabIndex = 0;
            this.originGroupBox.TabStop = false;
            this.originGroupBox.Text = StringTable.GetString(931811601);
            // 
            // addressTextBox
            // 
            this.addressTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.addressTextBox.Location = new System.Drawing.Point(4, 53);
            this.addressTextBox.Multiline = true;
            this.addressTextBox.Name = StringTable.GetString(931822826);
            this.addressTextBox.ReadOnly = true;
            this.addressTextBox.Size = new System.Drawing.Size(373, 77);
            this.addressTextBox.TabIndex = 1;
            // 
            // selectPointButton
            // 
            this.selectPointButton.Location = new System.Drawing.Point(291, 23);
            this.selectPointButton.Name = StringTable.GetString(931808973);
            this.selectPointButton.Size = new System.Drawing.Size(86, 24);
            this.selectPointButton.TabIndex = 0;
            this.selectPointButton.Text = StringTable.GetString(931822839);
            this.selectPointButton.UseVisualStyleBackColor = true;
            this.selectPointButton.Click += new System.EventHandler(this.selectPointButton_Click);
            // 
            // specimenGroupBox
            // 
            this.specimenGroupBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.specimenGroupBox.Controls.Add(this.localityTextBox);
            this.specimenGroupBox.Controls.Add(this.localityLabel);
            this.specimenGroupBox.Controls.Add(this.streetNoTextBox);
            this.specimenGroupBox.Controls.Add(this.streetNoLabel);
            this.specimenGroupBox.Controls.Add(this.referenceTextBox);
            this.specimenGroupBox.Controls.Add(this.referenceLabel);
            this.specimenGroupBox.Location = new System.Drawing.Point(401, 13);
            this.specimenGroupBox.Name = StringTable.GetString(931822786);
            this.specimenGroupBox.Size = new System.Drawing.Size(222, 135);
            this.specimenGroupBox.TabIndex = 1;
            this.specimenGroupBox.TabStop = false;
            this.specimenGroupBox.Text = StringTable.GetString(931823406);
            // 
            // localityTextBox
            // 
            this.localityTextBox.Location = new System.Drawing.Point(69, 109);
            this.localityTextBox.Name = StringTable.GetString(931823418);
            this.localityTextBox.Size = new System.Drawing.Size(147, 20);
            this.localityTextBox.TabIndex = 5;
            // 
            // localityLabel
            // 
            this.localityLabel.AutoSize = true;
            this.localityLabel.Location = new System.Drawing.Point(6, 112);
            this.localityLabel.Name = StringTable.GetString(931823388);
            this.localityLabel.Size = new System.Drawing.Size(49, 13);
            this.localityLabel.TabIndex = 4;
            this.localityLabel.Text = StringTable.GetString(931823460);
            // 
            // streetNoTextBox
            // 
            this.streetNoTextBox.Location = new System.Drawing.Point(69, 74);
            this.streetNoTextBox.Name = StringTable.GetString(931823482);
            this.streetNoTextBox.Size = new System.Drawing.Size(147, 20);
            this.streetNoTextBox.TabIndex = 3;
            // 
            // streetNoLabel
            // 
            this.streetNoLabel.AutoSize = true;
            this.streetNoLabel.Location = new System.Drawing.Point(6, 77);
            this.streetNoLabel.Name = StringTable.GetString(931823453);
            this.streetNoLabel.Size = new System.Drawing.Size(54, 13);
            this.streetNoLabel.TabIndex = 2;
            this.streetNoLabel.Text = StringTable.GetString(931823526);
            // 
            // referenceTextBox
            // 
            this.referenceTextBox.Location = new System.Drawing.Point(69, 39);
            this.referenceTextBox.Name = StringTable.GetString(931823541);
            this.referenceTextBox.Size = new System.Drawing.Size(147, 20);
            this.referenceTextBox.TabIndex = 1;
            // 
            // referenceLabel
            // 
            this.referenceLabel.AutoSize = true;
            this.referenceLabel.Location = new System.Drawing.Point(6, 42);
            this.referenceLabel.Name = StringTable.GetString(931823513);
            this.referenceLabel.Size = new System.Drawing.Size(57, 13);
            this.referenceLabel.TabIndex = 0;
            this.referenceLabel.Text = StringTable.GetString(931823587);
            // 
            // destinationGroupBox
            // 
            this.destinationGroupBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.destinationGroupBox.Controls.Add(this.locationComboBox);
            this.destinationGroupBox.Controls.Add(this.schoolComboBox);
            this.destinationGroupBox.Controls.Add(this.selectTableButton);
            this.destinationGroupBox.Controls.Add(this.schoolTableLabel);
            this.destinationGroupBox.Location = new System.Drawing.Point(12, 154);
            this.destinationGroupBox.Name = StringTable.GetString(931809085);
            this.destinationGroupBox.Size = new System.Drawing.Size(383, 110);
            this.destinationGroupBox.TabIndex = 2;
            this.destinationGroupBox.TabStop = false;
            this.destinationGroupBox.Text = StringTable.GetString(931809034);
            // 
            // locationComboBox
            // 
            this.locationComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.locationComboBox.FormattingEnabled = true;
            this.locationComboBox.Location = new System.Drawing.Point(4, 83);
            this.locationComboBox.Name = StringTable.GetString(931809055);
            this.locationComboBox.Size = new System.Drawing.Size(373, 21);
            this.locationComboBox.TabIndex = 3;
            this.locationComboBox.SelectedIndexChanged += new System.EventHandler(this.locationComboBox_SelectedIndexChanged);
            // 
            // schoolComboBox
            // 
            this.schoolComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.schoolComboBox.FormattingEnabled = true;
            this.schoolComboBox.Location = new System.Drawing.Point(4, 49);
            this.schoolComboBox.Name = StringTable.GetString(931809126);
            this.schoolComboBox.Size = new System.Drawing.Size(373, 21);
            this.schoolComboBox.TabIndex = 2;
            this.schoolComboBox.SelectedIndexChanged += new System.EventHandler(this.schoolComboBox_SelectedIndexChanged);
            // 
            // selectTableButton
            // 
            this.selectTableButton.Location = new System.Drawing.Point(290, 15);
            this.selectTableButton.Name = StringTable.GetString(931809139);
            this.selectTableButton.Size = new System.Drawing.Size(87, 23);
            this.selectTableButton.TabIndex = 1;
            this.selectTableButton.Text = StringTable.GetString(931809118);
            this.selectTableButton.UseVisualStyleBackColor = true;
            this.selectTableButton.Click += new System.EventHandler(this.selectTableButton_Click);
            // 
            // schoolTableLabel
            // 
            this.schoolTableLabel.AutoSize = true;
            this.schoolTableLabel.Location = new System.Drawing.Point(7, 20);
            this.schoolTableLabel.Name = StringTable.GetString(931809192);
            this.schoolTableLabel.Size = new System.Drawing.Size(111, 13);
            this.schoolTableLabel.TabIndex = 0;
            this.schoolTableLabel.Text = StringTable.GetString(931811878);
            // 
            // showRouteButton
            // 
            this.showRouteButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.showRouteButton.Enabled = false;
            this.showRouteButton.Location = new System.Drawing.Point(12, 403);
            this.showRouteButton.Name = StringTable.GetString(931808940);
            this.showRouteButton.Size = new System.Drawing.Size(118, 23);
            this.showRouteButton.TabIndex = 3;
            this.showRouteButton.Text = StringTable.GetString(931823603);
            this.showRouteButton.UseVisualStyleBackColor = true;
            this.showRouteButton.Click += new System.EventHandler(this.showRouteButton_Click);
            // 
            // plotButton
            // 
            this.plotButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.plotButton.Location = new System.Drawing.Point(12, 432);
            this.plotButton.Name = StringTable.GetString(931823577);
            this.plotButton.Size = new System.Drawing.Size(118, 23);
            this.plotButton.TabIndex = 4;
            this.plotButton.Text = StringTable.GetString(931823147);
            this.plotButton.UseVisualStyleBackColor = true;
            this.plotButton.Click += new System.EventHandler(this.plotButton_Click);
            // 
            // metresTextBox
            // 
            this.metresTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.metresTextBox.Location = new System.Drawing.Point(205, 405);
            this.metresTextBox.Name = StringTable.GetString(931823167);
            this.metresTextBox.ReadOnly = true;
            this.metresTextBox.Size = new System.Drawing.Size(84, 20);
            this.metresTextBox.TabIndex = 6;
            // 
            // metresLabel
            // 
            this.metresLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.metresLabel.AutoSize = true;
            this.metresLabel.Location = new System.Drawing.Point(160, 409);
            this.metresLabel.Name = StringTable.GetString(931823115);
            this.metresLabel.Size = new System.Drawing.Size(39, 13);
            this.metresLabel.TabIndex = 5;
            this.metresLabel.Text = StringTable.GetString(931820533);
            // 
            // kmTextBox
            // 
            this.kmTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.kmTextBox.Location = new System.Drawing.Point(205, 434);
            this.kmTextBox.Name = StringTable.GetString(931823125);
            this.kmTextBox.ReadOnly = true;
            this.kmTextBox.Size = new System.Drawing.Size(84, 20);
            this.kmTextBox.TabIndex = 8;
            // 
            // kmLabel
            // 
            this.kmLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.kmLabel.AutoSize = true;
            this.kmLabel.Location = new System.Drawing.Point(160, 437);
            this.kmLabel.Name = StringTable.GetString(931823205);
            this.kmLabel.Size = new System.Drawing.Size(23, 13);
            this.kmLabel.TabIndex = 7;
            this.kmLabel.Text = StringTable.GetString(931820509);
            // 
            // milesTextBox
            // 
            this.milesTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.milesTextBox.Location = new System.Drawing.Point(368, 434);
            this.milesTextBox.Name = StringTable.GetString(931823227);
            this.milesTextBox.ReadOnly = true;
            this.milesTextBox.Size = new System.Drawing.Size(84, 20);
            this.milesTextBox.TabIndex = 12;
            // 
            // milesLabel
            // 
            this.milesLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.milesLabel.AutoSize = true;
            this.milesLabel.Location = new System.Drawing.Point(323, 438);
            this.milesLabel.Name = StringTable.GetString(931823174);
            this.milesLabel.Size = new System.Drawing.Size(31, 13);
            this.milesLabel.TabIndex = 11;
            this.milesLabel.Text = StringTable.GetString(931820074);
            // 
            // yardsTextBox
            // 
            this.yardsTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.yardsTextBox.Location = new System.Drawing.Point(368, 405);
            this.yardsTextBox.Name = StringTable.GetString(931823191);
            this.yardsTextBox.ReadOnly = true;
            this.yardsTextBox.Size = new System.Drawing.Size(84, 20);
            this.yardsTextBox.TabIndex = 10;
            // 
            // yardsLabel
            // 
            this.yardsLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.yardsLabel.AutoSize = true;
            this.yardsLabel.Location = new System.Drawing.Point(323, 409);
            this.yardsLabel.Name = StringTable.GetString(931823266);
            this.yardsLabel.Size = new System.Drawing.Size(34, 13);
            this.yardsLabel.TabIndex = 9;
            this.yardsLabel.Text = StringTable.GetString(931820502);
            // 
            // closeButton
            // 
            this.closeButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.closeButton.Location = new System.Drawing.Point(553, 432);
            this.closeButton.Name = StringTable.GetString(931812899);
            this.closeButton.Size = new System.Drawing.Size(70, 25);
            this.closeButton.TabIndex = 13;
            this.closeButton.Text = StringTable.GetString(931812877);
            this.closeButton.UseVisualStyleBackColor = true;
            this.closeButton.Click += new System.EventHandler(this.closeButton_Click);
            // 
            // routeFindingGroupBox
            // 
            this.routeFindingGroupBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.routeFindingGroupBox.Controls.Add(this.filterLabel);
            this.routeFindingGroupBox.Controls.Add(this.filterComboBox);
            this.routeFindingGroupBox.Controls.Add(this.spatialFilterLabel);
            this.routeFindingGroupBox.Controls.Add(this.roadNetworkRadioButton);
            this.routeFindingGroupBox.Controls.Add(this.directLineRadioButton);
            this.routeFindingGroupBox.Location = new System.Drawing.Point(12, 270);
            this.routeFindingGroupBox.Name = StringTable.GetString(931809204);
            this.routeFindingGroupBox.Size = new System.Drawing.Size(382, 97);
            this.routeFindingGroupBox.TabIndex = 14;
            this.routeFindingGroupBox.TabStop = false;
            this.routeFindingGroupBox.Text = StringTable.GetString(931809176);
            // 
            // spatialFilterLabel
            // 
            this.spatialFilterLabel.AutoSize = true;
            this.spatialFilterLabel.Font = new System.Drawing.Font(StringTable.GetString(931812930), 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.spatialFilterLabel.ForeColor = System.Drawing.Color.Red;
            this.spatialFilterLabel.Location = new System.Drawing.Point(272, 43);
            this.spatialFilterLabel.Name = StringTable.GetString(931809249);
            this.spatialFilterLabel.Size = new System.Drawing.Size(70, 13);
            this.spatialFilterLabel.TabIndex = 2;
            this.spatialFilterLabel.Text = StringTable.GetString(931809229);
            this.spatialFilterLabel.Visible = false;
            // 
            // roadNetworkRadioButton
            // 
            this.roadNetworkRadioButton.AutoSize = true;
            this.roadNetworkRadioButton.Location = new System.Drawing.Point(10, 43);
            this.roadNetworkRadioButton.Name = StringTable.GetString(931809246);
            this.roadNetworkRadioButton.Size = new System.Drawing.Size(233, 17);
            this.roadNetworkRadioButton.TabIndex = 1;
            this.roadNetworkRadioButton.TabStop = true;
            this.roadNetworkRadioButton.Text = StringTable.GetString(931808805);
            this.roadNetworkRadioButton.UseVisualStyleBackColor = true;
            this.roadNetworkRadioButton.CheckedChanged += new System.EventHandler(this.roadNetworkRadioButton_CheckedChanged);
            // 
            // directLineRadioButton
            // 
            this.directLineRadioButton.AutoSize = true;
            this.directLineRadioButton.Location = new System.Drawing.Point(10, 20);
            this.directLineRadioButton.Name = StringTable.GetString(931808790);
            this.directLineRadioButton.Size = new System.Drawing.Size(170, 17);
            this.directLineRadioButton.TabIndex = 0;
            this.directLineRadioButton.TabStop = true;
            this.directLineRadioButton.Text = StringTable.GetString(931808884);
            this.directLineRadioButton.UseVisualStyleBackColor = true;
            this.directLineRadioButton.CheckedChanged += new System.EventHandler(this.directLineRadioButton_CheckedChanged);
            // 
            // schoolNameTextBox
            // 
            this.schoolNameTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.schoolNameTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.schoolNameTextBox.Location = new System.Drawing.Point(205, 363);
            this.schoolNameTextBox.Name = StringTable.GetString(931823283);
            this.schoolNameTextBox.ReadOnly = true;
            this.schoolNameTextBox.Size = new System.Drawing.Size(247, 13);
            this.schoolNameTextBox.TabIndex = 15;
            // 
            // locationNameTextBox
            // 
            this.locationNameTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.locationNameTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.locationNameTextBox.Location = new System.Drawing.Point(205, 383);
            this.locationNameTextBox.Name = StringTable.GetString(931823263);
            this.locationNameTextBox.ReadOnly = true;
            this.locationNameTextBox.Size = new System.Drawing.Size(247, 13);
            this.locationNameTextBox.TabIndex = 16;
            // 
            // showAllDistancesButton
            // 
            this.showAllDistancesButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.showAllDistancesButton.Location = new System.Drawing.Point(458, 363);
            this.showAllDistancesButton.Name = StringTable.GetString(931823333);
            this.showAllDistancesButton.Size = new System.Drawing.Size(69, 39);
            this.showAllDistancesButton.TabIndex = 17;
            this.showAllDistancesButton.Text = StringTable.GetString(931823349);
            this.showAllDistancesButton.UseVisualStyleBackColor = true;
            this.showAllDistancesButton.Visible = false;
            this.showAllDistancesButton.Click += new System.EventHandler(this.showAllDistancesButton_Click);
            // 
            // singleLinesCheckBox
            // 
            this.singleLinesCheckBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.singleLinesCheckBox.AutoSize = true;
            this.singleLinesCheckBox.Location = new System.Drawing.Point(14, 382);
            this.singleLinesCheckBox.Name = StringTable.GetString(931807551);
            this.singleLinesCheckBox.Size = new System.Drawing.Size(81, 17);
            this.singleLinesCheckBox.TabIndex = 18;
            this.singleLinesCheckBox.Text = StringTable.GetString(931807495);
            this.singleLinesCheckBox.UseVisualStyleBackColor = true;
            this.singleLinesCheckBox.CheckedChanged += new System.EventHandler(this.singleLinesCheckBox_CheckedChanged);
            // 
            // copyButton
            // 
            this.copyButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.copyButton.Image = (System.Drawing.Image)Images.GetBitmapResource();
            this.copyButton.Location = new System.Drawing.Point(458, 432);
            this.copyButton.Name = StringTable.GetString(931820094);
            this.copyButton.Size = new System.Drawing.Size(24, 24);
            this.copyButton.TabIndex = 19;
            this.toolTip.SetToolTip(this.copyButton, StringTable.GetString(931823300));
            this.copyButton.UseVisualStyleBackColor = true;
            this.copyButton.Visible = false;
            this.copyButton.Click += new System.EventHandler(this.copyButton_Click);
            // 
            // filterLabel
            // 
            this.filterLabel.AutoSize = true;
            this.filterLabel.Location = new System.Drawing.Point(29, 69);
            this.filterLabel.Name = StringTable.GetString(931807555);
            this.filterLabel.Size = new System.Drawing.Size(60, 13);
            this.filterLabel.TabIndex = 4;
            this.filterLabel.Text = StringTable.GetString(931807571);
            // 
            // filterComboBox
            // 
            this.filterComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.filterComboBox.FormattingEnabled = true;
            this.filterComboBox.Location = new System.Drawing.Point(101, 66);
            this.filterComboBox.Name = StringTable.GetString(931807676);
            this.filterComboBox.Size = new System.Drawing.Size(206, 21);
            this.filterComboBox.TabIndex = 3;
            // 
            // FormSingle
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(635, 470);
            this.Controls.Add(this.copyButton);
            this.Controls.Add(this.singleLinesCheckBox);
            this.Controls.Add(this.showAllDistancesButton);
            this.Controls.Add(this.locationNameTextBox);
            this.Controls.Add(this.schoolNameTextBox);
            this.Controls.Add(this.routeFindingGroupBox);
            this.Controls.Add(this.closeButton);
            this.Controls.Add(this.milesTextBox);
            this.Controls.Add(this.milesLabel);
            this.Controls.Add(this.yardsTextBox);
            this.Controls.Add(this.yardsLabel);
            this.Controls.Add(this.kmTextBox);
            this.Controls.Add(this.kmLabel);
            this.Controls.Add(this.metresTextBox);
            this.Controls.Add(this.metresLabel);
            this.Controls.Add(this.plotButton);
            this.Controls.Add(this.showRouteButton);
            this.Controls.Add(this.destinationGroupBox);
            this.Controls.Add(this.specimenGroupBox);
            this.Controls.Add(this.originGroupBox);
            this.Icon = ((System.Drawing.Icon)(componentResourceManager.GetObject(StringTable.GetString(931811424))));
            this.Name = StringTable.GetString(931821867);
            this.Text = StringTable.GetString(931821876);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormSingle_FormClosing);
            this.Load += new System.EventHandler(this.FormSingle_Load);
            this.originGroupBox.ResumeLayout(false);
            this.originGroupBox.PerformLayout();
            this.specimenGroupBox.ResumeLayout(false);
            this.specimenGroupBox.PerformLayout();
            this.destinationGroupBox.ResumeLayout(false);
            this.destinationGroupBox.PerformLayout();
            this.routeFindingGroupBox.ResumeLayout(false);
            this.routeFindingGroupBox.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        #region Controls
        /// <summary>
        /// Control fields assigned in InitializeComponent; the handlers above read their state,
        /// such as combo indices and radio choices, as the form's selection state.
        /// </summary>
        private System.Windows.Forms.GroupBox originGroupBox;
        private System.Windows.Forms.TextBox addressTextBox;
        private System.Windows.Forms.Button selectPointButton;
        private System.Windows.Forms.GroupBox specimenGroupBox;
        private System.Windows.Forms.TextBox localityTextBox;
        private System.Windows.Forms.Label localityLabel;
        private System.Windows.Forms.TextBox streetNoTextBox;
        private System.Windows.Forms.Label streetNoLabel;
        private System.Windows.Forms.TextBox referenceTextBox;
        private System.Windows.Forms.Label referenceLabel;
        private System.Windows.Forms.GroupBox destinationGroupBox;
        private System.Windows.Forms.ComboBox locationComboBox;
        private System.Windows.Forms.ComboBox schoolComboBox;
        private System.Windows.Forms.Button selectTableButton;
        private System.Windows.Forms.Label schoolTableLabel;
        private System.Windows.Forms.Button showRouteButton;
        private System.Windows.Forms.Button plotButton;
        private System.Windows.Forms.TextBox metresTextBox;
        private System.Windows.Forms.Label metresLabel;
        private System.Windows.Forms.TextBox kmTextBox;
        private System.Windows.Forms.Label kmLabel;
        private System.Windows.Forms.TextBox milesTextBox;
        private System.Windows.Forms.Label milesLabel;
        private System.Windows.Forms.TextBox yardsTextBox;
        private System.Windows.Forms.Label yardsLabel;
        private System.Windows.Forms.Button closeButton;
        private System.Windows.Forms.GroupBox routeFindingGroupBox;
        private System.Windows.Forms.RadioButton roadNetworkRadioButton;
        private System.Windows.Forms.RadioButton directLineRadioButton;
        private System.Windows.Forms.TextBox schoolNameTextBox;
        private System.Windows.Forms.TextBox locationNameTextBox;
        private System.Windows.Forms.Button showAllDistancesButton;
        private System.Windows.Forms.CheckBox singleLinesCheckBox;
        private System.Windows.Forms.Button copyButton;
        private System.Windows.Forms.ToolTip toolTip;
        private System.Windows.Forms.Label spatialFilterLabel;
        internal System.Windows.Forms.Label filterLabel;
        internal System.Windows.Forms.ComboBox filterComboBox;
        #endregion
    }
}

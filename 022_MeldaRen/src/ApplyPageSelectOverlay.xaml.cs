/*
 * Collects the road overlay, the speed attribute prefix, the optional statistic columns, the speed
 * units and the scan scope for the speed-apply wizard, and restores each of them from the host
 * profile when the page is created. Picking an overlay goes through the host's picker, which
 * checks that it is a road network, switches its coding to salt where needed and lists its
 * eligible attributes. On Next, Verify checks the choices in a fixed order, and Persist writes
 * them to the profile for the next session and to static ApplyWindow properties that the defaults
 * and apply pages read. The overlay scope option is offered only for filtered or locus overlays.
 */
using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using System.Web.Script.Serialization;
using System.Windows;
using System.Windows.Controls;
using Talbenor.SIS.GisLink.Library;

namespace MeldaRen
{
    public partial class ApplyPageSelectOverlay : Page
    {
        #region Dll imports

        [DllImport("user32.dll", EntryPoint = "GetActiveWindow")]
        private static extern IntPtr GetActiveWindow();

        #endregion

        #region Private constants

        /// <summary>
        /// Used as the first argument of the host GetInt, GetStr and SetInt calls to choose which
        /// kind of object the index refers to.
        /// </summary>
        private const int SisOverlayObject = 5;

        private const int SisDatasetObject = 6;

        private const int SisSchemaObject = 11;

        private const int SisSchemaColumnObject = 12;

        #endregion

        #region Private fields

        private Desktop _desktop = null;

        private IntPtr _activeHandle = IntPtr.Zero;

        /// <summary>
        /// -1 means no valid overlay has been chosen; Verify rejects it and PopulateControl stops
        /// early for it.
        /// </summary>
        private int _roadOverlayNo = -1;

        /// <summary>
        /// Stays Loader.NoneString until a valid road overlay is found; the defaults page picks
        /// which routing expressions to list from this value.
        /// </summary>
        private string _roadType = Loader.NoneString;

        private string _roadIdAttribute = string.Empty;

        #endregion

        #region Constructor

        /// <summary>
        /// The previous overlay is restored only when the stored path still resolves to a road
        /// overlay. Otherwise the overlay fields keep their unset values and the attribute list
        /// stays empty, though the saved speed attribute text is restored either way.
        /// </summary>
        public ApplyPageSelectOverlay()
        {
            this.InitializeComponent();

            // This will get the window that this main dialog has been opened from
            // i.e. the SIS application.
            this._activeHandle = GetActiveWindow();

            // Get the host application.
            this._desktop = (Desktop)Application.Current.Properties[Loader.HostAppPropert];

            // Get the last selected overlay.
            string lastSelectedOverlay = this._desktop.GetProfileStr(Loader.RoadOverlayPathPropertyText,
                string.Empty);

            // Check it's validity.
            int overlayNo = SisUtils.OverlayInSwd(this._desktop,
                lastSelectedOverlay);

            string roadType;
            string roadIdAttribute;
            roadType = SisUtils.OverlayType(this._desktop,
                overlayNo,
                out roadIdAttribute);

            if (roadType != Loader.NoneString)
            {
                this.overlayNameBox.Text = lastSelectedOverlay;
                this._roadOverlayNo = overlayNo;
                this._roadType = roadType;
                this._roadIdAttribute = roadIdAttribute;

                // Get the list of attributes of the selected overlay.
                this.PopulateControl(this.speedAttributeBox,
                    this._roadOverlayNo);
            }

            this.speedAttributeBox.Text = this._desktop.GetProfileStr(Loader.SpeedAttributePropertyText,
                string.Empty);

            // Check to see if any selected fields need to be checked.
            this.minCheck.IsChecked = (this._desktop.GetProfileStr(Loader.MinColumnPropertyText,
                Loader.DefaultFalseStub).ToUpper() == Loader.DefaultTrueStub) ? true : false;

            // Each option is stored as text and upper-cased before being compared with
            // Loader.DefaultTrueStub, so any other value, or a missing one, leaves the box
            // unchecked.
            this.maxCheck.IsChecked = (this._desktop.GetProfileStr(Loader.MaxColumnPropertyText,
                Loader.DefaultFalseStub).ToUpper() == Loader.DefaultTrueStub) ? true : false;

            this.rangeCheck.IsChecked = (this._desktop.GetProfileStr(Loader.RangeColumnPropertyText,
                Loader.DefaultFalseStub).ToUpper() == Loader.DefaultTrueStub) ? true : false;

            this.stDevCheck.IsChecked = (this._desktop.GetProfileStr(Loader.StDevColumnPropertyText,
                Loader.DefaultFalseStub).ToUpper() == Loader.DefaultTrueStub) ? true : false;

            // Set the speed units option.
            if (this._desktop.GetProfileStr(Loader.KphPropertyText,
                Loader.DefaultTrueStub).ToUpper() == Loader.DefaultTrueStub)
            {
                // A true value under Loader.KphPropertyText, which is also the default when
                // nothing is stored, selects mph; Persist writes true under the same key when mph
                // is checked.
                this.mphRadio.IsChecked = true;
            }
            else
            {
                this.kphRadio.IsChecked = true;
            }

            // Set the alternative road network usage option.
            if (this._desktop.GetProfileStr(Loader.WholeDatasetPropertyText,
                Loader.DefaultFalseStub).ToUpper() == Loader.DefaultTrueStub)
            {
                // When the stored value is not true no scope radio is set here, and Verify
                // requires one of the two to be checked.
                this.wholeDatasetRadio.IsChecked = true;
            }

        }

        #endregion

        #region Event handlers

        private void OnBackClick(object sender,
            RoutedEventArgs e)
        {
            this.NavigationService.GoBack();
        }

        private void OnCancelClick(object sender,
            RoutedEventArgs e)
        {
            WindowUtils.CloseWindowByHandle(this._activeHandle);
        }

        /// <summary>
        /// Next persists and moves on only when Verify succeeds; Verify itself shows the reason for
        /// a failure.
        /// </summary>
        private void OnNextClick(object sender,
            RoutedEventArgs e)
        {
            if (this.Verify() == false)
            {
                return;
            }

            this.Persist();

            // Navigate to next page
            this.NavigationService.Navigate(new ApplyPageSpeedDefaults());
        }

        /// <summary>
        /// Lets the user pick an overlay in the host UI, which returns JSON whose PickedOverlay
        /// field holds the overlay number. A non-road overlay is refused with a message. A road
        /// overlay whose coding can be made salt is stored in the profile at once, recorded in the
        /// fields and has its attributes listed. Any exception, including one from parsing the
        /// response, ends the handler silently.
        /// </summary>
        private void OnBrowseClick(object sender,
            RoutedEventArgs e)
        {
            try
            {
                // Let the SIS window come above our dialog while using ShowUI below.
                Application.Current.MainWindow.Topmost = false;

                string jsonResult = this._desktop.ShowUI("",
                    "_road");

                JavaScriptSerializer javaScriptSerializer = new JavaScriptSerializer();
                JsonShowUiResponse jsonShowUiResponse = javaScriptSerializer.Deserialize<JsonShowUiResponse>(jsonResult);

                // Convert the picked overlay number.
                int overlayNo = Convert.ToInt32(jsonShowUiResponse.PickedOverlay);

                // Gets the overlay name from the overlay no.
                string overlayText = this._desktop.GetStr(SisOverlayObject,
                    overlayNo,
                    Loader.EmptyBuffer);

                // Get the overlay type.
                string roadType;
                string roadIdAttribute;
                roadType = SisUtils.OverlayType(this._desktop,
                    overlayNo,
                    out roadIdAttribute);

                if (roadType == Loader.NoneString)
                {
                    MessageBox.Show(string.Format("'{0}' is not a valid road network overlay. Please choose a different one.",
                        overlayText), Loader.AddInName,
                        MessageBoxButton.OK, MessageBoxImage.Exclamation);
                }
                else if (this.CheckOverlayCoding(overlayNo) == true)
                {
                    // Store the selected overlay in the profile so we can automatically load it next time.
                    this._desktop.SetProfileStr(Loader.RoadOverlayPathPropertyText,
                        overlayText);

                    this.overlayNameBox.Text = overlayText;
                    this._roadOverlayNo = overlayNo;
                    this._roadType = roadType;
                    this._roadIdAttribute = roadIdAttribute;

                    // Get the list of attributes of the selected overlay.
                    this.PopulateControl(this.speedAttributeBox,
                        this._roadOverlayNo);
                }
                else
                {
                    MessageBox.Show("Unable to change the overlay coding to salt road coding.",
                        Loader.AddInName,
                        MessageBoxButton.OK,
                        MessageBoxImage.Exclamation);
                }
            }
            catch (Exception)
            {
                // Nothing to do here.
            }
            finally
            {
                // Set the host application as back on top of our dialog.
                WindowUtils.ActivateWindowByHandle(this._activeHandle);

                // Put our dialog back on top.
                Application.Current.MainWindow.Topmost = true;
            }
        }

        #endregion

        #region Private methods

        /// <summary>
        /// Refills the attribute box with the overlay's schema columns that pass IsValidAttribute:
        /// it fetches the overlay schema into the schema buffer, loads it and reads each column
        /// name by index. It also sets which scope is allowed. The overlay scope stays enabled only
        /// for filtered or locus overlays; otherwise it is disabled and any overlay-scope selection
        /// moves to whole dataset.
        /// </summary>
        private void PopulateControl(ComboBox control,
            int theOverlayNo)
        {
            // Empty the combo box.
            control.Items.Clear();

            // Enable the overlay scope option.
            this.overlayScopeRadio.IsEnabled = true;

            // With no overlay the box stays empty and the overlay scope stays enabled.
            if (theOverlayNo == -1)
            {
                return;
            }

            int datasetNo;
            int attrCount;
            int i;
            string attrField;

            try
            {
                // Get the dataset of the correct overlay.
                datasetNo = this._desktop.GetInt(SisOverlayObject,
                    theOverlayNo,
                    Loader.SaltAttributeNames.DatasetNo);

                this._desktop.GetStr(SisDatasetObject,
                    datasetNo,
                    Loader.EmptyBuffer);

                // Get the schema associated with the overlay.
                this._desktop.GetOverlaySchema(theOverlayNo,
                    Loader.SchemaBufferName);

                // Load the actual schema.
                this._desktop.LoadSchema(Loader.SchemaBufferName);

                // Get the number of attributes in the schema.
                attrCount = this._desktop.GetInt(SisSchemaObject,
                    0,
                    Loader.SchemaConstants.AttributeCount);

                // Iterate through the attributes.
                for (i = 0; i < attrCount; i++)
                {
                    attrField = this._desktop.GetStr(SisSchemaColumnObject,
                        i,
                        Loader.SchemaConstants.AttributeColName);

                    // Check the validity of the attribute.
                    if (this.IsValidAttribute(attrField) == true)
                    {
                        control.Items.Add(attrField);
                    }
                }
            }
            catch
            {
                // The list of attributes could not be loaded from the schema.
                MessageBox.Show(string.Format("Unable to load a list of attributes from '{0}' overlay. Ensure that this is a valid overlay and that we are connected to it.",
                    theOverlayNo), Loader.AddInName,
                    MessageBoxButton.OK, MessageBoxImage.Exclamation);

                // A failure anywhere in the schema read leaves the box empty rather than partly
                // filled, and the scope check below still runs.
                control.Items.Clear();
            }

            if (this.IsOverlayFilteredLocus(theOverlayNo) == true)
            {
                // Filtered or locus overlays can use the overlay scope.
                this.overlayScopeRadio.IsEnabled = true;

                return;
            }

            // Otherwise only the whole dataset option is available.
            this.overlayScopeRadio.IsEnabled = false;

            if (this.overlayScopeRadio.IsChecked == true)
            {
                this.wholeDatasetRadio.IsChecked = true;
            }
        }

        /// <summary>
        /// True only when the name matches Loader.SaltNamingFormat and does not start with
        /// Loader.DummyItem. Regex.IsMatch finds a match anywhere in the name unless the pattern
        /// itself is anchored.
        /// </summary>
        private bool IsValidAttribute(string theName)
        {
            // Check the attribute formatting.
            if (Regex.IsMatch(theName,
                Loader.SaltNamingFormat) == true)
            {
                // But also, not dummy item.
                if (theName.StartsWith(Loader.DummyItem) == false)
                {
                    return true;
                }
                return false;
            }
            return false;
        }

        /// <summary>
        /// Receives TextChanged arguments and works on a copy of the box text. The mean suffix is
        /// appended if missing, and a message is shown when the result ends with the min, max,
        /// range or standard deviation suffix. The box text itself is never changed.
        /// </summary>
        private void SpeedValuesLostFocus(object sender,
            System.Windows.Controls.TextChangedEventArgs e)
        {
            string roadSpeedRoot = this.speedAttributeBox.Text;

            if (string.IsNullOrEmpty(roadSpeedRoot) == false)
            {
                // Check for a _ character on the end.
                if (roadSpeedRoot.EndsWith(Loader.RoadSpeedMeanAttributeStub) == false)
                {
                    roadSpeedRoot += Loader.RoadSpeedMeanAttributeStub;
                }

                // Check for dodgy alternative extensions (a specific attribute has been entered).
                if (roadSpeedRoot.EndsWith(Loader.RoadSpeedMinAttributeStub) == true ||
                    roadSpeedRoot.EndsWith(Loader.RoadSpeedMaxAttributeStub) == true ||
                    roadSpeedRoot.EndsWith(Loader.RoadSpeedRangeAttributeStub) == true ||
                    roadSpeedRoot.EndsWith(Loader.RoadSpeedStDevAttributeStub) == true)
                {
                    // Tell the user that they are wrong.
                    MessageBox.Show("The road speed attribute name must include a general prefix for the speed columns.\n\nNot a specific attribute name.\n\ne.g. 'SPEED_TOD00_', 'SPEED_TOD01_'  ...... 'SPEED_TOD23_'",
                            Loader.AddInName,
                            MessageBoxButton.OK,
                            MessageBoxImage.Question);
                }
            }
        }

        /// <summary>
        /// Tests for filter or locus properties by asking the host for one property of each kind.
        /// Only whether the call throws matters; its result is discarded. The first call that
        /// succeeds returns true, and if both throw the overlay counts as neither.
        /// </summary>
        private bool IsOverlayFilteredLocus(int overlayNumber)
        {
            // Does it have filters properties ?
            try
            {
                this._desktop.GetOverlayFilter(overlayNumber,
                    "gtk_ftr_exist_list");

                return true;
            }
            catch
            {
            }

            // Does it have locus properties ?
            try
            {
                this._desktop.GetOverlayLocus(overlayNumber,
                    "loc_load_attrs");
                return true;
            }
            catch
            {
            }

            return false;

        }

        /// <summary>
        /// Checks run in order, and each later check runs only while all earlier ones passed, so at
        /// most one message is shown. The order is: overlay chosen, overlay coding salt (which may
        /// change the overlay), speed attribute name valid after adding the mean suffix, a unit
        /// chosen, a scope chosen.
        /// </summary>
        private bool Verify()
        {
            bool success = true;
            string errorString = null;

            // Check that an overlay has been selected.
            if (this._roadOverlayNo == -1)
            {
                success = false;
                errorString = "The primary road network overlay has not been selected.";
            }
            else if (this.CheckOverlayCoding(this._roadOverlayNo) == false)
            {
                success = false;
                errorString = "Unable to change the overlay coding to salt road coding.";
            }

            if (success == true)
            {
                // As in SpeedValuesLostFocus, the mean suffix is appended before validation, so
                // the entered prefix is tested as the name of the mean attribute.
                string testString = this.speedAttributeBox.Text;

                // Check for a _ character on the end.
                if (testString.EndsWith(Loader.RoadSpeedMeanAttributeStub) == false)
                {
                    testString += Loader.RoadSpeedMeanAttributeStub;
                }

                // Check that the attribute basename refers to a valid set of attributes.
                if (this.IsValidAttribute(testString) == false)
                {
                    success = false;
                    errorString = "The road speed attribute name is not valid. Specify a valid base attribute name (without '<letter>_<number>' at the end).\n\ne.g. 'SPEED_TOD00_', 'SPEED_TOD01_'  ...... 'SPEED_TOD23_'.";
                }
            }

            // Check that a unit of measurement has been selected.
            if (success == true)
            {
                if (this.mphRadio.IsChecked == false)
                {
                    if (this.kphRadio.IsChecked == false)
                    {
                        success = false;
                        errorString = "The speed measurement has not been selected.";
                    }
                }
            }

            // Check that an alternative road network usage option has been selected.
            if (success == true)
            {
                if (this.wholeDatasetRadio.IsChecked == false)
                {
                    if (this.overlayScopeRadio.IsChecked == false)
                    {
                        success = false;
                        errorString = "The alternative road network usage option has not been selected.";
                    }
                }
            }

            // errorString is set exactly when a check fails.
            if (errorString != null)
            {
                MessageBox.Show(errorString,
                    Loader.AddInName,
                    MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }

            return success;
        }

        /// <summary>
        /// Returns true at once when the overlay's coding type is already salt. Otherwise it sets
        /// the type and reads it back. If the change did not take, it sets the coding type of the
        /// overlay's dataset to 1 (Convert.ToInt32(true)) and tries the overlay again, failing only
        /// if the third read is still not salt. Any exception from the host counts as failure. This
        /// changes the host overlay, so both Browse and Verify have side effects.
        /// </summary>
        private bool CheckOverlayCoding(int theOverlayNo)
        {
            bool success = true;

            // Check it is a salt road coding.
            try
            {
                if (this._desktop.GetInt(SisOverlayObject,
                    theOverlayNo,
                    Loader.CodingAttributeNames.Type) != (int)Loader.CodingType.Salt)
                {
                    // change it.
                    this._desktop.SetInt(SisOverlayObject,
                        theOverlayNo,
                        Loader.CodingAttributeNames.Type,
                        (int)Loader.CodingType.Salt);

                    // Verify the changed coding type.
                    if (this._desktop.GetInt(SisOverlayObject,
                        theOverlayNo,
                        Loader.CodingAttributeNames.Type) != (int)Loader.CodingType.Salt)
                    {
                        // Update the dataset coding setting.
                        int dataset = this._desktop.GetInt(SisOverlayObject,
                            theOverlayNo,
                            Loader.SaltAttributeNames.DatasetNo);

                        this._desktop.SetInt(SisDatasetObject,
                            dataset,
                            Loader.CodingAttributeNames.Type,
                            Convert.ToInt32(true));

                        this._desktop.SetInt(SisOverlayObject,
                            theOverlayNo,
                            Loader.CodingAttributeNames.Type,
                            (int)Loader.CodingType.Salt);

                        // Check again.
                        if (this._desktop.GetInt(SisOverlayObject,
                            theOverlayNo,
                            Loader.CodingAttributeNames.Type) != (int)Loader.CodingType.Salt)
                        {
                            success = false;
                        }
                    }
                }
            }
            catch
            {
                success = false;
            }

            return success;
        }

        /// <summary>
        /// Writes every choice to the profile first and then to ApplyWindow. The profile keeps the
        /// speed attribute text as typed. ApplyWindow.RoadSpeedAttributeStub has its trailing mean
        /// suffix removed, so later pages can build each statistic's attribute name as stub plus
        /// suffix.
        /// </summary>
        private void Persist()
        {
            this._desktop.SetProfileStr(Loader.RoadOverlayPathPropertyText,
                this.overlayNameBox.Text);

            this._desktop.SetProfileStr(Loader.SpeedAttributePropertyText,
                this.speedAttributeBox.Text);

            // Set the selection options for the various columns.
            string propertyValue = null;

            // Road network unit speeds option.
            propertyValue = Loader.DefaultTrueStub;
            if (this.mphRadio.IsChecked == false)
            {
                propertyValue = Loader.DefaultFalseStub;
            }
            // True here means mph is checked; the constructor reads the same key back the same
            // way.
            this._desktop.SetProfileStr(Loader.KphPropertyText,
                propertyValue);

            // Road network usage option.
            propertyValue = Loader.DefaultTrueStub;
            // Whole dataset is stored as true unless the overlay scope radio is checked.
            if (this.overlayScopeRadio.IsChecked == true)
            {
                propertyValue = Loader.DefaultFalseStub;
            }
            this._desktop.SetProfileStr(Loader.WholeDatasetPropertyText,
                propertyValue);

            propertyValue = null;
            if (this.minCheck.IsChecked == true)
            {
                propertyValue = Loader.DefaultTrueStub;
            }
            else
            {
                propertyValue = Loader.DefaultFalseStub;
            }
            this._desktop.SetProfileStr(Loader.MinColumnPropertyText,
                propertyValue);

            if (this.maxCheck.IsChecked == true)
            {
                propertyValue = Loader.DefaultTrueStub;
            }
            else
            {
                propertyValue = Loader.DefaultFalseStub;
            }
            this._desktop.SetProfileStr(Loader.MaxColumnPropertyText,
                propertyValue);

            if (this.rangeCheck.IsChecked == true)
            {
                propertyValue = Loader.DefaultTrueStub;
            }
            else
            {
                propertyValue = Loader.DefaultFalseStub;
            }
            this._desktop.SetProfileStr(Loader.RangeColumnPropertyText,
                propertyValue);

            if (this.stDevCheck.IsChecked == true)
            {
                propertyValue = Loader.DefaultTrueStub;
            }
            else
            {
                propertyValue = Loader.DefaultFalseStub;
            }
            this._desktop.SetProfileStr(Loader.StDevColumnPropertyText,
                propertyValue);

            // Road network usage option.
            ApplyWindow.RoadOverlayNo = this._roadOverlayNo;
            ApplyWindow.RoadType = this._roadType;
            ApplyWindow.RoadIdAttribute = this._roadIdAttribute;
            ApplyWindow.RoadSpeedAttributeStub = this.speedAttributeBox.Text;
            // Delete the trailing _ if it exists.
            if (ApplyWindow.RoadSpeedAttributeStub.EndsWith(Loader.RoadSpeedMeanAttributeStub) == true)
            {
                // Only one character is removed, which strips the whole mean suffix when that
                // suffix is a single character.
                ApplyWindow.RoadSpeedAttributeStub = ApplyWindow.RoadSpeedAttributeStub.Substring(0, ApplyWindow.RoadSpeedAttributeStub.Length - 1);
            }
            ApplyWindow.ApplyMin = this.minCheck.IsChecked == true ? true : false;
            ApplyWindow.ApplyMax = this.maxCheck.IsChecked == true ? true : false;
            ApplyWindow.ApplyRange = this.rangeCheck.IsChecked == true ? true : false;
            ApplyWindow.ApplyStDev = this.stDevCheck.IsChecked == true ? true : false;
            // The apply page uses a multiplier of 1.0 when this is true and 1.60934 otherwise.
            ApplyWindow.UnitsMph = this.mphRadio.IsChecked == true ? true : false;
            ApplyWindow.WholeDataset = this.wholeDatasetRadio.IsChecked == true ? true : false;
        }

        #endregion
    }
}

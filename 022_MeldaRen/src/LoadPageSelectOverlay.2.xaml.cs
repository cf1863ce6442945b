/*
 * Wizard page where the user picks the road overlay and sets the snap radius, the add or replace
 * mode, the speed limits, bearing use and whether to create an overlay. The constructor fills each
 * control from profile strings read through the shared Desktop object. It keeps a stored value
 * only when it parses as a number or, for the overlay, when SisUtils.OverlayType recognises it as
 * a road dataset. Next runs OkToGo, then SaveSettings copies the checked values into LoadWindow's
 * static fields and writes them back to the profile. Navigation then goes on to the statuses page
 * or straight to the load page. The picked overlay's number, road type and ID attribute live in
 * three private fields, and the constructor and the picker always update them together.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;
using System.Web.Script.Serialization;

using Talbenor.SIS.GisLink.Library;

namespace MeldaRen
{
	public partial class LoadPageSelectOverlay : Page
	{
        /// <summary>
        /// Object-type code passed to GetStr when reading the picked overlay's name.
        /// </summary>
        private const int OverlayObjectType = 5;

        /// <summary>
        /// Desktop instance that the LoadWindow constructor put in Application.Current.Properties;
        /// every profile read and write on this page goes through it.
        /// </summary>
        private Desktop _sis = null;
        [DllImport("user32.dll")]
        private static extern IntPtr GetActiveWindow();
        /// <summary>
        /// Handle of the window that is active when the page is built. It is used to close the
        /// wizard on Cancel and to bring it back to the front after the overlay picker.
        /// </summary>
        private IntPtr _windowPointer = IntPtr.Zero;

        /// <summary>
        /// A value of -1 here, or "UNKNOWN" in _roadType, means there is no usable road overlay,
        /// and OkToGo will not go on while either holds.
        /// </summary>
        private int _overlayNo = -1;
        private string _roadType = "UNKNOWN";
        private string _roadIdAttribute = "";

        public LoadPageSelectOverlay()
		{
			this.InitializeComponent();

            _windowPointer = GetActiveWindow();
            _sis = (Desktop)Application.Current.Properties["Desktop"];
            _overlayNo = -1;
            _roadType = "UNKNOWN";

            // The stored overlay name is looked up in the current document. It is shown and kept
            // only if OverlayType recognises it; otherwise the three fields keep their
            // not-selected values.
            string pp = _sis.GetProfileStr("AVLS::RoadOverlay$", "");
            int iOverlay = SisUtils.OverlayInSwd(_sis, pp);
            string sxRoadIdAttribute;
            string sxRoadType = SisUtils.OverlayType(_sis, iOverlay, out sxRoadIdAttribute);
            if (sxRoadType != "UNKNOWN")
            {
                this.TextBoxOverlay.Text = pp;
                _overlayNo = iOverlay;
                _roadType = sxRoadType;
                _roadIdAttribute = sxRoadIdAttribute;
            }

            if (LoadWindow.SingleAvlsDataFile != null)
            {
                // Both speed labels take the units of the single data file; with no single file
                // they keep their XAML content.
                this.LabelSpeed1.Content = LoadWindow.SingleAvlsDataFile.SpeedUnits;
                this.LabelSpeed2.Content = LoadWindow.SingleAvlsDataFile.SpeedUnits;
            }

            // A stored snap radius is shown only if it parses as a number, so a bad profile value
            // leaves the box's XAML text in place.
            string pn = _sis.GetProfileStr("AVLS::SnapRadius$", "10");
            double xn;
            if (double.TryParse(pn, out xn))
            {
                this.TextBoxSnapRadius.Text = pn;
            }

            // For an existing database Replace is disabled and Add is forced, and the stored mode
            // is ignored.
            if (LoadWindow.ExistingDatabase)
            {
                this.RadioButtonReplaceValues.IsEnabled = false;
                this.RadioButtonAddValues.IsChecked = true;
            }
            else
            {
                this.RadioButtonReplaceValues.IsEnabled = true;
                pp = _sis.GetProfileStr("AVLS::mode$", "Add");
                // A stored mode starting with A in either case selects Add; anything else, such as
                // "Replace", selects Replace.
                if (pp.ToUpper().StartsWith("A"))
                {
                    this.RadioButtonAddValues.IsChecked = true;
                }
                else
                {
                    this.RadioButtonReplaceValues.IsChecked = true;
                }
            }

            // Speed limits are restored only when they are numeric; otherwise the box is cleared,
            // which SaveSettings treats as no limit.
            pp = _sis.GetProfileStr("AVLS::LowerSpeed$", "");
            if (double.TryParse(pp, out xn))
            {
                this.TextBoxSpeedLowerLimit.Text = pp;
            }
            else
            {
                this.TextBoxSpeedLowerLimit.Text = "";
            }

            pp = _sis.GetProfileStr("AVLS::UpperSpeed$", "");
            if (double.TryParse(pp, out xn))
            {
                this.TextBoxSpeedUpperLimit.Text = pp;
            }
            else
            {
                this.TextBoxSpeedUpperLimit.Text = "";
            }

            // Bearing options are offered only for SQL data or for a single file that reads
            // bearings. Otherwise they are disabled and unticked, so SaveSettings records
            // UseBearings as false.
            if (LoadWindow.AvlsSqlData != null || (LoadWindow.SingleAvlsDataFile != null && LoadWindow.SingleAvlsDataFile.ReadingBearings))
            {
                this.LabelUseBearing.IsEnabled = true;
                this.CheckBoxUseBearing.IsEnabled = true;
                pp = _sis.GetProfileStr("AVLS::useBearing$", "No");
                this.CheckBoxUseBearing.IsChecked = (pp.ToUpper().StartsWith("Y"));
                // The tolerance box follows the check box's enabled state, not its ticked state,
                // so in this branch it is enabled and its stored value is restored.
                this.TextBoxBearingTolerance.IsEnabled = this.CheckBoxUseBearing.IsEnabled;
                this.LabelBearingUnits.IsEnabled = this.CheckBoxUseBearing.IsEnabled;
                if (this.TextBoxBearingTolerance.IsEnabled)
                {
                    pp = _sis.GetProfileStr("AVLS::bearingTolerance$", "");
                    if (double.TryParse(pp, out xn))
                    {
                        this.TextBoxBearingTolerance.Text = pp;
                    }
                    else
                    {
                        this.TextBoxBearingTolerance.Text = "";
                    }
                }
            }
            else
            {
                this.LabelUseBearing.IsEnabled = false;
                this.CheckBoxUseBearing.IsEnabled = false;
                this.CheckBoxUseBearing.IsChecked = false;
                this.TextBoxBearingTolerance.IsEnabled = false;
                this.LabelBearingUnits.IsEnabled = false;
            }

            // The create-overlay box starts ticked only when the stored value begins with Y in
            // either case; the default is "No".
            pp = _sis.GetProfileStr("AVLS::createLoadOverlay$", "No");
            this.CheckBoxCreateOverlay.IsChecked = (pp.ToUpper().StartsWith("Y"));
        }

        private void BackButton_Click(object sender, RoutedEventArgs e)
        {
            this.NavigationService.GoBack();
        }

        private void CancelButton_Click(object sender, RoutedEventArgs e)
        {
            Utils.CloseWindowWithPointer(_windowPointer);
        }

        private void NextButton_Click(object sender, RoutedEventArgs e)
        {
            // SaveSettings runs only on input that has passed every check in OkToGo.
            if (this.OkToGo())
            {
                this.SaveSettings();

                // SQL data, or a file with no statuses, skips the statuses page and goes straight
                // to loading.
                if (LoadWindow.AvlsSqlData != null || (LoadWindow.AvlsFiles != null && LoadWindow.SingleAvlsDataFile.statuses.Count == 0))
                {
                    this.NavigationService.Navigate(new LoadPageLoad());
                }
                else
                {
                    this.NavigationService.Navigate(new LoadPageStatuses());
                }
            }
        }

        /// <summary>
        /// Copies the page's choices into LoadWindow's static fields, which later pages read, then
        /// writes the raw box texts back to the profile for the next run. It relies on OkToGo
        /// having run first, since a parse failure here is not reported and leaves zero in the
        /// target field.
        /// </summary>
        private void SaveSettings()
        {
            LoadWindow.RoadOverlayNo = _overlayNo;
            LoadWindow.RoadType = _roadType;
            LoadWindow.RoadIdAttribute = _roadIdAttribute;
            double.TryParse(this.TextBoxSnapRadius.Text, out LoadWindow.SnapRadius);
            LoadWindow.UseBearings = this.CheckBoxUseBearing.IsChecked == true;
            double.TryParse(this.TextBoxBearingTolerance.Text, out LoadWindow.BearingTolerance);
            // A blank limit box turns that limit off. The flag and the value are handed to the
            // single data file so it can apply them.
            LoadWindow.UseLowerLimit = (!string.IsNullOrEmpty(this.TextBoxSpeedLowerLimit.Text));
            if (LoadWindow.UseLowerLimit) double.TryParse(this.TextBoxSpeedLowerLimit.Text, out LoadWindow.LowerLimit);
            LoadWindow.UseUpperLimit = (!string.IsNullOrWhiteSpace(this.TextBoxSpeedUpperLimit.Text));
            if (LoadWindow.UseUpperLimit) double.TryParse(this.TextBoxSpeedUpperLimit.Text, out LoadWindow.UpperLimit);
            LoadWindow.CreateOverlay = this.CheckBoxCreateOverlay.IsChecked == true;
            if (LoadWindow.SingleAvlsDataFile != null)
            {
                LoadWindow.SingleAvlsDataFile.LimitLowerSpeed(LoadWindow.UseLowerLimit, LoadWindow.LowerLimit);
                LoadWindow.SingleAvlsDataFile.LimitUpperSpeed(LoadWindow.UseUpperLimit, LoadWindow.UpperLimit);
            }

            _sis.SetProfileStr("AVLS::RoadOverlay$", this.TextBoxOverlay.Text);
            _sis.SetProfileStr("AVLS::SnapRadius$", this.TextBoxSnapRadius.Text);
            // The profile gets "Add" or "Replace", which match the constructor's first-letter
            // test, while LoadWindow.Mode gets the upper-case form.
            if (this.RadioButtonAddValues.IsChecked == true)
            {
                _sis.SetProfileStr("AVLS::mode$", "Add");
                LoadWindow.Mode = "ADD";
            }
            else
            {
                _sis.SetProfileStr("AVLS::mode$", "Replace");
                LoadWindow.Mode = "REPLACE";
            }
            _sis.SetProfileStr("AVLS::LowerSpeed$", this.TextBoxSpeedLowerLimit.Text);
            _sis.SetProfileStr("AVLS::UpperSpeed$", this.TextBoxSpeedUpperLimit.Text);
            if (this.CheckBoxUseBearing.IsChecked == true)
            {
                _sis.SetProfileStr("AVLS::useBearing$", "Yes");
            }
            else
            {
                _sis.SetProfileStr("AVLS::useBearing$", "No");
            }
            _sis.SetProfileStr("AVLS::bearingTolerance$", this.TextBoxBearingTolerance.Text);
            if (this.CheckBoxCreateOverlay.IsChecked == true)
            {
                _sis.SetProfileStr("AVLS::createLoadOverlay$", "Yes");
            }
            else
            {
                _sis.SetProfileStr("AVLS::createLoadOverlay$", "No");
            }
        }

        private void ButtonSelectOverlay_Click(object sender, RoutedEventArgs e)
        {
            // Any exception from the dialog, the JSON parse or the number conversion is discarded,
            // so the earlier overlay selection stays in place.
            try
            {
                // The main window stops being top-most so the picker dialog can appear above it.
                // The finally block restores top-most and reactivates the wizard whatever happens.
                Application.Current.MainWindow.Topmost = false;
                // ShowUI returns JSON; only its PickedOverlay member is used, converted to the
                // overlay number.
                var jsonResult = _sis.ShowUI("PickOverlay", "{\"Title\":\"Select the roads overlay\"}");
                var serializer = new JavaScriptSerializer();
                var response = serializer.Deserialize<JsonShowUiResponse>(jsonResult);
                int iOverlay = Convert.ToInt32(response.PickedOverlay);
                string sOverlay = _sis.GetStr(OverlayObjectType, iOverlay, "_name$");

                string sxRoadIdAttribute;
                string sxRoadType = SisUtils.OverlayType(_sis, iOverlay, out sxRoadIdAttribute);
                // An unrecognised overlay is reported and the earlier selection is kept. A
                // recognised one replaces all three fields and is written to the profile at once,
                // before Next is pressed.
                if (sxRoadType == "UNKNOWN")
                {
                    MessageBox.Show(string.Format("Do not recognise '{0}' as a road dataset", sOverlay),
                        Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
                }
                else
                {
                    _sis.SetProfileStr("AVLS::RoadOverlay$", sOverlay);
                    this.TextBoxOverlay.Text = sOverlay;
                    _overlayNo = iOverlay;
                    _roadType = sxRoadType;
                    _roadIdAttribute = sxRoadIdAttribute;
                }
            }
            catch
            {
            }
            finally
            {
                Utils.ActivateWindow(_windowPointer);
                Application.Current.MainWindow.Topmost = true;
            }
        }

        /// <summary>
        /// Checks the inputs in order and stops at the first problem, showing a warning and
        /// returning false. Empty speed limits are allowed, and the bearing tolerance is checked
        /// only when bearings are ticked.
        /// </summary>
        private bool OkToGo()
        {
            bool success = true;

            if (_overlayNo == -1 || (_roadType == "UNKNOWN"))
            {
                MessageBox.Show("Road overlay not selected", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
                return false;
            }

            double t;
            if (!double.TryParse(this.TextBoxSnapRadius.Text, out t))
            {
                MessageBox.Show("Snap radius is not valid", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
                return false;
            }

            // A radius such as "0" or "-2" parses but is rejected here.
            if (t <= 0.0)
            {
                MessageBox.Show("Snap radius must be greater than zero", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
                return false;
            }

            // This check fails only when neither mode radio button is checked.
            if (this.RadioButtonAddValues.IsChecked != true)
            {
                if (this.RadioButtonReplaceValues.IsChecked != true)
                {
                    MessageBox.Show("Mode has not been selected", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
                    return false;
                }
            }

            if (!string.IsNullOrWhiteSpace(this.TextBoxSpeedLowerLimit.Text))
            {
                if (!double.TryParse(this.TextBoxSpeedLowerLimit.Text, out t))
                {
                    MessageBox.Show("Lower speed limit is not valid", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
                    return false;
                }
            }

            if (!string.IsNullOrWhiteSpace(this.TextBoxSpeedUpperLimit.Text))
            {
                if (!double.TryParse(this.TextBoxSpeedUpperLimit.Text, out t))
                {
                    MessageBox.Show("Upper speed limit is not valid", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
                    return false;
                }
            }

            if (this.CheckBoxUseBearing.IsChecked == true)
            {
                if (!double.TryParse(this.TextBoxBearingTolerance.Text, out t))
                {
                    MessageBox.Show("Bearing tolerance is not valid", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
                    return false;
                }

                if (t <= 0.0)
                {
                    MessageBox.Show("Bearing tolerance must be greater than zero", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
                    return false;
                }
            }

            // Both limits passed TryParse above, so Parse cannot throw here. Equal limits also
            // fail, for example a lower limit of 50 and an upper limit of 50.
            if (!string.IsNullOrWhiteSpace(this.TextBoxSpeedLowerLimit.Text) &&
                (!string.IsNullOrWhiteSpace(this.TextBoxSpeedUpperLimit.Text)))
            {
                double dUpperLimit = double.Parse(this.TextBoxSpeedUpperLimit.Text);
                double dLowerLimit = double.Parse(this.TextBoxSpeedLowerLimit.Text);
                if (dUpperLimit <= dLowerLimit)
                {
                    MessageBox.Show("Higher speed limit is less than or equal to lower speed limit", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
                    success = false;
                }
            }

            return success;
        }
    }

    /// <summary>
    /// Shape of the JSON returned by ShowUI. JavaScriptSerializer fills these properties by
    /// matching their names to the JSON member names.
    /// </summary>
    public class JsonShowUiResponse
    {
        public string NolObject { get; set; }

        /// <summary>
        /// Overlay number as text, which ButtonSelectOverlay_Click converts with Convert.ToInt32.
        /// </summary>
        public string PickedOverlay { get; set; }
    }
}

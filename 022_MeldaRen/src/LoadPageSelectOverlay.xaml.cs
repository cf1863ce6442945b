/*
 * Collects the road overlay and load options for an AVLS import, prefilling each control from host
 * profile strings and writing the choices back to both the profile and LoadWindow's static fields.
 * The constructor reads the profile, OverlayButton_Click lets the user pick an overlay in the host
 * UI and checks that it is a roads overlay, and Load_button_Click runs CheckInputs, then
 * SaveInputs, then navigates. The next page is LoadPageLoad when the data comes from SQL Server or
 * the first file has no statuses, and LoadPageStatuses otherwise. The road overlay fields are the
 * state shared by the constructor, the overlay picker, validation and saving.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;
using Talbenor.SIS.GisLink.Library;
using System.Web.Script.Serialization;

namespace MeldaRen
{
    public partial class LoadPageSelectOverlay : Page
    {
        /// <summary>
        /// Captures the active window so it can be reactivated after the host overlay picker and
        /// closed by the help button.
        /// </summary>
        [DllImport("user32.dll", CharSet = CharSet.Auto, ExactSpelling = true)]
        private static extern IntPtr GetActiveWindow();
        private IntPtr iActiveHandle = IntPtr.Zero;
        private Desktop m_Sis = null;
        /// <summary>
        /// -1 means no roads overlay has been resolved; CheckInputs blocks loading while it stays
        /// -1 or sRoadType is NoRoadFound.
        /// </summary>
        private int iRoadOverlayNo = -1;
        private string sRoadType = LocalResx.NoRoadFound;
        /// <summary>
        /// Attribute name returned by SisUtils.OverlayType together with the type; passed on as
        /// LoadWindow.RoadIdAttribute.
        /// </summary>
        private string sRoadIdAttribute = string.Empty;

        public LoadPageSelectOverlay()
        {
            InitializeComponent();

            // get a handle for the active window
            iActiveHandle = GetActiveWindow();

            // get our desktop object which was stored in the application properties
            m_Sis = (Desktop)Application.Current.Properties["SIS_object"];

            // initial values - NB permissible values occur for during initialisation - it is only the button event handler which checks these values
            iRoadOverlayNo = -1;
            sRoadType = LocalResx.NoRoadFound;

            // roads overlay
            var profileStr = m_Sis.GetProfileStr(TextCatalog.GetString(-1079091613), string.Empty);
            // Resolves the remembered overlay name to an overlay number; the fields change only if
            // that overlay is classified as roads, so a stale or missing name leaves the defaults
            // set above.
            var iOverlayNo = SisUtils.OverlayInSwd(m_Sis, profileStr);
            string attributeIdStr;
            var profileRoadStr = SisUtils.OverlayType(m_Sis, iOverlayNo, out attributeIdStr);
            if (profileRoadStr != LocalResx.NoRoadFound)
            {
                OverlayNameBox.Text = profileStr;
                iRoadOverlayNo = iOverlayNo;
                sRoadType = profileRoadStr;
                sRoadIdAttribute = attributeIdStr;
            }

            // speed units
            if (LoadWindow.SingleAvlsDataFile != null)
            {
                // Units come from the first file checked on the previous page; with a SQL source
                // the labels keep their existing content.
                LowerSpeedUnitsLabel.Content = LoadWindow.SingleAvlsDataFile.SpeedUnits;
                UpperSpeedUnitsLabel.Content = LoadWindow.SingleAvlsDataFile.SpeedUnits;
            }

            // snap radius
            var srStr = m_Sis.GetProfileStr(TextCatalog.GetString(-1079107693), TextCatalog.GetString(-1079107589));
            // The saved text is shown only if it parses as a double; radius is just a scratch
            // output reused by the later parses.
            if (double.TryParse(srStr, out var radius))
            {
                SnapRadiusBox.Text = srStr;
            }

            // With an existing database only existing mode can be chosen; otherwise the saved mode
            // string is upper-cased and its prefix compared with a catalog value to pick the
            // radio.
            if (LoadWindow.ExistingDatabase)
            {
                NewModeRadio.IsEnabled = false;
                ExistingModeRadio.IsChecked = true;
            }
            else
            {
                NewModeRadio.IsEnabled = true;
                var modeStr = m_Sis.GetProfileStr(TextCatalog.GetString(-1079107598), TextCatalog.GetString(-1079107620));
                if (modeStr.ToUpper().StartsWith(TextCatalog.GetString(-1079107626)))
                {
                    ExistingModeRadio.IsChecked = true;
                }
                else
                {
                    NewModeRadio.IsChecked = true;
                }
            }

            // lower limit
            var lowerStr = m_Sis.GetProfileStr(TextCatalog.GetString(-1079108050), string.Empty);
            // An unparsable saved limit leaves the box empty, which SaveInputs treats as that
            // limit not being used.
            if (double.TryParse(lowerStr, out radius))
            {
                LowerLimitBox.Text = lowerStr;
            }
            else LowerLimitBox.Text = string.Empty;

            // upper limit
            var upperStr = m_Sis.GetProfileStr(TextCatalog.GetString(-1079108042), string.Empty);
            if (double.TryParse(upperStr, out radius))
            {
                UpperLimitBox.Text = upperStr;
            }
            else UpperLimitBox.Text = string.Empty;

            // bearings
            if (LoadWindow.AvlsSqlData != null ||
                (LoadWindow.SingleAvlsDataFile != null && LoadWindow.SingleAvlsDataFile.ReadingBearings))
            {
                // Bearing options are enabled only for a SQL source or for a file whose reader
                // reports bearings.
                BearingLabel.IsEnabled = true;
                UseBearingsCheck.IsEnabled = true;
                var str = m_Sis.GetProfileStr(TextCatalog.GetString(-1079108066), TextCatalog.GetString(-1079094361));
                UseBearingsCheck.IsChecked = str.ToUpper().StartsWith(TextCatalog.GetString(-1079093875));
                // The tolerance controls follow whether the checkbox is enabled, not whether it is
                // ticked, so in this branch they are enabled even when bearings are unticked.
                BearingToleranceBox.IsEnabled = UseBearingsCheck.IsEnabled;
                BearingToleranceLabel.IsEnabled = UseBearingsCheck.IsEnabled;

                if (BearingToleranceBox.IsEnabled)
                {
                    // Tolerance is prefilled only when it parses; a blank box is rejected by
                    // CheckInputs only if bearings are ticked.
                    var str2 = m_Sis.GetProfileStr(TextCatalog.GetString(-1079107994), string.Empty);
                    if (double.TryParse(str2, out var radius2))
                    {
                        BearingToleranceBox.Text = str2;
                    }
                    else BearingToleranceBox.Text = string.Empty;
                }
            }
            else
            {
                // Without bearing data everything is disabled and unticked, so SaveInputs stores
                // UseBearings as false.
                BearingLabel.IsEnabled = false;
                UseBearingsCheck.IsEnabled = false;
                UseBearingsCheck.IsChecked = false;
                BearingToleranceBox.IsEnabled = false;
                BearingToleranceLabel.IsEnabled = false;
            }

            // create overlay
            var overlyStr = m_Sis.GetProfileStr(TextCatalog.GetString(-1079108028), TextCatalog.GetString(-1079094361));
            // The saved flag is compared by upper-cased prefix, the same way as the bearings flag.
            CreateOverlayCheck.IsChecked = overlyStr.ToUpper().StartsWith(TextCatalog.GetString(-1079093875));
        }

        private void Cancel_button_Click(object sender, RoutedEventArgs e)
        {
            NavigationService.GoBack();
        }
        private void Help_button_Click(object sender, RoutedEventArgs e)
        {
            WindowUtils.CloseWindowByHandle(iActiveHandle);
        }

        #region Navigation
        private void Load_button_Click(object sender, RoutedEventArgs e)
        {
            // Nothing is saved and no navigation happens when any check fails.
            if (CheckInputs())
            {
                SaveInputs();
                // Relies on SingleAvlsDataFile being set whenever AvlsFiles is, which the previous
                // page ensures because a non-empty file list requires the first file to pass its
                // format check. Status selection is shown only when that file produced statuses.
                if (LoadWindow.AvlsSqlData != null ||
                    (LoadWindow.AvlsFiles != null && LoadWindow.SingleAvlsDataFile.statuses.Count == 0)) // statuses will only be checked if a single file has been read that contains status data
                {
                    NavigationService.Navigate(new LoadPageLoad());
                }
                else NavigationService.Navigate(new LoadPageStatuses());
            }
        }

        /// <summary>
        /// Copies the form into LoadWindow's static fields, applies the speed limits to the checked
        /// data file and persists the raw text for the next visit. It must run after CheckInputs,
        /// because each TryParse below writes 0 into its target field when parsing fails.
        /// </summary>
        private void SaveInputs()
        {
            // save form inputs
            LoadWindow.RoadOverlayNo = iRoadOverlayNo;
            LoadWindow.RoadType = sRoadType;
            LoadWindow.RoadIdAttribute = sRoadIdAttribute;
            double.TryParse(SnapRadiusBox.Text, out LoadWindow.SnapRadius);
            LoadWindow.UseBearings = UseBearingsCheck.IsChecked == true;
            double.TryParse(BearingToleranceBox.Text, out LoadWindow.BearingTolerance);
            LoadWindow.UseLowerLimit = !string.IsNullOrEmpty(LowerLimitBox.Text);
            if (LoadWindow.UseLowerLimit)
            {
                double.TryParse(LowerLimitBox.Text, out LoadWindow.LowerLimit);
            }
            LoadWindow.UseUpperLimit = !string.IsNullOrWhiteSpace(UpperLimitBox.Text);
            if (LoadWindow.UseUpperLimit)
            {
                double.TryParse(UpperLimitBox.Text, out LoadWindow.UpperLimit);
            }
            LoadWindow.CreateOverlay = CreateOverlayCheck.IsChecked == true;

            if (LoadWindow.SingleAvlsDataFile != null)
            {
                // Each limit is passed with its use flag, so an unused limit still hands over its
                // stored value alongside a false flag.
                LoadWindow.SingleAvlsDataFile.LimitLowerSpeed(LoadWindow.UseLowerLimit, LoadWindow.LowerLimit);
                LoadWindow.SingleAvlsDataFile.LimitUpperSpeed(LoadWindow.UseUpperLimit, LoadWindow.UpperLimit);
            }

            // save user input as the inputs for next time
            m_Sis.SetProfileStr(TextCatalog.GetString(-1079091613), OverlayNameBox.Text);
            m_Sis.SetProfileStr(TextCatalog.GetString(-1079107693), SnapRadiusBox.Text);
            // The profile mode string and LoadWindow.Mode are set together: the existing-mode
            // radio maps to DataAppendNewLayer and the other radio to DataAppend.
            if (ExistingModeRadio.IsChecked == true)
            {
                m_Sis.SetProfileStr(TextCatalog.GetString(-1079107598), TextCatalog.GetString(-1079107620));
                LoadWindow.Mode = LocalResx.DataAppendNewLayer;
            }
            else
            {
                m_Sis.SetProfileStr(TextCatalog.GetString(-1079107598), TextCatalog.GetString(-1079107931));
                LoadWindow.Mode = LocalResx.DataAppend;
            }
            m_Sis.SetProfileStr(TextCatalog.GetString(-1079108050), LowerLimitBox.Text);
            m_Sis.SetProfileStr(TextCatalog.GetString(-1079108042), UpperLimitBox.Text);
            if (UseBearingsCheck.IsChecked == true)
            {
                m_Sis.SetProfileStr(TextCatalog.GetString(-1079108066), TextCatalog.GetString(-1079094338));
            }
            else m_Sis.SetProfileStr(TextCatalog.GetString(-1079108066), TextCatalog.GetString(-1079094361));
            // Tolerance text is saved even when bearings are off, so it reappears on the next
            // visit.
            m_Sis.SetProfileStr(TextCatalog.GetString(-1079107994), BearingToleranceBox.Text);
            if (CreateOverlayCheck.IsChecked == true)
            {
                m_Sis.SetProfileStr(TextCatalog.GetString(-1079108028), TextCatalog.GetString(-1079094338));
            }
            else m_Sis.SetProfileStr(TextCatalog.GetString(-1079108028), TextCatalog.GetString(-1079094361));
        }

        /// <summary>
        /// Drops Topmost so the host's picker can appear above this window, then reads the picked
        /// overlay number from the JSON string returned by ShowUI.
        /// </summary>
        private void OverlayButton_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Application.Current.MainWindow.Topmost = false;

                var result = m_Sis.ShowUI(TextCatalog.GetString(-1079091962), TextCatalog.GetString(-1079091952));
                var jss = new JavaScriptSerializer();
                var jsr = jss.Deserialize<JsonShowUiResponse>(result);
                // Convert.ToInt32 throws if the response carries no usable overlay; the catch
                // below absorbs that and leaves the current selection unchanged.
                var overlayNo = Convert.ToInt32(jsr.PickedOverlay);

                // road overlay - get overlay name and check it is an overlay of roads
                var profileRoadStr = m_Sis.GetStr((int)OverlayStringType.Name, overlayNo, TextCatalog.GetString(-1079091899));
                string attributeIdStr;
                var roadsOverlayType = SisUtils.OverlayType(m_Sis, overlayNo, out attributeIdStr);
                // A non-roads overlay is reported by name and the previous selection is kept.
                if (roadsOverlayType == LocalResx.NoRoadFound)
                {
                    MessageBox.Show(string.Format(LocalResx.NoRoadFoundPrompt, profileRoadStr),
                        Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                }
                else
                {
                    // The profile is updated at once, before SaveInputs, so the choice is
                    // remembered even if the page is then cancelled.
                    m_Sis.SetProfileStr(TextCatalog.GetString(-1079091613), profileRoadStr);
                    OverlayNameBox.Text = profileRoadStr;
                    iRoadOverlayNo = overlayNo;
                    sRoadType = roadsOverlayType;
                    sRoadIdAttribute = attributeIdStr;
                }
            }
            catch (Exception) {} // suppress precipitate action from return from string.Empty - user pressed Esc
            finally
            {
                // Runs whether or not the pick succeeded, restoring focus to the captured window
                // and Topmost to the main window.
                WindowUtils.ActivateWindowByHandle(iActiveHandle);
                Application.Current.MainWindow.Topmost = true;
            }
        }

        /// <summary>
        /// Checks the inputs in order and stops at the first failure with a message; only the final
        /// upper-versus-lower check sets the flag instead of returning early.
        /// </summary>
        private bool CheckInputs()
        {
            var inputsPassValidationChecks = true;

            // check form input
            if (iRoadOverlayNo == -1 || sRoadType == LocalResx.NoRoadFound)
            {
                // A roads overlay must have been resolved, either from the profile in the
                // constructor or through the overlay button.
                MessageBox.Show(TextCatalog.GetString(-1079107909), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return false;
            }

            if (!double.TryParse(SnapRadiusBox.Text, out double tempDb))
            {
                MessageBox.Show(TextCatalog.GetString(-1079107941), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return false;
            }
            else
            {
                // Zero or a negative radius is rejected: e.g. 0 fails and 0.5 passes.
                if (tempDb <= 0)
                {
                    MessageBox.Show(TextCatalog.GetString(-1079107848), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                    return false;
                }
            }

            // Loading is blocked when neither mode radio is ticked.
            if (ExistingModeRadio.IsChecked == false && NewModeRadio.IsChecked == false)
            {
                MessageBox.Show(TextCatalog.GetString(-1079108308), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return false;
            }

            // Limits are optional: blank text passes, but any other text must parse.
            if (!string.IsNullOrWhiteSpace(LowerLimitBox.Text) && !double.TryParse(LowerLimitBox.Text, out tempDb))
            {
                MessageBox.Show(TextCatalog.GetString(-1079108337), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return false;

            }
            if (!string.IsNullOrWhiteSpace(UpperLimitBox.Text) && !double.TryParse(UpperLimitBox.Text, out tempDb))
            {
                MessageBox.Show(TextCatalog.GetString(-1079108246), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return false;
            }

            if (UseBearingsCheck.IsChecked == true)
            {
                // Tolerance is checked only when bearings are ticked, and it must be greater than
                // zero.
                if (!double.TryParse(BearingToleranceBox.Text, out tempDb))
                {
                    MessageBox.Show(TextCatalog.GetString(-1079108287), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                    return false;
                }
                if (tempDb <= 0)
                {
                    MessageBox.Show(LocalResx.ErrorBearingToleranceValue, Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                    return false;
                }
            }

            if (!string.IsNullOrWhiteSpace(LowerLimitBox.Text) &&  !string.IsNullOrWhiteSpace(UpperLimitBox.Text))
            {
                // double.Parse is reached only after both boxes passed the TryParse checks above.
                // Example: lower 10 and upper 10 fail, because the upper limit must be strictly
                // greater.
                var fUpper = double.Parse(UpperLimitBox.Text);
                var fLower = double.Parse(LowerLimitBox.Text);
                if (fUpper <= fLower)
                {
                    MessageBox.Show(LocalResx.UpperLimitGreaterThanLower, Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                    inputsPassValidationChecks = false;
                }
            }

            return inputsPassValidationChecks;
        }

        #endregion
    }
}

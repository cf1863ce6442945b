/*
 * Shows gazetteer search results in a grid and lets the user send the selected rows to the SIS.
 * Label and display settings are read from the SIS profile and written back to it. The constructor
 * fills the grid and loads the stored settings into the controls. Each later handler saves one
 * setting or runs one SIS action through the shared Loader.SIS: it checks that object for null,
 * uses it, and on its normal path disposes it and sets it to null, so the next handler here sees
 * null and shows a warning unless Loader.SIS has been set again. ResultsOverlay() packs the
 * current control values into a new SearchResultsOverlay each time the SIS side is needed.
 */
namespace Gazetteer
{
    using System;
    using System.Data;
    using System.Linq;
    using System.Runtime.InteropServices;
    using System.Text;
    using System.Web.Script.Serialization;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Input;
    using Talbenor.SIS.GisLink.Library;

    /// <summary>
    /// Interaction logic for SearchWizardResultsPage.xaml
    /// </summary>
    public partial class SearchWizardResultsPage : Page
    {
        /// <summary>
        /// Handle of the window that was active when the page was built; updatePreviewLabelTheme
        /// reactivates it after the SIS dialog closes.
        /// </summary>
        private IntPtr hWndActive = IntPtr.Zero;
        private DataTable searchResultsTable;
        /// <summary>
        /// Passed into every SearchResultsOverlay that ResultsOverlay() builds.
        /// </summary>
        private Gazetteer gaz;

        public SearchWizardResultsPage(Gazetteer Gaz, DataTable searchResults)
        {
            InitializeComponent();

            // Captured here, while the wizard window is still active, so it can be restored later.
            this.hWndActive = GetActiveWindow();

            this.gaz = Gaz;
            this.searchResultsTable = searchResults;
            // Binding the DataView lets the grid auto-generate one column per table column, which
            // raises AutoGeneratingColumn for each.
            this.resultsGrid.ItemsSource = this.searchResultsTable.DefaultView;

            // A single result is selected straight away.
            this.resultsGrid.SelectionMode = DataGridSelectionMode.Extended;
            // An empty table also takes the else branch, so the count message is formatted with 0
            // and nothing is selected.
            if (this.searchResultsTable.Rows.Count == 1)
            {
                this.resultCountText.Text = StringDecoder.DecodeString(-1315518136);
                this.resultsGrid.SelectedIndex = 0;
            }
            else
            {
                this.resultCountText.Text = string.Format(StringDecoder.DecodeString(-1315518085), this.searchResultsTable.Rows.Count);
            }

            // Defaults, used when nothing has been stored yet.
            string prefLabelTextBoxDefaultText = StringDecoder.DecodeString(-1315518103);
            // The background colour and the text colour fall back to the same default text.
            string prefLabelBackgroundColorTextBoxDefaultText = StringDecoder.DecodeString(-1315518158);
            string prefLabelTextFontTextBoxDefaultText = StringDecoder.DecodeString(-1315518146);
            string prefLabelTextColorTextBoxDefaultText = StringDecoder.DecodeString(-1315518158);
            string prefLabelTextSizeTextBoxDefaultText = StringDecoder.DecodeString(-1315518165);

            // If any profile read throws, or the stored size is not an integer, the catch
            // overwrites the text fields and size with defaults. The two checkboxes are not reset
            // there and keep whatever was set before the failure.
            try
            {
                if (Loader.SIS != null)
                {
                    // Label Configuration.
                    this.nameTextBox.Text = Loader.SIS.GetProfileStr(StringDecoder.DecodeString(-1315517744), prefLabelTextBoxDefaultText);
                    // Strips one marker from each end of the stored name. The Substring calls drop
                    // one character, so this assumes a one-character marker. If the text is only
                    // the marker, the first strip leaves an empty string and the second test
                    // fails.
                    if (this.nameTextBox.Text.StartsWith(StringDecoder.DecodeString(-1315517712)))
                    {
                        this.nameTextBox.Text = this.nameTextBox.Text.Substring(1, this.nameTextBox.Text.Length - 1);
                    }
                    if (this.nameTextBox.Text.EndsWith(StringDecoder.DecodeString(-1315517712)))
                    {
                        this.nameTextBox.Text = this.nameTextBox.Text.Substring(0, this.nameTextBox.Text.Length - 1);
                    }
                    this.line1TextBox.Text = Loader.SIS.GetProfileStr(StringDecoder.DecodeString(-1315517704), prefLabelBackgroundColorTextBoxDefaultText);
                    this.line2TextBox.Text = Loader.SIS.GetProfileStr(StringDecoder.DecodeString(-1315517824), prefLabelTextFontTextBoxDefaultText);
                    this.line3TextBox.Text = Loader.SIS.GetProfileStr(StringDecoder.DecodeString(-1315517792), prefLabelTextColorTextBoxDefaultText);
                    // The size is stored as text; a value that Convert.ToInt32 cannot parse throws
                    // and sends control to the catch.
                    this.labelSizeUpDown.Value = Convert.ToInt32(Loader.SIS.GetProfileStr(StringDecoder.DecodeString(-1315517886), prefLabelTextSizeTextBoxDefaultText));

                    // Display options.
                    this.scaleComboBox.Text = Loader.SIS.GetProfileStr(StringDecoder.DecodeString(-1315517850), StringDecoder.DecodeString(-1315517944));
                    // The default here is the value the theme handler writes when unchecked, so
                    // the box starts unchecked when nothing is stored.
                    this.labelThemeCheckBox.IsChecked = 
                        Loader.SIS.GetProfileStr(StringDecoder.DecodeString(-1315517897), StringDecoder.DecodeString(-1315517483)) == StringDecoder.DecodeString(-1315517502);
                    // The default equals the value it is compared with, so this box starts checked
                    // when nothing is stored.
                    this.replacePreviousResultsCheckBox.IsChecked = 
                        Loader.SIS.GetProfileStr(StringDecoder.DecodeString(-1315517496), StringDecoder.DecodeString(-1315517502)) == StringDecoder.DecodeString(-1315517502);
                    
                    // Releases the SIS connection once all settings have been read.
                    Loader.SIS.Dispose();
                    Loader.SIS = null;
                }
            }
            catch
            {
                // Fall back to the defaults.
                this.scaleComboBox.Text = StringDecoder.DecodeString(-1315517944);
                this.nameTextBox.Text = prefLabelTextBoxDefaultText;
                this.line1TextBox.Text = prefLabelBackgroundColorTextBoxDefaultText;
                this.line2TextBox.Text = prefLabelTextFontTextBoxDefaultText;
                this.line3TextBox.Text = prefLabelTextColorTextBoxDefaultText;
                this.labelSizeUpDown.Value = Convert.ToInt32(prefLabelTextSizeTextBoxDefaultText);
            }

        }

        /// <summary>
        /// Occurs when the Back button is clicked on the results page of the Gazetteer Search Wizard
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void gazSearchResultsBackButton_Click(object sender, RoutedEventArgs e)
        {
            // Navigate back to wizard as per user.
            this.NavigationService.GoBack();
        }

        /// <summary>
        /// Occurs when the close button is clicked on the results page of the Gazetteer Search Wizard.  Closes the parent wizard window.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void gazSearchResultsCloseButton_Click(object sender, RoutedEventArgs e)
        {
            // Close the parent window - if it's a Wizard!
            Utils.CloseWindow();
        }

        /// <summary>
        /// Occurs when the Save button is clicked on the results page of the Gazetteer Search Wizard.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void gazSearchResultsSaveButton_Click(object sender, RoutedEventArgs e)
        {
            // IsChecked is nullable; comparing with true turns null into false.
            this.gazSearchResultsToSis(this.labelThemeCheckBox.IsChecked == true, this.replacePreviousResultsCheckBox.IsChecked == true);
        }

        /// <summary>
        /// Occurs when a row of the results grid is double clicked.  Saves the selected results to the SIS.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void gazSearchResultsDataGrid_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            // Double-clicking a row runs the same save as the Save button, using the current
            // selection.
            this.gazSearchResultsToSis(this.labelThemeCheckBox.IsChecked == true, this.replacePreviousResultsCheckBox.IsChecked == true);
        }

        /// <summary>
        /// Saves the selected Gazetteer search results to the SIS and zooms the view to them.
        /// </summary>
        /// <param name="resetLabelTheme">User option to apply the gazetteer label theme to the overlay.</param>
        /// <param name="resetOverlay">User option to clear the previous results overlay.</param>
        private void gazSearchResultsToSis(bool resetLabelTheme, bool resetOverlay)
        {
                // With no SIS connection the user is warned and the method returns before the
                // dispose at the end.
                if (Loader.SIS == null)
                {
                    MessageBox.Show(StringDecoder.DecodeString(-1315517546), Loader.AppName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return;
            }
                try
                {
                // Each ResultsOverlay() call builds a new object, so the check and the write use
                // two instances made from the same control values. With Extended selection mode,
                // SelectedItems can hold several rows.
                if (this.ResultsOverlay().IsSisProductRunningWorkspace(Loader.SIS))
                    {
                        this.ResultsOverlay().WriteResults(this.resultsGrid.SelectedItems, resetLabelTheme, resetOverlay);
                        this.Focus();
                    }
                    else
                    {
                    // Alert the fact that this is not a valid SIS for wizard support.
                        MessageBox.Show(StringDecoder.DecodeString(-1315517250), Loader.AppName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                    }
                }
                catch (Exception ex)
                {
                // Failures are shown to the user; control still reaches the dispose below.
                MessageBox.Show(ex.Message, Loader.AppName, MessageBoxButton.OK, MessageBoxImage.Error);
                }
            Loader.SIS.Dispose();
            Loader.SIS = null;
            }
                        
                        
        /// <summary>
        /// Hides the X,Y columns of the gazetteer search results.  They stay part of the in-memory table.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void gazFindresultDataGrid_AutoGeneratingColumn(object sender, DataGridAutoGeneratingColumnEventArgs e)
        {
            // Only the property name is lower-cased, so the match ignores case on the column side
            // only.
            if (e.PropertyName.ToLower() == StringDecoder.DecodeString(-1315517157) || e.PropertyName.ToLower() == StringDecoder.DecodeString(-1315517133))
            {
                // Only the grid column is hidden; the values stay in the DataTable and in the rows
                // passed to WriteResults.
                e.Column.Visibility = Visibility.Collapsed;
            }
        }

        /// <summary>
        /// Handles both checking and unchecking by reading IsChecked.Value.
        /// </summary>
        private void gazSearchResultsAutoUpdateLabelThemeCheckBox_Checked(object sender, RoutedEventArgs e)
        {
            if (Loader.SIS == null)
            {
                MessageBox.Show(StringDecoder.DecodeString(-1315517144), Loader.AppName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return;
            }

            // -1 means no earlier results overlay was found.
            int iActiveOverlay = this.ResultsOverlay().findLastGazOverlayUsed();
            // When checked, the preference is saved even if no overlay exists. When unchecked, the
            // theme is removed and the preference cleared only if an overlay was found; otherwise
            // the stored value is left as it was.
            if (this.labelThemeCheckBox.IsChecked.Value)
            {
                if (iActiveOverlay != -1)
                {
                    this.ResultsOverlay().updatePreferredLabelTheme(iActiveOverlay);
                }

                // Remember for next time...
                Loader.SIS.SetProfileStr(StringDecoder.DecodeString(-1315517897), StringDecoder.DecodeString(-1315517502));

            }
            else if (iActiveOverlay != -1)
            {
                // Try and find the gaz label theme we made and remove it from the overlay
                if (this.ResultsOverlay().findLabelTheme(iActiveOverlay) != -1)
                {
                    this.ResultsOverlay().removeLabelTheme(iActiveOverlay);
                }

                // Remember for next time...
                Loader.SIS.SetProfileStr(StringDecoder.DecodeString(-1315517897), StringDecoder.DecodeString(-1315517483));

            }
            
            Loader.SIS.Dispose();
            Loader.SIS = null;
        }

        private void gazSearchResultsEditNameButton_Click(object sender, RoutedEventArgs e)
        {
            // Each edit button passes its own token; updatePreviewLabelTheme compares against the
            // same tokens to pick the field, the SIS dialog and the profile key.
            this.updatePreviewLabelTheme(StringDecoder.DecodeString(-1315516780));
        }

        private void gazSearchResultsEditLine1Button_Click(object sender, RoutedEventArgs e)
        {
            this.updatePreviewLabelTheme(StringDecoder.DecodeString(-1315516799));
        }

        private void gazSearchResultsEditLine2Button_Click(object sender, RoutedEventArgs e)
        {
            this.updatePreviewLabelTheme(StringDecoder.DecodeString(-1315516746));
        }

        private void gazSearchResultsEditLine3Button_Click(object sender, RoutedEventArgs e)
        {
            this.updatePreviewLabelTheme(StringDecoder.DecodeString(-1315516759));
        }

        private void updatePreviewLabelTheme(string sCalledBy)
        {
            if (Loader.SIS == null)
            {
                MessageBox.Show(StringDecoder.DecodeString(-1315516839), Loader.AppName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return;
            }

            string sReturnTheme = null;
            StringBuilder sbControlParams = new StringBuilder();
            if (sCalledBy == StringDecoder.DecodeString(-1315516780))
            {
                sReturnTheme = StringDecoder.DecodeString(-1315516802);
                // The name's control parameters are an opening fragment, the formatted name when
                // it is not blank, and a closing brace, so a blank name still yields a closed
                // pair.
                sbControlParams.Append(StringDecoder.DecodeString(-1315516910));
                if (!string.IsNullOrWhiteSpace(this.nameTextBox.Text))
                {
                    sbControlParams.AppendFormat(StringDecoder.DecodeString(-1315516457), this.nameTextBox.Text);
                }
                sbControlParams.Append('}');
            }
            else if (sCalledBy == StringDecoder.DecodeString(-1315516799))
            {
                sReturnTheme = StringDecoder.DecodeString(-1315516471);
                if (!string.IsNullOrWhiteSpace(this.line1TextBox.Text))
                {
                    sbControlParams.Append(this.line1TextBox.Text);
                }
            }
            else if (sCalledBy == StringDecoder.DecodeString(-1315516746))
            {
                sReturnTheme = StringDecoder.DecodeString(-1315516471);
                if (!string.IsNullOrWhiteSpace(this.line2TextBox.Text))
                {
                    sbControlParams.Append(this.line2TextBox.Text);
                }
            }
            else if (sCalledBy == StringDecoder.DecodeString(-1315516759))
            {
                sReturnTheme = StringDecoder.DecodeString(-1315516423);
                if (!string.IsNullOrWhiteSpace(this.line3TextBox.Text))
                {
                    sbControlParams.Append(this.line3TextBox.Text);
                }
            }
            else
            {
                // An unknown token throws before the SIS is touched, so Loader.SIS is not disposed
                // on this path.
                throw new Exception(string.Format(StringDecoder.DecodeString(-1315516437), sCalledBy));
            }
            try
            {
                // Dropping Topmost lets the SIS-hosted dialog appear above this window while it is
                // open.
                Application.Current.MainWindow.Topmost = false;
                string sNewParameter = Loader.SIS.ShowUI(sReturnTheme, sbControlParams.ToString());
                // A blank reply, such as from a cancelled dialog, leaves the field and the stored
                // profile value unchanged.
                if (!string.IsNullOrWhiteSpace(sNewParameter))
                {
                    if (sCalledBy == StringDecoder.DecodeString(-1315516780))
                    {
                        JavaScriptSerializer jsJson = new JavaScriptSerializer();
                        // Only the name dialog replies with JSON, and its NolObject field becomes
                        // the name; the other dialogs' replies are used as they are.
                        JsonShowUiResponse oJsonResults = jsJson.Deserialize<JsonShowUiResponse>(sNewParameter);
                        this.nameTextBox.Text = oJsonResults.NolObject;
                        // Each new value is saved under the same key the constructor reads, so it
                        // reappears next time the page opens.
                        Loader.SIS.SetProfileStr(StringDecoder.DecodeString(-1315517744), this.nameTextBox.Text);
                    }
                    else if (sCalledBy == StringDecoder.DecodeString(-1315516799))
                    {
                        this.line1TextBox.Text = sNewParameter;
                        Loader.SIS.SetProfileStr(StringDecoder.DecodeString(-1315517704), this.line1TextBox.Text);
                    }
                    else if (sCalledBy == StringDecoder.DecodeString(-1315516746))
                    {
                        this.line2TextBox.Text = sNewParameter;
                        Loader.SIS.SetProfileStr(StringDecoder.DecodeString(-1315517824), this.line2TextBox.Text);
                    }
                    else if (sCalledBy == StringDecoder.DecodeString(-1315516759))
                    {
                        this.line3TextBox.Text = sNewParameter;
                        Loader.SIS.SetProfileStr(StringDecoder.DecodeString(-1315517792), this.line3TextBox.Text);
                    }
                    else
                    {
                        throw new Exception(string.Format(StringDecoder.DecodeString(-1315516437), sCalledBy));
                    }
                }
            }
            catch (Exception) 
            {
                // We don't want to abort the eventual update of the label theme cause of a failure in this operation.
            }
            finally
            {
                // Runs even when ShowUI or the JSON parsing fails, so the wizard window is always
                // reactivated and made topmost again.
                Utils.ActivateWindow(this.hWndActive);
                Application.Current.MainWindow.Topmost = true;
            }
            
            Loader.SIS.Dispose();
            Loader.SIS = null;
        }

        /// <summary>
        /// JSON style definition of the response of a GIS-hosted UI
        /// </summary>
        public class JsonShowUiResponse
        {
            /// <summary>
            /// JavaScriptSerializer needs a public parameterless constructor to create the object
            /// during Deserialize.
            /// </summary>
            public JsonShowUiResponse() { }

            private string nolObject;
            /// <summary>
            /// Filled by JavaScriptSerializer, which matches JSON keys to this property by name.
            /// </summary>
            public string NolObject
            {
                get { return nolObject; }
                set { nolObject = value; }
            }
        }

        /// <summary>
        /// The SIS side of this page, with the label settings as the controls hold them now
        /// </summary>
        private SearchResultsOverlay ResultsOverlay()
        {
            // Built fresh on every call, so edits in the text boxes, scale box and size control
            // take effect at the next SIS action with no extra syncing.
            return new SearchResultsOverlay(this.gaz, this.nameTextBox.Text, this.scaleComboBox.Text, this.line1TextBox.Text, this.line2TextBox.Text, this.line3TextBox.Text, this.labelSizeUpDown.Value);
        }

        /// <summary>
        /// Returns the handle of the active window attached to the calling thread's message queue,
        /// or zero if there is none.
        /// </summary>
        [DllImport("user32.dll")]
        static extern IntPtr GetActiveWindow();

        private void prefLabelSizeIntegerUpDown_ValueChanged(object sender, RoutedPropertyChangedEventArgs<object> e)
        {
            if (Loader.SIS == null)
            {
                MessageBox.Show(StringDecoder.DecodeString(-1315516532), Loader.AppName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return;
            }
            // Stored as decimal text, which the constructor reads back with Convert.ToInt32.
            Loader.SIS.SetProfileStr(StringDecoder.DecodeString(-1315517886), this.labelSizeUpDown.Value.ToString());

            Loader.SIS.Dispose();
            Loader.SIS = null;
        }

        private void gazSearchResultsAutoResetOverlayCheckBox_Checked(object sender, RoutedEventArgs e)
        {
            if (Loader.SIS == null)
            {
                MessageBox.Show(StringDecoder.DecodeString(-1315517144), Loader.AppName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return;
            }
            // Uses the same on and off values as the label theme preference, and saves one of them
            // on every toggle.
            if (this.replacePreviousResultsCheckBox.IsChecked.Value) 
            { 
                Loader.SIS.SetProfileStr(StringDecoder.DecodeString(-1315517496), StringDecoder.DecodeString(-1315517502));
            }
            else 
            { 
                Loader.SIS.SetProfileStr(StringDecoder.DecodeString(-1315517496), StringDecoder.DecodeString(-1315517483));
            }
            Loader.SIS.Dispose();
            Loader.SIS = null;
        }
    }

}

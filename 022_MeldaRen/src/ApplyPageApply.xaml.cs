/*
 * Runs the last step of the speed-apply wizard as soon as the page loads. It scans road links from
 * the chosen overlay, or from that overlay's whole dataset, into a named host list, and maps each
 * unique road id to its position in that list. It then optionally fills default speeds from a
 * routing expression, and writes mean speed, sample count and optional min, max, range and
 * standard deviation values from the speed database onto matching links. All options come from
 * static ApplyWindow properties set by the earlier pages. The list named by _bufferName is shared
 * by the scan, the default-speed pass and the per-link updates, and is emptied at the end.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Talbenor.SIS.GisLink.Library;

namespace MeldaRen
{
    public partial class ApplyPageApply : Page
    {
        private Desktop _desktop = null;

        #region Dll imports

        [DllImport("user32.dll", EntryPoint = "GetActiveWindow")]
        private static extern IntPtr GetActiveWindow();

        #endregion

        #region Private constants

        private const int SisOverlayObject = 5;

        #endregion

        #region Private fields

        /// <summary>
        /// Captured in the constructor, so it is the window that was active when the page was
        /// created; Cancel closes that window.
        /// </summary>
        private IntPtr _activeHandle = IntPtr.Zero;

        /// <summary>
        /// Name of the host list holding the scanned links; ApplyDefaultSpeeds and
        /// ApplySpeedDatabaseSpeeds both read it, so GetListData must fill it first.
        /// </summary>
        private string _bufferName = "ApplySpeeds";

        /// <summary>
        /// Factor applied to every speed read from the database and appended to the default-speed
        /// formula; it stays 1.0 when ApplyWindow.UnitsMph is true and becomes 1.60934 otherwise,
        /// so a stored 50 becomes about 80.47.
        /// </summary>
        private double _multiplier = 1.0;

        #endregion

        #region Constructor

        public ApplyPageApply()
        {
            this.InitializeComponent();

            // This will get the window that this main dialog has been opened from
            // i.e. the SIS application.
            this._activeHandle = GetActiveWindow();

            // Get the host application.
            this._desktop = (Desktop)Application.Current.Properties[Loader.HostAppPropert];

            if (!ApplyWindow.UnitsMph)
            {
                // Converting mph to km/h.
                this._multiplier = 1.60934;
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
        /// The whole apply runs synchronously inside Loaded, so the buttons are disabled and the
        /// wait cursor set first. Afterwards only the close button is re-enabled and relabelled
        /// with the default cancel caption, while apply and back stay disabled so the run cannot be
        /// repeated from this page.
        /// </summary>
        private void OnMainDialogLoaded(object sender,
            RoutedEventArgs e)
        {
            this.applyButton.IsEnabled = false;
            this.backButton.IsEnabled = false;
            this.closeButton.IsEnabled = false;

            Mouse.OverrideCursor = Cursors.Wait;

            this.OnApply();

            Mouse.OverrideCursor = null;

            this.closeButton.Content = Loader.DefaultCancelCaption;
            this.closeButton.IsEnabled = true;
        }

        #endregion

        #region Apply speeds

        /// <summary>
        /// Nothing happens when the scan found no links. Otherwise default speeds are written
        /// before database speeds, so a link with a database entry ends up with the database values
        /// over any default.
        /// </summary>
        private void OnApply()
        {
            Dictionary<string, int> roadData;
            int idFoundCount = this.GetListData(out roadData);

            if (idFoundCount > 0)
            {
                // Apply the default speeds first.
                this.ApplyDefaultSpeeds();

                // Now apply the speeds from the database.
                this.ApplySpeedDatabaseSpeeds(roadData);

                // Empty the buffer ready for the next time round.
                this._desktop.EmptyList(this._bufferName);

                // Clear the road id list.
                roadData.Clear();
            }
        }

        /// <summary>
        /// Fills the named list from the road overlay, or from its dataset when
        /// ApplyWindow.WholeDataset is set, then reads the road id attribute of every list entry
        /// into roadData, keyed case-insensitively with the entry's list position as value. Returns
        /// the number of links scanned, not the number of unique ids, so a scan whose ids are all
        /// None still returns a positive count.
        /// </summary>
        private int GetListData(out Dictionary<string, int> roadData)
        {
            int i;

            int countScanned = 0;

            // Create a new 'links data' class to store the road links data.
            roadData = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);

            // Add a log entry.
            this.log(string.Format("Scanning road links using attribute '{0}' for unique ids.",
                ApplyWindow.RoadIdAttribute));

            // Scan in links data from the selected SALT overlay.
            if (ApplyWindow.WholeDataset == true)
            {
                // For a whole-dataset scan the overlay's dataset number is read and that dataset
                // is scanned instead of the overlay.
                int salt = this._desktop.GetInt(SisOverlayObject,
                    ApplyWindow.RoadOverlayNo,
                    Loader.SaltAttributeNames.DatasetNo);

                countScanned = this._desktop.ScanDataset(this._bufferName,
                    salt,
                    Loader.SaltAttributeNames.RoadLinkType,
                    string.Empty);
            }
            else
            {
                countScanned = this._desktop.ScanOverlay(this._bufferName,
                    ApplyWindow.RoadOverlayNo,
                    Loader.SaltAttributeNames.RoadLinkType,
                    string.Empty);
            }

            int countDuplicates = 0;

            // The values are split on tab characters, and the split index i is the list position
            // later passed to OpenList; None entries are skipped but still use up an index. The
            // first occurrence of an id wins: for 'A', 'B', 'a' the dictionary holds A at 0 and B
            // at 1, and one duplicate is counted.
            if (countScanned > 0)
            {
                this._desktop.OpenListCursor(Loader.CursorName,
                    this._bufferName,
                    ApplyWindow.RoadIdAttribute);

                // Get the values of the found attribute.
                string ids = this._desktop.GetCursorValues(Loader.CursorName,
                    0,
                    0,
                    Loader.AttributeSeparator,
                    Loader.NoneString);

                // Close the list cursor.
                this._desktop.CloseCursor(Loader.CursorName);

                // Split up the links data.
                string[] tempRoadData = ids.Split('\t');

                // Iterate through each of the road links data.
                for (i = 0; i <= tempRoadData.GetUpperBound(0);
                    i++)
                {
                    // Check that this is not the 'None' setting.
                    if (tempRoadData[i] != Loader.NoneString)
                    {
                        // Add the temporary road record to the global store.
                        try
                        {
                            // Verify it is not a duplicate.
                            if (!roadData.ContainsKey(tempRoadData[i]) == true)
                            {
                                // Add as a new record.
                                roadData.Add(tempRoadData[i], i);
                            }
                            else
                            {
                                // A duplicate.
                                countDuplicates++;
                            }
                        }
                        catch
                        {
                            // Nothing needed here.
                        }
                    }
                }
            }

            // Reports the number of unique ids, noting duplicates only when there were any.
            StringBuilder report = new StringBuilder(string.Format("Links in list: {0}",
                roadData.Count));
            if (countDuplicates > 0)
            {
                report.AppendFormat(" ({0} duplicates reported)",
                    countDuplicates);
            }
            this.log(report.ToString());

            return countScanned;
        }

        /// <summary>
        /// Walks every row of the speed database table, skipping rows whose road id is null, empty
        /// or absent from roadData. For a match it opens the link at the stored list position and
        /// always writes mean speed and sample count. Min, max, range and standard deviation are
        /// written only when their ApplyWindow options are set, and then the item is updated. Each
        /// attribute name is the speed stub plus a per-statistic suffix.
        /// </summary>
        private void ApplySpeedDatabaseSpeeds(Dictionary<string, int> roadData)
        {
            // This count decides whether the pass runs at all and is the total for the progress
            // percentage.
            int countFound = ApplyWindow.SpeedDatabase.CountRoadIds();

            if (countFound > 0)
            {
                this.log(string.Format("Speed database contains: {0}.",
                    countFound));

                //  Show the progress bar.
                this.progressBar.Visibility = Visibility.Visible;

                this.progressBar.Refresh();

                // setup some variables
                int counter = 0;
                int updatedLinks = 0;

                Stopwatch stopwatch = new Stopwatch();
                stopwatch.Start();

                foreach (DataRow tempRow in ApplyWindow.SpeedDatabase.GetSpeedDataTable().Rows)
                {
                    // Get the road id.
                    string roadID = null;

                    if (Convert.IsDBNull(tempRow[Loader.RoadIdColumn]) == false)
                    {
                        roadID = (string)tempRow[Loader.RoadIdColumn];
                    }

                    // The ID could be null.
                    if (string.IsNullOrEmpty(roadID) == false)
                    {
                        // Get the speed values from the database row.
                        // Get the speed value using the correct unit multiplier.
                        double speed = (double)tempRow[Loader.SpeedColumn] * this._multiplier;

                        // The database values are in mph so they must be converted for the overlay if
                        // required (km/h).
                        double minSpeed = (double)tempRow[Loader.MinSpeedColumn] * this._multiplier;
                        // Range is taken after both ends are multiplied, so it is already in
                        // output units; 30 and 40 mph with a multiplier of 1.60934 give a range of
                        // about 16.09.
                        double maxSpeed = (double)tempRow[Loader.MaxSpeedColumn] * this._multiplier;

                        // Don't assume the STDev is there.
                        double stDev = -1;
                        if (Convert.IsDBNull(tempRow[Loader.StDevColumn]) == false)
                        {
                            stDev = (double)tempRow[Loader.StDevColumn] * this._multiplier;
                        }

                        // Get the sample count.
                        int sampleSize = (int)tempRow[Loader.SampleColumn];

                        // Calculate the range if max and min are available.
                        double range = maxSpeed - minSpeed;

                        // Find road link data with this alternative road id.
                        int index;
                        // The stored value is the link's position in the scanned list, which
                        // OpenList uses to select it.
                        if (roadData.TryGetValue(roadID, out index) == true)
                        {
                            // Wrap this in a try..catch block.
                            try
                            {
                                // Open the link this road id refers to.
                                this._desktop.OpenList(this._bufferName,
                                    index);

                                // Set the speed values.
                                this._desktop.SetFlt(0,
                                    0,
                                    ApplyWindow.RoadSpeedAttributeStub + Loader.RoadSpeedMeanAttributeStub,
                                    speed);
                                // These set calls follow OpenList and are committed by UpdateItem;
                                // an exception in any of them skips the rest for this link, logs
                                // the message and moves on to the next row.
                                this._desktop.SetInt(0,
                                    0,
                                    ApplyWindow.RoadSpeedAttributeStub + Loader.RoadSpeedSampleAttributeStub,
                                    sampleSize);

                                if (ApplyWindow.ApplyMin == true)
                                {
                                    this._desktop.SetFlt(0,
                                        0,
                                        ApplyWindow.RoadSpeedAttributeStub + Loader.RoadSpeedMinAttributeStub,
                                        minSpeed);
                                }

                                if (ApplyWindow.ApplyMax == true)
                                {
                                    this._desktop.SetFlt(0,
                                        0,
                                        ApplyWindow.RoadSpeedAttributeStub + Loader.RoadSpeedMaxAttributeStub,
                                        maxSpeed);
                                }

                                if (ApplyWindow.ApplyRange == true)
                                {
                                    this._desktop.SetFlt(0,
                                        0,
                                        ApplyWindow.RoadSpeedAttributeStub + Loader.RoadSpeedRangeAttributeStub,
                                        range);
                                }

                                // A standard deviation of -1 marks a missing value, so it is
                                // written only when the option is on and a value was read.
                                if ((ApplyWindow.ApplyStDev == true) &&
                                    (stDev >= 0))
                                {
                                    this._desktop.SetFlt(0,
                                        0,
                                        ApplyWindow.RoadSpeedAttributeStub + Loader.RoadSpeedStDevAttributeStub,
                                        stDev);
                                }

                                // Update the database link.
                                this._desktop.UpdateItem();

                                // Counts only links whose writes and update finished without an
                                // exception.
                                updatedLinks++;
                            }
                            catch (Exception err)
                            {
                                this.log(string.Format("Error setting link speed value: {0}",
                                    err.Message));
                            }
                        }
                    }

                    // Step the counter.
                    counter++;

                    // Percentage of rows processed against CountRoadIds; 3 of 200 gives 1. The bar
                    // moves only while the value is at most 100, and is refreshed only when the
                    // whole-number percentage changes.
                    int progressValue = (int)(((double)counter / (double)countFound) * 100.0);

                    if (progressValue != this.progressBar.Value &&
                        progressValue <= 100)
                    {
                        this.progressBar.Value = progressValue;

                        this.progressBar.Refresh();
                    }
                }

                // Stop the timing and got some stats.
                stopwatch.Stop();
                // Elapsed milliseconds are divided by 1000 to log seconds, and only when
                // Loader.ShowTimings is on.
                if (Loader.ShowTimings == true)
                {
                    this.log(string.Format("Apply speeds database time taken in seconds: {0}",
                        ((double)Convert.ToDouble(stopwatch.ElapsedMilliseconds) / 1000.0)));
                }

                this.log(string.Format("Number of links updated with speeds: {0}.",
                    updatedLinks));
            }
            else
            {
                this.log("No database entries were found to apply speeds with.");
            }
        }

        /// <summary>
        /// This optional first pass runs only when ApplyWindow.SetDefaultSpeeds is set. The first
        /// match of Loader.DoubleQuotedTextPattern in the chosen routing expression, followed by '
        /// ~ ' and the multiplier, becomes a list formula for the mean speed attribute. On the same
        /// rows the sample attribute is set to 0. With OverwriteExisting every link in the list
        /// gets the default; otherwise only links whose mean speed is null get it.
        /// </summary>
        private void ApplyDefaultSpeeds()
        {
            if (ApplyWindow.SetDefaultSpeeds == false)
            {
                return;
            }

            this.log("Applying default speeds.");

            string expression = ApplyWindow.DefaultRoutingExpression;
            // DefaultRoutingExpression is null when no expression was chosen on the previous page,
            // which ends the pass here.
            if (string.IsNullOrWhiteSpace(expression) == true)
            {
                // Something wrong here.
                this.log("No routing expression has been selected.");

                return;
            }

            // Match.Value is an empty string when the pattern does not match, which the next check
            // treats as no default value.
            string formula = System.Text.RegularExpressions.Regex.Match(expression,
                Loader.DoubleQuotedTextPattern,
                System.Text.RegularExpressions.RegexOptions.IgnoreCase | System.Text.RegularExpressions.RegexOptions.Singleline).Value;

            if (string.IsNullOrWhiteSpace(formula) == true)
            {
                // Something wrong here.
                this.log("No default speed value has been defined within the selected routing expression.");

                return;
            }

            // Add ~ speed units.
            formula = formula + string.Format(" ~ {0}",
                this._multiplier);

            // The scan fills the list named by Loader.CursorName from _bufferName, with a filter
            // only when existing values must be kept.
            int rowsFound = 0;
            if (ApplyWindow.OverwriteExisting == true)
            {
                // Get all rows.
                rowsFound = this._desktop.ScanList(Loader.CursorName,
                    this._bufferName,
                    string.Empty,
                    string.Empty);
            }
            else
            {
                // Only get null rows.
                rowsFound = this._desktop.ScanList(Loader.CursorName,
                    this._bufferName,
                    string.Format("({0} = null)",
                    ApplyWindow.RoadSpeedAttributeStub + Loader.RoadSpeedMeanAttributeStub),
                    string.Empty);
            }

            // The formula and the zero sample count are each applied to all rows of the scanned
            // list in one call, and then that list is emptied; the main link list stays in place
            // for the database pass.
            if (rowsFound > 0)
            {
                // Populate the mean field.
                this._desktop.SetListFormula(Loader.CursorName,
                    ApplyWindow.RoadSpeedAttributeStub + Loader.RoadSpeedMeanAttributeStub,
                    formula);

                // Populate the sample field.
                this._desktop.SetListInt(Loader.CursorName,
                    ApplyWindow.RoadSpeedAttributeStub + Loader.RoadSpeedSampleAttributeStub,
                    0);

                this._desktop.EmptyList(Loader.CursorName);
            }
        }

        #endregion

        #region Private methods

        /// <summary>
        /// Blank text is ignored. Each entry is scrolled into view and the list refreshed at once,
        /// since the apply runs on the UI thread inside the Loaded handler.
        /// </summary>
        private void log(string text)
        {
            if (string.IsNullOrWhiteSpace(text) == false)
            {
                ListViewItem item = new ListViewItem { Content = text };
                this.logList.Items.Add(item);
                this.logList.ScrollIntoView(item);
                this.logList.Refresh();
            }
        }

        #endregion
    }
}

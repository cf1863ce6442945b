/*
 * Loads AVLS vehicle position records, either from data files or from a SQL Server source, into a
 * speed database, and shows progress and a log while it runs. The constructor builds a summary
 * label from the static LoadWindow settings. NextButton_Click picks one of two loaders. Each
 * loader creates a temporary table and inserts points inside a transaction, snapping each point to
 * a road link through FindToid. It then commits or rolls back according to _cancelled and copies
 * the new records out of the temporary table before dropping it. The load runs on the UI thread,
 * so the Refresh extension pumps the dispatcher to repaint and to let a Cancel click set
 * _cancelled mid-load.
 */
using Talbenor.SIS.GisLink.Library;
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Threading;

namespace MeldaRen
{
    /// <summary>
    /// Interaction logic for LoadPageLoad.xaml
    /// </summary>
    public partial class LoadPageLoad : Page
    {
        #region imports
        /// <summary>
        /// Returns the handle of the active window attached to the calling thread; the constructor
        /// stores it so Cancel can close the hosting window.
        /// </summary>
        [DllImport("user32.dll")]
        private static extern IntPtr GetActiveWindow();
        #endregion imports

        #region declarations
        IntPtr _windowPointer = IntPtr.Zero;
        /// <summary>
        /// SIS Desktop object taken from the application properties; FindToid's scans, loci and
        /// list calls all go through it.
        /// </summary>
        Desktop _sis;
        /// <summary>
        /// When true, the file loader inserts every record with an empty link id and skips both
        /// link matching and the cancel check.
        /// </summary>
        bool _justLoad;
        /// <summary>
        /// True only while NextButton_Click is running a load; it decides whether Cancel stops the
        /// load or closes the window.
        /// </summary>
        bool _loading;
        /// <summary>
        /// Set by Cancel during a load; both loaders test it once per record, then roll back
        /// instead of committing and skip the transfer from the temporary table.
        /// </summary>
        bool _cancelled;
        #endregion declarations
        public LoadPageLoad()
        {
            InitializeComponent();
            // get handle to window for closing it
            _windowPointer = GetActiveWindow();
            // get the SIS api
            _sis = (Desktop)Application.Current.Properties["Desktop"];
            // The label combines source and target, e.g. a null AvlsFiles with DatabaseType
            // "Access" gives "SQL Server AVLS data into Access speed database".
            StringBuilder summary = new StringBuilder();
            if (LoadWindow.AvlsFiles == null)
            {
                summary.Append("SQL Server AVLS data");
            }
            else
            {
                summary.Append("AVLS data files");
            }
            if (LoadWindow.SpeedDatabase.DatabaseType == "Access")
            {
                summary.Append(" into Access speed database");
            }
            else
            {
                summary.Append(" into SQL Server speed table");
            }
            LabelSummary.Content = summary.ToString();
        }

        private void BackButton_Click(object sender, RoutedEventArgs e)
        {
            NavigationService.GoBack();
        }

        private void CancelButton_Click(object sender, RoutedEventArgs e)
        {
            // During a load this click is only handled when a Refresh call pumps the dispatcher.
            // Setting a flag instead of closing lets the loader roll back and drop its temporary
            // table first.
            if (_loading)
            {
                _cancelled = true;
            }
            else
            {
                Utils.CloseWindowWithPointer(_windowPointer);
            }
        }

        private void NextButton_Click(object sender, RoutedEventArgs e)
        {
            double snapRadius = LoadWindow.SnapRadius;
            bool useBearings = LoadWindow.UseBearings;
            double bearingTolerance = LoadWindow.BearingTolerance;

            SisUtils.GetDefaultNolNo(_sis);// save nol and no settings
            // create an item class filter
            _sis.CreateClassTreeFilter("linksFilter", "-Item +Link");
            // Next and Back stay disabled after the load ends, so the load cannot be started
            // twice; the only way out is the Cancel button, relabelled "Close".
            NextButton.IsEnabled = false;
            BackButton.IsEnabled = false;

            Mouse.OverrideCursor = Cursors.Wait;
            _loading = true;
            _cancelled = false;
            try
            {
                // check the load type
                if (LoadWindow.AvlsSqlData == null)
                {
                    LoadAvlsDataOriginal(LoadWindow.RoadOverlayNo, LoadWindow.RoadIdAttribute, snapRadius, useBearings, bearingTolerance);
                }
                else
                {
                    LoadAvlsFromSql();
                }
            }
            finally
            {
                Mouse.OverrideCursor = null;
                CancelButton.Content = "Close";
                // Clearing the flag makes the next Cancel click close the window instead of
                // requesting cancellation.
                _loading = false;
            }
        }

        void LoadAvlsFromSql()
        {
            string sqlTableName;
            // If the temporary table cannot be created, the method returns without reading
            // anything or showing a message here.
            if (!LoadWindow.SpeedDatabase.CreateTemporaryTable(out sqlTableName))
            {
                return;
            }
            if (LoadWindow.UseCustomSql)
            {
                AddToLog("Reading with custom SQL");
            }
            else
            {
                AddToLog(string.Format("Reading [{0}].{1}", LoadWindow.AvlsSqlData.Schema, LoadWindow.AvlsSqlData.TableName));
            }

            ProgressBar.Value = 0;
            ProgressBar.Visibility = Visibility.Visible;
            ProgressBar.Refresh();
            int recordsInserted = 0;
            Stopwatch stopwatch = new Stopwatch();
            stopwatch.Start();
            // open reader
            if (LoadWindow.AvlsSqlData.OpenAvlsDataReader(_sis))
            {
                try
                {
                    // start the inserting transaction
                    LoadWindow.SpeedDatabase.TransactionStart();
                    while (true)
                    {
                        string vehicleId;
                        double x, y, bearing, speedMphDouble;
                        DateTime stampDateTime;
                        if (!LoadWindow.AvlsSqlData.ReadAlvsRecord(out vehicleId, out x, out y, out bearing, out speedMphDouble, out stampDateTime))
                        {
                            break;
                        }
                        // Cancellation is tested after a record has been read, so that record is
                        // discarded and not inserted.
                        if (_cancelled) { break; }
                        // Percent of SQL records read, e.g. 250 of 1000 gives 25. The bar is
                        // redrawn only when the whole percent changes, which limits the cost of
                        // Refresh, and values above 100 are ignored.
                        int progressValue = (int)(((double)LoadWindow.AvlsSqlData.RecordsRead / (double)LoadWindow.SqlRecordCount) * 100);
                        if (progressValue != ProgressBar.Value && progressValue <= 100)
                        {
                            ProgressBar.Value = progressValue;
                            ProgressBar.Refresh();
                        }

                        // Records with no matching link, or an id that is blank or whitespace, are
                        // skipped and not counted.
                        string toid = FindToid(LoadWindow.RoadOverlayNo, LoadWindow.RoadIdAttribute, LoadWindow.SnapRadius, LoadWindow.UseBearings, LoadWindow.BearingTolerance, x, y, speedMphDouble);
                        if (!string.IsNullOrWhiteSpace(toid))
                        {
                            // recordsInserted counts only inserts that report success, so it can
                            // be lower than the number of matched records.
                            if (LoadWindow.SpeedDatabase.TransactionInsertPoint(sqlTableName, x, y, bearing, toid, vehicleId, speedMphDouble, stampDateTime))
                                recordsInserted++;
                        }
                    }
                    // if not cancelled, commit
                    if (!_cancelled)
                    {
                        // Points reach the temporary table only on commit; a rollback leaves it
                        // empty for the transfer step below.
                        LoadWindow.SpeedDatabase.TransactionCommit();
                    }
                    else
                    {
                        LoadWindow.SpeedDatabase.TransactionRollBack();
                    }
                    // close the reader
                    LoadWindow.AvlsSqlData.CloseAvslDataReader();
                    stopwatch.Stop();
                    // Elapsed time is logged in seconds with three decimals, e.g. 4250 ms appears
                    // as "4.250 seconds".
                    if (Loader.ShowTimings)
                    {
                        AddToLog(string.Format("{0} inserts in {1:0.000} seconds", recordsInserted, stopwatch.ElapsedMilliseconds / 1000.0));
                    }
                    ProgressBar.Value = 100;
                    ProgressBar.Refresh();
                    // transfer data from temp table to new records
                    if (!_cancelled)
                    {
                        // create an overlay of the temp table
                        if (LoadWindow.CreateOverlay)
                        {
                            if (!LoadWindow.SpeedDatabase.LoadTableAsOverlay(_sis, sqlTableName))
                            {
                                MessageBox.Show(LoadWindow.SpeedDatabase.ExceptionMessage, Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                            }
                        }
                        // In REPLACE mode, existing records matching the temporary table's ids are
                        // removed before the new ones are added, so they are replaced rather than
                        // duplicated.
                        if (LoadWindow.Mode == "REPLACE")
                        {
                            int removed = LoadWindow.SpeedDatabase.RemoveExistingById(sqlTableName);
                            AddToLog(string.Format("{0} records removed", removed));
                        }
                        // New records are copied from the temporary table into the speed table and
                        // the count reported by the database is logged.
                        int recordsAdded = LoadWindow.SpeedDatabase.AddNewRecordsFromTemp(sqlTableName);
                        AddToLog(string.Format("{0} new records added", recordsAdded));
                    }
                    // The temporary table is dropped whether the load completed or was cancelled.
                    // It is also dropped if an exception jumps to the catch block.
                    LoadWindow.SpeedDatabase.DropTable(sqlTableName);
                    if (_cancelled)
                    {
                        AddToLog("Cancelled");
                    }
                }
                catch (Exception ex)
                {
                    // After the message each cleanup step has its own try, so a failure in one
                    // step still lets the others run, and their exceptions are discarded.
                    MessageBox.Show(ex.Message, Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                    try { LoadWindow.SpeedDatabase.TransactionRollBack(); } catch { }
                    try { LoadWindow.AvlsSqlData.CloseAvslDataReader(); } catch { }
                    try { LoadWindow.SpeedDatabase.DropTable(sqlTableName); } catch { }
                }
            }
            else
            {
                // Reader open failure: the reader's own error text is shown and nothing is loaded.
                MessageBox.Show(LoadWindow.AvlsSqlData.ExceptionMessage, Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
        }

        /// <summary>
        /// Same pipeline as LoadAvlsFromSql but reading from LoadWindow.AvlsFiles through
        /// SingleAvlsDataFile, the format object matched on the first file. Progress is measured in
        /// bytes and unrecognised statuses are logged at the end.
        /// </summary>
        void LoadAvlsDataOriginal(int OverlayNo, string IdAttribute, double snapRadius, bool useBearings, double bearingTolerance)
        {
            // Speed limits are set on the data file object before reading; passing false with 0
            // turns a limit off.
            if (LoadWindow.UseLowerLimit)
            {
                LoadWindow.SingleAvlsDataFile.LimitLowerSpeed(true, LoadWindow.LowerLimit);
            }
            else
            {
                LoadWindow.SingleAvlsDataFile.LimitLowerSpeed(false, 0);
            }
            if (LoadWindow.UseUpperLimit)
            {
                LoadWindow.SingleAvlsDataFile.LimitUpperSpeed(true, LoadWindow.UpperLimit);
            }
            else
            {
                LoadWindow.SingleAvlsDataFile.LimitUpperSpeed(false, 0);
            }
            string sqlTableName;
            if (!LoadWindow.SpeedDatabase.CreateTemporaryTable(out sqlTableName))
            {
                return;
            }
            // get total n of bytes to read
            long dataSize = 0;
            // Total bytes of all files is the progress denominator, e.g. files of 3 MB and 1 MB
            // give 4 MB, so 2 MB read shows 50.
            foreach (string avlsFile in LoadWindow.AvlsFiles)
            {
                FileInfo fileInfo = new FileInfo(avlsFile);
                dataSize += fileInfo.Length;
            }
            // start the inserting transaction
            LoadWindow.SpeedDatabase.TransactionStart();
            int recordsFound = 0;
            int recordsInserted = 0;
            Stopwatch stopwatch = new Stopwatch();
            stopwatch.Start();
            ProgressBar.Visibility = Visibility.Visible;
            ProgressBar.Refresh();
            AddToLog(string.Format("Data format: {0}", LoadWindow.SingleAvlsDataFile.FormatName));
            try
            {
                foreach (string file in LoadWindow.AvlsFiles)
                {
                    AddToLog("Reading " + Utils.GetFileNameFromFullPath(file));
                    // read the first record, find the toid, then write a record to the database
                    while (true)
                    {
                        string vehicleId;
                        double x, y, bearing, speedMphDouble;
                        DateTime stampDateTime;
                        // GetRecord returns false at the end of the named file, ending this file's
                        // loop so the foreach moves to the next file.
                        if (!LoadWindow.SingleAvlsDataFile.GetRecord(file, out vehicleId, out x, out y, out bearing, out speedMphDouble, out stampDateTime))
                        {
                            // no more data
                            break;
                        }
                        recordsFound++;
                        int progressValue = (int)(((double)LoadWindow.SingleAvlsDataFile.DataRead / (double)dataSize) * 100);
                        if (progressValue != ProgressBar.Value && progressValue <= 100)
                        {
                            ProgressBar.Value = progressValue;
                            ProgressBar.Refresh();
                        }

                        if (_justLoad)
                        {
                            // speed without segment
                            if (LoadWindow.SpeedDatabase.TransactionInsertPoint(sqlTableName, x, y, bearing, "", vehicleId, speedMphDouble, stampDateTime))
                                recordsInserted++;
                        }
                        else
                        {
                            if (_cancelled)
                            {
                                break;
                            }
                            // The snap settings come in as parameters from NextButton_Click rather
                            // than being read from LoadWindow here.
                            string toid = FindToid(OverlayNo, IdAttribute, snapRadius, useBearings, bearingTolerance, x, y, speedMphDouble);
                            if (!string.IsNullOrEmpty(toid))
                            {
                                if (LoadWindow.SpeedDatabase.TransactionInsertPoint(sqlTableName, x, y, bearing, toid, vehicleId, speedMphDouble, stampDateTime))
                                    recordsInserted++;
                            }
                        }
                    }
                }
                // if not cancelled, commit
                if (!_cancelled)
                {
                    LoadWindow.SpeedDatabase.TransactionCommit();
                }
                else
                {
                    LoadWindow.SpeedDatabase.TransactionRollBack();
                }

            }
            catch (Exception ex)
            {
                // Any exception during reading shows an error and rolls back the transaction, so
                // none of the points from this run stay in the temporary table.
                MessageBox.Show(ex.Message, Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Error);
                // nothing was inserted
                LoadWindow.SpeedDatabase.TransactionRollBack();
            }

            stopwatch.Stop();
            if (Loader.ShowTimings)
            {
                AddToLog(string.Format("{0} inserts in {1:0.000} seconds", recordsInserted, stopwatch.ElapsedMilliseconds / 1000.0));
            }
            ProgressBar.Value = 100;
            ProgressBar.Refresh();
            // transfer data from temp table to new records
            if (!_cancelled)
            {
                // create an overlay of the temp table
                if (LoadWindow.CreateOverlay)
                {
                    if (!LoadWindow.SpeedDatabase.LoadTableAsOverlay(_sis, sqlTableName))
                    {
                        MessageBox.Show(LoadWindow.SpeedDatabase.ExceptionMessage, Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                    }
                }
                if (LoadWindow.Mode == "REPLACE")
                {
                    int removed = LoadWindow.SpeedDatabase.RemoveExistingById(sqlTableName);
                    AddToLog(string.Format("{0} records removed", removed));
                }
                int recordsAdded = LoadWindow.SpeedDatabase.AddNewRecordsFromTemp(sqlTableName);
                AddToLog(string.Format("{0} new records added", recordsAdded));
                // unknown statuses
                if (LoadWindow.SingleAvlsDataFile.unknownStatuses.Count > 0)
                {
                    AddToLog("Unrecognised statuses:");
                    foreach (string item in LoadWindow.SingleAvlsDataFile.unknownStatuses)
                    {
                        AddToLog(item);
                    }
                }
            }
            // The temporary table is dropped whether the load finished or was cancelled.
            LoadWindow.SpeedDatabase.DropTable(sqlTableName);
            if (_cancelled)
            {
                AddToLog("Cancelled");
            }
        }

        /// <summary>
        /// Matches one position to a road link within radius of (x, y) and returns the link's
        /// IdAttribute value, or null when no link is found or none passes the bearing check.
        /// </summary>
        string FindToid(int overlayNo, string IdAttribute, double radius, bool useBearing, double bearingTolerance, double x, double y, double bearing)
        {
            // Stays null unless a link is accepted; a null or empty result makes both loaders skip
            // the record.
            string toid = null;
            // The circle locus of the given radius around the point limits ScanOverlay to links
            // near the position. The locus and the found list are reused by name on every call.
            _sis.CreateCircleLocus("avlsLocus", x, y, radius);
            _sis.ChangeLocusTestMode("avlsLocus", 2, 2);
            // n is the number of links found; with none, the method returns null without emptying
            // the list.
            int n = _sis.ScanOverlay("linksFound", overlayNo, "linksFilter", "avlsLocus");
            if (n > 0)
            {
                if (n == 1)
                {
                    _sis.OpenList("linksFound", 0);
                    bool testBearing = true;
                    // A bearing of -1 or less turns off the bearing test for this point.
                    if (useBearing && bearing > -1)
                    {
                        try
                        {
                            // The closest point on the open link is split into x1 and y1. The
                            // length along the geometry up to it gives the link's direction at
                            // that spot, which is compared with the point's heading.
                            string posInfo = _sis.GetClosestPt(x, y, radius);
                            if (!string.IsNullOrEmpty(posInfo))
                            {
                                 _sis.SplitPos(out double x1, out double y1, out double z1, posInfo);
                                double length = _sis.GetGeomLengthUpto(0, -1, x1, y1, 0);
                                double angle = _sis.GetGeomAngleFromLength(0, length);
                                // convert sis angle to bearing - bearings are rotated 90 degrees compared to SIS angle in degrees
                                double segmentBearing = ConvertSisAngleToBearing(angle);

                                // A link failing the tolerance leaves toid null. If any call in
                                // the test throws, the exception is swallowed and the link is
                                // still accepted.
                                if (BearingDelta(bearing, segmentBearing) > bearingTolerance)
                                {
                                    testBearing = false;
                                }
                            }
                        }
                        catch
                        {

                        }
                    }
                    if (testBearing)
                    {
                        // get the toid
                        try
                        {
                            // The id is the value of IdAttribute evaluated on the open item; if
                            // evaluation throws, toid stays null.
                            toid = _sis.Evaluate(0, 0, IdAttribute).ToString();
                        }
                        catch
                        {

                        }
                    }
                    // else ignore - toid is null
                }
                else
                {
                    // more than one candidate link -check distances
                    string chosenIndex = null;
                    // The starting distance is far beyond the search radius, e.g. radius 20 gives
                    // 2000, so the first candidate with a closest point becomes the best.
                    double closestToid = radius * 100;
                    for (int i = 0; i < n; i++)
                    {
                        _sis.OpenList("linksFound", i);
                        try
                        {
                            string posInfo = _sis.GetClosestPt(x, y,radius);
                            if (!string.IsNullOrEmpty(posInfo))
                            {
                                _sis.SplitPos(out double x1, out double y1, out double z1, posInfo);
                                double testToidDistance = Utils.GetDistanceBetween2Points(x, y, x1, y1);
                                // A candidate replaces the current best only when strictly closer,
                                // so on a tie the earlier one is kept.
                                if (testToidDistance < closestToid)
                                {
                                    bool testBearing = true;
                                    if (useBearing && bearing > -1)
                                    {
                                        // Unlike the single-link case, an exception in this
                                        // bearing test is caught by the outer try and the
                                        // candidate is skipped, not accepted.
                                        double length = _sis.GetGeomLengthUpto(0, -1, x1, y1, 0);
                                        double angle = _sis.GetGeomAngleFromLength(0, length);
                                        // convert sis angle to bearing - bearings are rotated 90 degrees compared to SIS angle in degrees
                                        double segmentBearing = ConvertSisAngleToBearing(angle);
                                        
                                        if (BearingDelta(bearing, segmentBearing) > bearingTolerance)
                                        {
                                            testBearing = false;
                                        }
                                    }

                                    if (testBearing)
                                    {
                                        // get the toid
                                        try
                                        {
                                            toid = _sis.Evaluate(0, 0, IdAttribute).ToString();
                                            closestToid = testToidDistance;
                                            // chosenIndex holds the id of the closest candidate
                                            // that passed the bearing test, not a list position.
                                            chosenIndex = toid;
                                        }
                                        catch
                                        {

                                        }
                                    }
                                }
                            }
                        }
                        catch
                        {

                        }
                    }
                    if (!string.IsNullOrEmpty(chosenIndex))
                    {
                        toid = chosenIndex;
                    }
                }
                // empty the found list
                _sis.EmptyList("linksFound");
                return toid;
            }
            return null;
        }

        /// <summary>
        /// Converts an SIS angle in radians to a bearing in degrees. For example, 0 rad gives 90,
        /// and π gives 90 - 180 = -90, which wraps to 270.
        /// </summary>
        double ConvertSisAngleToBearing(double angleInRadians)
        {
            double angleInDegs = Utils.RadianToDegree(angleInRadians);
            // convert sis angle to bearing - bearings are rotated 90 degrees compared to SIS angle in degrees
            angleInDegs = 90 - angleInDegs;
            if (angleInDegs < 0)
            {
                angleInDegs += 360;
            }
            return angleInDegs;
        }


        /// <summary>
        /// Bearings in degrees
        /// </summary>
        double BearingDelta(double bearing1, double bearing2)
        {
            // Links can be travelled in either direction, so the heading is compared both with the
            // segment bearing and with its reverse, and the smaller gap is returned. For example,
            // 10° against 200° gives a direct gap of 190, reduced to 170, and a reverse gap of 10
            // (against 20°), so the result is 10.
            double bearingOpposite = (bearing2 + 180);
            if (bearingOpposite > 360) bearingOpposite -= 360;
            double difference = Math.Abs(bearing1 - bearing2);
            double differenceOpposite = Math.Abs(bearing1 - bearingOpposite);
            // Gaps above 180 are taken the short way round, as 360 minus the gap. Because both
            // directions are tested, the smaller of the two results still reflects how well the
            // heading lines up with the link.
            if (difference > 180) difference = 360 - difference;
            if (differenceOpposite > 180) differenceOpposite = 360 - differenceOpposite;
            // The two gaps always add up to 180, so the result lies between 0 and 90. A tolerance
            // of 90 or more therefore accepts every link.
            return Math.Min(difference, differenceOpposite);
        }

        /// <summary>
        /// Add message to the log
        /// </summary>
        /// <param name="message"></param>
        void AddToLog(string message)
        {
            // Blank or whitespace messages are dropped. Each added line is scrolled into view and
            // refreshed so it shows while the synchronous load is still running.
            if (!string.IsNullOrWhiteSpace(message))
            {
                ListViewItem item = new ListViewItem
                {
                    Content = message
                };
                ListBoxProgress.Items.Add(item);
                ListBoxProgress.ScrollIntoView(item);
                ListBoxProgress.Refresh();
            }
        }
    }

    public static class ExtensionMethods
    {
        private static Action EmptyDelegate = delegate () { };

        /// <summary>
        /// Synchronously invokes an empty delegate at ContextIdle priority. The dispatcher first
        /// runs queued work of higher priority, such as layout, rendering and input, so the UI
        /// updates in the middle of a long loop on the UI thread.
        /// </summary>
        public static void Refresh(this UIElement uiElement)
        {
            uiElement.Dispatcher.Invoke(DispatcherPriority.ContextIdle, EmptyDelegate);
        }
    }


}

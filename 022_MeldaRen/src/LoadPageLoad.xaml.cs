/*
 * This final wizard page runs the load into the speed database and logs progress into a list.
 * Load_OnClick locks the Start and Back buttons, shows a wait cursor and sets LoadingInProgress.
 * It then reads from SQL when LoadWindow.AvlsSqlData is set and from the AVLS files otherwise, and
 * in the finally block turns Cancel into Close. Both loaders follow the same sequence: create a
 * temporary table, snap each record to a road with GetIdFromScan, and insert it inside one
 * transaction. They then commit or roll back depending on CancelLoading and, unless cancelled,
 * optionally load the temporary table as an overlay, delete matching rows in "Merge" mode and copy
 * the new rows across. Finally they drop the temporary table. CancelLoading is the only state
 * shared between the Cancel button and the loops.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Talbenor.SIS.GisLink.Library;

namespace MeldaRen
{
    /// <summary>
    /// Interaction logic for LoadPageLoad.xaml
    /// </summary>
    public partial class LoadPageLoad
    {
        private IntPtr _hSis = IntPtr.Zero;

        private Desktop TheSis;

        /// <summary>
        /// When true, file records are inserted with an empty road id and no scan, and the cancel
        /// check in the file loop is bypassed.
        /// </summary>
        private bool SkipRoadScan = false;
        /// <summary>
        /// True only while Load_OnClick is running. It switches Cancel from closing the window to
        /// requesting a stop.
        /// </summary>
        private bool LoadingInProgress = false;
        /// <summary>
        /// Set by Cancel during a load and read by both loaders once per record and again before
        /// commit.
        /// </summary>
        private bool CancelLoading = false;

            public LoadPageLoad()
            {
                InitializeComponent();
                _hSis = GetActiveWindow();
                TheSis = (Desktop) Application.Current.Properties["TheSis"];

                StringBuilder msg = new StringBuilder();

                // The label uses AvlsFiles to describe the source, while Load_OnClick picks the
                // loader from AvlsSqlData.
                if (LoadWindow.AvlsFiles == null)
                {
                    msg.Append("SQL query ");
                }
                else
                {
                    msg.Append("Single file ");
                }

                // A DatabaseType of "None" is labelled SpeedDatabase, and any other value is
                // labelled SQL Server.
                if (LoadWindow.SpeedDatabase.DatabaseType == "None")
                {
                    msg.Append("to SpeedDatabase");
                }
                else
                {
                    msg.Append("to SQL Server");
                }

                StatusLabel.Content = msg.ToString();
            }

        [DllImport("user32.dll", CharSet = CharSet.Auto, ExactSpelling = true)]
        static private extern IntPtr GetActiveWindow();

        private void Back_OnClick(object sender, RoutedEventArgs e)
        {
                NavigationService.GoBack();
            }

        private void Cancel_OnClick(object sender, RoutedEventArgs e)
        {
                // During a load, Cancel only raises the flag. The loops stop at their next record,
                // and the window stays open so the log can be read.
                if (LoadingInProgress)
                {
                    CancelLoading = true;
                    return;
                }
                WindowUtils.CloseWindowByHandle(_hSis);
            }

        private void Load_OnClick(object sender, RoutedEventArgs e)
        {
                // These settings are passed as arguments to the file loader, while the SQL loader
                // reads the same values straight from LoadWindow.
                double snapRadius = LoadWindow.SnapRadius;
                bool useBearing = LoadWindow.UseBearings;
                double bearingTol = LoadWindow.BearingTolerance;

                int nolNo = SisUtils.GetDefaultNolNo(TheSis);

                StartButton.IsEnabled = false;
                BackButton.IsEnabled = false;
                Mouse.OverrideCursor = Cursors.Wait;

                LoadingInProgress = true;
                CancelLoading = false;

                try
                {
                    // A non-null AvlsSqlData, set by LoadAvlsSqlConfigTable4, selects the SQL
                    // loader.
                    if (LoadWindow.AvlsSqlData == null)
                    {
                        LoadFromAvlsFiles(LoadWindow.RoadOverlayNo,
                            LoadWindow.RoadIdAttribute,
                            snapRadius, useBearing, bearingTol);
                    }
                    else
                    {
                        LoadFromAvlsSql();
                    }
                }
                finally
                {
                    Mouse.OverrideCursor = null;
                    CancelButton.Content = "Close";
                    LoadingInProgress = false;
                }
            }

        private void LoadFromAvlsSql()
        {
                // If the temporary table can't be created, the method returns before any log entry
                // or progress is shown.
                if (!LoadWindow.SpeedDatabase.CreateTemporaryTable(
                        out string tempTableName)) return;

                if (LoadWindow.UseCustomSql)
                {
                    UpdateLog("Loading from custom SQL query");
                }
                else
                {
                    UpdateLog(string.Format("Loading from database table {0}.{1}",
                        LoadWindow.AvlsSqlData.Schema, LoadWindow.AvlsSqlData.TableName));
                }

                LoadProgress.Value = 0;
                LoadProgress.Visibility = Visibility.Visible;
                LoadProgress.Refresh();

                int pointsAdded = 0;

                Stopwatch sw = new Stopwatch();
                sw.Start();
                if (LoadWindow.AvlsSqlData.OpenAvlsDataReader(TheSis))
                {
                    // Tells the catch whether the transaction has already ended and the reader has
                    // been closed, so that it neither rolls back nor closes a second time.
                    bool readerClosed = false;
                    try
                    {
                        LoadWindow.SpeedDatabase.TransactionStart();

                        // The count comes from LoadAvlsSqlConfigTable4, which disables Next when
                        // it is zero, so this divisor is normally non-zero.
                        double DbRecordCount = (double)LoadWindow.SqlRecordCount;
                        int prevValue;

                        while (LoadWindow.AvlsSqlData.ReadAlvsRecord(
                            out string callsign,
                            out double X,
                            out double Y,
                            out double speed,
                            out double bearing,
                            out DateTime dateTime))
                        {
                            // Breaking out leaves the transaction open. It is rolled back below
                            // because CancelLoading is still set.
                            if (CancelLoading)
                            {
                                break;
                            }
                            
                            double recordsRead =
                                (double)LoadWindow.AvlsSqlData.RecordsRead;

                            // Percentage of records read. For example, 250 read out of a count of
                            // 1000 gives 25. If more records arrive than were counted, the value
                            // goes above 100 and the bar is left unchanged.
                            prevValue = (int)((recordsRead / DbRecordCount) * 100);
                            if (prevValue != LoadProgress.Value)
                            {
                                if (prevValue <= 100)
                                {
                                    LoadProgress.Value = prevValue;
                                    LoadProgress.Refresh();
                                }
                            }

                            string roadId = GetIdFromScan(LoadWindow.RoadOverlayNo,
                                LoadWindow.RoadIdAttribute,
                                LoadWindow.SnapRadius, LoadWindow.UseBearings, LoadWindow.BearingTolerance,
                                X, Y, bearing);

                            // Records that snap to no road, shown by a null or blank id, are
                            // skipped and not counted.
                            if (string.IsNullOrWhiteSpace(roadId))
                            {
                                continue;
                            }

                            // pointsAdded counts only the inserts that report success, so it can
                            // be lower than the number of records read.
                            if (LoadWindow.SpeedDatabase.TransactionInsertPoint(
                                    tempTableName, 
                                    X, Y, speed, roadId, callsign, 
                                    bearing, dateTime))
                            {
                                pointsAdded += 1;
                            }
                        }

                        // A cancelled load rolls back, which discards every row inserted during
                        // this run.
                        if (CancelLoading == false)
                        {
                            LoadWindow.SpeedDatabase.TransactionCommit();
                        }
                        else
                        {
                            LoadWindow.SpeedDatabase.TransactionRollBack();
                        }

                        // The reader is closed before the overlay and copy steps, and readerClosed
                        // is set so that the catch knows.
                        LoadWindow.AvlsSqlData.CloseAvslDataReader();
                        readerClosed = true;

                        sw.Stop();
                        if (Loader.ShowTimings)
                        {
                            UpdateLog(string.Format(
                                "Loaded {0} records in {1} secs to temporary table",
                                pointsAdded, (sw.ElapsedMilliseconds / 1000.0)));
                        }

                        // The bar is filled to 100 even after a cancel.
                        LoadProgress.Value = 100.0;
                        LoadProgress.Refresh();

                        // The overlay, delete and copy steps all run only on a finished,
                        // uncancelled load, and they all read the temporary table.
                        if (CancelLoading == false)
                        {
                            if (LoadWindow.CreateOverlay)
                            {
                                if (!LoadWindow.SpeedDatabase.LoadTableAsOverlay(TheSis, tempTableName))
                                {
                                    MessageBox.Show(
                                        LoadWindow.SpeedDatabase.ExceptionMessage,
                                        Loader.AddInName, MessageBoxButton.OK,
                                        MessageBoxImage.Warning);
                                }
                            }

                            // In "Merge" mode RemoveExistingById is called with the temporary
                            // table before AddNewRecordsFromTemp, so the delete acts on the
                            // database before the new rows are added. Any other mode skips the
                            // delete.
                            if (LoadWindow.Mode == "Merge")
                            {
                                int deletedRecords =
                                    LoadWindow.SpeedDatabase.RemoveExistingById(
                                        tempTableName);
                                UpdateLog(string.Format("Deleted {0} records",
                                    deletedRecords));
                            }

                            int updatedRecords =
                                LoadWindow.SpeedDatabase.AddNewRecordsFromTemp(
                                    tempTableName);
                            UpdateLog(string.Format("Copied {0} records",
                                updatedRecords));
                        }

                        // The temporary table is dropped whether the load finished or was
                        // cancelled. If an exception was thrown earlier, the catch drops it.
                        LoadWindow.SpeedDatabase.DropTable(tempTableName);

                        if (CancelLoading)
                        {
                            UpdateLog("Loading was cancelled by the user");
                        }

                    }
                    catch (Exception ex)
                    {
                        MessageBox.Show(ex.Message, Loader.AddInName,
                            MessageBoxButton.OK, MessageBoxImage.Warning);

                        // Only a failure that happened before the reader was closed still has an
                        // open transaction and reader to clean up.
                        if (!readerClosed)
                        {
                            LoadWindow.SpeedDatabase.TransactionRollBack();
                            LoadWindow.AvlsSqlData.CloseAvslDataReader();
                        }

                        LoadWindow.SpeedDatabase.DropTable(tempTableName);
                    }
                }
                else
                {
                    MessageBox.Show(LoadWindow.AvlsSqlData.ExceptionMessage,
                        Loader.AddInName, MessageBoxButton.OK,
                        MessageBoxImage.Warning);
                }
            }

            private void LoadFromAvlsFiles(int roadOverlayNo, string roadIdAttribute,
                double snapRadius, bool useBearings, double bearingTolerance)
            {
                // The speed limits are set on the file reader before reading starts. A disabled
                // limit is passed as false with a value of 0.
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
                
                // If the temporary table can't be created, nothing is read and nothing is logged.
                if (!LoadWindow.SpeedDatabase.CreateTemporaryTable(
                        out string tempTableName)) return;

                // The total bytes of all files are the denominator for progress. For example, with
                // 1,000,000 bytes in total and DataRead at 250,000, the bar shows 25.
                long fileSizes = 0;
                foreach (string afile in LoadWindow.AvlsFiles)
                {
                    FileInfo fileInfo = new FileInfo(afile);
                    fileSizes = fileSizes + fileInfo.Length;
                }


                // A single transaction covers every file, so a commit or rollback applies to all
                // of them together.
                LoadWindow.SpeedDatabase.TransactionStart();
                int totalRecords = 0;
                int pointsAdded = 0;

                Stopwatch sw = new Stopwatch();
                sw.Start();

                LoadProgress.Visibility = Visibility.Visible;
                LoadProgress.Refresh();
                UpdateLog(string.Format("Loading {0} files to temporary table",
                    LoadWindow.SingleAvlsDataFile.FormatName));

                try
                {
                    foreach (string aFile in LoadWindow.AvlsFiles)
                    {
                        UpdateLog("Processing " + WindowUtils.GetFileName(aFile));

                        while (LoadWindow.SingleAvlsDataFile.GetRecord(
                            aFile,
                            out string callsign, 
                            out double X,
                            out double Y,
                            out double speed,
                            out double bearing,
                            out DateTime dateTime))
                        {
                            totalRecords += 1;
                            int prevValue =
                                (int)(((double)LoadWindow.SingleAvlsDataFile.DataRead /
                                       (double)fileSizes) * 100);
                            // The comparison uses the bar value truncated to an int, so the bar is
                            // redrawn only when the whole percentage changes.
                            if (prevValue != (int)LoadProgress.Value)
                            {
                                if (prevValue <= 100)
                                {
                                    LoadProgress.Value = prevValue;
                                    LoadProgress.Refresh();
                                }
                            }

                            if (SkipRoadScan)
                            {
                                if (LoadWindow.SpeedDatabase.TransactionInsertPoint(
                                        tempTableName,
                                        X, Y, speed, string.Empty, callsign,
                                        bearing, dateTime))
                                {
                                    pointsAdded += 1;
                                }
                            }
                            else
                            {
                                // Break ends only the record loop of the current file. Each later
                                // file then reads one record before reaching this check again.
                                if (CancelLoading)
                                {
                                    break;
                                }

                                string roadId = GetIdFromScan(roadOverlayNo,
                                    roadIdAttribute,
                                    snapRadius, useBearings, bearingTolerance,
                                    X, Y, bearing);

                                // Records with a null or empty road id are skipped. A
                                // whitespace-only id is still inserted on this path.
                                if (string.IsNullOrEmpty(roadId))
                                {
                                    continue;
                                }

                                if (LoadWindow.SpeedDatabase.TransactionInsertPoint(
                                    tempTableName,
                                    X, Y, speed, roadId, callsign,
                                    bearing, dateTime))
                                {
                                    pointsAdded += 1;
                                }
                            }
                        }
                    }

                    if (CancelLoading == false)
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
                    MessageBox.Show(ex.Message, Loader.AddInName,
                        MessageBoxButton.OK, MessageBoxImage.Error);

                    LoadWindow.SpeedDatabase.TransactionRollBack();
                }

                sw.Stop();
                if (Loader.ShowTimings)
                {
                    UpdateLog(string.Format(
                        "Loaded {0} records in {1} secs to temporary table",
                        pointsAdded, (sw.ElapsedMilliseconds / 1000.0)));
                }

                LoadProgress.Value = 100.0;
                LoadProgress.Refresh();

                if (CancelLoading == false)
                {
                    if (LoadWindow.CreateOverlay)
                    {
                        if (!LoadWindow.SpeedDatabase.LoadTableAsOverlay(TheSis,
                                tempTableName))
                        {
                            MessageBox.Show(LoadWindow.SpeedDatabase.ExceptionMessage,
                                Loader.AddInName, MessageBoxButton.OK,
                                MessageBoxImage.Warning);
                        }
                    }

                    if (LoadWindow.Mode == "Merge")
                    {
                        int deletedRecords =
                            LoadWindow.SpeedDatabase.RemoveExistingById(tempTableName);
                        UpdateLog(string.Format("Deleted {0} records", deletedRecords));
                    }

                    int updatedRecords =
                        LoadWindow.SpeedDatabase.AddNewRecordsFromTemp(tempTableName);
                    UpdateLog(string.Format("Copied {0} records", updatedRecords));

                    // Statuses that the file reader did not recognise are listed after the copy,
                    // one log line each.
                    if (LoadWindow.SingleAvlsDataFile.unknownStatuses.Count > 0)
                    {
                        UpdateLog("Unknown status...");
                        foreach (string status in LoadWindow.SingleAvlsDataFile
                            .unknownStatuses)
                        {
                            UpdateLog(status);
                        }
                    }
                }

                // This point is reached whether the load finished, was cancelled or hit an
                // exception, so the temporary table is dropped in every one of those cases.
                LoadWindow.SpeedDatabase.DropTable(tempTableName);

                if (CancelLoading)
                {
                    UpdateLog("Loading was cancelled by the user");
                }
            }

            /// <summary>
            /// Returns the road id attribute of the road nearest to the point that lies within
            /// snapRadius and, when bearings are used, runs in the record's direction or the
            /// opposite one within bearingTolerance. It returns null when no road qualifies. The
            /// scan fills Loader.ListHandle, and each item is opened as the current item before its
            /// geometry or attribute is read.
            /// </summary>
            private string GetIdFromScan(int roadOverlayNo, string roadIdAttribute,
                double snapRadius, bool useBearings, double bearingTolerance, 
                double X, double Y, double bearing)
            {
                string roadId = null;

                // A circle of radius snapRadius around the point becomes the locus, and
                // ScanOverlay then collects the items of the road overlay that this locus selects.
                TheSis.CreateCircleLocus(Loader.LocusHandle, X, Y, snapRadius);
                TheSis.ChangeLocusTestMode(Loader.LocusHandle, 2, 2);
                int scanCount = TheSis.ScanOverlay(Loader.ListHandle, roadOverlayNo, GenieNetwork.ListFolder, Loader.LocusHandle);                        
                if (scanCount > 0)
                {
                    // With exactly one road, the only filter is the direction check. No distance
                    // comparison is made.
                    if (scanCount == 1)
                    {
                        TheSis.OpenList(Loader.ListHandle, 0);

                        bool checkBearing = true;

                        // A bearing of -1 or less counts as absent and skips the direction check.
                        if (useBearings && bearing > -1)
                        {
                            // Any failure in the direction check is ignored, which leaves
                            // checkBearing true and accepts the road. An empty closest point also
                            // accepts it.
                            try
                            {
                                string ptString = TheSis.GetClosestPt(X, Y, snapRadius);
                                if (!string.IsNullOrEmpty(ptString))
                                {
                                    TheSis.SplitPos(out double X1, out double Y1,
                                        out double splitPos, ptString);

                                    // The direction is taken at the point where the road passes
                                    // closest. Its length along the geometry up to that point
                                    // gives the local angle there.
                                    double posLength = TheSis.GetGeomLengthUpto(0,
                                        -1, X1, Y1, 0);

                                    double geomAngle = TheSis.GetGeomAngleFromLength(0, posLength);
                                    geomAngle = DegreesToBearing(geomAngle);

                                    if (IsBearingOffset(bearing, geomAngle) > bearingTolerance)
                                    {
                                        checkBearing = false;
                                    }
                                }
                            }
                            catch
                            {
                            }
                            
                        }

                        if (checkBearing)
                        {
                            try
                            {
                                // If Evaluate fails, roadId stays null and the point is not
                                // snapped.
                                roadId = TheSis.Evaluate(0, 0, roadIdAttribute).ToString();
                            }
                            catch
                            {
                            }
                        }
                    }
                    else
                    {
                        string closestRoad = null;
                        // Any point found within the snap radius lies closer than this starting
                        // value. For example, a radius of 20 starts the minimum at 2000.
                        double minDistance = (snapRadius * 100); // a large value to start
                        for (int idx = 0; idx < scanCount; idx++)
                        {
                            TheSis.OpenList(Loader.ListHandle, idx);

                            try
                            {
                                //  work out distance
                                string ptString = TheSis.GetClosestPt(X, Y, snapRadius);
                                if (string.IsNullOrEmpty(ptString))
                                {
                                    continue;
                                }

                                TheSis.SplitPos(out double X1, out double Y1,
                                    out double splitPos, ptString);
                                double distance = WindowUtils.CalculateDistance(X, Y, X1, Y1);

                                // Only a strictly closer road replaces the current best, so on a
                                // tie the earlier list item wins.
                                if (!(distance < minDistance)) continue;

                                bool checkBearing = true;
                                if (useBearings && bearing > -1)
                                {
                                    double posLength = TheSis.GetGeomLengthUpto(0,
                                        -1, X1, Y1, 0);

                                    double geomAngle = TheSis.GetGeomAngleFromLength(0,
                                        posLength);
                                    geomAngle = DegreesToBearing(geomAngle);

                                    if (IsBearingOffset(bearing, geomAngle) >
                                        bearingTolerance)
                                    {
                                        checkBearing = false;
                                    }
                                }

                                // A road in the wrong direction is skipped even when it is the
                                // closest.
                                if (checkBearing == false) continue;

                                try
                                {
                                    closestRoad = TheSis.Evaluate(0, 0, roadIdAttribute)
                                        .ToString();
                                    // The minimum moves only after the attribute has been read, so
                                    // a road whose Evaluate fails does not block a farther one.
                                    minDistance = distance;
                                    roadId = closestRoad;
                                }
                                catch
                                {
                                }
                            }
                            catch
                            {
                            }
                        }

                        if (string.IsNullOrEmpty(closestRoad) == false)
                        {
                            roadId = closestRoad;
                        }
                    }

                    // The list is emptied so the next record's scan starts from an empty list.
                    TheSis.EmptyList(Loader.ListHandle);
                    return roadId;
                }

                return null;
            }

            /// <summary>
            /// After WindowUtils.ToDegrees, 90 minus the angle turns an anticlockwise angle from
            /// east into a clockwise compass bearing from north, and negative results are wrapped
            /// by adding 360. For example, 0 (east) gives 90, 90 gives 0, and 180 gives -90, which
            /// becomes 270.
            /// </summary>
            private double DegreesToBearing(double angle)
            {
                double bearing = WindowUtils.ToDegrees(angle);
                bearing = (90.0 - bearing);
                if (bearing < 0.0)
                {
                    bearing += 360.0;
                }

                return bearing;
            }

            /// <summary>
            /// Returns the smallest angle between bearing1 and either direction of bearing2, so
            /// travel along a road counts in both directions. For bearings in 0 to 360 the result
            /// lies in 0 to 90. For example, with 10 and 200 the opposite of 200 is 20, offset1 is
            /// 190 folded to 170, offset2 is 10, and the result is 10.
            /// </summary>
            private double IsBearingOffset(double bearing1, double bearing2)
            {
                double bearing2opposite = bearing2 + 180;
                if (bearing2opposite > 360)
                {
                    bearing2opposite = bearing2opposite - 360;
                }

                double offset1 = Math.Abs(bearing1 - bearing2);
                double offset2 = Math.Abs(bearing1 - bearing2opposite);

                if (offset1 > 180)
                {
                    offset1 = 360 - offset1;
                }

                if (offset2 > 180)
                {
                    offset2 = 360 - offset2;
                }

                return Math.Min(offset1, offset2);
            }

            private void UpdateLog(string message)
            {
                // Blank messages are dropped. Each message is added as an item, scrolled into view
                // and refreshed, so the log updates during a long load.
                if (string.IsNullOrWhiteSpace(message) == false)
                {
                    ListViewItem lvi = new ListViewItem {Content = message};
                    LogListBox.Items.Add(lvi);
                    LogListBox.ScrollIntoView(lvi);
                    LogListBox.Refresh();
                }
            }
        }
    }

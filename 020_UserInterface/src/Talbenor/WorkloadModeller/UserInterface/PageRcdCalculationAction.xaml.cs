/*
 * Manages background calculations for a chosen local route cost database: starting the calculation
 * executable, aborting helpers, reporting progress, adding bases to the calculation schedule and
 * resetting local status files. The combo box lists local database names and is prefilled from the
 * local config. The config's database name and connection text are kept so progress checks on that
 * same database can reuse the connection. After each start, abort or selection change, checkStates
 * recounts helper processes and enables the start controls only when none run, working mode is
 * closed and an item is selected. When direct loading fails, several handlers fall back to opening
 * the database through the shared Desktop link and close it with SwdClose afterwards.
 */
using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Database;
using Talbenor.WorkloadModeller.Utilities;
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using System.Windows;
using System.Windows.Controls;
using static Talbenor.WorkloadModeller.Utilities.Common;


namespace Talbenor.WorkloadModeller.UserInterface
{
    /// <summary>
    /// Interaction logic for PageRcdCalculationAction.xaml
    /// </summary>
    public partial class PageRcdCalculationAction : Page
    {
        /// <summary>
        /// Same Win32 lookup as on the previous pages; the handle is captured once so the help
        /// button closes the window that was active when this page was built.
        /// </summary>
        [DllImport("user32.dll")]
        static extern IntPtr GetActiveWindow();

        /// <summary>
        /// Replaced by a fresh helper count in checkStates and in the progress check, so the
        /// constructor value is only a starting point.
        /// </summary>
        int processesRunning = 0;
        /// <summary>
        /// Compared with the combo text in the progress check; it is overwritten with the
        /// configured database name whenever the local config is read.
        /// </summary>
        string previousRcDbFilename = "<your PC name>";
        /// <summary>
        /// Connection text from the local config; it stays null when the config cannot be read, and
        /// is then only used if the combo text equals the name above.
        /// </summary>
        string previousRcDbConnection;

        IntPtr ActiveWindowHandle = IntPtr.Zero;

        /// <summary>
        /// Shared Desktop link taken from application properties; the fallback paths open documents
        /// through it and must close them with SwdClose.
        /// </summary>
        Desktop gbGisLink;

        public PageRcdCalculationAction(int NumRunningProcesses)
        {
            InitializeComponent();
            this.ActiveWindowHandle = GetActiveWindow();

            // LoadComboBox ends in checkStates, which recounts at once and overwrites this value.
            this.processesRunning = NumRunningProcesses;

            // Get default link to SW Desktop
            this.gbGisLink = (Desktop)Application.Current.Properties[gvar.GisLinkDesktop];

            // Called again after a successful reset so the list reflects the files that remain.
            LoadComboBox();
        }

        #region Calculation specific methods
        private void LoadComboBox()
        {
            List<string> calcList;

            calcList = AppHelpers.GetLocalDatabaseNames();
            // Replacing ItemsSource refreshes the list after a reset as well as at first load.
            this.calculationComboBox.ItemsSource = calcList;

            // Prepoulate the controls with the last used values
            if (AppHelpers.TryReadLocalConfig(out string rcDb, out int numThreads, out string txt))
            {
                // Only the last used values are restored; a failed config read leaves the controls
                // empty.
                this.calculationComboBox.Text = rcDb;
                this.processCountTextBox.Text = numThreads.ToString();

                // Remembering the name and connection lets the progress check skip loading when
                // the same database is still selected.
                this.previousRcDbFilename = rcDb;
                this.previousRcDbConnection = txt;
            }
            // Enables the start controls only once the list and prefilled values are in place.
            this.checkStates();
        }


        #endregion


        /// <summary>
        /// Go back to the index page which will then show possible actions to complete
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void buttonBack_Click(object sender, RoutedEventArgs e)
        {
            // Returns to the page that navigated here, normally PageRcdAction.
            NavigationService.GoBack();
        }

        private void buttonHelp_Click(object sender, RoutedEventArgs e)
        {
            AppHelpers.CloseWindowByHandle(this.ActiveWindowHandle);
        }

        /// <summary>
        /// Files were selected and everything is ready
        /// Now open them!
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void buttonTmForestStart_Click(object sender, RoutedEventArgs e)
        {
            // Every action on this page first requires a non-blank database name in the combo box.
            if (string.IsNullOrWhiteSpace(this.calculationComboBox.Text))
            {
                _ = AppHelpers.ShowMessage("You must select a database file", MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }
            // Check the number of threads is valid
            if (!int.TryParse(this.processCountTextBox.Text, out int numThreads))
            {
                // A thread count that is not an integer stops here, before any process is started.
                _ = AppHelpers.ShowMessage("You must select a database file", MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }

            // Need to know where the executables are
            string exe = Common.GetFolderFromFileName(Application.Current.MainWindow.GetType().Assembly.Location) + AppHelpers.AppProcessName;

            // Example: database "calc" with 4 threads gives the arguments --RcDb:"calc"
            // --NumThreads:4; quotes are stripped from the name so it cannot end the quoted value
            // early.
            StringBuilder sbArgs = new StringBuilder();

            // Pass arguments as a single string
            sbArgs.AppendFormat("--RcDb:\"{0}\"", this.calculationComboBox.Text.Replace("\"", string.Empty));
            // The text is passed exactly as typed; TryParse above has already accepted it as an
            // integer.
            sbArgs.AppendFormat(" --NumThreads:{0}", this.processCountTextBox.Text);

            try
            {

                // Runs with no shell, no window and all standard streams redirected, so the
                // calculation stays in the background.
                Process process = new Process
                {
                    StartInfo = new ProcessStartInfo
                    {
                        FileName = exe,
                        Arguments = sbArgs.ToString(),
                        UseShellExecute = false,
                        RedirectStandardError = true,
                        RedirectStandardInput = true,
                        RedirectStandardOutput = true,
                        CreateNoWindow = true,
                        ErrorDialog = false
                    }
                };

                // The Process object is not kept; the running calculation is later found only
                // through the helper process count.
                process.Start();

                // Give it time to create the trace file
                Thread.Sleep(5000);
            }
            catch (Exception ex)
            {
                // A failed start is reported, and checkStates below still runs so the controls
                // match the real process count.
                _ = AppHelpers.ShowMessage(ex.Message, MessageBoxButton.OK, MessageBoxImage.Warning);
            }

            // Update the count of Processes running - and update interface
            this.checkStates();
        }

        private void buttonTmForestAbort_Click(object sender, RoutedEventArgs e)
        {
            // Returns how many helper processes were ended; the message wording depends on that
            // count of 0, 1 or more.
            int aborted = AppHelpers.KillHelperProcesses();
            if (aborted == 0)
            {
                _ = AppHelpers.ShowMessage("No active calculations to abort", MessageBoxButton.OK, MessageBoxImage.Warning);
            }
            else if (aborted == 1)
            {
                _ = AppHelpers.ShowMessage("Aborting the calculation", MessageBoxButton.OK, MessageBoxImage.Information);
            }
            else
            {
                _ = AppHelpers.ShowMessage(string.Format("Aborting {0} calculations", aborted), MessageBoxButton.OK, MessageBoxImage.Information);
            }
            // Update the count of Processes running - and update interface
            this.checkStates();
        }

        /// <summary>
        /// Update the Logic of the Calculation Status
        /// </summary>
        private void checkStates()
        {
            // workingModeOpen also blocks starting, even when no helpers are running.
            this.processesRunning = AppHelpers.CountHelperProcesses(out bool workingModeOpen);

            // Progress checking is offered only while at least one helper is running.
            checkProcessesButton.IsEnabled = this.processesRunning > 0;
            runningLabel.IsEnabled = this.processesRunning > 0;

            // The start button and thread count share one rule: no helpers running and working
            // mode closed.
            startButton.IsEnabled = this.processesRunning == 0 && !workingModeOpen;
            processCountTextBox.IsEnabled = this.processesRunning == 0 && !workingModeOpen;
            processCountLabel.IsEnabled = this.processesRunning == 0 && !workingModeOpen;
            // A name typed into the box that does not match a list item leaves SelectedIndex at
            // -1, so starting stays disabled whatever the process count.
            if (calculationComboBox.SelectedIndex == -1)
            {
                startButton.IsEnabled = false;
                processCountTextBox.IsEnabled = false;
                processCountLabel.IsEnabled = false;
            }
        }

        /// <summary>
        /// Determine how far the calculation has got
        /// Produce a message to display
        /// </summary>
        private void buttonTmForestCheckProgress_Click(object sender, RoutedEventArgs e)
        {
            if (string.IsNullOrWhiteSpace(this.calculationComboBox.Text))
            {
                _ = AppHelpers.ShowMessage("You must select a database file", MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }

            // Stays null unless one of the two paths below succeeds; both paths return early on
            // null.
            RcDb openDatabase = null;

            // Establish the last time the process was updated, how many calcs have been done, how long each calc is taking
            if (this.calculationComboBox.Text == this.previousRcDbFilename) // If the filename is the same as for the last calculation just loaded
            {
                // Reuses the saved connection text instead of loading the database again.
                openDatabase = AppHelpers.OpenDatabaseConnection(this.previousRcDbConnection);
                if (openDatabase == null)
                {
                    _ = AppHelpers.ShowMessage("Cannot locate calculation", MessageBoxButton.OK, MessageBoxImage.Warning);
                    return;
                }

            }
            else if (!AppHelpers.TryLoadDatabase(this.calculationComboBox.Text, out openDatabase))
            {
                // Opens the database in the Desktop so its profile can supply the connection.
                AppHelpers.ShowStatusWindow(this.gbGisLink, this.calculationComboBox.Text);

                // The Desktop document is closed straight after the connection text is read,
                // before any connection is opened from it.
                string jsonDB = this.gbGisLink.GetStr(4, 0, Common.Profile_Database_Route_Cost);
                this.gbGisLink.SwdClose(0);
                if (!string.IsNullOrWhiteSpace(jsonDB))
                {
                    openDatabase = AppHelpers.OpenDatabaseConnection(jsonDB);
                }
                if (openDatabase == null)
                {
                    _ = AppHelpers.ShowMessage("Cannot locate calculation", MessageBoxButton.OK, MessageBoxImage.Warning);
                    return;
                }
            }


            // All progress figures are copied into locals, so the database can be closed at once.
            openDatabase.GetProgress(out int notDone, out int current, out int done, out double time);
            openDatabase.CloseDatabase();

            // Example: notDone 6, current 2 and done 12 give 20 bases, shown as 60.00% complete.
            int totalBases = notDone + current + done;   // One combination of ToBase -> FromBase -> cumulcated impedances

            // An empty schedule gives zero bases and stops here, which also avoids dividing by
            // zero below.
            if (totalBases == 0)
            {
                _ = AppHelpers.ShowMessage("You must first build a Calculation Schedule", MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }

            // time is in seconds and is treated as the average time per completed base.
            TimeSpan tm = TimeSpan.FromSeconds(time);

            StringBuilder sb = new StringBuilder();
            sb.AppendFormat("{0:0.00}% complete (i.e. completed FromBase = {1} out of {2})" + Environment.NewLine, (((double)done / (double)totalBases) * 100), done, totalBases);

            // Without any finished base there is no average, so no time estimate is shown.
            if (done == 0)
            {
                sb.AppendFormat("Insufficient progress made to know the average time per calculation" + Environment.NewLine + Environment.NewLine);
            }
            else if (done != totalBases)
            {
                // Example: a 30 second average with current plus notDone equal to 8 gives 00:04:00
                // for the remaining bases.
                sb.AppendFormat("Each completed From Base calculation is taking on average {0}" + Environment.NewLine, tm);
                sb.AppendFormat("The remaining {0} FromBase calculations should take {1}" + Environment.NewLine, (current + notDone), TimeSpan.FromTicks(tm.Ticks * (current + notDone)));
            }

            // Make predictions for various numbers of threads
            int threads = AppHelpers.CountHelperProcesses(out bool isSensitive);
            // The field is updated here, but the controls are not refreshed until checkStates next
            // runs.
            this.processesRunning = threads;
            // The thread-based estimate is added only when helpers are running and some, but not
            // all, bases are done.
            if (threads == 0)
            {
                sb.AppendFormat("There are no background calculations in progress");
            }
            else if (done == 0)
            {
                // Do not know how long
                if (threads == 1)
                    sb.Append("Insufficient progress has been made to estimate the total time for the single background calculation");
                else
                    sb.AppendFormat("Insufficient progress has been made to estimate the total time for the {0} background calculations", threads);
            }
            else if (done != totalBases)
            {
                // Estimate time based on the number of threads
                if (threads == 1)
                    sb.AppendFormat("The single background calculation is expected to take {1}", threads, TimeSpan.FromTicks(tm.Ticks * ((current + notDone) / threads)));
                else
                    sb.AppendFormat("Assuming linear scaling wehn using {0} background threads, the different calculations are expected to take {1}", threads, TimeSpan.FromTicks(tm.Ticks * ((current + notDone) / threads)));
            }

            // All lines are shown together in one information message.
            _ = AppHelpers.ShowMessage(sb.ToString(), MessageBoxButton.OK, MessageBoxImage.Information);
            return;
        }

        /// <summary>
        /// Select the impedances required between bases within a network
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void buttonTmForestSelectBasesBounding_Click(object sender, RoutedEventArgs e)
        {
            if (string.IsNullOrWhiteSpace(this.calculationComboBox.Text))
            {
                _ = AppHelpers.ShowMessage("You must select a database file", MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }

            // Tracks whether a Desktop document is open, so it can be closed at the end.
            bool IWasOpenedInGisLink = false;
            DbGeneric db = null;


            // Return a list of network bases and cost matrix already in the Route Cost Database
            RcDb openDatabase = null;
            List<string> basesInCalcSchedule;

            // A direct load reads the schedule from the database; the Desktop fallback reads it
            // from cursor items instead.
            if (AppHelpers.TryLoadDatabaseWithDetails(this.calculationComboBox.Text, out openDatabase, out db))
            {
                basesInCalcSchedule = openDatabase.GetBasesInCalcSchedule();
            }
            else if (AppHelpers.TryOpenDesktopDatabase(this.gbGisLink, this.calculationComboBox.Text, out openDatabase, out db))
            {
                IWasOpenedInGisLink = true;
                // Marks the document as open in the Desktop, so the closing step at the end runs.
                basesInCalcSchedule = AppHelpers.ReadCursorItems(this.gbGisLink, 1);
            }
            else
            {
                // The method returns before any Desktop close, since neither path opened anything.
                _ = AppHelpers.ShowMessage("Cannot locate calculation", MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }


            // Collect the existing Cost Names
            DataTable resultsIn = db.GetData(Select.Logic_BoundingWorkloadNames);


            // Find missing Network Bases
            List<string> newBases = new List<string>();
            // Example: a schedule holding "BaseA" excludes a row named "basea", because the match
            // ignores case.
            for (int i = 0; i < resultsIn.Rows.Count; i++)
            {
                string basename = resultsIn.Rows[i][0].ToString();
                if (!basesInCalcSchedule.Contains(basename, StringComparer.OrdinalIgnoreCase))
                {
                    // Each row's first column is a base name; only names not yet in the schedule
                    // are offered.
                    newBases.Add(resultsIn.Rows[i][0].ToString());
                }
            }

            // Start the dialog window to allow user to select The network Bases
            if (newBases.Count > 0)
            {
                // The list is shared through application properties; the dialog works on it, and
                // the insert step reads the list back from there.
                Application.Current.Properties[gvar.RCD_Select_799_Bases] = newBases;

                WindowRcdAddBases dialog = new WindowRcdAddBases
                {
                    Owner = Application.Current.MainWindow,
                    WindowStartupLocation = WindowStartupLocation.CenterOwner
                };
                // Cancelling the dialog adds nothing and falls through to the Desktop close check.
                if (dialog.ShowDialog() == true)
                {
                    // Inserting needs the database open in the Desktop, so it is opened here when
                    // the direct load was used.
                    if (!IWasOpenedInGisLink)
                    {
                        // The database is not open in Gis link so OPEN it
                        AppHelpers.ShowStatusWindow(this.gbGisLink, this.calculationComboBox.Text);
                        IWasOpenedInGisLink = true;
                    }

                    // We have picked stuff, now append it to the worklist
                    int found = 0;
                    // inserted is the number of new points; it is passed to each later step as the
                    // item count.
                    int inserted = AppHelpers.CreatePointsForItems(this.gbGisLink, (List<string>)Application.Current.Properties[gvar.RCD_Select_799_Bases], resultsIn);

                    // Apply network assignments
                    AppHelpers.InsertUnsnappedPoints(
                        this.gbGisLink,
                        inserted,
                        openDatabase.GetParameter(UniqueNetworkBaseParameters.TmFresnel_Velocity, UniqueNetworkBaseVariables.TmFresnel_Velocity),
                        UniqueNetworkBaseParameters.TmFresnel_TriggerTime,
                        openDatabase,
                        out found);

                    // found counts new bases still carrying default network assignments, as
                    // reported by the insert call above.
                    if (found > 0)
                    {
                        _ = AppHelpers.ShowMessage(string.Format("{0} new bases still have the default network assignments. These must be updated before commencing the calculation.", found), MessageBoxButton.OK, MessageBoxImage.Warning);
                    }

                    // Progress records are added before the overlay is cleared and the Desktop
                    // window is closed.
                    AppHelpers.InsertCalcProgressRecords(this.gbGisLink, inserted, openDatabase);
                    AppHelpers.ClearScannedOverlay(this.gbGisLink, 1, inserted);
                    AppHelpers.ShowClosingWindow(this.gbGisLink);

                    // ShowClosingWindow has already closed the Desktop document, so the SwdClose
                    // below is skipped.
                    IWasOpenedInGisLink = false;

                    _ = AppHelpers.ShowMessage("The Program created a Work Load", MessageBoxButton.OK, MessageBoxImage.Information);
                }
            }
            else
            {
                // No new bases means nothing is inserted, but a Desktop document opened above is
                // still closed below.
                _ = AppHelpers.ShowMessage("No new bases to add", MessageBoxButton.OK, MessageBoxImage.Information);
            }

            // Reached after a cancel, after finding no new bases, or after a Desktop-opened load.
            if (IWasOpenedInGisLink)
            {
                this.gbGisLink.SwdClose(0);
            }
        }

        private void buttonTmForestRecalculate_Click(object sender, RoutedEventArgs e)
        {
            if (string.IsNullOrWhiteSpace(this.calculationComboBox.Text))
            {
                _ = AppHelpers.ShowMessage("You must select a database file", MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }
            // After the name check this handler only shows a message; it changes nothing.
            _ = AppHelpers.ShowMessage("This feature is no available in the web version. Contact Talbenor for the desktop version.", MessageBoxButton.OK, MessageBoxImage.Warning);
        }

        private void buttonResetcalculation_Click(object sender, RoutedEventArgs e)
        {
            if (string.IsNullOrWhiteSpace(this.calculationComboBox.Text))
            {
                _ = AppHelpers.ShowMessage("You must select a database file", MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }
            // Ask the user to confirm the reset
            if (AppHelpers.ShowMessage(string.Format("Are you sure you want to reset the calculation in file {0}", this.calculationComboBox.Text), MessageBoxButton.YesNo, MessageBoxImage.Question) == MessageBoxResult.Yes)
            {
                // The user agrees so proceed
                string temporaryFolder = string.Format(@"\{0}\{1}", Talbenor.WorkloadModeller.Database.DbGeneric.AppDataLocalFolder, this.calculationComboBox.Text);

                // Example: name "calc" targets calc_status, calc.json and calc.dat in the local
                // folder; deletion stops at the first failure, and the list reloads only when all
                // three succeed.
                if (AppHelpers.TryDeleteFile(temporaryFolder + "_status") && AppHelpers.TryDeleteFile(temporaryFolder + ".json") && AppHelpers.TryDeleteFile(temporaryFolder + ".dat"))
                {
                    this.LoadComboBox();
                }
            }
        }



        private void comboBoxRouteCostDatabase_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Selection changes can enable or disable starting, so the controls are re-evaluated.
            this.checkStates();
        }
    }
}

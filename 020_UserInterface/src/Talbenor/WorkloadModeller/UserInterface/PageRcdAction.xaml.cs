/*
 * Lets the user choose between creating a new route cost database and working on an existing
 * calculation. The constructor first checks that the calculation executables sit beside the
 * application assembly. It enables the "open existing" choice only when local database names
 * exist, and in that case shows how many helper processes are running. The proceed handler clears
 * the shared source and destination actions, then does one of two things. For a new database it
 * records Rcd_CreateNew as the required action and return point before going to the database type
 * page. For an existing one it hands the counted process number to the calculation action page.
 */
using Talbenor.WorkloadModeller.Database;
using Talbenor.WorkloadModeller.Utilities;
using System;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using static Talbenor.WorkloadModeller.Utilities.Common;

namespace Talbenor.WorkloadModeller.UserInterface
{
    /// <summary>
    /// Interaction logic for PageRcdAction.xaml
    /// </summary>
    public partial class PageRcdAction : Page
    {
        /// <summary>
        /// Win32 call giving the active window of the calling thread; it is read once in the
        /// constructor so the help button can later close that same window.
        /// </summary>
        [DllImport("user32.dll")]
        static extern IntPtr GetActiveWindow();

        /// <summary>
        /// Filled only when the open-existing choice is enabled, otherwise stays 0; it is the value
        /// handed to PageRcdCalculationAction.
        /// </summary>
        int processesRunning = 0;
        IntPtr ActiveWindowHandle = IntPtr.Zero;

        public PageRcdAction()
        {
            InitializeComponent();
            this.ActiveWindowHandle = GetActiveWindow();

            // Runs before the radio state is set, so the missing-files panel is shown whether or
            // not any local databases exist.
            CheckIfFilesExist();
            openExistingRadio.IsEnabled = AppHelpers.GetLocalDatabaseNames().Count > 0;
            if (openExistingRadio.IsEnabled) {
                // workingModeOpen comes back from the same call and only adds a suffix to the
                // status text.
                processesRunning = AppHelpers.CountHelperProcesses(out bool workingModeOpen);
                if (processesRunning == 0)
                    statusLabel.Content = string.Format("No calculations currently in progress.");
                else if (processesRunning == 1)
                    statusLabel.Content = string.Format("One calculation currently in progress.");
                else
                    statusLabel.Content = string.Format("{0} calculations currently in progress.", processesRunning);
                // Example: two helpers with working mode open gives "2 calculations currently in
                // progress. (working mode open)".
                if (workingModeOpen)
                    statusLabel.Content = statusLabel.Content?.ToString() + " (working mode open)";
                statusLabel.Visibility = Visibility.Visible;
            }
        }


        /// <summary>
        /// Proceed with the action selected by the user
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void buttonBack_Click(object sender, RoutedEventArgs e)
        {
            // Both actions are reset so a later PageDataFile back press does not restore a source
            // action left over from an earlier pass.
            Application.Current.Properties[gvar.SrcAction] = DatabaseAction.None;

            Application.Current.Properties[gvar.DstAction] = DatabaseAction.None;

            if (createNewRadio.IsChecked is true)
            {
                // ActionRequired is what PageDataFile reads in its constructor to choose its
                // heading, button text and file filter.
                Application.Current.Properties[gvar.Universal_Return_Point] = DatabaseAction.Rcd_CreateNew;
                Application.Current.Properties[gvar.ActionRequired] = DatabaseAction.Rcd_CreateNew;
                NavigationService.Navigate(new PageSelectDatabaseType());
            }
            else if (openExistingRadio.IsChecked is true)
            {
                // The calculation page recounts processes itself whenever its controls are
                // refreshed, so this count is only a starting value.
                NavigationService.Navigate(new PageRcdCalculationAction(processesRunning));
            }
            else
            {
                // Neither radio checked leaves the user on this page.
                _ = AppHelpers.ShowMessage("You must select one of the above actions", MessageBoxButton.OK, MessageBoxImage.Warning);
            }
        }

        private void buttonHelp_Click(object sender, RoutedEventArgs e)
        {
            // Closes the window captured at construction, not whichever window is active now.
            AppHelpers.CloseWindowByHandle(this.ActiveWindowHandle);
        }

        /// <summary>
        /// Check if any of the executables do not exist
        /// If any of them do not exist, show which ones are missing
        /// </summary>
        private void CheckIfFilesExist()
        {
            StringBuilder sb;

            // Executable names are appended directly to this folder string.
            string folder = Common.GetFolderFromFileName(Application.Current.MainWindow.GetType().Assembly.Location);

            bool execsExist = System.IO.File.Exists(folder + AppHelpers.AppProcessName);
            bool dllExists = System.IO.File.Exists(folder + AppHelpers.HelperProcessName);
            bool queryExists = System.IO.File.Exists(folder + gvar.RCDQuery_ExeFilename);

            // All three files present leaves the missing-files panel hidden.
            if (execsExist && dllExists && queryExists)
            {
                return;
            }

            // Something IS wrong!
            sb = new StringBuilder("Errors occurred loading the inbuild calculation:\n");

            if (!execsExist)
            {
                _ = sb.AppendFormat("   - {0} does not exist.\n", AppHelpers.AppProcessName);
            }

            if (!dllExists)
            {
                _ = sb.AppendFormat("   - {0} does not exist.\n", AppHelpers.HelperProcessName);
            }

            if (!queryExists)
            {
                // This line uses a fixed file name, while the other two lines print the configured
                // names.
                _ = sb.Append("   - RCDQuery.exe does not exist.\n");
            }

            _ = sb.AppendFormat("\nPlease check the folder {0}", folder);

            missingFilesLabel.Content = sb.ToString();

            missingFilesPanel.Visibility = Visibility.Visible;

            return;
        }
    }
}

using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Database;
using Talbenor.WorkloadModeller.Utilities;
using System;
using System.Data;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;
using static Talbenor.WorkloadModeller.Utilities.Common;

namespace Talbenor.WorkloadModeller.UserInterface
{
    /// <summary>
    /// Interaction logic for PageDataFile.xaml
    /// </summary>
    public partial class PageDataFile : Page
    {
        /// <summary>
        /// Returns the window that is active on this thread when the page is built. The Help button
        /// later closes that window by this handle.
        /// </summary>
        [DllImport("user32.dll")]
        static extern IntPtr GetActiveWindow();

        #region Local variables

        private DatabaseAction action = DatabaseAction.None;

        /// <summary>
        /// Captured once in the constructor and never refreshed afterwards.
        /// </summary>
        IntPtr ActiveWindowHandle = IntPtr.Zero;

        #endregion

        /// <summary>
        /// Constructor
        /// </summary>
        public PageDataFile()
        {
            // Must run first, because the switch below writes to controls that are created here.
            InitializeComponent();

            this.ActiveWindowHandle = GetActiveWindow();

            // Retrieve the action
            action = (DatabaseAction)Application.Current.Properties[gvar.ActionRequired];

            // The action comes from application-wide Properties set by the page that navigated
            // here. The cast throws if that key does not hold a DatabaseAction. Each case sets the
            // header text and the caption of the primary button.
            switch (action)
            {
                case DatabaseAction.New:
                    headerText.Text = "Specify the Name of a New Database";
                    primaryButton.Content = "Create Database";
                    break;
                case DatabaseAction.Open:
                    headerText.Text = "Specify the Name of the Database to Open";
                    primaryButton.Content = "Open Database";
                    break;
                case DatabaseAction.Rcd_CreateNew:
                    headerText.Text = "Specify the Name of a New Database to Copy from the Template Database";
                    primaryButton.Content = "Create new Database";
                    break;
                case DatabaseAction.Rcd_OpenExisting:
                case DatabaseAction.Rcd_OpenExisting2nd:
                    headerText.Text = "Specify the Name of the Database to Work on";
                    primaryButton.Content = "Select Network Base";
                    break;

                // SelectNetwork is reached from this same page: the Rcd_CreateNew branch of
                // buttonOK_Click sets it and then creates a fresh PageDataFile.
                case DatabaseAction.SelectNetwork:
                    headerText.Text = "Specify the Name of a Network Base to Copy from a Results SQLite Database";
                    primaryButton.Content = "Select Network Base";
                    break;

                // Any other action is reported and the user is sent back once the page is shown,
                // as the page has no NavigationService while it is built.
                default:
                    _ = AppHelpers.ShowMessage("Invalid Action", MessageBoxButton.OK, MessageBoxImage.Error);
                    Loaded += (sender, e) => NavigationService.GoBack();
                    break;
            }
        }

        /// <summary>
        /// Go back to the Page for Select Database Type
        /// If we are coming back from the ReadyToCalculate page need to go back twice to avoid this page
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void buttonBack_Click(object sender, RoutedEventArgs e)
        {
            // Check, and if necessary amend, the Action
            if (action == DatabaseAction.SelectNetwork && (DatabaseAction)Application.Current.Properties[gvar.SrcAction] != DatabaseAction.None)
            {
                // Restore the Source Action
                Application.Current.Properties[gvar.ActionRequired] = (DatabaseAction)Application.Current.Properties[gvar.SrcAction];
            }

            // When backing out of the network step, ActionRequired is first restored from
            // SrcAction. Pages constructed after this then see the action the flow started with,
            // not SelectNetwork.
            NavigationService.GoBack();
        }

        private void buttonDiagnostics_Click(object sender, RoutedEventArgs e)
        {
            // Help closes the window captured at construction.
            AppHelpers.CloseWindowByHandle(this.ActiveWindowHandle);
        }

        /// <summary>
        /// The Universal and OpenWRC procedures require a number of inputs from the user
        /// These are collected before calling gbGisLink.uf_execute
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void buttonOK_Click(object sender, RoutedEventArgs e)
        {

            // Open skips the skeleton copy and goes straight to testing the connection on the
            // given path.
            if (action == DatabaseAction.New || action == DatabaseAction.Open)
            {
                bool proceed = false;

                // Validate input from user
                if (action == DatabaseAction.New)
                {
                    // Check the file exists
                    string databaseFilename = (string)Application.Current.Properties[gvar.AppDataLocalFolder] + @"\_Skeleton_Database (Do not delete).sqlite";
                    // New copies the skeleton database from the local app-data folder to the
                    // chosen path. Without the skeleton file no database is created.
                    if (File.Exists(databaseFilename))
                    {
                        try
                        {
                            // The true argument overwrites any existing file at the target path.
                            File.Copy(databaseFilename, pathTextBox.Text, true);
                            ((StreamWriter)Application.Current.Properties[gvar.tracefile]).WriteLine(string.Format("{0}\t{1} has been created", DateTime.Now.ToString("HH:mm:ss.fff"), pathTextBox.Text));
                            // Reached only if both the copy and the trace write succeed. Any
                            // exception in either leaves proceed false and shows its message
                            // instead.
                            proceed = true;
                        }
                        catch (Exception ex)
                        {
                            _ = AppHelpers.ShowMessage(ex.Message, MessageBoxButton.OK, MessageBoxImage.Warning);
                        }
                    }
                    else
                    {
                        _ = AppHelpers.ShowMessage(string.Format("Cannot locate {0} so no database can be created", databaseFilename), MessageBoxButton.OK, MessageBoxImage.Warning);
                    }
                }
                else
                {
                    proceed = true;
                }

                // Both New and Open end with a connection test. Only a successful connection
                // stores the JSON connection in the profile and closes the host dialog with
                // DialogResult true.
                if (proceed)
                {
                    // Check that Database can be opened
                    DbAccess db = new DbAccess(pathTextBox.Text);
                    if (db.CanConnectToDatabase())
                    {
                        ((Desktop)Application.Current.Properties[gvar.GisLinkDesktop]).SetProfileStr(gvar.Profile_Database_Connection, db.JsonConnection);
                        ((Window)Application.Current.Properties[gvar.Window]).DialogResult = true;
                    }
                    else
                    {
                        string msgText = "Unable to open Database";
                        if (!string.IsNullOrWhiteSpace(db.ExceptionMessage))
                        {
                            msgText = string.Format("{0}\n\n{1}", msgText, db.ExceptionMessage);
                        }
                        _ = AppHelpers.ShowMessage(msgText, MessageBoxButton.OK, MessageBoxImage.Warning);
                    }
                }

            }
            else if (action == DatabaseAction.Rcd_CreateNew)
            {
                // Check the file does not exist
                if (File.Exists(pathTextBox.Text))
                {
                    // Answering No stops here. Yes lets CreateDatabase go ahead on the existing
                    // path.
                    if (AppHelpers.ShowMessage(string.Format("Are you sure you want to overwrite the existing file"), MessageBoxButton.YesNo, MessageBoxImage.Question) == MessageBoxResult.No)
                    {
                        return;
                    }
                }

                DbSQLite db = new DbSQLite();
                // On success the RcDb wrapper and the filename are kept globally. SrcAction
                // records which step the flow came from, so Back on the network page can restore
                // it.
                if (db.CreateDatabase(DbSQLite.DbType.RouteCostDatabase, pathTextBox.Text))
                {
                    // Store the database we have open as global variable
                    Application.Current.Properties[gvar.AppRCDdatabase] = new RcDb(db);
                    // Store the database we have open as global variable - needed to update the Plugin (only) at the end
                    Application.Current.Properties[gvar.RCD_Filename_Open] = pathTextBox.Text;
                    // DstAction is cleared here; it is only set once the network step completes.
                    Application.Current.Properties[gvar.SrcAction] = action;
                    Application.Current.Properties[gvar.DstAction] = DatabaseAction.None;

                    // The next PageDataFile reads this value in its constructor, so it must be set
                    // before the new page is created.
                    Application.Current.Properties[gvar.ActionRequired] = DatabaseAction.SelectNetwork;

                    // Send user to the "Select Network Base" page
                    this.NavigationService.Navigate(new PageDataFile());

                }
                else
                {
                    string msgText = "Unable to create Database";
                    if (!string.IsNullOrWhiteSpace(db.ExceptionMessage))
                    {
                        msgText = string.Format("{0}\n\n{1}", msgText, db.ExceptionMessage);
                    }
                    _ = AppHelpers.ShowMessage(msgText, MessageBoxButton.OK, MessageBoxImage.Warning);
                }

            }
            else if (action == DatabaseAction.Rcd_OpenExisting || action == DatabaseAction.Rcd_OpenExisting2nd)
            {
                // Store the database we have open as global variable
                Application.Current.Properties[gvar.RCD_Filename_Open] = pathTextBox.Text;
                // These globals are written before the connection test, so they stay set even when
                // the open fails.
                Application.Current.Properties[gvar.SrcAction] = action;
                Application.Current.Properties[gvar.DstAction] = DatabaseAction.None;

                DbSQLite openDb = new DbSQLite();
                // Rcd_OpenExisting writes the primary profile keys, and Rcd_OpenExisting2nd writes
                // the secondary ones.
                if (openDb.CanConnectToDatabase(pathTextBox.Text))
                {
                    // We have to store the file so that we can open it again when calculation begins
                    if (action == DatabaseAction.Rcd_OpenExisting)
                    {
                        ((Desktop)Application.Current.Properties[gvar.GisLinkDesktop]).SetProfileStr(gvar.Profile_Database_Name, openDb.JsonConnection);
                        ((Desktop)Application.Current.Properties[gvar.GisLinkDesktop]).SetProfileStr(gvar.Profile_Database_Project, openDb.Project);
                    }
                    else
                    {
                        ((Desktop)Application.Current.Properties[gvar.GisLinkDesktop]).SetProfileStr(gvar.Profile_Database_Name_2ndary, openDb.JsonConnection);
                        ((Desktop)Application.Current.Properties[gvar.GisLinkDesktop]).SetProfileStr(gvar.Profile_Database_Project_2ndary, openDb.Project);

                    }

                    ((Window)Application.Current.Properties[gvar.Window]).DialogResult = true;
                }
                else
                {
                    string msgText = "Unable to open Database";
                    if (!string.IsNullOrWhiteSpace(openDb.ExceptionMessage))
                    {
                        msgText = string.Format("{0}\n\n{1}", msgText, openDb.ExceptionMessage);
                    }
                    _ = AppHelpers.ShowMessage(msgText, MessageBoxButton.OK, MessageBoxImage.Warning);
                }

            }
            else if (action == DatabaseAction.SelectNetwork)
            {
                // Store the database selected as a global variable
                Application.Current.Properties[gvar.DBfilename] = pathTextBox.Text;
                // DstAction marks that the network-selection step was completed.
                Application.Current.Properties[gvar.DstAction] = action;

                // Determine if we have an RCD or a RouteResults database selected
                if (pathTextBox.Text.ToLower().EndsWith("rcd"))
                {
                    // Go direct to "ReadyToCalculate"
                    this.NavigationService.Navigate(new PageRcdReadyToCalculate());
                }
                else
                {
                    // Results SQLite
                    // Go to "Database Type" page
                    this.NavigationService.Navigate(new PageRcdType());
                }
            }
        }

        /// <summary>
        /// Present the user with an Open File Dialog box to select a file
        /// Set the pathTextBox text to contain the filename
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void buttonSetFilename_Click(object sender, RoutedEventArgs e)
        {
            // ShowDialog returns a nullable bool. Only true counts as a choice; false or null
            // means the dialog was cancelled.
            const bool IsTrue = true;

            Microsoft.Win32.OpenFileDialog dialog = new Microsoft.Win32.OpenFileDialog {
                CheckPathExists = IsTrue,
                Multiselect = false
            };

            // For an action not listed here, the filter, the title and CheckFileExists keep their
            // defaults.
            switch (action)
            {
                case DatabaseAction.New:
                    dialog.Filter = "SQLite Database (*.sqlite)|*.sqlite";
                    dialog.Title = "Specify Name of a New Database";
                    // New and Rcd_CreateNew must accept a file name that does not exist yet.
                    dialog.CheckFileExists = false;
                    break;
                case DatabaseAction.Open:
                    dialog.Filter = "SQLite Database (*.sqlite)|*.sqlite";
                    dialog.Title = "Select Database to Open";
                    dialog.CheckFileExists = true;
                    break;
                case DatabaseAction.Rcd_CreateNew:
                    dialog.Filter = "Route Cost Database (*.rcd)|*.rcd";
                    dialog.Title = "Specify Name of a New Database to Copy Network Bases from the Template Database";
                    dialog.CheckFileExists = false;
                    break;
                case DatabaseAction.Rcd_OpenExisting:
                case DatabaseAction.Rcd_OpenExisting2nd:
                    dialog.Filter = "Route Cost Database (*.rcd)|*.rcd";
                    dialog.Title = "Select Database to Work On";
                    dialog.CheckFileExists = true;
                    break;
                case DatabaseAction.SelectNetwork:
                    // Both .rcd and .sqlite are offered. buttonOK_Click then routes on the
                    // extension the user picked.
                    dialog.Filter = "Route Results Databases|*.rcd;*.sqlite";
                    dialog.Title = "Select Database Containing Network Bases";
                    dialog.CheckFileExists = true;
                    break;
            }

            // Specified Options (CheckPathExists = True, Multiselect = False)
            // When the user selects a file and presses the OK button, the ShowDialog method returns True
            if (dialog.ShowDialog() == IsTrue)
            {
                // Open document
                pathTextBox.Text = dialog.FileName;
            }
        }


    }
}

using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Database;
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;

namespace Talbenor.WorkloadModeller.UserInterface
{
    /// <summary>
    /// Interaction logic for PageCreateDatabase.xaml
    /// </summary>
    public partial class PageCreateDatabase : Page
    {
        // Keep track of the calling window
        private IntPtr hWndHelper = IntPtr.Zero;

        /// <summary>
        /// Captured in the constructor so OnbtnOkClick can close the hosting window by handle.
        /// </summary>
        [DllImport("user32.dll")]
        private static extern IntPtr GetActiveWindow();

        private bool DatabaseToBeCreated;
        private DbSqlServer CloneDb;
        private string wmDataFile;
        private List<string> CurrentSchemaList;
        private DatabaseAction Action;

        /// <summary>
        /// ApplicationPropertyDatabaseAction must already be set, because the cast below fails on a
        /// missing entry.
        /// </summary>
        public PageCreateDatabase(DbSqlServer Db, bool CreateDatabase)
        {
            InitializeComponent();

            // Get current active window
            hWndHelper = GetActiveWindow();

            // Pass over database to clone
            CloneDb = Db;

            // Listen for progress messages
            CloneDb.RaiseWmDbEvent += new EventHandler<ProgressChangedEventArgs>(OnWorkloadModellerDatabaseEvent);

            Action = (DatabaseAction)Application.Current.Properties[UserInterfaceConstants.ApplicationPropertyDatabaseAction];

            if(Action == DatabaseAction.Rcd_CreateNew)
            {
                this.titleText.Text = UserInterfaceConstants.TitleCreateNewRouteCost;
                // New route cost work loads no data file, so the file panel is hidden but still
                // takes up its space.
                this.newDatabasePanel.Visibility = Visibility.Hidden;
            }
            else
            {
                this.titleText.Text = UserInterfaceConstants.TitleModifyWmTable;
            }

            // Initialise
            DatabaseToBeCreated = CreateDatabase;

            if (CreateDatabase)
            {
                // Display database name in text, which is bent
                descriptionText.Text = null;
                descriptionText.Inlines.Add(UserInterfaceConstants.HelpCloneDatabase);
                descriptionText.Inlines.Add(new Run(UserInterfaceConstants.CaptionForTextNewDatabase) { FontWeight = FontWeights.Bold });
                descriptionText.Inlines.Add(string.Format(UserInterfaceConstants.HelpEndText, CloneDb.DatabaseName));
            }
            // Connect to a database where the database already exists
            else
            {
                // Display database name in text, which is bent
                descriptionText.Text = null;

                if(Action == DatabaseAction.New)
                {
                    descriptionText.Inlines.Add(UserInterfaceConstants.HelpConnect);
                }
                else
                {
                    descriptionText.Inlines.Add(UserInterfaceConstants.HelpExisting);
                }


                descriptionText.Inlines.Add(new Run(UserInterfaceConstants.CaptionForTextDatabaseName) { FontWeight = FontWeights.Bold });
                descriptionText.Inlines.Add(string.Format(UserInterfaceConstants.HelpEndText, CloneDb.DatabaseName));
            }

            // Populate schema list and current schema
            schemaComboBox.ItemsSource = CloneDb.SchemaList();
            // The combo box is editable, so a schema not in the list can be typed as a new name.
            schemaComboBox.Text = CloneDb.Schema;

            // Create schema list - all Workload Model Tables
            if (Action != DatabaseAction.Rcd_CreateNew)
            {
                // This list is only for the overwrite check in OnbtnRefreshClick: route-cost
                // schemas for Rcd_CreateNew, WM-table schemas otherwise.
                CurrentSchemaList = CloneDb.SchemaWithWMTables();
            }
            // Create schema list  - all Route Cost Tables
            else
            {
                CurrentSchemaList = CloneDb.SchemaWithRouteCosts();
            }
        }

        /// <summary>
        /// Shared by the clone's own events and the worker's ProgressChanged, so it may run off the
        /// UI thread; Invoke moves the log update onto the page's dispatcher.
        /// </summary>
        private void OnWorkloadModellerDatabaseEvent(object sender, ProgressChangedEventArgs e)
        {
            // Check for data, otherwise it runs a couple of time first and errors
            if (e.UserState != null)
            {
                logList.Dispatcher.Invoke(new System.Action(() =>
                {
                    ListViewItem item = new ListViewItem() { Content = e.UserState };
                    logList.Items.Add(item);
                    logList.ScrollIntoView(item);
                }));
            }
        }

        private void OnbtnBackClick(object sender, RoutedEventArgs e)
        {
            // Clear event
            CloneDb.RaiseWmDbEvent-=OnWorkloadModellerDatabaseEvent;

            // Go back 1 page
            this.NavigationService.GoBack();
        }

        private void OnbtnOkClick(object sender, RoutedEventArgs e)
        {
            // The caption becomes Ok only after a workload run completes; otherwise the button is
            // Cancel and only closes the window.
            if ((string)finishButton.Content == UserInterfaceConstants.CaptionForButtonOk)
            {
                Desktop Sis = (Desktop)Application.Current.Properties[UserInterfaceConstants.ApplicationPropertySis];

                // Serialise the setting to Last Db Connection - if using Route Cost, must be done as we clone the DB last
                Sis.SetProfileStr(UserInterfaceConstants.UserSettingLastDbConnection, CloneDb.JsonConnection);

                // Close - return ok to the calling GisLink command
                ((Window)Application.Current.Properties[UserInterfaceConstants.ApplicationPropertyMainWindow]).DialogResult = true;
            }

            AppHelpers.CloseWindowByHandle(hWndHelper);
        }

        /// <summary>
        /// After a route cost run this button is relabelled Back and leads to the data file page
        /// instead of starting work again.
        /// </summary>
        private void OnbtnRefreshClick(object sender, RoutedEventArgs e)
        {
            // Check back button, just clicked
            if ((string)nextButton.Content == UserInterfaceConstants.CaptionForButtonBack)
            {
                // Set next to select netowk event
                Application.Current.Properties[UserInterfaceConstants.ApplicationPropertyDatabaseAction] = DatabaseAction.SelectNetwork;

                // Load window
                NavigationService.Navigate(new PageDataFile());
                return;
            }

            // Test some data
            if (string.IsNullOrWhiteSpace(schemaComboBox.Text))
            {
                AppHelpers.ShowMessage(UserInterfaceConstants.ErrorDdlSchemaEmpty, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return;
            }

            // Check schema does not already exist
            if (CurrentSchemaList.Contains(schemaComboBox.Text, StringComparer.OrdinalIgnoreCase))
            {
                // check to overwrite
                string msgText;

                if (Action != DatabaseAction.Rcd_CreateNew)
                {
                    msgText = string.Format(UserInterfaceConstants.ErrorOverwriteData, schemaComboBox.Text);
                }
                else
                {
                    msgText = string.Format(UserInterfaceConstants.ErrorOverwriteRouteCost, schemaComboBox.Text);
                }

                MessageBoxResult okOverwrite = AppHelpers.ShowMessage(msgText, MessageBoxButton.YesNo, MessageBoxImage.Question);

                if (okOverwrite == MessageBoxResult.No)
                {
                    return;
                }
            }

            // Okay - set chosen schema and continue
            CloneDb.Schema = schemaComboBox.Text;

            // Work out data file to load after creating database
            wmDataFile = null;

            // The box is not three-state, so IsChecked is true or false here.
            if (loadDataCheckBox.IsChecked.Value)
            {
                // Content stays null until a file has been picked in OnbtnFileOpenClick.
                if(fileNameLabel.Content == null)
                {
                    AppHelpers.ShowMessage(UserInterfaceConstants.ErrorDataSelect, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                    return;
                }

                wmDataFile = fileNameLabel.Content.ToString();
            }

            // Disavle buttons and associated changes
            backButton.IsEnabled = false;
            nextButton.IsEnabled = false;
            finishButton.IsEnabled = false;

            // Set up background thread to do the work
            BackgroundWorker wBgw = new BackgroundWorker();
            wBgw.WorkerReportsProgress = true;

            if (Action != DatabaseAction.Rcd_CreateNew)
            {
                wBgw.DoWork += new DoWorkEventHandler(wBgw_DoWorkCreateWorkloadModeller);
                wBgw.RunWorkerCompleted += new RunWorkerCompletedEventHandler(wBgw_RunWorkerCompletedCreateWorkloadModeller);

            }
            else
            {
                wBgw.DoWork += new DoWorkEventHandler(wBgw_DoWorkCreateRouteCost);
                wBgw.RunWorkerCompleted += new RunWorkerCompletedEventHandler(wBgw_RunWorkerCompletedCreateRouteCost);
            }

            // Process progress messages back
            wBgw.ProgressChanged += new ProgressChangedEventHandler(OnWorkloadModellerDatabaseEvent);

            // Go time
            wBgw.RunWorkerAsync();

            // Set wait cursor
            Mouse.OverrideCursor = Cursors.Wait;
        }

        /// <summary>
        /// Runs on a worker thread. Each step depends on the one before: the audit line is written
        /// only after a successful create, and the data file loads only if the tables were created
        /// and a file was chosen.
        /// </summary>
        private void wBgw_DoWorkCreateWorkloadModeller(object sender, DoWorkEventArgs e)
        {
            // Create database
            bool ok = true;

            if (DatabaseToBeCreated)
            {
                ok = CloneDb.CreateDatabase(CloneDb.DatabaseName);

                // Record success to the output file
                if (ok)
                {
                    StreamWriter fle = (StreamWriter)Application.Current.Properties[UserInterfaceConstants.ApplicationPropertyAuditFile];
                    fle.WriteLine(string.Format(UserInterfaceConstants.FileNewDbStatus, DateTime.Now.ToString(UserInterfaceConstants.DateTimeFormatStringConsistent), CloneDb.DatabaseType, CloneDb.Description));
                }
            }

            // Success? Create table, including a call to a setup stored procedure
            if (ok && CloneDb.CreateWorkloadModellerTables())
            {
                e.Result = true;

                // Load a dataset, optional event
                if (wmDataFile != null)
                {
                    CloneDb.LoadDataFromFile(wmDataFile);
                }
            }
        }

        // Route Cost
        private void wBgw_DoWorkCreateRouteCost(object sender, DoWorkEventArgs e)
        {
            // Create database
            bool ok = true;
            if (DatabaseToBeCreated)
            {
                ok = CloneDb.CreateDatabase(CloneDb.DatabaseName);

                // Record success to the output file
                if (ok)
                {
                    StreamWriter fle = (StreamWriter)Application.Current.Properties[UserInterfaceConstants.ApplicationPropertyAuditFile];
                    fle.WriteLine(string.Format(UserInterfaceConstants.FileNewDbStatus, DateTime.Now.ToString(UserInterfaceConstants.DateTimeFormatStringConsistent), CloneDb.DatabaseType, CloneDb.Description));
                }
            }

            // Success? Create table, including a call to a setup stored procedure
            if (ok)
            {
                CloneDb.CreateRouteCostTables();
                Application.Current.Properties[UserInterfaceConstants.ApplicationPropertyRouteCostDatabase] = new RcDb(CloneDb);
            }
        }

        // Successful background call
        private void wBgw_RunWorkerCompletedCreateWorkloadModeller(object sender, RunWorkerCompletedEventArgs e)
        {
            if (e.Error != null || !(e.Result is bool && (bool)e.Result))
            {
                if (e.Error != null)
                {
                    ListViewItem errorItem = new ListViewItem() { Content = e.Error.Message };
                    logList.Items.Add(errorItem);
                    logList.ScrollIntoView(errorItem);
                }

                backButton.IsEnabled = true;
                nextButton.IsEnabled = true;
                finishButton.IsEnabled = true;
                Mouse.OverrideCursor = null;
                return;
            }

            // Update visual status
            ListViewItem item = new ListViewItem() { Content = UserInterfaceConstants.TextHelpDatabaseOk };
            logList.Items.Add(item);
            logList.ScrollIntoView(item);

            finishButton.IsEnabled = true;
            finishButton.Content = UserInterfaceConstants.CaptionForButtonOk;
            // The database now exists, so going back is disabled and the Next button is hidden.
            backButton.IsEnabled = false;

            // Back button is not relevant here, as a database has been created
            nextButton.Visibility = Visibility.Hidden;

            // Reset cursor
            Mouse.OverrideCursor = null;
        }

        /// <summary>
        /// The Finish caption is left unchanged, so closing from here does not save the connection;
        /// Back and the relabelled Next both stay enabled.
        /// </summary>
        private void wBgw_RunWorkerCompletedCreateRouteCost(object sender, RunWorkerCompletedEventArgs e)
        {
            if (e.Error != null)
            {
                ListViewItem errorItem = new ListViewItem() { Content = e.Error.Message };
                logList.Items.Add(errorItem);
                logList.ScrollIntoView(errorItem);

                backButton.IsEnabled = true;
                nextButton.IsEnabled = true;
                finishButton.IsEnabled = true;
                Mouse.OverrideCursor = null;
                return;
            }

            // Update visual status
            ListViewItem item = new ListViewItem() { Content = UserInterfaceConstants.TextHelpRouteCostOk };
            logList.Items.Add(item);
            logList.ScrollIntoView(item);

            finishButton.IsEnabled = true;
            backButton.IsEnabled = true;
            nextButton.Content = UserInterfaceConstants.CaptionForButtonBack;
            nextButton.IsEnabled = true;

            // Reset cursor
            Mouse.OverrideCursor = null;
        }

        private void OnbtnFileOpenClick(object sender, RoutedEventArgs e)
        {
            OpenFileDialog openFileDialog = new OpenFileDialog();

            openFileDialog.CheckPathExists = true;
            openFileDialog.Multiselect = false;
            openFileDialog.Filter = UserInterfaceConstants.FileTypeFolderAsp;
            openFileDialog.Title = UserInterfaceConstants.CaptionForDdlData;

            // Set up filter selection
            Desktop Sis = (Desktop)Application.Current.Properties[UserInterfaceConstants.ApplicationPropertySis];

            // FilterIndex is 1-based; a stored value that is not a number makes Convert.ToInt32
            // throw FormatException.
            openFileDialog.FilterIndex = Convert.ToInt32(Sis.GetProfileStr(UserInterfaceConstants.UserSettingLastSaveFilterIndexString, UserInterfaceConstants.UserSettingLastSaveFilterIndexValue));

            if (openFileDialog.ShowDialog() == true)
            {
                fileNameLabel.Content = openFileDialog.FileName;

                // Save out file selection state
                Sis.SetProfileStr(UserInterfaceConstants.UserSettingLastSaveFilterIndexString, openFileDialog.FilterIndex.ToString());
            }
        }
    }
}

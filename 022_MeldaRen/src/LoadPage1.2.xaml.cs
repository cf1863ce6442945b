/*
 * First page of the Load wizard: the user picks a database type from a list and chooses to create
 * a new speed database or open an existing one. For Microsoft Access, a file dialog gives the
 * .accdb path and DbAccess then creates the file or tests the connection. On success it stores the
 * database in LoadWindow.SpeedDatabase and the path in the profile, then goes to
 * LoadPageSelectAvlsData. For Microsoft SQL Server, it records the requested action in
 * Application.Current.Properties and goes to SqlServerConnectPage. ConfigListDatabases and
 * ConfigListDatabaseItem supply the entries shown in the list.
 */
using System;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using Talbenor.SIS.GisLink.Library;
using Microsoft.Win32;

namespace MeldaRen
{
    public partial class LoadPage1 : Page
    {
        private Desktop _sis;
        IntPtr _windowPointer = IntPtr.Zero;
        [System.Runtime.InteropServices.DllImport("user32.dll")]
        static extern IntPtr GetActiveWindow();

        public LoadPage1()
        {
            InitializeComponent();
            _windowPointer = GetActiveWindow();

            // Shared application property recording which ribbon command this wizard is running.
            Application.Current.Properties["Command"] = "Load";

            // Binds the list to a fresh collection of the two supported database types.
            ListDatabaseTypes.ItemsSource = new ConfigListDatabases();
            _sis = (Desktop)Application.Current.Properties["Desktop"];
        }

        private void CancelButton_Click(object sender, RoutedEventArgs e)
        {
            Utils.CloseWindowWithPointer(_windowPointer);
        }


        private void NextButton_Click(object sender, RoutedEventArgs e)
        {
            bool doNext = false;

            // With no list item selected, Next does nothing.
            if (ListDatabaseTypes.SelectedIndex != -1)
            {
                if (RadioButtonCreateNewDatabase.IsChecked == true)
                    LoadWindow.ExistingDatabase = true;
                else
                    LoadWindow.ExistingDatabase = false;

                // The switch keys on the display text of DatabaseType, so each case label must
                // match a ConfigListDatabases entry exactly. An entry with no matching case
                // reaches the default and throws.
                switch (((ConfigListDatabaseItem)(ListDatabaseTypes.SelectedItem)).DatabaseType)
                {
                    case "Microsoft Access":

                        #region Microsoft Access

                        // Full path of the last speed database used. It only seeds the dialogs'
                        // start folder and file name.
                        string startDir = _sis.GetProfileStr("AVLS::speedDatabase$", "");

                        // New Access database
                        if (RadioButtonCreateNewDatabase.IsChecked == true)
                        {
                            // CheckFileExists is false so that a file name that does not exist yet
                            // can be entered for the new database.
                            SaveFileDialog newDlg = new SaveFileDialog()
                            {
                                FileName = "",
                                Title = "Create a Speed database",
                                CheckPathExists = true,
                                CheckFileExists = false,
                                Filter = "Microsoft Access database|*.accdb"
                            };
                            // Only the folder of the remembered path is used when creating a
                            // database.
                            if (!string.IsNullOrEmpty(startDir))
                            {
                                newDlg.InitialDirectory = Utils.GetFolderFromFileName(startDir);
                            }
                            // Cancelling the dialog leaves doNext false, so the page stays where
                            // it is.
                            if (newDlg.ShowDialog() == true)
                            {
                                DbAccess db = new DbAccess(newDlg.FileName);
                                // A failed create clears both LoadWindow.SpeedDatabase and the
                                // saved path, so the next dialog opens without a remembered
                                // folder.
                                if (db.CreateDatabase())
                                {
                                    LoadWindow.SpeedDatabase = db;
                                    // Save it in the ini file
                                    _sis.SetProfileStr("AVLS::speedDatabase$", newDlg.FileName);
                                    doNext = true;
                                }
                                else
                                {
                                    LoadWindow.SpeedDatabase = null;
                                    // Save it in the ini file
                                    _sis.SetProfileStr("AVLS::speedDatabase$", "");
                                    // Show the error
                                    MessageBox.Show(db.ExceptionMessage, Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                                }
                            }
                        }
                        // Existing Access database
                        else if (RadioButtonExistingDatabase.IsChecked == true)
                        {
                            // CheckFileExists makes the dialog accept only a file that is already
                            // on disk.
                            OpenFileDialog f    = new OpenFileDialog()
                            {
                                FileName        = "",
                                Title           = "Select Speed database",
                                CheckPathExists = true,
                                CheckFileExists = true,
                                Multiselect     = false,
                                Filter          = "Microsoft Access database|*.accdb"
                            };
                            if (!String.IsNullOrEmpty(startDir))
                            {
                                // The file name is prefilled only if the remembered file still
                                // exists, while its folder is used either way.
                                if (File.Exists(startDir))
                                    f.FileName = Utils.GetFileNameFromFullPath(startDir);
                                f.InitialDirectory = Utils.GetFolderFromFileName(startDir);
                            }
                            if (f.ShowDialog() == true)
                            {
                                DbAccess db = new DbAccess(f.FileName);
                                // The database is accepted only if a connection can be made.
                                // Otherwise DbAccess.ExceptionMessage explains why.
                                if (db.CanConnectToDatabase())
                                {
                                    LoadWindow.SpeedDatabase = db;
                                    // Save it in the ini file
                                    _sis.SetProfileStr("AVLS::speedDatabase$", f.FileName);
                                    doNext = true;
                                }
                                else
                                {
                                    LoadWindow.SpeedDatabase = null;
                                    // Save it in the ini file
                                    _sis.SetProfileStr("AVLS::speedDatabase$", "");
                                    MessageBox.Show(db.ExceptionMessage, Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                                }
                            }
                        }
                        break;
                    #endregion
                    case "Microsoft SQL Server":

                        #region Microsoft SQL Server

                        if (RadioButtonCreateNewDatabase.IsChecked == true)
                            Application.Current.Properties["SqlDbAction"] = DatabaseAction.NewSpeedDatabase;
                        else if (RadioButtonExistingDatabase.IsChecked == true)
                            Application.Current.Properties["SqlDbAction"] = DatabaseAction.OpenSpeedDatabase;

                        // The SQL Server branch navigates directly and leaves doNext false, so the
                        // navigation after the switch does not run a second time.
                        this.NavigationService.Navigate(new SqlServerConnectPage());
                        break;

                    #endregion

                    default:
                        // Reached only when a list entry's DatabaseType has no case above.
                        throw new NotImplementedException("Database type not supported");
                }
                if (doNext)
                    this.NavigationService.Navigate(new LoadPageSelectAvlsData());
            }
        }

    }

    /// <summary>
    /// Item source for the database type list: SQL Server first, then Access.
    /// </summary>
    public class ConfigListDatabases : System.Collections.ObjectModel.ObservableCollection<ConfigListDatabaseItem>
    {
        public ConfigListDatabases()
        {
            Add(new ConfigListDatabaseItem() { DatabaseType = "Microsoft SQL Server", IconPath = "SQLServer.ico", DatabaseDescription = "Connect to a Microsoft SQL Server database" });
            Add(new ConfigListDatabaseItem() { DatabaseType = "Microsoft Access", IconPath = "DatabaseFile.ico", DatabaseDescription = "Connect to a Microsoft Access database" });
        }
    }

    /// <summary>
    /// One row of the database type list. DatabaseType is both the shown name and the key the Next
    /// switch matches on.
    /// </summary>
    public class ConfigListDatabaseItem
    {
        public string DatabaseType { get; set; }
        public string DatabaseDescription { get; set; }
        public string IconPath { get; set; }
    }

}

/*
 * This is the first page of the load wizard. It lists the configured database types and uses two
 * radio buttons to choose between creating a new speed database and opening an existing one. For
 * "AccessDb" it shows a save or open dialog for a .sqlite file and wraps the file in a DbAccess.
 * It then creates the file or tests the connection, and on success stores the DbAccess in
 * LoadWindow.SpeedDatabase and the path under the profile key "AvlsSpeedDatabase" before moving to
 * LoadPageSelectAvlsData. For "MSSqlServer" it records the chosen action in the application
 * property "SqlServerMode" and moves to SqlServerConnectPage, which does the connecting.
 */
using System.Runtime.InteropServices;
using System.Windows;
using System;
using System.IO;
using Talbenor.SIS.GisLink.Library;
using Microsoft.Win32;

namespace MeldaRen
{
    /// <summary>
    ///     Interaction logic for LoadPage1.xaml
    /// </summary>
    public partial class LoadPage1
    {
        private IntPtr _hSis = IntPtr.Zero;

        private Desktop TheSis;

        /// <summary>
        ///     Initializes a new instance of the <see cref="LoadPage1"/> class.
        /// </summary>
        public LoadPage1()
            {
                InitializeComponent();
                _hSis = GetActiveWindow();
                // Records under "AddInPage" which wizard page is showing.
                Application.Current.Properties["AddInPage"] = "LoadPage1";

                ConfigListDatabases cb = new ConfigListDatabases();
                DatabaseListBox.ItemsSource = cb;

                // TheSis comes from the "SIS_object" property and is used below to read and write
                // profile strings. The cast throws if the stored object is not a Desktop.
                TheSis = (Desktop)Application.Current.Properties["SIS_object"];
            }

        [DllImport("user32.dll", CharSet = CharSet.Auto, ExactSpelling = true)]
        static private extern IntPtr GetActiveWindow();

        private void Cancel_OnClick(object sender, RoutedEventArgs e)
        {
                WindowUtils.CloseWindowByHandle(_hSis);
            }

        private void Next_OnClick(object sender, RoutedEventArgs e)
        {
                // With nothing selected, Next does nothing.
                if ((DatabaseListBox.SelectedIndex == -1))
                {
                    return;
                }
                
                if (NewDatabaseRadio.IsChecked == true)
                {
                    LoadWindow.ExistingDatabase = true;
                }
                else
                {
                    LoadWindow.ExistingDatabase = false;
                }

                // Becomes true only after a file has been created or connected to. A cancelled
                // dialog or a failure leaves it false, so the page stays put.
                bool dbOpen = false;

                // DatabaseType chooses the route: "AccessDb" is a local SQLite file and
                // "MSSqlServer" goes to the connect page. Any other value throws.
                string selection =
                    ((ConfigListDatabaseItem)DatabaseListBox.SelectedItem).DatabaseType;

                switch (selection)
                {
                    case "AccessDb":
                    {
                        // The last database path remembered in the profile. It is used only to
                        // place the dialogs where the user last was.
                        string prevDb = TheSis.GetProfileStr("AvlsSpeedDatabase",
                            string.Empty);

                        if (NewDatabaseRadio.IsChecked == true)
                        {
                            SaveFileDialog sf = new SaveFileDialog
                            {
                                FileName = string.Empty,
                                Title = "Create a New SpeedData Database",
                                CheckPathExists = true,
                                CheckFileExists = false,
                                Filter = "SQLite database (*.sqlite)|*.sqlite"
                            };

                            // The new-file dialog starts in the folder of the previous database,
                            // if there was one.
                            if (!string.IsNullOrEmpty(prevDb))
                            {
                                sf.InitialDirectory = WindowUtils.GetDirectoryPath(prevDb);
                            }

                            bool? result = sf.ShowDialog();
                            if (result == true)
                            {
                                DbAccess dbNew = new DbAccess(sf.FileName);

                                // On failure both LoadWindow.SpeedDatabase and the profile entry
                                // are cleared, so a path that failed is not offered next time, and
                                // the library's ExceptionMessage is shown.
                                if (dbNew.CreateDatabase())
                                {
                                    LoadWindow.SpeedDatabase = dbNew;
                                    TheSis.SetProfileStr("AvlsSpeedDatabase",
                                        sf.FileName);
                                    dbOpen = true;
                                }
                                else
                                {
                                    LoadWindow.SpeedDatabase = null;
                                    TheSis.SetProfileStr("AvlsSpeedDatabase",
                                        string.Empty);

                                    MessageBox.Show(dbNew.ExceptionMessage,
                                        Loader.AddInName, MessageBoxButton.OK,
                                        MessageBoxImage.Warning);
                                }
                            }
                        }
                        else
                        {
                            // If neither radio button is checked, no dialog opens and dbOpen stays
                            // false.
                            if (OpenDatabaseRadio.IsChecked == true)
                            {
                                OpenFileDialog of = new OpenFileDialog
                                {
                                    FileName = string.Empty,
                                    Title = "Open an Existing SpeedData Database",
                                    CheckPathExists = true,
                                    CheckFileExists = true,
                                    Multiselect = false,
                                    Filter = "SQLite database (*.sqlite)|*.sqlite"
                                };
                                if (!string.IsNullOrEmpty(prevDb))
                                {
                                    // The file name is pre-filled only if the previous file still
                                    // exists. The folder is set either way.
                                    if (File.Exists(prevDb))
                                    {
                                        of.FileName = WindowUtils.GetFileName(prevDb);
                                    }

                                    of.InitialDirectory = WindowUtils.GetDirectoryPath(prevDb);
                                }

                                bool? result1 = of.ShowDialog();
                                if (result1 == true)
                                {
                                    DbAccess dbOpened = new DbAccess(of.FileName);

                                    // An existing file is not created again. Being able to connect
                                    // is the test that it is usable.
                                    if (dbOpened.CanConnectToDatabase())
                                    {
                                        LoadWindow.SpeedDatabase = dbOpened;
                                        TheSis.SetProfileStr("AvlsSpeedDatabase",
                                            of.FileName);
                                        dbOpen = true;
                                    }
                                    else
                                    {
                                        LoadWindow.SpeedDatabase = null;
                                        TheSis.SetProfileStr("AvlsSpeedDatabase",
                                            string.Empty);

                                        MessageBox.Show(dbOpened.ExceptionMessage,
                                            Loader.AddInName, MessageBoxButton.OK,
                                            MessageBoxImage.Warning);
                                    }
                                }
                            }
                        }

                        // Navigation happens only on success, whichever radio button was used.
                        if (dbOpen)
                        {
                            NavigationService.Navigate(new LoadPageSelectAvlsData());
                        }
                    }
                        break;
                    case "MSSqlServer":
                    {
                        // If neither radio button is checked, "SqlServerMode" keeps whatever value
                        // it already had.
                        if (NewDatabaseRadio.IsChecked == true)
                        {
                            Application.Current.Properties["SqlServerMode"] =
                                DatabaseAction.NewSpeedDatabase;
                        }
                        else
                        {
                            if (OpenDatabaseRadio.IsChecked == true)
                            {
                                Application.Current.Properties["SqlServerMode"] =
                                    DatabaseAction.OpenSpeedDatabase;
                            }
                        }

                        NavigationService.Navigate(new SqlServerConnectPage());
                    }
                        break;
                    default:
                        throw new NotImplementedException("Database type not valid");
                }
            }
        }
    }

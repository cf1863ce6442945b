/*
 * First page of the "Apply" wizard, where the user picks the speed database type. The constructor
 * sets the shared "Command" property, fills the type list and preselects a type from the last
 * database path kept in the profile. Next either hands SQL Server over to the connect page with an
 * action flag, or opens an Access file, tests the connection and stores the open database on
 * ApplyWindow before going on to overlay selection. The host desktop is read from the "Desktop"
 * application property, so that property must be set before this page is built.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Media3D;


namespace MeldaRen
{
    /// <summary>
    /// Interaction logic for ApplyPage1.xaml
    /// </summary>
    public partial class ApplyPage1 : Page
    {

        #region Fields

        Talbenor.SIS.GisLink.Library.Desktop _sis = null;
        //the last database file name used
        private String _lastDatabase;


        [DllImport("user32.dll", EntryPoint = "GetActiveWindow")]
        private static extern IntPtr GetActiveWindow();
        /// <summary>
        /// Handle of the window that was active when the page was built, used by Cancel to close
        /// it.
        /// </summary>
        IntPtr _windowPointer = IntPtr.Zero;
        #endregion

        public ApplyPage1()
        {
            InitializeComponent();

            // Taken in the constructor, while the hosting window is still the active one.
            _windowPointer = GetActiveWindow();

            System.Windows.Application.Current.Properties["Command"] = "Apply";

            ListDatabaseTypes.ItemsSource = new ConfigListDatabases();
            // The cast fails if the "Desktop" property holds some other type.
            _sis = (Talbenor.SIS.GisLink.Library.Desktop)System.Windows.Application.Current.Properties["Desktop"];

            // String.Empty stands for "no database used before", which leaves the list unselected.
            _lastDatabase = _sis.GetProfileStr("AVLS::speedDatabase$", String.Empty);
            if (_lastDatabase != String.Empty)
            {
               // The indexes follow ConfigListDatabases, which lists SQL Server first and Access
               // second. A remembered .accdb file that no longer exists leaves nothing selected.
               if (_lastDatabase.ToUpper().EndsWith(".ACCDB"))
               {
                    if (File.Exists(_lastDatabase))
                    {
                        ListDatabaseTypes.SelectedIndex = 1;
                    }
                }
                else 
                {
                    //must be SQL Server type
                    ListDatabaseTypes.SelectedIndex = 0;
                }
            }

        }



        private void CancelButton_Click(object sender, RoutedEventArgs e)
        {
            Utils.CloseWindowWithPointer(_windowPointer);
        }

        private void NextButton_Click(object sender, RoutedEventArgs e)
        {
            bool moveOn = false;
            // With no type selected, Next does nothing.
            if (ListDatabaseTypes.SelectedItem == null) return;
            switch (((ConfigListDatabaseItem)ListDatabaseTypes.SelectedItem).DatabaseType)
            {
                // Access leaves the switch and continues to the file dialog below.
                case "Microsoft Access":
                    break;
                case "Microsoft SQL Server":
                    // Tells the SQL Server page which task it serves; the rest of the flow
                    // continues from that page.
                    System.Windows.Application.Current.Properties["SqlDbAction"] = DatabaseAction.OpenSpeedDatabase;
                    NavigationService.Navigate(new SqlServerConnectPage());
                    return;
                default:
                    // Any type string other than these two throws.
                    throw new NotImplementedException("Database type not supported");
            }

            //filter and default folder
            Microsoft.Win32.OpenFileDialog dlg = new Microsoft.Win32.OpenFileDialog();
            dlg.Title = "Select Speed database";
            dlg.CheckPathExists = true;
            dlg.CheckFileExists = true;
            dlg.Multiselect = false;
            dlg.Filter = "Microsoft Access database|*.accdb";
            // For an empty or missing remembered path, no file name is preset.
            if (File.Exists(_lastDatabase))
            {
                dlg.FileName = Utils.GetFileNameFromFullPath(_lastDatabase);
            }
            dlg.InitialDirectory = Utils.GetFolderFromFileName(_lastDatabase);


            // ShowDialog returns a nullable bool; only true counts, so a cancelled dialog keeps
            // the page open.
            bool? result = dlg.ShowDialog();
            if (result == true)
            {
                //Check and store
                DbAccess tSpeedDb = new DbAccess(dlg.FileName);
                bool blnConnect = tSpeedDb.CanConnectToDatabase();
                if (blnConnect)
                {
                    ApplyWindow.SpeedDatabase = tSpeedDb;
                    moveOn = true;
                }
                else
                {
                    // Cleared so that a database that failed to connect is not handed on to later
                    // pages.
                    ApplyWindow.SpeedDatabase = null;
                    //no point in keeping the last bad one
                    _sis.SetProfileStr("AVLS::speedDatabase$", "");
                    MessageBox.Show(tSpeedDb.ExceptionMessage, Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                }
            }
            // Navigation happens only after a successful connection test.
            if (moveOn)
            {
                NavigationService.Navigate(new ApplyPageSelectOverlay());
            }
        }
    }
}

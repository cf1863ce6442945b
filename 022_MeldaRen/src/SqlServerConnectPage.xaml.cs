/*
 * Wizard page that collects SQL Server connection details and moves on once they work. The
 * DatabaseAction stored in Application.Current.Properties sets the prompt and picks which profile
 * keys fill the fields and later store them. The two Speed actions use the DB keys, AVLS data uses
 * the LOAD_DB keys, and the action also picks the page that Next leads to. Next builds a
 * DbSqlServer from the fields, checks the connection, saves the profile and navigates; on failure
 * it shows the database's ExceptionMessage and stays on this page. The database drop-down builds a
 * server-only DbSqlServer to list the catalogs.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Navigation;
using System.Runtime.InteropServices;

using Talbenor.SIS.GisLink.Library;

namespace MeldaRen
{
    public partial class SqlServerConnectPage : Page
    {
        #region Variables

        [DllImport("user32.dll")]
        static extern IntPtr GetActiveWindow();
        /// <summary>
        /// Holds the window that was active when the page was built; Cancel closes that window by
        /// handle.
        /// </summary>
        IntPtr _activeHandle = IntPtr.Zero;

        private Desktop _sis;
        private DbSqlServer _db;
        private DatabaseAction _action;
        /// <summary>
        /// True until the server drop-down first opens, so the server list is fetched only on the
        /// first opening; RefreshServersClick fetches it again on demand.
        /// </summary>
        private bool _initialLoad = true;

        #endregion

        public SqlServerConnectPage()
        {
            InitializeComponent();

            _activeHandle = GetActiveWindow();

            // Both properties must be set before this page is built. A missing Sis gives a null
            // Desktop that the profile reads below dereference, and a missing DatabaseAction makes
            // the enum cast throw.
            this._sis = (Desktop)Application.Current.Properties["Sis"];

            _action = (DatabaseAction)Application.Current.Properties["DatabaseAction"];

            // An action value outside the three cases leaves the label and the fields unset.
            switch (_action)
            {
                case DatabaseAction.OpenSpeedDatabase:
                    actionLabel.Content = "Open a SQL Server based database and then select a Table to use.";
                    OnStartup();
                    break;
                case DatabaseAction.NewSpeedDatabase:
                    actionLabel.Content = "Open a SQL Server server, create a database, add a Table, and then select the Table to use.";
                    OnStartup();
                    break;
                case DatabaseAction.OpenAvlsData:
                    actionLabel.Content = "Open a SQL Server based database and then select a Table to use.";
                    OnLoadStartup();
                    break;
            }
        }

        #region Button Events

        /*===========================================================================================================
        //
        //  Button Events
        //
        //=========================================================================================================*/
        private void BackClick(object sender, RoutedEventArgs e)
        {
            NavigationService.GoBack();
        }

        private void CancelClick(object sender, RoutedEventArgs e)
        {
            WindowUtils.CloseWindowByHandle(_activeHandle);
        }

        private void cmdNext_Click(object sender, RoutedEventArgs e)
        {
            // Authentication index 0 is passed as the trusted flag; index 1 uses the typed login
            // and password.
            _db = new DbSqlServer(serverComboBox.Text, authenticationComboBox.SelectedIndex == 0, userNameTextBox.Text, passwordBox.Password, databaseComboBox.Text);

            switch (_action)
            {
                case DatabaseAction.OpenSpeedDatabase:
                    if (_db.CanConnectToDatabase())
                    {
                        OnNext();
                        NavigationService.Navigate(new SqlServerSelectTablePage(_db));
                    }
                    else
                    {
                        MessageBox.Show(_db.ExceptionMessage, _db.DatabaseType, MessageBoxButton.OK, MessageBoxImage.Warning);
                    }

                    break;
                // For a new database the server alone must answer first. If no existing catalog
                // matches the typed name, ignoring case, the database is created; otherwise the
                // existing one is opened. Either path then goes to table creation.
                case DatabaseAction.NewSpeedDatabase:
                    if (_db.CanConnectToServer())
                    {
                        if (_db.DatabaseList().FindIndex(i => i.Equals(databaseComboBox.Text, StringComparison.OrdinalIgnoreCase)) == -1)
                        {
                            // The profile is written before CreateDatabase, so the entries stay
                            // saved even if creation fails.
                            OnNext();

                            if (_db.CreateDatabase(databaseComboBox.Text))
                            {
                                NavigationService.Navigate(new SqlServerCreateTable(_db));
                            }
                            else
                            {
                                MessageBox.Show(_db.ExceptionMessage, _db.DatabaseType, MessageBoxButton.OK, MessageBoxImage.Warning);
                            }
                        }
                        else
                        {
                            if (_db.CanConnectToDatabase())
                            {
                                OnNext();
                                NavigationService.Navigate(new SqlServerCreateTable(_db));
                            }
                            else
                            {
                                MessageBox.Show(_db.ExceptionMessage, _db.DatabaseType, MessageBoxButton.OK, MessageBoxImage.Warning);
                            }
                        }
                    }
                    else
                    {
                        MessageBox.Show(_db.ExceptionMessage, _db.DatabaseType, MessageBoxButton.OK, MessageBoxImage.Warning);
                    }
                    break;
                // AVLS data saves its fields under the LOAD_DB keys, separate from the Speed
                // database settings.
                case DatabaseAction.OpenAvlsData:
                    if (_db.CanConnectToDatabase())
                    {
                        OnLoadStart();
                        NavigationService.Navigate(new LoadAvlsSqlChoice(_db));
                    }
                    else
                    {
                        MessageBox.Show(_db.ExceptionMessage, _db.DatabaseType, MessageBoxButton.OK, MessageBoxImage.Warning);
                    }

                    break;
            }
        }

        private void RefreshServersClick(object sender, RoutedEventArgs e)
        {
            serverComboBox.ItemsSource = DbSqlServer.ServerList();
        }

        private void cmbServer_DropDownOpened(object sender, EventArgs e)
        {
            if (_initialLoad)
            {
                serverComboBox.ItemsSource = DbSqlServer.ServerList();
            }
            _initialLoad = false;
        }
        #endregion

        #region Utility Functions
        /*===========================================================================================================
        //
        //  Utility Functions
        //
        //=========================================================================================================*/

        private void chk_Event(object sender, RoutedEventArgs e)
        {
            // Next starts disabled. It is enabled only when server and database are non-blank and,
            // for index 1 (login authentication), both user name and password are non-empty; any
            // other index counts as enough. For example, with server and database filled, index 1
            // and an empty password, Next stays disabled.
            nextButton.IsEnabled = false;

            if (!string.IsNullOrWhiteSpace(serverComboBox.Text))
            {
                if (!string.IsNullOrWhiteSpace(databaseComboBox.Text))
                {
                    if (authenticationComboBox.SelectedIndex == 1) // means its not a Trusted_Connection, hence needs a login/pwd
                    {
                        if ((userNameTextBox.Text.Length > 0) && (passwordBox.Password.Length > 0))
                        {
                            nextButton.IsEnabled = true;
                        }
                    }
                    else // trusted connection so enough information have been supplied
                    {
                        nextButton.IsEnabled = true;
                    }
                }
            }
        }

        private void selectDataCombo_DropDownOpened(object sender, EventArgs e)
        {
            // The list is rebuilt on every opening from a DbSqlServer without a catalog. That
            // object also replaces _db until Next builds a fresh one.
            databaseComboBox.ItemsSource = null;
            _db = new DbSqlServer(serverComboBox.Text, authenticationComboBox.SelectedIndex == 0, userNameTextBox.Text, passwordBox.Password);
            databaseComboBox.ItemsSource = _db.DatabaseList();

            // Reselects the entry whose text equals the typed database name. With no match the
            // index is -1, and if several matched the last one would win.
            int _i = -1;
            for(int i=0;i<databaseComboBox.Items.Count;i++)
            {
                if(databaseComboBox.Items[i].ToString() == databaseComboBox.Text)
                {
                    _i = i;
                }
            }
            databaseComboBox.SelectedIndex = _i;
        }

        private void OnStartup()
        {
            serverComboBox.Text = _sis.GetProfileStr(Profile_DB_Server, string.Empty);

            // The stored text "Yes" or "True" (any case) selects Windows authentication. OnNext stores
            // bool.ToString() ("True"/"False"), so a value saved by this page reads back as the
            // authentication that was chosen.
            string trusted = _sis.GetProfileStr(Profile_DB_Trusted, string.Empty);
            if (string.Equals(trusted, "Yes", StringComparison.OrdinalIgnoreCase) || string.Equals(trusted, "True", StringComparison.OrdinalIgnoreCase))
            {
                authenticationComboBox.SelectedIndex = 0;
            }
            else
            {
                authenticationComboBox.SelectedIndex = 1;
            }

            userNameTextBox.Text = _sis.GetProfileStr(Profile_DB_Login, string.Empty);
            databaseComboBox.Text = _sis.GetProfileStr(Profile_DB_Catalog, string.Empty);
        }

        /// <summary>
        /// Same as OnStartup but reads the LOAD_DB keys, with the same Yes/True rule for the
        /// trusted flag.
        /// </summary>
        private void OnLoadStartup()
        {
            serverComboBox.Text = _sis.GetProfileStr(Profile_LOAD_DB_Server, string.Empty);

            string loadTrusted = _sis.GetProfileStr(Profile_LOAD_DB_Trusted, string.Empty);
            if (string.Equals(loadTrusted, "Yes", StringComparison.OrdinalIgnoreCase) || string.Equals(loadTrusted, "True", StringComparison.OrdinalIgnoreCase))
            {
                authenticationComboBox.SelectedIndex = 0;
            }
            else
            {
                authenticationComboBox.SelectedIndex = 1;
            }

            userNameTextBox.Text = _sis.GetProfileStr(Profile_LOAD_DB_Login, string.Empty);
            databaseComboBox.Text = _sis.GetProfileStr(Profile_LOAD_DB_Catalog, string.Empty);
        }

        /// <summary>
        /// Stores the server, the trusted flag as "True" or "False", the login and the catalog
        /// under the DB keys. The password is not stored, so the startup methods never fill it in.
        /// </summary>
        private void OnNext()
        {
            _sis.SetProfileStr(Profile_DB_Server, serverComboBox.Text);
            _sis.SetProfileStr(Profile_DB_Trusted, (authenticationComboBox.SelectedIndex==0).ToString());
            _sis.SetProfileStr(Profile_DB_Login, userNameTextBox.Text);
            _sis.SetProfileStr(Profile_DB_Catalog, databaseComboBox.Text);
        }

        /// <summary>
        /// Counterpart of OnNext for the LOAD_DB keys, called only on the AVLS data path.
        /// </summary>
        private void OnLoadStart()
        {
            _sis.SetProfileStr(Profile_LOAD_DB_Server, serverComboBox.Text);
            _sis.SetProfileStr(Profile_LOAD_DB_Trusted, (authenticationComboBox.SelectedIndex == 0).ToString());
            _sis.SetProfileStr(Profile_LOAD_DB_Login, userNameTextBox.Text);
            _sis.SetProfileStr(Profile_LOAD_DB_Catalog, databaseComboBox.Text);
        }
        #endregion
    }
}

using System;
using System.Windows;
using System.Windows.Controls;
using System.Runtime.InteropServices;

namespace Gazetteer
{
    /// <summary>
    /// Interaction logic for ConfigWizardPage2Sqlserver.xaml
    /// </summary>
    public partial class ConfigWizardPage2Sqlserver : Page
    {
        /// <summary>
        /// Declare Variables
        /// </summary>
        IntPtr hpmain = IntPtr.Zero;
        // DLL to get handle on this wizard page
        [DllImport("user32.dll", CallingConvention = CallingConvention.StdCall)]
        static extern IntPtr GetActiveWindow();
        /// <summary>
        /// Also replaced whenever the database list drops down, so it may hold a connection with no
        /// database until Next is clicked.
        /// </summary>
        dbSQLServer DB;

        public ConfigWizardPage2Sqlserver()
        {
            InitializeComponent();
            // Taken in the constructor, so Cancel closes the window active when this page was
            // built.
            hpmain = GetActiveWindow();
            LoadSettings();
        }


        /// <summary>
        /// Close wizard and return to previous GisLink map document window
        /// </summary>
        private void bCancel_Click(object sender, RoutedEventArgs e)
        {
            Utils.CloseWindowWithPointer(hpmain);
        }

        /// <summary>
        /// enable Next button if relevant information have been provided in the controls
        /// </summary>
        private void SqlServerTextChanged(object sender, RoutedEventArgs e)
        {
            // Server and database must hold more than whitespace; user and password are required
            // only for the second authentication choice.
            bool bEnable = false;
            if (!String.IsNullOrWhiteSpace(serverComboBox.Text) && !String.IsNullOrWhiteSpace(databaseComboBox.Text))
            {
                // Index 1 is the SQL Server Authentication item; any other index, including none,
                // needs no credentials.
                if (authComboBox.SelectedIndex == 1)
                {
                    if (userTextBox.Text.Length > 0 && passwordBox.Password.Length > 0)
                        bEnable = true;
                }
                else
                {
                    bEnable = true;
                }
            }
            nextButton.IsEnabled = bEnable;
        }

        /// <summary>
        /// If the connection is passed move to the next page of the configuration wizard
        /// </summary>
        private void bNext_Click(object sender, RoutedEventArgs e)
        {
            // Index 0 means Windows authentication; user and password are still passed but the
            // flag decides their use.
            DB = new dbSQLServer(serverComboBox.Text, authComboBox.SelectedIndex == 0, userTextBox.Text, passwordBox.Password, databaseComboBox.Text);
            if (DB.TestConnection())
            {
                SaveSettings();
                
                Gazetteer gaz = new Gazetteer(String.Empty);
                gaz.Database = DB;

                NavigationService.Navigate(new ConfigWizardPage3SelectTable(gaz));
            }
        }

        /// <summary>
        /// Back gazetteer configuration wizard to previous page
        /// </summary>
        private void bBack_Click(object sender, RoutedEventArgs e)
        {
            NavigationService.GoBack();
        }

        /// <summary>
        /// Refresh the list of available servers
        /// </summary>
        private void bRefreshServers_Click(object sender, RoutedEventArgs e)
        {
            serverComboBox.ItemsSource = dbSQLServer.ServerList();
        }

        /// <summary>
        /// On combobox drop down list, fill it if it is still empty
        /// </summary>
        private void cbServer_DropDownOpened(object sender, EventArgs e)
        {
            // Filled only while empty, so the server scan runs once unless Refresh is pressed.
            if (serverComboBox.Items.Count == 0)
            {
                serverComboBox.ItemsSource = dbSQLServer.ServerList();
            }
        }

        /// <summary>
        /// On combobox drop down list
        /// </summary>
        private void cbDatabase_DropDownOpened(object sender, EventArgs e)
        {
            // Clearing first keeps a stale list from the previous server showing if the lookup
            // fails.
            databaseComboBox.ItemsSource = null;

            // Built without a database, so the list comes from the server chosen now rather than
            // from a saved connection.
            DB = new dbSQLServer(serverComboBox.Text, authComboBox.SelectedIndex == 0, userTextBox.Text, passwordBox.Password);
            databaseComboBox.ItemsSource = DB.DatabaseList();

            // Stays -1 when the saved database is absent, which clears the selection; with
            // duplicate names the last match wins.
            int itemIndex = -1;
            for (int i = 0; i < databaseComboBox.Items.Count; i++)
            {
                if (databaseComboBox.Items[i].ToString() == Loader.UserDatabaseCriteria.SQLDatabase)
                    itemIndex = i;
            }
            databaseComboBox.SelectedIndex = itemIndex;
        }

        #region Settings
        private void LoadSettings()
        {
            
            serverComboBox.Text = Loader.UserDatabaseCriteria.SQLServer;
            if (Loader.UserDatabaseCriteria.SQLWindowsAuthentication)
                authComboBox.SelectedIndex = 0;
            else
                authComboBox.SelectedIndex = 1;

            userTextBox.Text = Loader.UserDatabaseCriteria.SQLUser;
            databaseComboBox.Text = Loader.UserDatabaseCriteria.SQLDatabase;
        }

        private void SaveSettings()
        {
            Loader.UserDatabaseCriteria.SQLServer = serverComboBox.Text;
            // Only index 0 counts as Windows authentication.
            Loader.UserDatabaseCriteria.SQLWindowsAuthentication = authComboBox.SelectedIndex == 0;
            Loader.UserDatabaseCriteria.SQLUser = userTextBox.Text;
            Loader.UserDatabaseCriteria.SQLDatabase = databaseComboBox.Text;
        }
        #endregion


    }
}

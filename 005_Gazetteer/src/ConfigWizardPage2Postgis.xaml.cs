using System;
using System.Windows;
using System.Windows.Controls;
using System.Runtime.InteropServices;

namespace Gazetteer
{
    /// <summary>
    /// Interaction logic for ConfigWizardPage2Postgis.xaml
    /// </summary>
    public partial class ConfigWizardPage2Postgis : Page
    {
        /// <summary>
        /// Declare Variables
        /// </summary>
        IntPtr hpmain = IntPtr.Zero;

        [DllImport("user32.dll", CallingConvention = CallingConvention.StdCall)]
        static extern IntPtr GetActiveWindow();
        /// <summary>
        /// Set only once the connection test passes; each Next click replaces it.
        /// </summary>
        dbPostGis DB;

        public ConfigWizardPage2Postgis()
        {
            InitializeComponent();
            // Taken in the constructor, so Cancel closes the window that was active when this page
            // was built.
            hpmain = GetActiveWindow();
            LoadSettings();
        }

        /// <summary>
        /// enable Next button if bot the server and user text are populated
        /// </summary>
        private void PostgisTextChanged(object sender, RoutedEventArgs e)
        {
            // All five fields, port included, must be non-empty; the port is not checked to be
            // numeric here.
            if (serverTextBox.Text.Length > 0 && databaseTextBox.Text.Length > 0 && userTextBox.Text.Length > 0 && portTextBox.Text.Length > 0 && passwordBox.Password.Length > 0)
                nextButton.IsEnabled = true;
            else
                nextButton.IsEnabled = false;
        }

        /// <summary>
        /// Close wizard and return to previous GisLink map document window
        /// </summary>
        private void bCancel_Click(object sender, RoutedEventArgs e)
        {
            Utils.CloseWindowWithPointer(hpmain);
        }

        /// <summary>
        /// If the connection is passed move to the next page of the configuration wizard
        /// </summary>
        private void bNext_Click(object sender, RoutedEventArgs e)
        {
            DB = new dbPostGis();

            DB.Source = serverTextBox.Text;
            DB.Port = portTextBox.Text;
            DB.DbName = databaseTextBox.Text;
            DB.User = userTextBox.Text;
            // The password goes in as plain text from the box; it is not saved with the other
            // settings.
            DB.SetUnencryptedPassword(passwordBox.Password);

            if (DB.TestConnection())
            {
                // Saved only after a passing test, so failed details never replace the last
                // working ones.
                SaveSettings();
                
                // A fresh Gazetteer on each connect discards any choices made on later pages.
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

        #region Settings
        private void LoadSettings()
        {
            serverTextBox.Text = Loader.UserDatabaseCriteria.PGServer;
            // The port is kept as text and restored as typed.
            portTextBox.Text = Loader.UserDatabaseCriteria.PGPort;
            databaseTextBox.Text = Loader.UserDatabaseCriteria.PGDatabase;
            userTextBox.Text = Loader.UserDatabaseCriteria.PGUser;
        }

        private void SaveSettings()
        {
            Loader.UserDatabaseCriteria.PGServer = serverTextBox.Text;
            Loader.UserDatabaseCriteria.PGPort = portTextBox.Text;
            Loader.UserDatabaseCriteria.PGDatabase = databaseTextBox.Text;
            Loader.UserDatabaseCriteria.PGUser = userTextBox.Text;
        }
        #endregion
    }
}

using System;
using System.Windows;
using System.Windows.Controls;
using System.Runtime.InteropServices;

namespace Gazetteer
{
    /// <summary>
    /// Interaction logic for ConfigWizardPage2Oracle.xaml
    /// </summary>
    public partial class ConfigWizardPage2Oracle : Page
    {
        // Declare Variable
        IntPtr hpmain = IntPtr.Zero;
        // dll to get handle on this wizard page
        [DllImport("user32.dll", CallingConvention = CallingConvention.StdCall)]
        static extern IntPtr GetActiveWindow();
        /// <summary>
        /// Set only once the connection test passes; each Next click replaces it with a fresh
        /// connection built from the current fields.
        /// </summary>
        dbOracle DB;

        public ConfigWizardPage2Oracle()
        {
            InitializeComponent();
            // Taken in the constructor, so Cancel closes whichever window was active when this
            // page was built, not whichever is active at click time.
            hpmain = GetActiveWindow();
            LoadSettings();
        }


        /// <summary>
        /// enable Next button if bot the server and user text are populated
        /// </summary>
        private void OracleTextChanged(object sender, RoutedEventArgs e)
        {
            // All three fields must be non-empty before Next is enabled; whitespace alone counts
            // as filled in.
            if (serverTextBox.Text.Length > 0 && userTextBox.Text.Length > 0 && passwordBox.Password.Length > 0)
                nextButton.IsEnabled = true;
            else
                nextButton.IsEnabled = false;
        }

        /// <summary>
        /// If the connection is passed move to the next page of the configuration wizard
        /// </summary>
        private void bNext_Click(object sender, RoutedEventArgs e)
        {
            // A failed test leaves the wizard on this page and saves nothing.
            DB = new dbOracle(serverTextBox.Text, userTextBox.Text, passwordBox.Password);
            if (DB.TestConnection())
            {
                // Settings are saved only after a successful test, so details that fail never
                // overwrite the last working ones.
                SaveSettings();
                
                // A fresh Gazetteer is built each time, so going back and reconnecting drops any
                // table or field choices made on later pages.
                Gazetteer gaz = new Gazetteer(String.Empty);
                gaz.Database = DB;

                NavigationService.Navigate(new ConfigWizardPage3SelectTable(gaz));
            }

        }

        /// <summary>
        /// Close wizard and return to previous GisLink map document window
        /// </summary>
        private void bCancel_Click(object sender, RoutedEventArgs e)
        {
            Utils.CloseWindowWithPointer(hpmain);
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
            // The password is never stored, so the user must type it again and Next stays disabled
            // until they do.
            serverTextBox.Text = Loader.UserDatabaseCriteria.OracleServer;
            userTextBox.Text = Loader.UserDatabaseCriteria.OracleUser;
        }

        private void SaveSettings()
        {
            Loader.UserDatabaseCriteria.OracleServer = serverTextBox.Text;
            Loader.UserDatabaseCriteria.OracleUser = userTextBox.Text;
        }
        #endregion
    }
}

/*
 * Page where the user types a custom SQL statement for reading AVLS data. It restores the last
 * statement from the GisLink profile. On Next it checks the text with DbSqlServer.CheckCustomSql,
 * and if that passes it saves the text and goes to LoadAvlsSqlConfigTable4, whose constructor
 * prepares the query and counts the records.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Navigation;
using Talbenor.SIS.GisLink.Library;

namespace MeldaRen
{
    public partial class LoadAvlsSqlCustom : Page
    {
        private DbSqlServer _db;
        private Desktop _sis;
        IntPtr _windowPointer = IntPtr.Zero;
        [System.Runtime.InteropServices.DllImport("user32.dll")]
        static extern IntPtr GetActiveWindow();

        public LoadAvlsSqlCustom(DbSqlServer Db)
        {
            InitializeComponent();
            _windowPointer = GetActiveWindow();

            _db                             = Db;
            _sis                            = (Desktop)Application.Current.Properties["Desktop"];

            // Recall from ini file
            string s                        = _sis.GetProfileStr("AVLS::SqlAvls::CustomSql$", "");
            // An empty profile value means nothing was saved, so the text box keeps its initial
            // content.
            if (s != "")
            {
                TextBoxCustomSql.Text = s;
            }
        }

        /// <summary>
        /// Nvaigate back to previous page
        /// </summary>
        private void BackButton_Click(object sender, RoutedEventArgs e)
        {
            this.NavigationService.GoBack();
        }


        /// <summary>
        /// Cancel button clicked
        /// </summary>
        private void CancelButton_Click(object sender, RoutedEventArgs e)
        {
            Utils.CloseWindowWithPointer(_windowPointer);
        }


        /// <summary>
        /// Next button clicked - go to next page
        /// </summary>
        private void NextButton_Click(object sender, RoutedEventArgs e)
        {
            string err;
            // On failure err carries the message shown to the user, who stays on the page to edit
            // the SQL.
            if(!DbSqlServer.CheckCustomSql(TextBoxCustomSql.Text, out err))
            {
                MessageBox.Show(err, Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return;
            }
            // The statement is saved only after it passes the check, so this page never writes
            // rejected SQL to the profile.
            _sis.SetProfileStr("AVLS::SqlAvls::CustomSql$", TextBoxCustomSql.Text);
            this.NavigationService.Navigate(new LoadAvlsSqlConfigTable4(_db));
        }

    }
}

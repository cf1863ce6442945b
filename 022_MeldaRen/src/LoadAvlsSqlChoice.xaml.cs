/*
 * Wizard page that asks whether AVLS data is loaded by picking a table or by writing custom SQL.
 * The constructor pre-selects a radio button from the "LoadAvlsSqlChoice" profile string. Continue
 * writes the choice back, sets LoadWindow.UseCustomSql and navigates to SqlServerSelectTablePage
 * or LoadAvlsSqlCustom, passing on the same DbSqlServer.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Navigation;
using Talbenor.SIS.GisLink.Library;
using System.Runtime.InteropServices;

namespace MeldaRen
{
    /// <summary>
    /// Interaction logic for LoadAvlsSqlChoice.xaml
    /// </summary>
    public partial class LoadAvlsSqlChoice : Page
    {
        private IntPtr hWnd = IntPtr.Zero;
        private DbSqlServer Db;
        private Desktop mapExplorer;

        [DllImport("user32.dll")]
        private static extern IntPtr GetActiveWindow();

        public LoadAvlsSqlChoice(DbSqlServer Db)
        {
            InitializeComponent();
            // Captures the window that is active on this thread while the page is built; Close
            // later closes that handle rather than looking the window up again.
            hWnd = GetActiveWindow();
            this.Db = Db;
            mapExplorer = (Desktop)Application.Current.Properties["SIS_object"];

            string usertype = mapExplorer.GetProfileStr("LoadAvlsSqlChoice", "FALSE");
            // Only the exact text "FALSE" selects the table option; any other stored value,
            // including "TRUE", selects custom SQL.
            if (usertype == "FALSE") {
                this.selectTableRadio.IsChecked = true;
            }
            else
            {
                this.customSqlRadio.IsChecked = true;
            }
        }
        private void Button_Back_Click(object sender, RoutedEventArgs e)
        {
            this.NavigationService.GoBack();
        }
        private void Button_Close_Click(object sender, RoutedEventArgs e)
        {
            WindowUtils.CloseWindowByHandle(hWnd);
        }
        private void Button_Continue_Click(object sender, RoutedEventArgs e)
        {
            // If neither radio button is checked, neither branch runs and the page stays where it
            // is.
            if (this.selectTableRadio.IsChecked.Value)
            {
                this.mapExplorer.SetProfileStr("LoadAvlsSqlChoice", "FALSE");
                LoadWindow.UseCustomSql = false;
                this.NavigationService.Navigate(new SqlServerSelectTablePage(Db));
            }
            else if (this.customSqlRadio.IsChecked.Value)
            {
                this.mapExplorer.SetProfileStr("LoadAvlsSqlChoice", "TRUE");
                LoadWindow.UseCustomSql = true;
                this.NavigationService.Navigate(new LoadAvlsSqlCustom(Db));
            }
        }
        private void RadioButton_Checked(object sender, RoutedEventArgs e)
        {
            // Next becomes enabled as soon as either of the two options is checked.
            if (this.selectTableRadio.IsChecked.Value || this.customSqlRadio.IsChecked.Value)
            {
                this.nextButton.IsEnabled = true;
            }
            else
            {
                this.nextButton.IsEnabled = false;
            }
        }
    }
}

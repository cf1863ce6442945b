using System.Windows;
using System.Windows.Controls;

namespace Talbenor.WorkloadModeller.UserInterface
{
    /// <summary>
    /// The first page of the database windows: a SQL Server database or a database file. The
    /// action the window was opened for stays in the application properties for the next page.
    /// </summary>
    public partial class PageSelectDatabaseType : Page
    {
        public PageSelectDatabaseType()
        {
            InitializeComponent();
        }

        private void buttonNext_Click(object sender, RoutedEventArgs e)
        {
            if (sqlServerRadio.IsChecked == true)
            {
                NavigationService.Navigate(new PageSqlServer());
            }
            else
            {
                NavigationService.Navigate(new PageDataFile());
            }
        }

        private void buttonCancel_Click(object sender, RoutedEventArgs e)
        {
            Window.GetWindow(this).Close();
        }
    }
}

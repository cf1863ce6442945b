using System;
using System.Windows;
using System.Windows.Controls;
using System.Runtime.InteropServices;

namespace Gazetteer
{
    /// <summary>
    /// Interaction logic for ConfigWizardPage3SelectTable.xaml
    /// </summary>
    public partial class ConfigWizardPage3SelectTable : Page
    {
        /// <summary>
        /// Shared with later pages, which write their choices into this same object.
        /// </summary>
        Gazetteer gazetteer;
        // Declare Variable
        IntPtr hpmain = IntPtr.Zero;
        // dll to get handle on this wizard page
        [DllImport("user32.dll", CallingConvention = CallingConvention.StdCall)]
        static extern IntPtr GetActiveWindow();

        public ConfigWizardPage3SelectTable(Gazetteer gaz)
        {
            InitializeComponent();
            // Taken in the constructor, so Cancel closes the window active when this page was
            // built.
            hpmain = GetActiveWindow();
            gazetteer = gaz;

            // The grid lists owner in column 0 and table name in column 1, which Next depends on.
            tablesGrid.DataContext = gazetteer.Database.TableList().DefaultView;          
        }

        //
        // Navigate to the next wizard page, after which the user's selections will be stored with the Gazetteer object
        // assigned to this Page
        //
        private void bNext_Click(object sender, RoutedEventArgs e)
        {
            // With no row selected this is null, and nothing is done.
            System.Data.DataRowView row = (System.Data.DataRowView)tablesGrid.SelectedItem;
            if (row == null) return;
            // Owner and table are set on the shared connection, so going back and choosing another
            // table overwrites them.
            gazetteer.Database.Owner = row[0].ToString();
            gazetteer.Database.Table = row[1].ToString();

            // Columns are read for the same owner and table just stored.
            var tableColumns = gazetteer.Database.TableColumnsAsGazetteerFields(row[0].ToString(), row[1].ToString());
            NavigationService.Navigate(new ConfigWizardPage4EastNorthPostcode(gazetteer, tableColumns));
        }

        //
        // Close the wizard and return to the GisLink1 map document window
        //
        private void bCancel_Click(object sender, RoutedEventArgs e)
        {
            Utils.CloseWindowWithPointer(hpmain);
        }

        //
        // Return to the previous wizard page
        //
        private void bBack_Click(object sender, RoutedEventArgs e)
        {
            NavigationService.GoBack();
        }

        //
        // When the control is displayed, if there is only one table in the grid, select it automatically
        //
        private void dgTables_Loaded(object sender, RoutedEventArgs e)
        {
            // With exactly one table it is picked automatically so Next can be used without a
            // click.
            if (tablesGrid.Items.Count == 1)
            {
                tablesGrid.SelectedIndex = 0;
            }
        }
    }
}

/*
 * Wizard page listing the tables of the connected database: speed tables for OpenSpeedDatabase,
 * all tables otherwise. Choosing one copies its schema and name into the DbSqlServer and navigates
 * onward. AVLS data goes to table configuration. The Speed path uses the LoadButton property to
 * pick between the Apply Labels and Create Overlay flows, storing the connection on the matching
 * window's static SpeedDatabase.
 */
using System;
using System.Data;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Navigation;

using Talbenor.SIS.GisLink.Library;

namespace MeldaRen
{
    public partial class SqlServerSelectTablePage : Page
    {
        #region Variables
        
        [DllImport("user32.dll")]
        static extern IntPtr GetActiveWindow();
        IntPtr _activeHandle = IntPtr.Zero;

        private Desktop _sis;
        private DbSqlServer _db;
        private DatabaseAction _action;

        #endregion

        public SqlServerSelectTablePage(DbSqlServer Db)
        {
            InitializeComponent();

            _activeHandle = GetActiveWindow();

            _db = Db;

            this._sis = (Desktop)Application.Current.Properties["Sis"];

            _action = (DatabaseAction)Application.Current.Properties["DatabaseAction"];

            // Any action other than OpenSpeedDatabase, including NewSpeedDatabase, gets the full
            // table list.
            if (_action == DatabaseAction.OpenSpeedDatabase)
            {
                titleTextBlock.Text = "Select the table to use:";
                tablesDataGrid.DataContext = _db.SpeedTables();
            }
            else
            {
                titleTextBlock.Text = "Select the AVLS data table to use:";
                tablesDataGrid.DataContext = _db.TableList();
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

        private void Selection(object sender, RoutedEventArgs e)
        {
            // Expects a selected DataRowView whose columns 0 and 1 hold the schema and the table
            // name. With no selection the cast gives null and the indexer throws.
            DataRowView dr = (DataRowView)tablesDataGrid.SelectedItem;

            _db.Schema = dr[0].ToString();
            _db.TableName = dr[1].ToString();

            if (_action == DatabaseAction.OpenAvlsData)
            {
                NavigationService.Navigate(new LoadAvlsSqlConfigTable1(_db));
            }
            else
            {
                // The cases match the captions of the two ribbon buttons in Loader; any other
                // value only shows an error and stays on this page.
                switch((string)Application.Current.Properties["LoadButton"])
                {
                    case "Apply Labels":
                        ApplyWindow.SpeedDatabase = _db;
                        NavigationService.Navigate(new ApplyPageSelectOverlay());
                        break;

                    case "Create Overlay":
                        LoadWindow.SpeedDatabase = _db;
                        NavigationService.Navigate(new LoadPageSelectAvlsData());
                        break;

                    default:
                        MessageBox.Show("Apply or Load Button unknown.", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Hand);
                        break;
                }
            }
        }

        private void selectedTableChanged(object sender, SelectionChangedEventArgs e)
        {
            // Next is enabled on the first selection and is not disabled again by this handler.
            if (tablesDataGrid.SelectedIndex > -1)
            {
                nextButton.IsEnabled = true;
            }
        }
        #endregion
    }
}

/*
 * Shows the tables of a connected database in a grid: speed tables for OpenSpeedDatabase and all
 * tables otherwise. On Next it stores the chosen schema and table on the DbSqlServer. The action
 * property decides the next page. AVLS data goes to the AVLS configuration page, while speed
 * databases are routed by the Command property to either the Apply or the Load wizard.
 */
using System;
using System.Security.Cryptography.X509Certificates;
using System.Windows;
using System.Windows.Controls;

using System.Data;

using System.Runtime.InteropServices;

namespace MeldaRen
{
   public partial class SqlServerSelectTablePage : Page
   {
      private Talbenor.SIS.GisLink.Library.Desktop _sis;

      [DllImport("user32.dll")]
      private static extern IntPtr GetActiveWindow();

      IntPtr _windowPointer = IntPtr.Zero;
      private DbSqlServer _db;
      private DatabaseAction _databaseAction;

      public SqlServerSelectTablePage(DbSqlServer Db)
      {
         InitializeComponent();
         _windowPointer = GetActiveWindow();
         _db = Db;
         _sis = (Talbenor.SIS.GisLink.Library.Desktop)System.Windows.Application.Current.Properties["Desktop"];
         _databaseAction = (DatabaseAction)System.Windows.Application.Current.Properties["SqlDbAction"];

         if (_databaseAction == DatabaseAction.OpenSpeedDatabase)
         {
            PageTitle.Text = "Select speed table";
            DataGridTables.DataContext = _db.SpeedTables();
         }
         else
         {
            PageTitle.Text = "Select AVLS data table";
            DataGridTables.DataContext = _db.TableList();
         }
      }
      private void BackButton_Click(object sender, RoutedEventArgs e)
      {
         NavigationService.GoBack();
      }    
      private void CancelButton_Click(object sender, RoutedEventArgs e)
      {
         Utils.CloseWindowWithPointer(_windowPointer);
      }
      private void NextButton_Click(object sender, RoutedEventArgs e)
      {
         // Expects grid rows to be DataRowView, with the schema in column 0 and the table name in
         // column 1; Next is first enabled by a grid selection.
         DataRowView selectedTable = (DataRowView)DataGridTables.SelectedItem;
         _db.Schema = selectedTable[0].ToString();
         _db.TableName = selectedTable[1].ToString();

         if (_databaseAction == DatabaseAction.OpenAvlsData) NavigationService.Navigate(new LoadAvlsSqlConfigTable1(_db));
         else
         {
            // Command is an application property set by the caller; any value other than Apply or
            // Load shows an error and stays on this page.
            switch((string)System.Windows.Application.Current.Properties["Command"])
            {
             case "Apply": 
                ApplyWindow.SpeedDatabase = _db;
                NavigationService.Navigate(new ApplyPageSelectOverlay());
                break;

             case "Load":
                LoadWindow.SpeedDatabase = _db;
                NavigationService.Navigate(new LoadPageSelectAvlsData());
                break;

               default: MessageBox.Show("Database action not supported", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Hand);
                 break;
            } // command
         } // !LoadAVLS
      }

      /// <summary>
      /// Next is only ever enabled here, never disabled again.
      /// </summary>
      private void DataGridTables_SelectionChanged(object sender, SelectionChangedEventArgs e)
      {
         if (DataGridTables.SelectedIndex != -1) NextButton.IsEnabled = true;
      }
   }

}

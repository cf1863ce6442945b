/*
 * Lets the user pick a schema and type a new table name in a connected database, and warns when
 * that schema.table pair already exists. On Next it makes sure the schema exists, creates the
 * table and passes the database on to the load wizard. Existing tables are read once at
 * construction into _tables. TableExistsWarning rechecks the pair against that list whenever the
 * table text changes or the schema drop-down closes.
 */
using System;
using System.Collections.Generic;
using System.Security.Cryptography.X509Certificates;
using System.Windows;
using System.Windows.Controls;

using System.Runtime.InteropServices;

namespace MeldaRen
{
   public partial class SqlServerCreateTable : Page
   {
      [DllImport("user32.dll")]
      private static extern IntPtr GetActiveWindow();

      IntPtr _windowPointer = IntPtr.Zero;

      DbSqlServer _db;
      /// <summary>
      /// Snapshot of existing tables as schema.table strings, taken once, so tables added later are
      /// not reflected.
      /// </summary>
      List<string> _tables;

      public SqlServerCreateTable(DbSqlServer Db)
      {
         InitializeComponent();
         _windowPointer = GetActiveWindow();
         _db = Db;
         ComboBoxSchemas.ItemsSource = _db.SchemaList();

         _tables = _db.StringListSchemaAndTables();
         // Called here so the label and Next start in a matching state; with empty fields Next
         // starts enabled and the blank checks in NextButton_Click apply.
         TableExistsWarning();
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
         if (string.IsNullOrWhiteSpace(ComboBoxSchemas.Text))
         {
            MessageBox.Show("Schema not set", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation); 
         }
         else if (string.IsNullOrWhiteSpace(TextBoxTable.Text))
         {
            MessageBox.Show("Table name not set", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
         }
         else if (_db.SchemaCreatedOrExists(ComboBoxSchemas.Text))
         {
            if (_db.CreateAvlsTable(TextBoxTable.Text))
            {
               // The database is handed on through LoadWindow.SpeedDatabase rather than a
               // constructor argument.
               LoadWindow.SpeedDatabase = _db;
               NavigationService.Navigate(new LoadPageSelectAvlsData());
            }
            else
            {
               MessageBox.Show(_db.ExceptionMessage, Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
         }
         else
         {
            MessageBox.Show(_db.ExceptionMessage, Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
         }
      }
      private void TableExistsWarning()
      {
         bool IsTableWarning = false;

         // Builds schema.table, so dbo and Speeds give dbo.Speeds, which matches DBO.speeds in the
         // list because the check ignores case; a blank part skips the check and clears the
         // warning.
         if (!string.IsNullOrWhiteSpace(ComboBoxSchemas.Text) && !string.IsNullOrWhiteSpace(TextBoxTable.Text))
         {
            IsTableWarning = Utils.StringListContains(_tables, string.Format("{0}.{1}", ComboBoxSchemas.Text, TextBoxTable.Text));
         }

         if (IsTableWarning)
         {
            LabelTableExists.Visibility = Visibility.Visible;
            NextButton.IsEnabled = false;
         }
         else
         {
            LabelTableExists.Visibility = Visibility.Hidden;
            NextButton.IsEnabled = true;
         }
      }
      private void TextBoxTable_TextChanged(object sender, TextChangedEventArgs e)
      {
         TableExistsWarning();
      }

      /// <summary>
      /// Schema changes are rechecked only when the drop-down closes.
      /// </summary>
      private void ComboBoxSchemas_DropDownClosed(object sender, EventArgs e)
      {
         TableExistsWarning();
      }
   }
}

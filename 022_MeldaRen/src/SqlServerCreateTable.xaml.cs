/*
 * Wizard page for naming a new AVLS table in a chosen schema of the connected database. The schema
 * list and the existing schema.table names are read once at construction. Check compares the typed
 * pair against them on every schema or name change, showing a warning and disabling Create when
 * the pair already exists. Next validates the fields, ensures the schema, creates the table and
 * hands the DbSqlServer to LoadWindow.SpeedDatabase before moving on to AVLS data selection.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Navigation;

using Talbenor.SIS.GisLink.Library;

namespace MeldaRen
{
    /// <summary>
    /// Interaction logic for SqlServerCreateTable.xaml
    /// </summary>
    public partial class SqlServerCreateTable : Page
    {
        #region Variables

        /// <summary>
        /// Snapshot taken in the constructor; tables added to the database afterwards are not seen
        /// by Check.
        /// </summary>
        List<string> _schemaTables;

        [DllImport("user32.dll")]
        static extern IntPtr GetActiveWindow();
        IntPtr _activeHandle = IntPtr.Zero;

        private DbSqlServer _db;
        #endregion
        public SqlServerCreateTable(DbSqlServer Db)
        {
            InitializeComponent();

            _activeHandle = GetActiveWindow();

            _db = Db;

            schemaComboBox.ItemsSource = _db.SchemaList();

            _schemaTables = _db.StringListSchemaAndTables();

            Check();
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

        /// <summary>
        /// A blank schema or table name stops here with a message. This check is needed because
        /// Check leaves Create enabled while either field is blank.
        /// </summary>
        private void cmdNext_Click(object sender, RoutedEventArgs e)
        {
            // Check for a Schema and a TableName
            if (string.IsNullOrWhiteSpace(schemaComboBox.Text))
            {
                MessageBox.Show("No Schema selected.", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }

            if (string.IsNullOrWhiteSpace(tableNameTextBox.Text))
            {
                MessageBox.Show("No Table Name entered.", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }

            if (_db.SchemaCreatedOrExists(schemaComboBox.Text))
            {
                // CreateAvlsTable receives only the table name; the schema text goes only to the
                // SchemaCreatedOrExists call just before it.
                if (_db.CreateAvlsTable(tableNameTextBox.Text))
                {
                    // The connection is placed on the static LoadWindow.SpeedDatabase, and the
                    // next page is constructed without arguments.
                    LoadWindow.SpeedDatabase = _db;
                    NavigationService.Navigate(new LoadPageSelectAvlsData());
                }
                else
                {
                    MessageBox.Show(_db.ExceptionMessage, Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
                }
            }
            else
            {
                MessageBox.Show(_db.ExceptionMessage, Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
            }
        }
        #endregion

        #region Utility Functions
        /*===========================================================================================================
        //
        //  Utility Functions
        //
        //=========================================================================================================*/
        private void Check()
        {
            bool _inSchema = false;
            // The pair is joined as schema.table, so dbo and Speeds give dbo.Speeds, and is looked
            // up with WindowUtils.ContainsIgnoreCase. A blank part skips the lookup, which leaves
            // Create enabled.
            if ((!string.IsNullOrWhiteSpace(schemaComboBox.Text)) && !string.IsNullOrWhiteSpace(tableNameTextBox.Text))
            {
                _inSchema = WindowUtils.ContainsIgnoreCase(_schemaTables, string.Format("{0}.{1}", schemaComboBox.Text, tableNameTextBox.Text));
            }

            if (_inSchema == true)
            {
                warningLabel.Visibility = Visibility.Visible;
                createButton.IsEnabled = false;
            }
            else
            {
                warningLabel.Visibility = Visibility.Hidden;
                createButton.IsEnabled = true;
            }
        }

        private void txtTable_TextChanged(object sender, TextChangedEventArgs e)
        {
            Check();
        }

        private void SchemaChanged(object sender, EventArgs e)
        {
            Check();
        }
        #endregion
    }
}

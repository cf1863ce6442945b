using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Navigation;

namespace Gazetteer
{
    /// <summary>
    /// Interaction logic for ConfigWizardPage6ResultsFields.xaml
    /// </summary>
    public partial class ConfigWizardPage6ResultsFields : Page
    {
        // Private variables
        private Gazetteer Gaz;
        private List<GazetteerField> _tableColumns;
        private List<string> _tableColumnNames;
        private List<string> _selectedColumnNames;


        //for closing window
        [System.Runtime.InteropServices.DllImport("user32.dll")]
        static extern IntPtr GetActiveWindow();
        IntPtr windowHandle = IntPtr.Zero;

        public ConfigWizardPage6ResultsFields(Gazetteer gaz, List<GazetteerField> tableColumns)
        {
            InitializeComponent();
            windowHandle = GetActiveWindow();

            // Set up variables
            Gaz = gaz;
            _tableColumns = tableColumns;
            _tableColumnNames = CreateTableColumnNames(tableColumns);
            _selectedColumnNames = new List<string>();

            // Fill the listboxes
            AvailableList.ItemsSource = _tableColumnNames;
            SelectedList.ItemsSource = _selectedColumnNames;

            // Populate the listboxes depending if we have columns defined in the definition already
            if (Gaz.ResultFields.Count > 0)
            {
                // There's already at least one column in the definition
                foreach (GazetteerField f in Gaz.ResultFields)
                {
                    if (_tableColumnNames.Contains(f.Name))
                    {
                        // Matches a table column, so add it to the selected columns
                        _selectedColumnNames.Add(f.Name);
                        _tableColumnNames.Remove(f.Name);
                    }
                }
                UpdateLists();
            }

        }

        private void btnNext_Click(object sender, RoutedEventArgs e)
        {
            // Save the columns selected to the Gaz object
            Gaz.ResultFields.Clear();
            foreach (String columnName in _selectedColumnNames)
            {
                foreach(GazetteerField c in _tableColumns)
                {
                    if (c.Name == columnName)
                    {
                        Gaz.ResultFields.Add(c);
                        break;
                    }
                }
            }

            // Go to the next page
            this.NavigationService.Navigate(new ConfigWizardPage7Name(Gaz));
        }

        private void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            Utils.CloseWindowWithPointer(windowHandle);
        }

        private void btnBack_Click(object sender, RoutedEventArgs e)
        {
            // Go back
            this.NavigationService.GoBack();
        }

        private void btnMoveToSelected_Click(object sender, RoutedEventArgs e)
        {
            string colSelected = (string)AvailableList.SelectedItem;
            if (colSelected == null)
            {
                return;
            }
            _selectedColumnNames.Add(colSelected);
            _tableColumnNames.Remove(colSelected);
            UpdateLists();
        }

        private void btnMoveFromSelected_Click(object sender, RoutedEventArgs e)
        {
            string colSelected = (string)SelectedList.SelectedItem;
            if (colSelected == null)
            {
                return;
            }
            _selectedColumnNames.Remove(colSelected);
            _tableColumnNames.Add(colSelected);
            UpdateLists();
        }

        private List<string> CreateTableColumnNames(List<GazetteerField> tableColumns)
        {
            // Create a list of column names excluding the text index and geometry columns
            List<string> tableColNames = new List<string>();
            foreach (GazetteerField f in tableColumns)
            {
                if (!f.IsTextIndex() && !f.IsGeometry())
                {
                    tableColNames.Add(f.Name);
                }
            }
            return tableColNames;
        }

        private void UpdateLists()
        {
            // Update the listboxes with the new column names
            AvailableList.ItemsSource = string.Empty;
            AvailableList.ItemsSource = _tableColumnNames;
            SelectedList.ItemsSource = string.Empty;
            SelectedList.ItemsSource = _selectedColumnNames;
        }
    }
}

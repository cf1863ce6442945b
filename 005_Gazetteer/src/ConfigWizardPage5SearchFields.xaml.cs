using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Runtime.InteropServices;

namespace Gazetteer
{
    /// <summary>
    /// Interaction logic for ConfigWizardPage5SearchFields.xaml
    /// </summary>
    public partial class ConfigWizardPage5SearchFields : Page
    {
        Gazetteer gazetteer;
        List<GazetteerField> gazcolumns;
        /// <summary>
        /// Columns offered but not chosen; it moves items to and from searchNames, so each name
        /// sits in only one of the two.
        /// </summary>
        List<String> globalNames;
        List<String> searchNames;

        // Declare Variable
        IntPtr hpmain = IntPtr.Zero;
        // dll to get handle on this wizard page
        [DllImport("user32.dll", CallingConvention = CallingConvention.StdCall)]

        static extern IntPtr GetActiveWindow();

        public ConfigWizardPage5SearchFields(Gazetteer gaz, List<GazetteerField> tableColumns)
        {
            InitializeComponent();
            // Taken in the constructor, so Cancel closes the window active when this page was
            // built.
            hpmain = GetActiveWindow();
            gazetteer = gaz;
            gazcolumns = tableColumns;

            // Extract column names from the complete list of columns for display if they are of the appropriate type
            globalNames = FindValidColumnNames(tableColumns);

            searchNames = new List<string>();
            availableListBox.ItemsSource = globalNames;
            selectedListBox.ItemsSource = searchNames;
            // Empty at this point, because postcode choices come only from the chosen search
            // fields.
            postcodeComboBox.ItemsSource = FindValidPostcodeFields(searchNames);

            // Restore column names that are already used in the Search Fields
            if (gazetteer.SearchFields.Count > 0)
            {
                foreach (GazetteerField g in gazetteer.SearchFields)
                {
                    // Saved fields that are missing from this table or of an unlisted type are
                    // dropped without notice.
                    if (globalNames.Contains(g.Name))
                    {
                        searchNames.Add(g.Name);
                        globalNames.Remove(g.Name);
                    }
                }
                RefreshLists();

                // The saved postcode is restored only if it is still a search field; it must also
                // be a string field to show in the box.
                if (gazetteer.PostcodeField != null && searchNames.Contains(gazetteer.PostcodeField.Name))
                {
                    postcodeComboBox.SelectedItem = gazetteer.PostcodeField.Name;
                }
            }
        }

        // 
        // Store chosen Named Columns and move to next wizard page
        //
        private void bNext_Click(object sender, RoutedEventArgs e)
        {
            // Store chosen result columns into the gazetteer config
            gazetteer.SearchFields.Clear();
            // Cleared first so a postcode that was unselected or removed does not carry over.
            gazetteer.PostcodeField = null;
            foreach (string name in searchNames)
            {
                foreach (GazetteerField g in gazcolumns)
                {
                    // The first column with this name wins; a name with no matching column is
                    // skipped.
                    if (g.Name == name)
                    {
                        // For each selected column check if it is also one for the postcode select box
                        if (postcodeComboBox.SelectedIndex != -1 && (string)postcodeComboBox.SelectedItem == name)
                        {
                            gazetteer.PostcodeField = g;
                        }
                        gazetteer.SearchFields.Add(g);
                        break;
                    }
                }
            }

            NavigationService.Navigate(new ConfigWizardPage6ResultsFields(gazetteer, gazcolumns));
        }

        //
        // Close wizard and return to GisLink1 map document window
        //
        private void bCancel_Click(object sender, RoutedEventArgs e)
        {
            Utils.CloseWindowWithPointer(hpmain);
        }

        //
        // Return to previous wizard page
        //
        private void bBack_Click(object sender, RoutedEventArgs e)
        {
            NavigationService.GoBack();
        }

        //
        // Move Column names from the global list to the result list
        //
        private void bSearchNext_Click(object sender, RoutedEventArgs e)
        {
            string name = (string)availableListBox.SelectedItem;
            // Nothing happens when no item is selected.
            if (name == null)
                return;
            searchNames.Add(name);
            globalNames.Remove(name);
            RefreshLists();
        }

        //
        // Move Column names from the result list back to the global list
        //
        private void bSearchBack_Click(object sender, RoutedEventArgs e)
        {
            string name = (string)selectedListBox.SelectedItem;
            if (name == null)
                return;
            searchNames.Remove(name);
            // A returned name goes to the end of the available list, not back to its table
            // position.
            globalNames.Add(name);
            RefreshLists();
        }

        /// <summary>
        /// FindValidColumnNames - filter the column names to just those containing string, text index, integer or decimal data
        /// </summary>
        private List<string> FindValidColumnNames(List<GazetteerField> columnnames)
        {
            List<string> result = new List<string>();
            foreach (GazetteerField column in columnnames)
            {
                // Columns of other types can never be search fields.
                if (column.IsString() || column.IsTextIndex() || column.IsInteger() || column.IsDecimal())
                {
                    result.Add(column.Name);
                }
            }
            return result;
        }

        /// <summary>
        /// FindValidPostcodeFields - Returns a list containing the subset of search fields that are strings, which can be used for postcode fields
        /// </summary>
        private List<string> FindValidPostcodeFields(List<string> searchfields)
        {
            List<string> result = new List<string>();
            if (searchfields!=null)
            {
                foreach (string name in searchfields)
                {
                    foreach (GazetteerField column in gazcolumns)
                    {
                        if (column.Name == name)
                        { 
                            // A search field whose name matches no column is left out as well.
                            if (column.IsString())
                            {
                                result.Add(name);
                            }
                            break;
                        }
                    }
                }
            }
            return result;
        }
       
        /// <summary>
        /// RefreshLists - Refreshes the controls displaying the lists of names as the lists are updated
        /// </summary>
        private void RefreshLists()
        {
            // Setting the same list again would not refresh the view, since List raises no change
            // events, so a dummy source is set first to force a rebind.
            availableListBox.ItemsSource = String.Empty;
            availableListBox.ItemsSource = globalNames;
            selectedListBox.ItemsSource = String.Empty;
            selectedListBox.ItemsSource = searchNames;
            postcodeComboBox.ItemsSource = String.Empty;
            // Rebuilding this drops the postcode selection whenever either list changes.
            postcodeComboBox.ItemsSource = FindValidPostcodeFields(searchNames);
        }
    }
}

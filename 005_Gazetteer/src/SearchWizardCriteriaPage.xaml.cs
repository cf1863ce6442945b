using System.Data;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace Gazetteer
{
    /// <summary>
    /// Interaction logic for SearchWizardCriteriaPage.xaml: the first page of the search wizard.
    /// The user picks a gazetteer and fills its search fields, or one value for all of them; the
    /// matches go on to the results page.
    /// </summary>
    public partial class SearchWizardCriteriaPage : Page
    {
        public SearchWizardCriteriaPage()
        {
            InitializeComponent();
            searchOptionComboBox.ItemsSource = new string[] { "Starts with", "Terminates with", "Exact", "Partial" };
            searchOptionComboBox.SelectedItem = Loader.SearchOption;
            searchAllTextBox.Text = Loader.SearchAll;
            ShowGazetteers();
        }

        /// <summary>
        /// Lists the loaded definitions, the default one selected
        /// </summary>
        private void ShowGazetteers()
        {
            gazetteerComboBox.ItemsSource = Loader.GazetteerDefinitions.GazetteerNames();
            gazetteerComboBox.SelectedIndex = Loader.GazetteerDefinitions.DefaultGazetteerIndex();
        }

        private Gazetteer SelectedGazetteer()
        {
            return Loader.GazetteerDefinitions.GetGazetteer((string)gazetteerComboBox.SelectedItem);
        }

        /// <summary>
        /// Shows one box for each search field of the chosen gazetteer
        /// </summary>
        private void gazetteerComboBox_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            Loader.GazSearchFields.Clear();
            Gazetteer gaz = SelectedGazetteer();
            if (gaz != null)
            {
                foreach (GazetteerField field in gaz.SearchFields)
                {
                    Loader.GazSearchFields.Add(new GazetteerSearchField(gaz.Name, field));
                }
            }
            searchFieldsList.ItemsSource = null;
            searchFieldsList.ItemsSource = Loader.GazSearchFields;
        }

        private void searchButton_Click(object sender, RoutedEventArgs e)
        {
            Gazetteer gaz = SelectedGazetteer();
            if (gaz == null)
            {
                return;
            }
            Loader.SearchAll = searchAllTextBox.Text;
            if (searchOptionComboBox.SelectedItem != null)
            {
                Loader.SearchOption = (string)searchOptionComboBox.SelectedItem;
            }

            DataTable results;
            Mouse.OverrideCursor = Cursors.Wait;
            try
            {
                results = gaz.Database.FindAddresses(gaz, Loader.GazSearchFields, Loader.SearchAll, Loader.SearchOption, Loader.ForceUpperCaseInDatabase);
            }
            finally
            {
                Mouse.OverrideCursor = null;
            }

            // A null table means the database has already reported its error.
            if (results != null)
            {
                NavigationService.Navigate(new SearchWizardResultsPage(gaz, results));
            }
        }

        /// <summary>
        /// Opens the definitions; those accepted with OK are kept in the profile and listed here
        /// </summary>
        private void configureButton_Click(object sender, RoutedEventArgs e)
        {
            ConfigurationWindow configurationWindow = new ConfigurationWindow();
            configurationWindow.Owner = Window.GetWindow(this);
            configurationWindow.WindowStartupLocation = WindowStartupLocation.CenterOwner;
            if (configurationWindow.ShowDialog() == true)
            {
                Loader.GazetteerDefinitions.SaveDefinitions();
                ShowGazetteers();
            }
        }

        private void closeButton_Click(object sender, RoutedEventArgs e)
        {
            Window.GetWindow(this).Close();
        }
    }
}

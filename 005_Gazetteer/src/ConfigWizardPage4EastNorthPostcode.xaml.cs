using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Runtime.InteropServices;

namespace Gazetteer
{
    /// <summary>
    /// Interaction logic for ConfigWizardPage4EastNorthPostcode.xaml
    /// </summary>
    public partial class ConfigWizardPage4EastNorthPostcode : Page
    {
        Gazetteer gazetteer;
        List<GazetteerField> gazcolumns;
        /// <summary>
        /// Null when no numeric column matches a guess, which leaves the combo box unselected.
        /// </summary>
        private string _bestEasting;
        private string _bestNorthing;
        private List<string> validColumnNames;

        // Declare Variable
        IntPtr hpmain = IntPtr.Zero;
        // dll to get handle on this wizard page
        [DllImport("user32.dll", CallingConvention = CallingConvention.StdCall)]

        static extern IntPtr GetActiveWindow();

        public ConfigWizardPage4EastNorthPostcode(Gazetteer gaz, List<GazetteerField> gazFields)
        {
            InitializeComponent();
            // Taken in the constructor, so Cancel closes the window active when this page was
            // built.
            hpmain = GetActiveWindow();
            gazetteer = gaz;
            gazcolumns = gazFields;

            //Filter the column names to just those holding numeric data
            ValidColumnNames = FindValidColumnNames(gazFields);

            BestColumnGuess();

            eastingComboBox.ItemsSource = ValidColumnNames;
            eastingComboBox.SelectedItem = GetBestEasting();

            // Northing uses the same numeric list as easting, so both boxes can name the same
            // column.
            northingComboBox.ItemsSource = ValidColumnNames;
            northingComboBox.SelectedItem = GetBestNorthing();
        }

        private string GetBestEasting()
        {
            return _bestEasting;
        }

        private void SetBestEasting(string value)
        {
            _bestEasting = value;
        }

        private string GetBestNorthing()
        {
            return _bestNorthing;
        }

        private void SetBestNorthing(string value)
        {
            _bestNorthing = value;
        }

        private List<string> ValidColumnNames
        {
            get
            {
                return validColumnNames;
            }
            set
            {
                validColumnNames = value;
            }
        }

        //
        // Store user selections for northing and easting before navigating to the next wizard page
        //
        private void bNext_Click(object sender, RoutedEventArgs e)
        {
            foreach (GazetteerField column in gazcolumns)
            {
                // A box with no selection matches nothing and leaves the earlier field on the
                // gazetteer unchanged.
                if (column.Name == (string)eastingComboBox.SelectedItem)
                {
                    gazetteer.EastingField = column;
                }
                if (column.Name == (string)northingComboBox.SelectedItem)
                {
                    gazetteer.NorthingField = column;
                }
            }
           
            NavigationService.Navigate(new ConfigWizardPage5SearchFields(gazetteer, gazcolumns));
        }

        //
        // Close the wizard and return to the map document window
        //
        private void bCancel_Click(object sender, RoutedEventArgs e)
        {
            Utils.CloseWindowWithPointer(hpmain);
        }

        //
        // Navigate to the previous wizard page
        //
        private void bBack_Click(object sender, RoutedEventArgs e)
        {
            NavigationService.GoBack();
        }

        /// <summary>
        /// FindValidColumnNames - Filter the column names to just those holding decimal or integer data
        /// </summary>
        private List<string> FindValidColumnNames(List<GazetteerField> columnnames)
        {
            List<string> result = new List<string>();
            foreach (GazetteerField column in columnnames)
            {
                // Only decimal or integer columns can hold coordinates; text columns are never
                // offered.
                if (column.IsDecimal() || column.IsInteger())
                {
                    result.Add(column.Name);
                }
            }
            return result;
        }

        /// <summary>
        /// Makes a guess at the best column for easting and northing based on previous configuration and on best guess names.
        /// </summary>
        private void BestColumnGuess()
        {

            // Names are matched exactly and case-sensitively, which is why both upper and lower
            // case forms are listed.
            List<string> bestguessEasting = new List<string>
            {
                "EASTING",
                "easting",
                "ENTITY_GRID_E",
                "XCOORD",
                "XCOORDINATE",
                "X_COORD",
                "X_COORDINATE"
            };
            if (gazetteer.EastingField != null)
            {
                // A field kept from an earlier pass is placed first in the guess list, but
                // FindBestColumn ignores guess order.
                bestguessEasting.Insert(0, gazetteer.EastingField.Name);
            }

            SetBestEasting((FindBestColumn(ValidColumnNames, bestguessEasting)));

            List<string> bestGuessNorthing = new List<string>
            {
                "NORTHING",
                "northing",
                "ENTITY_GRID_N",
                "YCOORD",
                "YCOORDINATE",
                "Y_COORD",
                "Y_COORDINATE"
            };
            if (gazetteer.NorthingField != null)
            {
                bestGuessNorthing.Insert(0, gazetteer.NorthingField.Name);
            }

            SetBestNorthing(FindBestColumn(ValidColumnNames, bestGuessNorthing));
        }

        //
        // Find the first of the valid column names that appears in the list of best guesses
        //
        private string FindBestColumn(List<string> validColumns, List<string> bestColumn)
        {

            string best = null;

            // Table column order decides the winner, not guess order. With columns [X_COORD,
            // EASTING] and guesses [EASTING, ..., X_COORD], the result is X_COORD.
            foreach (string validColumn in validColumns)
            {
                if ((bestColumn.FindIndex(item => item == validColumn)) != -1)
                    best = validColumn;

                if (best != null)
                    break;
            }
            // Null when no valid column is in the guess list.
            return best;
        }
    }
}

/*
 * Shows one gazetteer definition, chosen through Loader.SelectedConfigGazName, and checks that its
 * database still lists the configured owner and table before the user may go on. The constructor
 * does all the work. It looks the gazetteer up, binds it to the list, scans the table list and, on
 * a match, reads the table's columns and enables Next. Next passes the gazetteer and those columns
 * to the easting/northing/postcode page, and Cancel closes the window captured at construction.
 * Any exception during the check becomes a red status message and does not propagate.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Gazetteer
{
    /// <summary>
    /// Interaction logic for EditWizardPage1.xaml
    /// </summary>
    public partial class EditWizardPage1 : Page
    {
        /// <summary>
        /// Null when no name was selected or when the name is not in Loader.GazetteerDefinitions;
        /// the catch block below reports the second case.
        /// </summary>
        private Gazetteer _selectedGazetteer = null;
        /// <summary>
        /// Stays null unless the owner and table are found, which is also the only case that
        /// enables Next.
        /// </summary>
        private List<GazetteerField> _columns = null;
        private IntPtr _owner = IntPtr.Zero;

        [DllImport("user32.dll")]
        private static extern IntPtr GetActiveWindow();

        public EditWizardPage1()
        {
            InitializeComponent();
            // Captured while the page is being built, so Cancel closes the window that was active
            // then, even if focus has since moved.
            _owner = GetActiveWindow();
            NextButton.IsEnabled = false;
            if (Loader.SelectedConfigGazName != null)
            {
                _selectedGazetteer = Loader.GazetteerDefinitions.GetGazetteer(Loader.SelectedConfigGazName);

                // Wraps just this gazetteer in a fresh definitions object so the list binds to
                // this one entry only.
                ConfigListGazetteers configGazetteerList = new ConfigListGazetteers(new GazetteerDefinitions() { Gazetteers = { _selectedGazetteer } });
                GazetteerList.ItemsSource = configGazetteerList;

                try
                {
                    bool found = false;
                    DataTable dataTable = _selectedGazetteer.Database.TableList();
                    if (dataTable != null)
                    {
                        foreach (DataRow row in dataTable.Rows)
                        {
                            // The code treats column 1 of each row as the table name and matches
                            // it either as stored or wrapped in double quotes. A row value Streets
                            // therefore matches both Streets and "Streets".
                            if (row[1].ToString() == _selectedGazetteer.Database.Table || string.Format("\"{0}\"", row[1].ToString()) == _selectedGazetteer.Database.Table)
                            {
                                // Column 0 is compared with the owner; a null owner accepts the
                                // first row whose table matches, whatever its owner.
                                if (_selectedGazetteer.Database.Owner == null || row[0].ToString() == _selectedGazetteer.Database.Owner)
                                {
                                    found = true;
                                    break;
                                }
                            }
                        }
                    }
                    if (found)
                    {
                        _columns = _selectedGazetteer.Database.TableColumnsAsGazetteerFields(_selectedGazetteer.Database.Owner, _selectedGazetteer.Database.Table);
                        StatusText.Text = "The view/table cannot be found - click Next to manually specify the easting, northing and postcode fields";
                        NextButton.IsEnabled = true;
                    }
                    else
                    {
                        StatusText.Foreground = new SolidColorBrush(Colors.Red);
                        StatusText.Text = "WARNING: The database, owner or view/table cannot be found";

                    }

                }
                catch (Exception err)
                {
                    StatusText.Foreground = new SolidColorBrush(Colors.Red);
                    // A name missing from the definitions leaves the gazetteer null, so the first
                    // dereference at TableList throws and lands here.
                    if (_selectedGazetteer == null)
                    {
                        StatusText.Text = "The definition file is missing";
                    }
                    else
                    {
                        if (_selectedGazetteer.Database.DatabaseType == Database.MsAccess)
                        {
                            // A blank Source, or one that does exist on disk, falls through to the
                            // generic message below.
                            if (!string.IsNullOrWhiteSpace(_selectedGazetteer.Database.Source) && !File.Exists(_selectedGazetteer.Database.Source))
                            {
                                StatusText.Text = string.Format("The Microsoft Access connection mdb file '{0}' cannot be found", _selectedGazetteer.Database.Source);
                            }
                            else
                            {
                                StatusText.Text = "The definition file is missing";
                            }
                        }
                        else
                        {
                            StatusText.Text = string.Format("An error occurred connecting to database: {0}", err.Message);
                        }
                    }
                }
            }
        }

        private void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            Utils.CloseWindowWithPointer(_owner);
        }

        private void btnNext_Click(object sender, RoutedEventArgs e)
        {
            NavigationService.Navigate(new ConfigWizardPage4EastNorthPostcode(_selectedGazetteer, _columns));
        }
    }
}

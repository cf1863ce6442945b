using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Navigation;

namespace Gazetteer
{
    /// <summary>
    /// Interaction logic for ConfigWizardPage7Name.xaml
    /// </summary>
    public partial class ConfigWizardPage7Name : Page
    {
        Gazetteer Gaz;
        private bool _init;

        //for closing window
        [System.Runtime.InteropServices.DllImport("user32.dll")]
        static extern IntPtr GetActiveWindow();
        IntPtr windowHandle = IntPtr.Zero;

        public ConfigWizardPage7Name(Gazetteer gaz)
        {
            InitializeComponent();
            windowHandle = GetActiveWindow();
            Gaz = gaz;
            if (Gaz.Name != String.Empty)
            {
                NameTextBox.Text = Gaz.Name;
                _init = true;
            }
        }

        private void btnFinish_Click(object sender, RoutedEventArgs e)
        {
            // Reset the Loader temp gaz
            Loader.TempGazetteer = null;

            // Check for warning message back to the user
            if (Gaz.Name == string.Empty)
            {
                if (!_init)
                {   
                    // Compare to existing definitions
                    if (NameExists() && MessageBox.Show("You have a definition of the same name - are you sure this will be unique enough?", Loader.AppName, MessageBoxButton.YesNo, MessageBoxImage.Question) == MessageBoxResult.No)
                    {
                        // Don't finish
                        return;
                    }
                }
            }
            else
            {
                // An edited name has changed or exists - warn user
                if (!_init && Gaz.Name.ToUpper() != NameTextBox.Text.ToUpper())
                {
                    if (NameExists() && MessageBox.Show("You have a definition of the same name - are you sure this will be unique enough?", Loader.AppName, MessageBoxButton.YesNo, MessageBoxImage.Question) == MessageBoxResult.No)
                    {
                        // Don't finish
                        return;
                    }
                }
            }

            // Save the name to the Gaz object
            Gaz.Name = NameTextBox.Text;

            // Save to the Loader temp gaz
            Loader.TempGazetteer = this.Gaz;

            Utils.CloseWindowWithPointer(windowHandle);
        }

        private bool NameExists()
        {
            // Compare the entered definition name to existing definitions
            bool nameExists = false;
            // Compare the selected or entered name with those already defined
            foreach (Gazetteer g in Loader.GazetteerDefinitions.Gazetteers)
            {
                if (g.Name.ToUpper() == NameTextBox.Text.ToUpper())
                {
                    nameExists = true;
                    break;
                }
            }
            return nameExists;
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
    }
}

using System.Windows;

namespace Gazetteer
{
    /// <summary>
    /// Interaction logic for ConfigWizard.xaml: the new-definition wizard, from the database type
    /// to the name; its last page leaves the new definition in Loader.TempGazetteer.
    /// </summary>
    public partial class ConfigWizard : Window
    {
        public ConfigWizard()
        {
            InitializeComponent();
            ContentFrame.Navigate(new ConfigWizardPage1Database());
        }
    }
}

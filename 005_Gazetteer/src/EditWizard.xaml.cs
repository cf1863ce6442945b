/*
 * Window whose content frame is navigated to the first wizard page as soon as it is built.
 */
using System.Windows;
using System.Windows.Controls;

namespace Gazetteer
{
    /// <summary>
    /// Interaction logic for EditWizard.xaml
    /// </summary>
    public partial class EditWizard : Window
    {
        public EditWizard()
        {
            InitializeComponent();
            // ContentFrame exists only after InitializeComponent loads the XAML, so navigation
            // must follow it.
            ContentFrame.Navigate(new EditWizardPage1());
        }
    }
}

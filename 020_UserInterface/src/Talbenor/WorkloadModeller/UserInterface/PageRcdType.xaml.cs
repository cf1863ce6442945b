using System.Windows;
using System.Windows.Controls;
using Talbenor.WorkloadModeller.Database;

namespace Talbenor.WorkloadModeller.UserInterface
{
    /// <summary>
    /// How the trips of a results database are held: kept as the CalcMode parameter of the new
    /// route-cost database, which decides how its calculation schedule is built.
    /// </summary>
    public partial class PageRcdType : Page
    {
        public PageRcdType()
        {
            InitializeComponent();
        }

        private void buttonBack_Click(object sender, RoutedEventArgs e)
        {
            NavigationService.GoBack();
        }

        private void buttonNext_Click(object sender, RoutedEventArgs e)
        {
            string calcMode = Globals.ANALYSISLINEBYTSKS;
            if (singleSolutionRadio.IsChecked == true)
            {
                calcMode = Globals.SOLUTIONSINGLEANLAYS;
            }
            else if (byAnalysisRadio.IsChecked == true)
            {
                calcMode = Globals.SOLUTIONBYANLAYS;
            }

            RcDb rcDb = (RcDb)Application.Current.Properties[gvar.AppRCDdatabase];
            if (!rcDb.SetParameter("CalcMode", calcMode))
            {
                _ = AppHelpers.ShowMessage(rcDb.ExceptionMessage, MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }
            NavigationService.Navigate(new PageRcdReadyToCalculate());
        }
    }
}

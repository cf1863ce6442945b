using System.IO;
using System.Windows;
using System.Windows.Controls;
using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Database;

namespace Talbenor.WorkloadModeller.UserInterface
{
    /// <summary>
    /// The last page of a new route-cost database: its routing expressions and the vehicle classes
    /// they serve are added here, then Finish saves the calculation where the calculation page
    /// lists it and keeps the database in the profile.
    /// </summary>
    public partial class PageRcdReadyToCalculate : Page
    {
        private readonly RcDb rcDb;
        private readonly string networkFile;

        public PageRcdReadyToCalculate()
        {
            InitializeComponent();
            rcDb = (RcDb)Application.Current.Properties[gvar.AppRCDdatabase];
            networkFile = (string)Application.Current.Properties[gvar.DBfilename];
            summaryText.Text = string.Format("Route cost database: {0}\nNetwork bases from: {1}", rcDb.Project, networkFile);
        }

        private void buttonBack_Click(object sender, RoutedEventArgs e)
        {
            NavigationService.GoBack();
        }

        private void buttonAddExpression_Click(object sender, RoutedEventArgs e)
        {
            new WindowRcdAddExpression { Owner = Window.GetWindow(this), WindowStartupLocation = WindowStartupLocation.CenterOwner }.ShowDialog();
        }

        private void buttonAddVehicleClass_Click(object sender, RoutedEventArgs e)
        {
            new WindowRcdAddVehicleClass { Owner = Window.GetWindow(this), WindowStartupLocation = WindowStartupLocation.CenterOwner }.ShowDialog();
        }

        /// <summary>
        /// The saved calculation is the .wld file AppHelpers reads: the route-cost connection on
        /// its first line, the Workload Modeller database's on its second.
        /// </summary>
        private void buttonFinish_Click(object sender, RoutedEventArgs e)
        {
            DbGeneric wmDatabase = (DbGeneric)Application.Current.Properties[UserInterfaceConstants.ApplicationPropertyWizardDatabase];
            try
            {
                if (!rcDb.SetParameter(UniqueNetworkBaseParameters.TmFresnel_Velocity, networkFile))
                {
                    throw new IOException(rcDb.ExceptionMessage);
                }
                Directory.CreateDirectory(DbGeneric.AppDataLocalFolder);
                File.WriteAllLines(AppHelpers.GetDatabaseFilePath(rcDb.Project), new[] { rcDb.JsonConnection, wmDatabase.JsonConnection });
            }
            catch (System.Exception ex)
            {
                _ = AppHelpers.ShowMessage(ex.Message, MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }

            Desktop sis = (Desktop)Application.Current.Properties[gvar.GisLinkDesktop];
            sis.SetProfileStr(gvar.Profile_Database_Name, rcDb.JsonConnection);
            sis.SetProfileStr(gvar.Profile_Database_Project, rcDb.Project);

            // The add dialogs register themselves under the window key, so the hosting window is
            // found from the page instead.
            Window.GetWindow(this).DialogResult = true;
        }
    }
}

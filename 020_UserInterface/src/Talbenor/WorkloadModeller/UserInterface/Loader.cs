/*
 * Bridges a host that supplies a Desktop object into WPF dialogs. The constructor makes sure an
 * Application exists. It then stores the Desktop, settings folder and audit writer in
 * Application.Current.Properties, the shared store that the dialogs and pages read. Each Select or
 * Edit method opens a centred, topmost modal window and reports whether it closed with a true
 * result.
 */
using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Database;
using System.IO;
using System.Windows;
using System.Windows.Threading;

namespace Talbenor.WorkloadModeller.UserInterface
{
    public class Loader
    {
        /// <summary>
        /// Must run before RouteCostDatabaseWizard, which reads the Desktop back from these
        /// properties.
        /// </summary>
        public Loader(Desktop Sis, string SettingsFolder, StreamWriter AuditFile)
        {
            // Check WorkloadModeller application exists, as a placeholder for some resoruce dictionaries
            if(Application.Current == null)
            {
                // Constructing an Application sets Application.Current, giving the windows an
                // application to hold resource dictionaries.
                Application app = new Application();
                // Without this, the default OnLastWindowClose would shut the application down once
                // the first dialog closed.
                app.ShutdownMode = ShutdownMode.OnExplicitShutdown;
            }

            // Set some global parameters
            Application.Current.Properties[UserInterfaceConstants.ApplicationPropertySis] = Sis;
            Application.Current.Properties[UserInterfaceConstants.ApplicationPropertySettingsFolder] = SettingsFolder;
            // PageCreateDatabase appends a line to this writer after it creates a database.
            Application.Current.Properties[UserInterfaceConstants.ApplicationPropertyAuditFile] = AuditFile;
        }

        public bool SelectDataBase(DatabaseAction DatabaseAction)
        {
            bool isOk = false;

            WindowSelectDatabase WinSelDb = new WindowSelectDatabase(DatabaseAction);
            WinSelDb.WindowStartupLocation = WindowStartupLocation.CenterScreen;
            WinSelDb.Topmost = true;

            // ShowDialog returns bool?, so a null or false result leaves isOk false.
            if (WinSelDb.ShowDialog() == true)
            {
                isOk = true;
            }
            return isOk;
        }

        public void RouteCostDatabaseWizard()
        {
            Desktop Sis = (Desktop)Application.Current.Properties[UserInterfaceConstants.ApplicationPropertySis];

            // Find current database connection
            string dbJson = Sis.GetProfileStr(UserInterfaceConstants.UserSettingLastDbConnection, string.Empty);

            // If database connection exist, launch wizard
            if (!string.IsNullOrWhiteSpace(dbJson))
            {
                // The saved connection is a JSON string, and FromJson rebuilds the connection
                // object from it.
                DbGeneric dbServer = DbGeneric.FromJson(dbJson);

                // Add the database to the app properties, so it can be used by the wizard window
                Application.Current.Properties[UserInterfaceConstants.ApplicationPropertyWizardDatabase] = dbServer;

                // The wizard's dialog result is ignored, and the method returns nothing either
                // way.
                new WindowRouteCostDatabase() { WindowStartupLocation = WindowStartupLocation.CenterScreen, Topmost = true }.ShowDialog();
            }
            else
            {
                // Reached when no connection has been saved, or the saved value is blank or
                // whitespace.
                AppHelpers.ShowMessage(UserInterfaceConstants.ErrorConnectRouteCost, MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
        }

        /// <summary>
        /// Same dialog pattern as SelectDataBase: true only when the month filter window closes
        /// with a true result.
        /// </summary>
        public bool EditMonthFilter()
        {
            bool isOk = false;
            WindowFilterMonth win = new WindowFilterMonth() { WindowStartupLocation = WindowStartupLocation.CenterScreen, Topmost = true };

            if(win.ShowDialog() == true)
            {
                isOk = true;
            }
            return isOk;
        }

        public bool EditDayFilter()
        {
            bool isOk = false;
            WindowFilterDay win = new WindowFilterDay() { WindowStartupLocation = WindowStartupLocation.CenterScreen, Topmost = true };

            if (win.ShowDialog() == true)
            {
                isOk = true;
            }
            return isOk;
        }

        public bool EditHourFilter()
        {
            bool isOk = false;
            WindowFilterHour win = new WindowFilterHour() { WindowStartupLocation = WindowStartupLocation.CenterScreen, Topmost = true };

            if (win.ShowDialog() == true)
            {
                isOk = true;
            }
            return isOk;
        }
    }
}

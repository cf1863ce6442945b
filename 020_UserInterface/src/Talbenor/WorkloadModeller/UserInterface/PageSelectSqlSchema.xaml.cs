/*
 * Lets the user choose the SQL Server schema of the route-cost tables, and the action stored in
 * the application properties decides the rest. For a new database every schema is offered and may
 * be typed, and Next passes the server on to the create page. Otherwise only schemas that already
 * hold route costs are offered, and Next stores the connection and schema in the profile, then
 * closes the hosting window with DialogResult true.
 */
using System.Windows;
using System.Windows.Controls;
using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Database;

namespace Talbenor.WorkloadModeller.UserInterface
{
    /// <summary>
    /// The schema of the route-cost tables on a SQL Server database: a new one goes on to the
    /// create page, an existing one is kept in the profile as the primary or secondary route-cost
    /// database, as the data-file page keeps a file.
    /// </summary>
    public partial class PageSelectSqlSchema : Page
    {
        private readonly DbSqlServer pSqlServer;
        private readonly DatabaseAction pAction;

        public PageSelectSqlSchema(DbSqlServer SqlServer)
        {
            InitializeComponent();
            pSqlServer = SqlServer;
            // The action is read once here, so a change to the stored action after the page opens
            // is not seen.
            pAction = (DatabaseAction)Application.Current.Properties[gvar.ActionRequired];
            if (pAction == DatabaseAction.Rcd_CreateNew)
            {
                headerText.Text = "Specify the Schema of the New Route Cost Tables";
                schemaComboBox.ItemsSource = pSqlServer.SchemaList();
            }
            else
            {
                headerText.Text = "Select the Schema of the Route Cost Tables to Work on";
                schemaComboBox.IsEditable = false;
                schemaComboBox.ItemsSource = pSqlServer.SchemaWithRouteCosts();
            }
        }

        private void buttonBack_Click(object sender, RoutedEventArgs e)
        {
            NavigationService.GoBack();
        }

        private void buttonNext_Click(object sender, RoutedEventArgs e)
        {
            // A blank or empty entry stops here and leaves the server's schema unchanged.
            if (string.IsNullOrWhiteSpace(schemaComboBox.Text))
            {
                _ = AppHelpers.ShowMessage(UserInterfaceConstants.ErrorDdlSchemaEmpty, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return;
            }
            // The schema is set before the branch, so the create page gets it on the same server
            // object.
            pSqlServer.Schema = schemaComboBox.Text;

            if (pAction == DatabaseAction.Rcd_CreateNew)
            {
                NavigationService.Navigate(new PageCreateDatabase(pSqlServer, false));
                return;
            }

            Desktop sis = (Desktop)Application.Current.Properties[gvar.GisLinkDesktop];
            if (pAction == DatabaseAction.Rcd_OpenExisting)
            {
                sis.SetProfileStr(gvar.Profile_Database_Name, pSqlServer.JsonConnection);
                sis.SetProfileStr(gvar.Profile_Database_Project, pSqlServer.Schema);
            }
            else
            {
                // Every action other than the two above lands here, on the secondary profile keys.
                sis.SetProfileStr(gvar.Profile_Database_Name_2ndary, pSqlServer.JsonConnection);
                sis.SetProfileStr(gvar.Profile_Database_Project_2ndary, pSqlServer.Schema);
            }
            ((Window)Application.Current.Properties[gvar.Window]).DialogResult = true;
        }
    }
}

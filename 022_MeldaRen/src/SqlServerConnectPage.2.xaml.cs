/*
 * Collects SQL Server connection settings (server, authentication mode, login, password, database)
 * on one wizard page. When Next is pressed, it opens, creates or connects to a database, then
 * moves to the page that fits the current action. The constructor reads the action and the GIS
 * desktop object once from Application.Current.Properties. The action picks which set of profile
 * keys is recalled into the fields and later saved. A DbSqlServer built from the fields is held in
 * _db and handed to the next page, while drop-down and change handlers refill lists and keep Next
 * enabled only while the required fields are filled.
 */
using System;
using System.Security.Cryptography.X509Certificates;
using System.Windows;
using System.Windows.Controls;

using System.Runtime.InteropServices;

namespace MeldaRen
{
   public partial class SqlServerConnectPage : Page
   {
      #region Talbenor SIS Variables

      /// <summary>
      /// Used here only to read and write the remembered connection settings as profile strings.
      /// </summary>
      private Talbenor.SIS.GisLink.Library.Desktop _sis;

      #endregion             // Talbenor SIS Variables

      #region AVLS variables

      /// <summary>
      /// Rebuilt from the current field values each time Next is pressed or the database list is
      /// opened; the instance built on Next is the one passed to the following page.
      /// </summary>
      private DbSqlServer _db;
      /// <summary>
      /// Taken from the SqlDbAction application property; it selects both the profile key set and
      /// the page navigated to on Next.
      /// </summary>
      private DatabaseAction _databaseAction;

      #endregion              // AVLS variables

      [DllImport("user32.dll")]
      private static extern IntPtr GetActiveWindow();

      /// <summary>
      /// Handle of the window that was active when the page was built; Cancel closes the
      /// application window with this handle.
      /// </summary>
      IntPtr _windowPointer = IntPtr.Zero;

      /// <summary>
      /// Server enumeration runs automatically only on the first drop-down open; later refreshes
      /// need the refresh button.
      /// </summary>
      bool _firstClickOnServerList = true;

      public SqlServerConnectPage()
      {
         InitializeComponent();
         _windowPointer = GetActiveWindow();

         // Both properties must be set before this page is constructed; unboxing a missing
         // SqlDbAction entry to the enum throws.
         _sis = (Talbenor.SIS.GisLink.Library.Desktop)System.Windows.Application.Current.Properties["Desktop"];
         _databaseAction = (DatabaseAction)System.Windows.Application.Current.Properties["SqlDbAction"];

         // An action not listed here leaves the label and fields as defined in the page markup.
         switch (_databaseAction)
         {
            case DatabaseAction.OpenSpeedDatabase:
            {
               LabelDatabase.Content = "Database";
               RecallPreviousSpeedDatabaseCriteria();
               break;
            }

            case DatabaseAction.NewSpeedDatabase:
            {
               // This action can target a database name that does not exist yet; Next creates it.
               LabelDatabase.Content = "New or existing database";
               RecallPreviousSpeedDatabaseCriteria();
               break;
            }

            case DatabaseAction.OpenAvlsData:
            {
               LabelDatabase.Content = "Database";
               RecallPreviousAlvsDatabaseCriteria();
               break;
            }
         }
      }

      private void BackButton_Click(object sender, RoutedEventArgs e)
      {
         NavigationService.GoBack();
      }
      private void CancelButton_Click(object sender, RoutedEventArgs e)
      {
         Utils.CloseWindowWithPointer(_windowPointer);
      }
      private void NextButton_Click(object sender, RoutedEventArgs e)
      {
         // The database name is included here, unlike the list-only instance built when the
         // database drop-down opens.
         _db = new DbSqlServer(ComboBoxServers.Text, ComboBoxAuthentication.SelectedIndex == 0, SqlLogin.Text, SqlPassword.Password, ComboBoxDatabases.Text);

         switch (_databaseAction)
         {
            case DatabaseAction.OpenSpeedDatabase:
            {
               if (_db.CanConnectToDatabase())
               {
                  SaveSpeedDatabaseCriteria();
                  NavigationService.Navigate(new SqlServerSelectTablePage(_db));
               }
               else
               {
                  MessageBox.Show(_db.ExceptionMessage, _db.DatabaseType, MessageBoxButton.OK, MessageBoxImage.Exclamation);
               }

               break;
            }

            case DatabaseAction.NewSpeedDatabase:
            {
               // Only server access is checked first, since the named database may not exist yet.
               if (_db.CanConnectToServer())
               {
                  // The search ignores case, so typing sales when the server holds Sales counts as
                  // existing and takes the connect branch instead of creating another database.
                  if (_db.DatabaseList().FindIndex(x => x.Equals(ComboBoxDatabases.Text, StringComparison.OrdinalIgnoreCase)) == -1)
                  {
                     // Settings are saved before creation is attempted, so they are kept even if
                     // CreateDatabase fails.
                     SaveSpeedDatabaseCriteria();

                     if (_db.CreateDatabase(ComboBoxDatabases.Text))
                     {
                        NavigationService.Navigate(new SqlServerCreateTable(_db));
                     }
                     else
                     {
                        MessageBox.Show(_db.ExceptionMessage, _db.DatabaseType, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                     }
                  }
                  else
                  {
                     // The database already exists, so it is connected to and reused rather than
                     // created.
                     if (_db.CanConnectToDatabase())
                     {
                        SaveSpeedDatabaseCriteria();
                        NavigationService.Navigate(new SqlServerCreateTable(_db));
                     }
                     else
                     {
                        MessageBox.Show(_db.ExceptionMessage, _db.DatabaseType, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                     }
                  }
               }
               else
               {
                  MessageBox.Show(_db.ExceptionMessage, _db.DatabaseType, MessageBoxButton.OK, MessageBoxImage.Exclamation);
               }

               break;
            }

            case DatabaseAction.OpenAvlsData:
            {
               if (_db.CanConnectToDatabase())
               {
                  SaveAvlsDatabaseCriteria();
                  NavigationService.Navigate(new LoadAvlsSqlChoice(_db));
               }
               else
               {
                  MessageBox.Show(_db.ExceptionMessage, _db.DatabaseType, MessageBoxButton.OK, MessageBoxImage.Exclamation);
               }

               break;
            }
         }
      }
      private void RefreshServers_Click(object sender, RoutedEventArgs e)
      {
         // Replaces the server list every time, unlike the one-time fill on the first drop-down
         // open.
         ComboBoxServers.ItemsSource = DbSqlServer.ServerList();
      }
      private void ComboBoxServers_DropDownOpened(object sender, EventArgs e)
      {
         if (_firstClickOnServerList) ComboBoxServers.ItemsSource = DbSqlServer.ServerList();
         _firstClickOnServerList = false;
      }
      /// <summary>
      /// Next is enabled only when server and database are non-blank and, for SQL account
      /// authentication (index 1), login and password are both non-empty; with Windows
      /// authentication (index 0), a server and database alone enable it even with an empty login.
      /// </summary>
      private void LoginCriteriaChanged(object sender, RoutedEventArgs e)
      {
         bool match = false;
         if (!string.IsNullOrWhiteSpace(ComboBoxServers.Text) && !string.IsNullOrWhiteSpace(ComboBoxDatabases.Text))
         {
            if (ComboBoxAuthentication.SelectedIndex == 1) // SQL Account
            {
               if (SqlLogin.Text.Length > 0 && SqlPassword.Password.Length > 0)
               {
                  match = true;
               }
            }
            else match = true;
         }
         NextButton.IsEnabled = match;
      }
      private void ComboBoxDatabases_DropDownOpened(object sender, EventArgs e)
      {
         // Clearing first drops the old list before the query; _db is replaced by an instance
         // built without a database name, used just for listing.
         ComboBoxDatabases.ItemsSource = null;
         _db = new DbSqlServer(ComboBoxServers.Text, ComboBoxAuthentication.SelectedIndex == 0, SqlLogin.Text, SqlPassword.Password);
         ComboBoxDatabases.ItemsSource = _db.DatabaseList();

         // The comparison is exact and case-sensitive, and the last match wins; with no match the
         // index is set to -1.
         int where = -1; // try to reselect last choice
         for (int j = 0; j < ComboBoxDatabases.Items.Count; ++j)
         {
            if (ComboBoxDatabases.Items[j].ToString() == ComboBoxDatabases.Text)
            {
               where = j; 
            }
         }
         ComboBoxDatabases.SelectedIndex = where;
      }
      private void RecallPreviousSpeedDatabaseCriteria()
      {
         // The password is not among the stored values, so it is never restored.
         ComboBoxServers.Text = _sis.GetProfileStr("AVLS::SqlSpeedDatabase::Server$", "");
         // Saved values come from bool.ToString as True or False, so the case-insensitive test
         // restores Windows authentication (index 0); anything else, including an empty entry,
         // selects SQL account (index 1).
         if (string.Equals(_sis.GetProfileStr("AVLS::SqlSpeedDatabase::SQLWindowsAuthentication$", ""), "true", StringComparison.OrdinalIgnoreCase))
         {
            ComboBoxAuthentication.SelectedIndex = 0;
         }
         else ComboBoxAuthentication.SelectedIndex = 1;
         SqlLogin.Text = _sis.GetProfileStr("AVLS::SqlSpeedDatabase::SQLUser$", "");
         ComboBoxDatabases.Text = _sis.GetProfileStr("AVLS::SqlSpeedDatabase::SQLDatabase$", "");
      }
      private void RecallPreviousAlvsDatabaseCriteria()
      {
         // Same steps as the speed recall but with the SqlAvlsDatabase keys, so the two actions
         // remember separate connections.
         ComboBoxServers.Text = _sis.GetProfileStr("AVLS::SqlAvlsDatabase::Server$", "");
         if (string.Equals(_sis.GetProfileStr("AVLS::SqlAvlsDatabase::SQLWindowsAuthentication$", ""), "true", StringComparison.OrdinalIgnoreCase))
         {
            ComboBoxAuthentication.SelectedIndex = 0;
         }
         else ComboBoxAuthentication.SelectedIndex = 1;
         SqlLogin.Text = _sis.GetProfileStr("AVLS::SqlAvlsDatabase::SQLUser$", "");
         ComboBoxDatabases.Text = _sis.GetProfileStr("AVLS::SqlAvlsDatabase::SQLDatabase$", "");
      }
      private void SaveSpeedDatabaseCriteria()
      {
         _sis.SetProfileStr("AVLS::SqlSpeedDatabase::Server$", ComboBoxServers.Text);
         // Stores True for Windows authentication, which matches the case-insensitive check in the
         // recall methods.
         _sis.SetProfileStr("AVLS::SqlSpeedDatabase::SQLWindowsAuthentication$", (ComboBoxAuthentication.SelectedIndex == 0).ToString());
         _sis.SetProfileStr("AVLS::SqlSpeedDatabase::SQLUser$", SqlLogin.Text);
         _sis.SetProfileStr("AVLS::SqlSpeedDatabase::SQLDatabase$", ComboBoxDatabases.Text);
      }
      private void SaveAvlsDatabaseCriteria()
      {
         // Writes the AVLS key set; the password field is not written.
         _sis.SetProfileStr("AVLS::SqlAvlsDatabase::Server$", ComboBoxServers.Text);
         _sis.SetProfileStr("AVLS::SqlAvlsDatabase::SQLWindowsAuthentication$", (ComboBoxAuthentication.SelectedIndex == 0).ToString());
         _sis.SetProfileStr("AVLS::SqlAvlsDatabase::SQLUser$", SqlLogin.Text);
         _sis.SetProfileStr("AVLS::SqlAvlsDatabase::SQLDatabase$", ComboBoxDatabases.Text);
      }
   }
}

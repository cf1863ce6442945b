/*
 * Collects connection details for a database, prefilled from the SettingsStore kept in
 * Application.Current.Properties["Cache"]. Next is enabled only when all five fields are filled.
 * Clicking it builds a DatabaseInstaller from the fields and tests the connection. It then saves
 * the database name and gives this installer and the one under "options" a shared AppContext.
 * Finally it creates the database objects and either moves on to relationshipOptions.xaml or
 * reports an error that includes the log path.
 */
using System.Windows;
using System.Windows.Controls;

namespace App.Pages
{
  public sealed partial class LoginPage : Page
  {
    private SettingsStore settings;

    public LoginPage()
    {
      this.InitializeComponent();
      // A SettingsStore must already be stored under "Cache"; if the key is absent the cast yields
      // null and the next line throws.
      this.settings = (SettingsStore) Application.Current.Properties["Cache"];
      this.HostBox.Text = this.settings.GetValue("host", string.Empty);
      // Port falls back to "5432" when no value is stored; the other fields fall back to empty.
      this.PortBox.Text = this.settings.GetValue("port", "5432");
      this.UserNameBox.Text = this.settings.GetValue("username", string.Empty);
      this.DatabaseBox.Text = this.settings.GetValue("database", string.Empty);
    }

    private void BackButton_Click(object sender, RoutedEventArgs e) => this.NavigationService.GoBack();

    private void ExitButton_Click(object sender, RoutedEventArgs e)
    {
      Application.Current.ShutdownMode = ShutdownMode.OnExplicitShutdown;
      Application.Current.Shutdown();
    }

    private void Field_Changed(object sender, RoutedEventArgs e)
    {
      // Only length is checked, so a field holding just a space still counts as filled.
      if (this.HostBox.Text.Length > 0 && this.UserNameBox.Text.Length > 0 && this.DatabaseBox.Text.Length > 0 && this.PortBox.Text.Length > 0 && this.PasswordBox.Password.Length > 0)
        this.NextButton.IsEnabled = true;
      else
        this.NextButton.IsEnabled = false;
    }

    private void NextButton_Click(object sender, RoutedEventArgs e)
    {
      DatabaseInstaller installer = new DatabaseInstaller(this.HostBox.Text, this.PortBox.Text, this.DatabaseBox.Text, this.UserNameBox.Text, this.PasswordBox.Password);
      // A failed test returns without any message from this page and leaves the user on it.
      if (!installer.TestConnection())
        return;
      // Only the database name is written back to the settings here.
      this.settings.Write("database", this.DatabaseBox.Text);
      AppContext logger = (AppContext) Application.Current.Properties["SchemaFile"];
      // One AppContext is shared across pages under the "SchemaFile" key; it is created here only
      // if no page has made one yet.
      if (logger == null)
      {
        logger = new AppContext();
        Application.Current.Properties["SchemaFile"] = logger;
      }
      // The installer under "options" must already exist; its user name is passed to
      // CreateDatabaseObjects.
      DatabaseInstaller settingsInstaller = (DatabaseInstaller) Application.Current.Properties["options"];
      settingsInstaller.SetLogger(logger);
      installer.SetLogger(logger);
      // Both installers must share the logger first, so the log whose path is shown below covers
      // this call.
      if (installer.CreateDatabaseObjects(settingsInstaller.GetUserName()))
      {
        this.NavigationService.Navigate(new System.Uri("relationshipOptions.xaml", System.UriKind.Relative));
      }
      else
      {
        MessageBox.Show(string.Format("Error in Connection String: {0}", logger.GetFilePath()), (string) Application.Current.Properties["ProductName"], MessageBoxButton.OK, MessageBoxImage.Hand);
      }
    }
  }
}

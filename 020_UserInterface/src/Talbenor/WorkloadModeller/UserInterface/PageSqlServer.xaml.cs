/*
 * Collects SQL Server connection settings on a wizard page, tests them, and navigates to the next
 * page based on the database action stored in application properties. The constructor reads the
 * shared Desktop and the action, then fills the controls from the profile. SaveToProfile writes
 * the settings back only after a connection check passes. Each Next click and each database
 * drop-down opening builds a new DbSqlServer from the current control values, so pSqlServer holds
 * the one built most recently. TestNextButton decides whether Next is enabled from which fields
 * are filled.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Database;
using System.Runtime.InteropServices;
using Talbenor.WorkloadModeller.Utilities;

namespace Talbenor.WorkloadModeller.UserInterface {
  /// <summary>
  /// Interaction logic for PageSqlServer.xaml
  /// </summary>
  public partial class PageSqlServer : Page {
    /// <summary>
    /// Handle of the window that was active when the page was built; OnClickHelp closes that
    /// window.
    /// </summary>
    private nint hWndOwner = IntPtr.Zero;
    /// <summary>
    /// Stays true until the server drop-down first opens, so the server list is queried only once
    /// unless Refresh is clicked.
    /// </summary>
    private bool bFirstDropDown = true;
    private readonly Desktop pDesktop;
    /// <summary>
    /// Replaced on every Next click and every database drop-down opening, and passed on to the next
    /// page.
    /// </summary>
    private DbSqlServer pSqlServer;
    /// <summary>
    /// Read once in the constructor; the three Rcd_ actions lead to schema selection, and every
    /// other value leads to database creation.
    /// </summary>
    private readonly DatabaseAction pAction;

    [DllImport("user32.dll")]
    private static extern nint GetActiveWindow();

    /// <summary>
    /// Application.Current.Properties must hold the Desktop and the DatabaseAction before the page
    /// is built; the action is unboxed, so a missing entry throws.
    /// </summary>
    public PageSqlServer() {
      this.InitializeComponent();
      hWndOwner = GetActiveWindow();
      this.pDesktop = (Desktop)Application.Current.Properties[MagicStrings.prop_desktop];
      this.pAction = (DatabaseAction)Application.Current.Properties[MagicStrings.prop_existingDbAction];
      // Fills server, authentication mode, user name and database from the profile; the password
      // box is left empty.
      this.LoadFromProfile();
    }

    private void OnClickHelp(object sender, RoutedEventArgs e) {
      AppHelpers.CloseWindowByHandle(this.hWndOwner);
    }

    private void OnClickBack(object sender, RoutedEventArgs e) {
      NavigationService.GoBack();
    }

    private void OnClickNext(object sender, RoutedEventArgs e) {
      // The second argument is true when the first authentication entry is selected, which is the
      // same test SaveToProfile stores.
      this.pSqlServer = new DbSqlServer(
        this.serverComboBox.Text,
        this.authModeComboBox.SelectedIndex == 0,
        this.userNameTextBox.Text,
        this.passwordBox.Password,
        this.databaseComboBox.Text
      );

      // Settings are saved only after CanConnectToDatabase succeeds; on failure the connection's
      // own error text is shown and the page stays.
      if (this.pAction is DatabaseAction.Rcd_CreateNew or DatabaseAction.Rcd_OpenExisting or DatabaseAction.Rcd_OpenExisting2nd) {
        if (this.pSqlServer.CanConnectToDatabase()) {
          this.SaveToProfile();
          NavigationService.Navigate(new PageSelectSqlSchema(this.pSqlServer));
        }
        else {
          AppHelpers.ShowMessage(this.pSqlServer.ExceptionMessage, MessageBoxButton.OK, MessageBoxImage.Warning);
        }
      }
      else {
        // If the database opens, PageCreateDatabase gets false; otherwise the code falls back to a
        // server-level check.
        if (this.pSqlServer.CanConnectToDatabase()) {
          this.SaveToProfile();
          NavigationService.Navigate(new PageCreateDatabase(this.pSqlServer, false));
        }
        else {
          this.pSqlServer = new DbSqlServer(
            this.serverComboBox.Text,
            this.authModeComboBox.SelectedIndex == 0,
            this.userNameTextBox.Text,
            this.passwordBox.Password,
            this.databaseComboBox.Text
          );
          if (this.pSqlServer.CanConnectToServer()) {
            // Navigates with true only when the typed name is missing from the server's list,
            // matched case-insensitively; if the name is found, nothing happens and no message is
            // shown.
            if (this.pSqlServer.DatabaseList().FindIndex(s => s.Equals(this.databaseComboBox.Text, StringComparison.OrdinalIgnoreCase)) == -1) {
              this.SaveToProfile();
              // we know the database we typed does NOT exist
              NavigationService.Navigate(new PageCreateDatabase(this.pSqlServer, true));
            }
          }
          else {
            // probably caused by the combobox having a database selected that hasn't been created
            if (this.pSqlServer.ExceptionMessage.StartsWith("Cannot open database", StringComparison.OrdinalIgnoreCase) && this.pSqlServer.ExceptionMessage.IndexOf("requested by the login.", StringComparison.OrdinalIgnoreCase) >= 0) {
              // Reached only for an error text that starts with "Cannot open database" and
              // contains "requested by the login."; the first placeholder takes the database box
              // text and the second the server box text, and the method returns without the
              // generic message.
              AppHelpers.ShowMessage(string.Format("The selected username \"{0}\" does not exist in the database for server  \"{1}\"",
                this.databaseComboBox.Text, this.serverComboBox.Text), MessageBoxButton.OK, MessageBoxImage.Warning);
              return;
            }
            AppHelpers.ShowMessage(this.pSqlServer.ExceptionMessage, MessageBoxButton.OK, MessageBoxImage.Warning);
          }
        }
      }
    }

    private void OnServerDropDownOpened(object sender, EventArgs e) {
      if (this.bFirstDropDown) {
        this.serverComboBox.ItemsSource = DbSqlServer.ServerList();
      }
      this.bFirstDropDown = false;
    }

    private void OnClickRefresh(object sender, RoutedEventArgs e) {
      this.serverComboBox.ItemsSource = DbSqlServer.ServerList();
    }

    /// <summary>
    /// Next is enabled when server and database are not blank; with the second authentication entry
    /// selected, user name and password must also be non-empty. Example: entry 0 with an empty user
    /// name still enables Next.
    /// </summary>
    private void TestNextButton(object sender, RoutedEventArgs e) {
      bool bEnabled = false;
      if (!string.IsNullOrWhiteSpace(this.serverComboBox.Text) && !string.IsNullOrWhiteSpace(this.databaseComboBox.Text)) {
        if (this.authModeComboBox.SelectedIndex == 1) {
          if (this.userNameTextBox.Text.Length > 0 && this.passwordBox.Password.Length > 0) {
            bEnabled = true;
          }
        }
        else {
          bEnabled = true;
        }
      }
      this.nextButton.IsEnabled = bEnabled;
    }

    /// <summary>
    /// Lists the server's databases using the four-argument constructor, which takes no database
    /// name, then reselects the entry that matches the typed text.
    /// </summary>
    private void OnDropDownOpened(object sender, EventArgs e) {
      // Can not get the ComboBox items to update themselves,
      // therefore BLANK the DataSource first, THEN throw away
      // all the old items, and regenerate them
      this.databaseComboBox.ItemsSource = null;
      this.pSqlServer = new DbSqlServer(
        this.serverComboBox.Text,
        this.authModeComboBox.SelectedIndex == 0,
        this.userNameTextBox.Text,
        this.passwordBox.Password
      );
      this.databaseComboBox.ItemsSource = this.pSqlServer.DatabaseList();
      int nIndex = -1, i = 0;
      // Uses an exact, case-sensitive match; if several items match, the last one wins, and -1
      // clears the selection when none does.
      for (; i < this.databaseComboBox.Items.Count; ++i) {
        if (this.databaseComboBox.Items[i].ToString() == this.databaseComboBox.Text) { nIndex = i; }
      }
      this.databaseComboBox.SelectedIndex = nIndex;
    }

    private void LoadFromProfile() {
      this.serverComboBox.Text = this.pDesktop.GetProfileStr(MagicStrings.rcdSq_servername, string.Empty);
      // A missing or unparsable value parses as false and selects the second entry. Example:
      // "True" selects entry 0, while an empty string selects entry 1.
      bool.TryParse(this.pDesktop.GetProfileStr(MagicStrings.rcdSq_authentication, string.Empty), out bool isSqlAuthentication);
      if (isSqlAuthentication) {
        this.authModeComboBox.SelectedIndex = 0;
      }
      else {
        this.authModeComboBox.SelectedIndex = 1;
      }

      this.userNameTextBox.Text = this.pDesktop.GetProfileStr(MagicStrings.rcdSq_username, string.Empty);
      this.databaseComboBox.Text = this.pDesktop.GetProfileStr(MagicStrings.rcdSq_database, string.Empty);
    }

    /// <summary>
    /// Writes four values; the password is never stored.
    /// </summary>
    private void SaveToProfile() {
      this.pDesktop.SetProfileStr(MagicStrings.rcdSq_servername, this.serverComboBox.Text);
      this.pDesktop.SetProfileStr(MagicStrings.rcdSq_authentication, (this.authModeComboBox.SelectedIndex == 0).ToString());
      this.pDesktop.SetProfileStr(MagicStrings.rcdSq_username, this.userNameTextBox.Text);
      this.pDesktop.SetProfileStr(MagicStrings.rcdSq_database, this.databaseComboBox.Text);
    }
  }
}

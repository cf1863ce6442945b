/*
 * Shows the table catalog of the shared "options" installer in a grid with an added "Backup"
 * column. On Next, it rebuilds the installer's table list from rows whose columns 2 and 3 differ.
 * It then makes sure a logger exists and navigates to snapshot.xaml.
 */
using System.Data;
using System.Windows;
using System.Windows.Controls;

namespace App.Pages
{
  public sealed partial class SelectionPage : Page
  {
    private DatabaseInstaller installer;

    public SelectionPage()
    {
      this.InitializeComponent();
      this.installer = (DatabaseInstaller) Application.Current.Properties["options"];
      try
      {
        DataTable table = this.installer.GetTableCatalog();
        // Each row's Backup value starts as a copy of column 2, so rows differ only after the user
        // edits them.
        table.Columns.Add("Backup", typeof (bool));
        foreach (DataRow row in table.Rows)
          row["Backup"] = row[2];
        this.ItemsGrid.DataContext = table.DefaultView;
        // An empty catalog leaves Next disabled.
        if (table.Rows.Count <= 0)
          return;
        this.NextButton.IsEnabled = true;
      }
      catch (System.Exception)
      {
      }
    }

    private void ExitButton_Click(object sender, RoutedEventArgs e)
    {
      Application.Current.ShutdownMode = ShutdownMode.OnExplicitShutdown;
      Application.Current.Shutdown();
    }

    private void NextButton_Click(object sender, RoutedEventArgs e)
    {
      // Clearing first keeps entries from piling up when the user goes back and clicks Next again.
      this.installer.GetTables().Clear();
      foreach (DataRowView dataRowView in this.ItemsGrid.Items)
      {
        // Columns are compared as text, e.g. "True" against "False" selects the row, while equal
        // values skip it.
        if (dataRowView[2].ToString() != dataRowView[3].ToString())
        {
          DatabaseInstaller.TableDefinition table = new DatabaseInstaller.TableDefinition(dataRowView[0].ToString(), dataRowView[1].ToString(), (bool) dataRowView[2]);
          this.installer.GetTables().Add(table);
        }
      }
      if (this.installer.GetTables().Count > 0)
      {
        // A logger is created only when the installer lacks one, and it is published under
        // "SchemaFile" so MainWindow can close it.
        if (this.installer.GetLogger() == null)
        {
          this.installer.SetLogger(new AppContext());
          Application.Current.Properties["SchemaFile"] = this.installer.GetLogger();
        }

        this.NavigationService.Navigate(new System.Uri("snapshot.xaml", System.UriKind.Relative));
      }
      else
      {
        MessageBox.Show("No Tables Selected", (string) Application.Current.Properties["ProductName"], MessageBoxButton.OK, MessageBoxImage.Exclamation);
      }
    }

    private void BackButton_Click(object sender, RoutedEventArgs e) => this.NavigationService.GoBack();
  }
}

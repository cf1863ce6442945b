/*
 * Runs the shared installer's table processing on a BackgroundWorker when the page loads. DoWork
 * reports a status line for each table, plus any non-null text returned by GenerateTableScript.
 * ProgressChanged appends these lines to LogList. The completion handler adds a final success or
 * failure line and re-enables Exit, which stays disabled during the run.
 */
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;

namespace App.Pages
{
  public sealed partial class StatusPage : Page
  {
    public StatusPage() => this.InitializeComponent();

    private void ExitButton_Click(object sender, RoutedEventArgs e)
    {
      Application.Current.ShutdownMode = ShutdownMode.OnExplicitShutdown;
      Application.Current.Shutdown();
    }

    private void BackButton_Click(object sender, RoutedEventArgs e) => this.NavigationService.GoBack();

    private void Page_Loaded(object sender, RoutedEventArgs e)
    {
      // Exit stays disabled until Worker_RunWorkerCompleted re-enables it.
      this.ExitButton.IsEnabled = false;
      // Loaded can fire again when the page is revisited, so each run starts with an empty log.
      this.LogList.Items.Clear();
      DatabaseInstaller installer = (DatabaseInstaller) Application.Current.Properties["options"];
      System.ComponentModel.BackgroundWorker worker = new System.ComponentModel.BackgroundWorker()
      {
        WorkerReportsProgress = true
      };
      worker.DoWork += new DoWorkEventHandler(this.Worker_DoWork);
      worker.ProgressChanged += new ProgressChangedEventHandler(this.Worker_ProgressChanged);
      worker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(this.Worker_RunWorkerCompleted);
      // The installer is passed as the argument so DoWork reads it from e.Argument instead of
      // touching Application state.
      worker.RunWorkerAsync(installer);
    }

    /// <summary>
    /// Runs off the UI thread. All output goes through ReportProgress with percent 0, and an
    /// exception here surfaces as e.Error in the completion handler.
    /// </summary>
    private void Worker_DoWork(object sender, System.ComponentModel.DoWorkEventArgs e)
    {
      DatabaseInstaller installer = (DatabaseInstaller) e.Argument;
      for (int index = 0; index < installer.GetTables().Count; ++index)
      {
        DatabaseInstaller.TableDefinition table = installer.GetTables()[index];
        // IsTable picks the label, e.g. a table "dbo"/"Orders" with IsTable true logs
        // "Archiving... [dbo].[Orders]".
        if (table.IsTable)
          ((System.ComponentModel.BackgroundWorker) sender).ReportProgress(0, string.Format("Archiving... [{0}].[{1}]", table.Schema, table.Name));
        else
          ((System.ComponentModel.BackgroundWorker) sender).ReportProgress(0, string.Format("Restoring... [{0}].[{1}]", table.Schema, table.Name));
        // Tables are addressed by index; a null result means there is nothing extra to log.
        string result = installer.GenerateTableScript(index);
        if (result != null)
          ((System.ComponentModel.BackgroundWorker) sender).ReportProgress(0, result);
      }
    }

    private void Worker_ProgressChanged(object sender, System.ComponentModel.ProgressChangedEventArgs e)
    {
      // Progress reports without a state are ignored.
      if (e.UserState == null)
        return;
      this.LogList.Items.Add(new ListViewItem()
      {
        Content = e.UserState
      });
    }

    private void Worker_RunWorkerCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
    {
      // Shows the error when DoWork threw, otherwise marks the run as completed.
      this.LogList.Items.Add(new ListViewItem()
      {
        Content = e.Error != null ? ("Process Failed: " + e.Error.Message) : "Process Completed"
      });
      this.ExitButton.IsEnabled = true;
    }
  }
}

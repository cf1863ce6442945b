/*
 * Closes the shared AppContext stored under "SchemaFile" when the window closes, doing nothing if
 * no page created one.
 */
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;

namespace App.Pages
{
  public sealed partial class MainWindow : Window
  {
    public MainWindow() => this.InitializeComponent();

    private void Window_Closing(object sender, CancelEventArgs e)
    {
      AppContext logger = (AppContext) Application.Current.Properties["SchemaFile"];
      if (logger == null)
        return;
      logger.Close();
    }
  }
}

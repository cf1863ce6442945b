using System;
using Microsoft.Win32;
using System.IO;
using System.Windows;
using System.Windows.Automation;
using System.Windows.Controls;
using System.Windows.Navigation;
using System.Runtime.InteropServices;

namespace Gazetteer
{
	/// <summary>
	/// ConfigWizardPage2Access
	/// </summary>
	public partial class ConfigWizardPage2Access : Page
	{
		#region fields

		private dbAccess DB;
		private nint GazWindowHandle = IntPtr.Zero;

		#endregion

		#region constructor
		public ConfigWizardPage2Access()
		{
			this.InitializeComponent();
			// Taken in the constructor so Cancel closes the window that was active when this page
			// was built.
			GazWindowHandle = GetActiveWindow();
			PopulateTextboxes();
		}
		#endregion

		#region events
		private void NextPageButtonClick(object sender, System.Windows.RoutedEventArgs e)
		{
			// Create an instance of the database connection
			if (File.Exists(pathTextBox.Text))
			{
				DB = new dbAccess(pathTextBox.Text);
				DB.Connection();

				// The saved path is only updated after a successful connection, so a bad path is
				// never written back to the user criteria.
				if (DB.sourceAccessible)
				{

					// update the view with the database selection
					UpdateTextboxes();

					// A gazetteer with an empty name carries the connection on to table selection.
					Gazetteer CurrentGaz = new Gazetteer(string.Empty);
					CurrentGaz.Database = DB;

					NavigationService.Navigate(new ConfigWizardPage3SelectTable(CurrentGaz));
				}
				else
				{
					MessageBox.Show("Error establishing a connection", Loader.AppName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
				}
			}
			else
			{
				MessageBox.Show("MS Access database does not exist", Loader.AppName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
			}

		}

		private void CancelButtonClick(object sender, System.Windows.RoutedEventArgs e)
		{
			Utils.CloseWindowWithPointer(GazWindowHandle);
		}

		private void PrevPageButtonClick(object sender, System.Windows.RoutedEventArgs e)
		{
			NavigationService.GoBack();
		}

		private void BrowseButtonClick(object sender, System.Windows.RoutedEventArgs e)
		{
			bool? result;

			// Create file dialog box and initial properties
			OpenFileDialog dlg = new OpenFileDialog();
			// The start folder comes from the text box, not from the saved setting being tested;
			// it is only set when a path has been saved before.
			if (!string.IsNullOrWhiteSpace(Loader.UserDatabaseCriteria.AccessDatabase))
			{
				dlg.InitialDirectory = Utils.GetFolderFromFileName(pathTextBox.Text);
			}
			dlg.CheckFileExists = true;
			dlg.CheckPathExists = true;
			dlg.Multiselect = false;

			//Set the filter return values to the mdb file only, no folders or any other files.
			dlg.Filter = "MS Access Files (*.mdb,*.accdb)|*.mdb;*.accdb";

			dlg.Title = "Locate fully qualified gazetteer database";

			// Launch the file dialog box
			result = dlg.ShowDialog();

			// Test user input for the file dialog box. 
			if (result == true)
			{
				pathTextBox.Text = dlg.FileName;
			}
		}

		private void PopulateTextboxes()
		{
			// Prefills the last saved path so returning users need not browse again.
			pathTextBox.Text = Loader.UserDatabaseCriteria.AccessDatabase;
		}

		private void UpdateTextboxes()
		{
			Loader.UserDatabaseCriteria.AccessDatabase = pathTextBox.Text;
		}

		/// <summary>
		/// Retrieve the active Window Handle prt
		/// MUST be declared INSIDE the class EVEN though the MSDN example says you can declare it anywhere..
		/// </summary>
		///<returns>int prt</returns>
		[DllImport("user32.dll", CharSet = CharSet.Auto, ExactSpelling = true)]
		static extern nint GetActiveWindow();
		#endregion
	}
}

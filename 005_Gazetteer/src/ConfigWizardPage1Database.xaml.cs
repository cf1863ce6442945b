/*
 * First page of the gazetteer wizard: lists four database kinds and, on Next, moves on to the
 * second page that matches the selected kind. The constructor records the window handle active at
 * that moment, and Close later shuts that window through Utils.CloseWindowWithPointer. The nested
 * ConfigListDatabases supplies the fixed rows bound to databaseList. Their DatabaseType strings
 * are the exact keys NextPageButtonClick switches on, so a renamed or added type must be changed
 * in both places.
 */
using System;
using System.Collections.ObjectModel;
using System.Windows.Controls;
using System.Windows.Navigation;
using System.Windows.Automation;
using System.Windows;
using System.Runtime.InteropServices;

namespace Gazetteer
{
	#region ConfigWizardPage1

	/// <summary>
	/// ConfigWizardPage1: Page 1 of the gazetteer configuration wizard:
	/// - Available Database Types
	/// </summary>
  /// <summary>
  /// Interaction logic for ConfigWizardPage1Database.xaml
  /// </summary>
  public partial class ConfigWizardPage1Database : Page
	{
		#region fields

		/// <summary>
		/// Stays zero until the constructor stores the active window handle in it.
		/// </summary>
		private nint GazWindowHandle = IntPtr.Zero;

		#endregion

		#region constructor
		public ConfigWizardPage1Database()
		{
			this.InitializeComponent();
			// The handle is taken once, here, so Close acts on the window that was active when
			// this page was built, not on whichever window is active at click time.
			GazWindowHandle = GetActiveWindow();

			// populate the database types lust
			databaseList.ItemsSource = new ConfigListDatabases();

		}
		#endregion

		private void b_Close_Click(object sender, System.Windows.RoutedEventArgs e)
		{
			Utils.CloseWindowWithPointer(GazWindowHandle);
		}

		private void NextPageButtonClick(object sender, System.Windows.RoutedEventArgs e)
		{
			// With no row selected, SelectedIndex is -1 and the click does nothing.
			if (databaseList.SelectedIndex != -1)
			{
				ConfigListDatabaseItem SelectedDB = (ConfigListDatabaseItem)databaseList.SelectedItem;
				Object NewPage = null;

				// Matching is exact and case-sensitive against the strings set in
				// ConfigListDatabases. For example, the "PostGIS" row opens
				// ConfigWizardPage2Postgis.
				switch (SelectedDB.DatabaseType)
				{
					case "MS SQLServer":
						NewPage = new ConfigWizardPage2Sqlserver();
						break;
					case "PostGIS":
						NewPage = new ConfigWizardPage2Postgis();
						break;
					case "Oracle":
						NewPage = new ConfigWizardPage2Oracle();
						break;
					case "MS Access":
						NewPage = new ConfigWizardPage2Access();
						break;
					default:
						// Reached for any DatabaseType not listed above. NewPage is left null
						// here.
						MessageBox.Show("Error selecting database type. Database type not known.", Loader.AppName,
							System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error);
						break;
				}
				NavigationService.Navigate(NewPage);
			}
			return;
		}

		/// <summary>
		/// Retrieve the active Window Handle prt
		/// MUST be declared INSIDE the class EVEN though the MSDN example says you can declare it anywhere..
		/// </summary>
		///<returns>int prt</returns>
		[DllImport("user32.dll", CharSet = CharSet.Auto, ExactSpelling = true)]
		static extern nint GetActiveWindow();

		#region Class: ConfigListDatabaseItem

		/// <summary>
		/// ConfigListDatabaseItem
		/// used when listing available database options for connections in the list box
		/// </summary>
		public class ConfigListDatabaseItem
		{
			#region fields

			private string _DatabaseType = null;
			private string _DatabaseDescription = null;
			private string _IconPath = null;

			#endregion

			#region properties

			public string DatabaseType
			{
				get { return _DatabaseType; }
				set { _DatabaseType = value; }
			}

			public string DatabaseDescription
			{
				get { return _DatabaseDescription; }
				set { _DatabaseDescription = value; }
			}

			public string IconPath
			{
				get { return _IconPath; }
				set { _IconPath = value; }
			}

			#endregion
		}
		#endregion

		#region Class ConfigListDatabases
		/// <summary>
		/// Builds four rows in a fixed order, which is also the order the list box shows them. Each
		/// icon is a pack URI into the resources of the assembly named by Loader.AppName.
		/// </summary>
		public class ConfigListDatabases : ObservableCollection<ConfigListDatabaseItem>
		{
			#region Constructor

			/// <summary>
			/// create a new observable collection
			/// </summary>
			public ConfigListDatabases()
			{
				this.Add(new ConfigListDatabaseItem()
				{
					DatabaseType = "MS SQLServer",
					IconPath = "pack://application:,,,/" + Loader.AppName + ";component/Resources/Images/SQLServer.png",
					DatabaseDescription = "You have chose an MS SQLServer Database"
				});

				this.Add(new ConfigListDatabaseItem()
				{
					DatabaseType = "PostGIS",
					IconPath = "pack://application:,,,/" + Loader.AppName + ";component/Resources/Images/PostgreSQL.png",
					DatabaseDescription = "You have chosen a Postgres/PostGIS Database"
				});

				this.Add(new ConfigListDatabaseItem()
				{
					DatabaseType = "Oracle",
					IconPath = "pack://application:,,,/" + Loader.AppName + ";component/Resources/Images/OracleDb.png",
					DatabaseDescription = "You have chosen an Oracle Database"
				});

				this.Add(new ConfigListDatabaseItem()
				{
					DatabaseType = "MS Access",
					IconPath = "pack://application:,,,/" + Loader.AppName + ";component/Resources/Images/Access.png",
					DatabaseDescription = "You have chosen an MS Access Database"
				});

			}
			#endregion
		}
		#endregion
	}
	#endregion

}

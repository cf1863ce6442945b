using System;
using System.ComponentModel;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Talbenor.Applications.Licensing;

namespace App.Pages
{
	public sealed partial class MainPage : Page
	{
		public static string ProductName;		// this is the product name
		public static string DataFolder;		// the folder that contains cache including currently settings

		public MainPage( )
		{
			this.InitializeComponent( );

			// if we are not licensed we need to exit
			bool licensed = this.HasLicence( );
			if ( !licensed )
				Environment.Exit( -1 );

			// get the product name for the title
			ProductName = Application.ResourceAssembly.GetName( ).Name.Replace( '.', ' ' );

			// store in the application properties
			Application.Current.Properties[@"ProductName"] = ProductName;
			Application.Current.Properties[@"Cache"] = new SettingsStore( );
		}

		/// <summary>Event fired when we should try and connect to the database.</summary>
		private void OnContinueClick( object sender, RoutedEventArgs e )
		{
			this.NavigationService.Navigate( new Uri( @"/App/Pages/SettingsPage.xaml", UriKind.Relative ) );
		}

		/// <summary>Event fired when we should exit.</summary>
		private void OnExitClick( object sender, RoutedEventArgs e )
		{
			// exit
			Application.Current.ShutdownMode = ShutdownMode.OnExplicitShutdown;
			Application.Current.Shutdown( );
		}

		/// <summary>Loaded event.</summary>
		private void OnLoaded( object sender, RoutedEventArgs e )
		{
			this.ContinueButton.IsEnabled = false;
			Mouse.OverrideCursor = Cursors.Wait;
			BackgroundWorker worker = new BackgroundWorker( );
			worker.DoWork += OnDoWork;
			worker.WorkerReportsProgress = false;
			worker.RunWorkerCompleted += OnWorkCompleted;
			worker.RunWorkerAsync( );
		}

		private void OnDoWork( object sender, DoWorkEventArgs e )
		{
			LicenseResult result = new LicenseResult( );
			e.Result = result;
		}

		private void OnWorkCompleted( object sender, RunWorkerCompletedEventArgs e )
		{
			Mouse.OverrideCursor = null;
			LicenseResult result = (LicenseResult)e.Result;
			this.ContinueButton.IsEnabled = result.Validate( );
			this.StatusText.Text = result.GetMessage( );
			if ( result.GetMessage( ) == null )
				this.StatusText.Visibility = Visibility.Hidden;
			else
				this.StatusText.Visibility = Visibility.Visible;
		}

		/// <summary>Attempts to get a license from Sentinel.</summary>
		private bool HasLicence( )
		{
			// deal with the license, must be done first
			Sentinel sentinel = new Sentinel( );
			sentinel.AllowRemoteSession( true );
			if ( sentinel.Request( @"postgisarchivemanager" ) )
			{
				System.Reflection.Assembly assembly = System.Reflection.Assembly.GetExecutingAssembly( );
				int major = assembly.GetName( ).Version.Major;
				int minor = assembly.GetName( ).Version.Minor;

				// create the folder to store it, it's created here to keep it all in one place
				DataFolder = string.Format( @"{0}\Talbenor SIS\Applications\{1}.{2}\PostGISArchiveManager\", Environment.GetFolderPath( Environment.SpecialFolder.ApplicationData ), major, minor );
				if ( !Directory.Exists( DataFolder ) )
					Directory.CreateDirectory( DataFolder );

				return true;
			}

			// nice evil license dialog
			MessageBox.Show( @"You do not have a valid license to use this product.", ProductName, MessageBoxButton.OK, MessageBoxImage.Exclamation );
			return false;
		}

		private sealed partial class LicenseResult
		{
			private bool valid;
			private string message;

			public LicenseResult( )
			{
				this.valid = true;
			}

			public bool Validate( )
			{
				return this.valid;
			}

			public string GetMessage( )
			{
				return this.message;
			}
		}
	}
}

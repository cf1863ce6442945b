/*
 * Edits database connection settings, pre-filled from the SettingsStore that MainPage puts under
 * "Cache" in Application properties. Save is enabled once every field is non-empty; a passing
 * connection test stores the installer under "options", saves every field except the password,
 * then navigates according to the schema check.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Navigation;

namespace App.Pages
{
	public sealed partial class SettingsPage : Page
	{
		private SettingsStore cache;

		public SettingsPage( )
		{
			this.InitializeComponent( );

			// Needs MainPage to have stored the cache first; if the entry is absent, cache is null
			// and the GetValue calls below throw.
			this.cache = (SettingsStore)Application.Current.Properties[@"Cache"];
			this.HostBox.Text = this.cache.GetValue( @"host", string.Empty );
			// Port falls back to 5432, PostgreSQL's default port, when none was saved.
			this.PortBox.Text = this.cache.GetValue( @"port", @"5432" );
			this.UserNameBox.Text = this.cache.GetValue( @"username", string.Empty );
			this.DatabaseBox.Text = this.cache.GetValue( @"database", string.Empty );
		}

		private void OnBackClick( object sender, RoutedEventArgs e )
		{
			// go back
			this.NavigationService.GoBack( );
		}

		private void OnExitClick( object sender, RoutedEventArgs e )
		{
			// exit
			Application.Current.ShutdownMode = ShutdownMode.OnExplicitShutdown;
			Application.Current.Shutdown( );
		}

		private void OnFieldChanged( object sender, RoutedEventArgs e )
		{
			// The password is checked too, so Save stays disabled until one is typed.
			if ( this.HostBox.Text.Length > 0 &&
				 this.UserNameBox.Text.Length > 0 &&
				 this.DatabaseBox.Text.Length > 0 &&
				 this.PortBox.Text.Length > 0 &&
				 this.PasswordInput.Password.Length > 0 )
			{
				this.SaveButton.IsEnabled = true;
			}
			else
			{
				this.SaveButton.IsEnabled = false;
			}
		}

		private void OnSaveClick( object sender, RoutedEventArgs e )
		{
			DatabaseInstaller installer = new DatabaseInstaller( this.HostBox.Text, this.PortBox.Text, this.DatabaseBox.Text, this.UserNameBox.Text, this.PasswordInput.Password );
			if ( installer.TestConnection( ) )
			{
				// cache the values
				Application.Current.Properties[@"options"] = installer;
				// Only reached after a successful connection test, so unreachable settings are
				// never cached, and the password is never written.
				this.cache.Write( @"host", this.HostBox.Text );
				this.cache.Write( @"port", this.PortBox.Text );
				this.cache.Write( @"username", this.UserNameBox.Text );
				this.cache.Write( @"database", this.DatabaseBox.Text );

				if ( installer.VerifySchema( ) )
					this.NavigationService.Navigate( new Uri( @"/App/Pages/relationshipOptions.xaml", UriKind.Relative ) );
				else
					this.NavigationService.Navigate( new Uri( @"/App/Pages/connect.xaml", UriKind.Relative ) );
			}
		}
	}
}

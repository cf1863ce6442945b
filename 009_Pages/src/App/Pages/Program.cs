using System;
using System.Windows;

namespace App.Pages
{
	/// <summary>Start of the program: the application, its main window and, in the window's frame, the main page.</summary>
	public static class Program
	{
		[STAThread]
		public static void Main( )
		{
			Application application = new Application( );
			MainWindow window = new MainWindow( );
			window.ContentFrame.Navigate( new Uri( @"/App/Pages/MainPage.xaml", UriKind.Relative ) );
			application.Run( window );
		}
	}
}

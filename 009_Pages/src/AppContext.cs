using System;
using System.IO;
using System.Windows;
using App.Pages;

public sealed class AppContext
{
	private StreamWriter writer;
	private string filePath;

	public AppContext( )
	{
		// if the path does not exist create it
		if ( !Directory.Exists( MainPage.DataFolder ) )
			Directory.CreateDirectory( MainPage.DataFolder );

		// ok to assume that the log will be recreated each session, only keeping the most recent one
		this.filePath = MainPage.DataFolder + @"ArchiveManager.log";
		if ( File.Exists( this.filePath ) )
			File.Delete( this.filePath );

		this.writer = File.CreateText( this.filePath );
		this.writer.WriteLine( string.Format( @"{0} - Version {1}", MainPage.ProductName, Application.ResourceAssembly.GetName( ).Version.ToString( ) ) );
		this.writer.WriteLine( @"Started: " + DateTime.Now.ToString( @"HH:mm:ss (dd/MM/yyyy)" ) );
		this.writer.Flush( );
	}

	/// <summary>Writes the given text to the log.</summary>
	public void Write( string text )
	{
		this.writer.WriteLine( text );
		this.writer.Flush( );
	}

	/// <summary>Closes the log.</summary>
	public void Close( )
	{
		this.writer.WriteLine( @"Finished: " + DateTime.Now.ToString( @"HH:mm:ss (dd/MM/yyyy)" ) );
		this.writer.Close( );
		this.writer = null;
	}

	/// <summary>Returns the log stream writer.</summary>
	public StreamWriter GetStreamWriter( )
	{
		return this.writer;
	}

	/// <summary>Returns the path to the log file.</summary>
	public string GetFilePath( )
	{
		return this.filePath;
	}
}

using System;
using System.Data.SQLite;
using System.IO;
using App.Pages;

public sealed class SettingsStore
{
	private string dbPath;
	private SQLiteConnection connection;

	public SettingsStore( )
	{
		// if the path does not exist create it
		if ( !Directory.Exists( MainPage.DataFolder ) )
			Directory.CreateDirectory( MainPage.DataFolder );

		// get the path to the cache database
		this.dbPath = MainPage.DataFolder + @"PostGISArchiveManager.db";
		System.Console.WriteLine( this.dbPath );

		// connect to the cache database, create it if we have to
		if ( !File.Exists( this.dbPath ) )
		{
			if ( !this.CreateDatabase( ) )
				this.dbPath = null;
		}
		else
		{
			connection = new SQLiteConnection( );
			connection.ConnectionString = this.SQLiteConnectionString;
		}
	}

	/// <summary>Creates the cache database.</summary>
	private bool CreateDatabase( )
	{
		// ok to assume this file doesn't exist, can't create another database in it
		bool databaseCreated = false;
		SQLiteConnection tempConnection = new SQLiteConnection( );
		tempConnection.ConnectionString = this.SQLiteConnectionString;
		try
		{
			tempConnection.Open( );
			SQLiteCommand command = tempConnection.CreateCommand( );
			command.CommandText = @"create table settings( key text, value text, primary key( key ) );";
			command.ExecuteNonQuery( );
			command.Dispose( );
			connection = tempConnection;
			databaseCreated = true;
		}
		catch
		{
			this.connection = null;
			databaseCreated = false;
		}
		return databaseCreated;
	}

	/// <summary>Writes the name/value pair into the cache database.</summary>
	public void Write( string key, string value )
	{
		if ( this.GetValue( key, string.Empty ) != value )
		{
			if ( connection == null )
				throw new Exception( "the cache database doesn't exist" );

			if ( connection.State == System.Data.ConnectionState.Closed )
				connection.Open( );

			SQLiteCommand command = connection.CreateCommand( );
			command.CommandText = @"insert or replace into settings ( key, value ) values ( @key, @value );";
			command.Parameters.AddWithValue( @"@key", key );
			command.Parameters.AddWithValue( @"@value", value );
			try
			{
				command.ExecuteNonQuery( );
			}
			catch ( Exception )
			{
				throw;
			}
			finally
			{
				command.Dispose( );
			}
		}
	}

	/// <summary>Returns the value for the given key. If not found then returns the default value.</summary>
	public string GetValue( string key, string defaultValue )
	{
		string value = defaultValue;
		if ( connection == null )
			throw new Exception( "the cache database doesn't exist" );

		if ( connection.State == System.Data.ConnectionState.Closed )
			connection.Open( );

		SQLiteCommand command = connection.CreateCommand( );
		command.CommandText = @"select value from settings where key = @key";
		command.Parameters.AddWithValue( @"@key", key );
		SQLiteDataReader reader = command.ExecuteReader( );
		if ( reader.HasRows )
		{
			reader.Read( );
			value = reader.GetString( 0 );
		}
		command.Dispose( );
		return value;
	}

	/// <summary>Returns the SQLite connection string.</summary>
	private string SQLiteConnectionString
	{
		get
		{
			if ( string.IsNullOrWhiteSpace( this.dbPath ) )
				return null;
			else
				return @"Data Source=" + this.dbPath + @";Version=3;";
		}
	}
}

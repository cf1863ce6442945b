/*
 * Connects to a PostgreSQL database through Npgsql and runs SQL text that StringResolver returns
 * by number, formatting in schema, table and user names. Three private helpers, ExecuteQuery,
 * ExecuteScalar and ExecuteNonQuery, each build a command on the cached connection, open it if
 * needed, run it, and close it again. They report failures through LastError, the static logger or
 * a message box. CreateDatabaseObjects runs a fixed sequence of statements on one open connection
 * and ends with VerifySchema. For per-table work, GenerateTableScript and PopulateListView create
 * a second instance with the admin credentials and keep it in adminInstaller while they run, and
 * the table helpers keep the first error message from their chain of steps.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using Npgsql;

public sealed partial class DatabaseInstaller
{
	/// <summary>
	/// Leaves every field null, including tables and the connection settings, so
	/// GenerateTableScript throws at its null check on such an instance.
	/// </summary>
	public DatabaseInstaller()
	{
	}

	public sealed partial class TableDefinition
	{
		/// <summary>
		/// Name and IsTable are fixed here. IsTable decides the path later: true sends the entry to
		/// ProcessArchiveTable, false to RegisterTable.
		/// </summary>
		public TableDefinition(string schema, string name, bool isTable)
		{
			Schema = schema;
			this.name = name;
			this.isTable = isTable;
		}

		/// <summary>
		/// The only member that can change after construction.
		/// </summary>
		public string Schema
		{
			get => schema;
			set => schema = value;
		}

		public string Name => name;

		public bool IsTable => isTable;

		private string schema;

		private string name;

		private bool isTable;
	}

	/// <summary>
	/// Stores the settings as given and starts with an empty table list. No connection is created
	/// until GetConnection is called.
	/// </summary>
	public DatabaseInstaller(string host, string port, string database, string userName, string password)
	{
		this.host = host;
		this.port = port;
		this.database = database;
		this.userName = userName;
		this.password = password;
		tables = new List<TableDefinition>();
	}

	/// <summary> Returns DBConnection </summary>
	public DbConnection GetConnection()
	{
		// The connection is built once and cached, so later calls to SetHost, SetPort and the
		// other setters do not affect a connection that already exists.
		if (connection is null)
		{
			string connectionString;
			// A blank or whitespace port selects the format without a port argument. For example,
			// port "5432" is passed as the second format argument, while "" or " " leaves it out.
			if (string.IsNullOrWhiteSpace(port))
			{
				connectionString = string.Format(StringResolver.LookupString(778003486), host, userName, password, database);
			}
			else
			{
				connectionString = string.Format(StringResolver.LookupString(778003934), host, port, userName, password, database);
			}

			// Constructing the connection does not open it; each helper opens it when it needs to.
			connection = new NpgsqlConnection(connectionString);
		}

		return connection;
	}

	/// <summary> Review connection </summary>
	public bool TestConnection()
	{
		bool connected = false;
		try
		{
			// Opens and closes the cached connection once. Any exception, such as a bad connection
			// string, an unreachable host or a rejected login, is shown to the user and gives
			// false.
			var dbconnection = GetConnection();
			dbconnection.Open();
			dbconnection.Close();
			connected = true;
		}
		catch (Exception e)
		{
			MessageBox.Show(e.Message, applicationName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
		}
		return connected;
	}

	/// <summary> Creates a new DataAdapter </summary>
	public DataAdapter CreateDataAdapter() => new NpgsqlDataAdapter();

	/// <summary> Executes the query and returns the result (For errors, returns null and sets LastError) </summary>
	private DataTable ExecuteQuery(string sql)
	{
		// Returns null on failure with LastError set, and an empty table when the query returns no
		// rows. LastError is cleared first, so callers that check it afterwards see only this
		// call's outcome.
		DataTable dataTable = new DataTable();
		DbCommand dbCommand = null;
		LastError = null;
		try
		{
			// Uses the field directly, so GetConnection must have run on this instance. If the
			// field is null, the exception is caught here, the result becomes null, and the fill
			// below is skipped because dbCommand stays null.
			dbCommand = connection.CreateCommand();
			dbCommand.CommandText = sql;
			dbCommand.CommandType = CommandType.Text;
			// Sixty seconds per statement; the same limit is used by every helper and by
			// CreateDatabaseObjects.
			dbCommand.CommandTimeout = 60;

			if (logger is not null)
			{
				logger.Write(sql);
			}
		}
		catch (Exception ex)
		{
			dataTable = null;
			LastError = ex.Message;
			if (logger is not null)
			{
				logger.Write(ex.Message);
			}
		}
		if (dbCommand != null)
		{
			// CreateDataAdapter returns an NpgsqlDataAdapter, which derives from DbDataAdapter, so
			// the cast holds.
			DbDataAdapter dbDataAdapter = (DbDataAdapter)CreateDataAdapter();
			dbDataAdapter.SelectCommand = dbCommand;
			try
			{
				if (connection.State != ConnectionState.Open)
				{
					connection.Open();
				}
				dbDataAdapter.Fill(dataTable);
			}
			catch (Exception ex)
			{
				if (logger is not null)
				{
					logger.Write(ex.Message);
				}
				// A failure while filling also shows a message box, unlike a failure while
				// creating the command, which is only logged.
				MessageBox.Show(ex.Message, applicationName, MessageBoxButton.OK, MessageBoxImage.Hand);
				dataTable = null;
				LastError = ex.Message;
			}
			finally
			{
				// Closes the connection even if the caller had opened it beforehand, so callers
				// that open the connection before a query still end up with it closed.
				connection.Close();
			}
		}
		return dataTable;
	}

	/// <summary> Executes the sentence and returns the object. </summary>
	private object ExecuteScalar(string sql)
	{
		// Does not touch LastError. Every failure ends with a null result, which callers cannot
		// tell apart from a query that returned no value.
		object result = null;
		DbCommand dbCommand = null;
		try
		{
			dbCommand = connection.CreateCommand();
			dbCommand.CommandText = sql;
			dbCommand.CommandType = CommandType.Text;
			dbCommand.CommandTimeout = 60;

			if (logger is not null)
			{
				logger.Write(sql);
			}
		}
		catch (Exception ex)
		{
			if (logger is not null)
			{
				logger.Write(ex.Message);
			}
		}
		if (dbCommand != null)
		{
			try
			{
				if (connection.State != ConnectionState.Open)
				{
					connection.Open();
				}
				// Returns the first column of the first row, or null when there are no rows.
				result = dbCommand.ExecuteScalar();
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message, applicationName, MessageBoxButton.OK, MessageBoxImage.Hand);
			}
			finally
			{
				connection.Close();
			}
		}
		return result;
	}

	/// <summary> Executes sentence directly on database. (For errors, sets LastError) </summary>
	private int ExecuteNonQuery(string sentence, bool ignore)
	{
		// Returns the affected row count, or -1 on any failure.
		int res = -1;
		LastError = null;
		DbCommand dbCommand = null;
		try
		{
			dbCommand = connection.CreateCommand();
			dbCommand.CommandText = sentence;
			dbCommand.CommandType = CommandType.Text;
			dbCommand.CommandTimeout = 60;
		}
		catch (Exception ex)
		{
			if (logger is not null)
			{
				logger.Write(ex.Message);
			}
			LastError = ex.Message;
			// The connection is never opened on this path, so there is nothing to close.
			return res;
		}
		try
		{
			if (connection.State != ConnectionState.Open)
			{
				connection.Open();
			}

			if (logger is not null)
			{
				logger.Write(sentence);
			}

			res = dbCommand.ExecuteNonQuery();
			dbCommand.Dispose();
		}
		catch (Exception ex)
		{
			// With ignore true, an error whose message contains the looked-up text is dropped: it
			// is not logged and LastError stays null, though the result is still -1. With ignore
			// false, every error is recorded.
			if (!ex.Message.Contains(StringResolver.LookupString(778003861)) || !ignore)
			{
				if (logger is not null)
				{
					logger.Write(ex.Message);
				}
				LastError = ex.Message;
			}
			res = -1;
		}
		finally
		{
			// Closes only if open. This leaves the connection closed after every call, whatever
			// state the caller left it in.
			if (connection.State == ConnectionState.Open)
			{
				connection.Close();
			}
		}
		return res;
	}

	/// <summary> Verify if database is a ArchiveManager valid database </summary>
	public bool VerifySchema()
	{
		// Starts true, and each failed check sets it false without stopping the others, so the log
		// lists every missing object. The admin checks run on a separate instance with the admin
		// credentials.
		bool result = true;
		DatabaseInstaller adminDatabase = new DatabaseInstaller(host, port, database, adminUser, adminPassword);
		try
		{
			// ExecuteScalar closes the connection after each call and reopens it for the next, so
			// this explicit open only covers the first check.
			adminDatabase.GetConnection().Open();

			// The unboxing cast requires a boolean result. A null result, which is what
			// ExecuteScalar returns after swallowing an error, throws here; the catch below then
			// sets the result false and skips the remaining admin checks.
			if (!((bool)adminDatabase.ExecuteScalar(string.Format(StringResolver.LookupString(778003840), controlSchema))))
			{
				if (logger is not null)
				{
					logger.Write(string.Format(StringResolver.LookupString(778003810), controlSchema));
				}
				result = false;
			}

			if (!((bool)adminDatabase.ExecuteScalar(string.Format(StringResolver.LookupString(778003840), archiveSchema))))
			{
				if (logger is not null)
				{
					logger.Write(string.Format(StringResolver.LookupString(778003810), archiveSchema));
				}
				result = false;
			}
			
			// The same table check is repeated after the catch through this instance's own
			// credentials.
			if (!((bool)adminDatabase.ExecuteScalar(string.Format(StringResolver.LookupString(778003714), archiveSchema, archiveTable))))
			{
				if (logger is not null)
				{
					logger.Write(string.Format(StringResolver.LookupString(778004113), archiveSchema, archiveTable));
				}
				result = false;
			}
			adminDatabase.GetConnection().Close();
		}
		catch (Exception ex)
		{
			if (logger is not null)
			{
				logger.Write(ex.Message);
			}
			result = false;
		}

		// The pattern match treats null or a non-boolean result as false without throwing, so this
		// check runs even when the admin block above failed.
		if (!(ExecuteScalar(string.Format(StringResolver.LookupString(778003714), archiveSchema, archiveTable)) is true))
		{
			if (logger is not null)
			{
				logger.Write(string.Format(StringResolver.LookupString(778004113), archiveSchema, archiveTable));
			}
			result = false;
		}
		return result;
	}
	
	/// <summary>
	/// Returns true only through the final VerifySchema. If the first statement fails with the
	/// specific message checked below, or if an early return is taken, the result is false. Steps
	/// run in a fixed order on one command, and most failures are only logged before the next step
	/// runs.
	/// </summary>
	public bool CreateDatabaseObjects(string settingsUserName)
	{
		bool result = false;

		if (logger is not null)
		{
			logger.Write(string.Empty);
			logger.Write(string.Format(StringResolver.LookupString(778004142), userName, settingsUserName));
		}
		
		bool gemain_Table_Created = true;
		// GetSchemaList goes through ExecuteQuery, which closes the connection, so the connection
		// is opened only after this call. A null list concatenates as empty, leaving just the
		// separator followed by controlSchema.
		string schemaList = GetSchemaList() + StringResolver.LookupString(778004088) + controlSchema;

		// Open the connection
		if (connection.State != ConnectionState.Open) { connection.Open(); }

		string dbSentence = null;
		DbCommand command = null;

		// First, the command
		try
		{
			// The command text starts null and is replaced before each step. If creation fails,
			// command stays null and later steps fail inside their own try blocks.
			command = connection.CreateCommand();
			command.CommandText = dbSentence;
			command.CommandType = CommandType.Text;
			command.CommandTimeout = 60;
		}
		catch (Exception ex)
		{
			result = false;
			if (logger is not null)
			{
				logger.Write(ex.Message);
			}
		}			
					
		dbSentence = string.Format(StringResolver.LookupString(778004079), controlSchema);
		if (logger is not null) { logger.Write(dbSentence); }
		
		try
		{
			command.CommandText = dbSentence;
			command.ExecuteNonQuery();
		}
		catch (Exception ex)
		{
			// This specific failure clears gemain_Table_Created, which skips both guarded blocks
			// below and VerifySchema, so the method returns false. Failures whose message contains
			// the text looked up next are ignored silently, and any other failure is logged; in
			// both cases the method continues.
			if (ex.Message.Contains(StringResolver.LookupString(778003985)))
			{
				gemain_Table_Created = false;
				MessageBox.Show(string.Format(StringResolver.LookupString(778004025), userName), applicationName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
			}
			else if (!ex.Message.Contains(StringResolver.LookupString(778003861)))
			{
				if (logger is not null)
				{
					logger.Write(ex.Message);
				}
			}
		}
		
		// Runs whether or not the first statement succeeded.
		dbSentence = string.Format(StringResolver.LookupString(778004422), controlSchema, userName);
		if (logger is not null) { logger.Write(dbSentence); }
		
		try
		{
			command.CommandText = dbSentence;
			command.ExecuteNonQuery();
		}
		catch (Exception ex)
		{
			if (logger is not null)
			{
				logger.Write(ex.Message);
			}
		}
		
		if (gemain_Table_Created)
		{
			dbSentence = string.Format(StringResolver.LookupString(778004463), controlSchema);
			if (logger is not null) { logger.Write(dbSentence); }
			try
			{
				command.CommandText = dbSentence;
				command.ExecuteNonQuery();
			}
			catch (Exception ex)
			{
				if (logger is not null)
				{
					logger.Write(ex.Message);
				}
				// Only a failure starting with this text triggers one retry of the same statement
				// and a rerun of the statement for controlSchema and userName. A failure of that
				// retry returns false at once, skipping every remaining step and VerifySchema.
				if (ex.Message.StartsWith(StringResolver.LookupString(778004407)))
				{
					try
					{
						command.CommandText = dbSentence;
						command.ExecuteNonQuery();
					
						dbSentence = string.Format(StringResolver.LookupString(778004422), controlSchema, userName);
						if (logger is not null) { logger.Write(dbSentence); }
						command.CommandText = dbSentence;
						command.ExecuteNonQuery();
						// The flag is static, so it is shared by all instances. Nothing in this
						// class sets it back to false, so once it is set, every later run also
						// executes the statement guarded by Error_Admin_on_TableCreation.
						Error_Admin_on_TableCreation = true;
					}
					catch (Exception ex1)
					{
						if (logger is not null)
						{
							logger.Write(ex1.Message);
							logger.Write(string.Format(StringResolver.LookupString(778004387), userName));
						}
						return false;
					}
				}
			}
		}
		
		if (gemain_Table_Created)
		{
			// The same template is used four times with different argument pairs: (schemaList,
			// controlSchema), (controlSchema, settingsUserName), (schemaList, adminUser) and
			// (controlSchema, adminUser).
			dbSentence = string.Format(StringResolver.LookupString(778004332), schemaList, controlSchema);
			if (logger is not null) { logger.Write(dbSentence); }
			try
			{
				command.CommandText = dbSentence;
				command.ExecuteNonQuery();
			}
			catch (Exception ex)
			{
				if (logger is not null)
				{
					logger.Write(ex.Message);
				}
			}
						
			dbSentence = string.Format(StringResolver.LookupString(778004332), controlSchema, settingsUserName);
			if (logger is not null) { logger.Write(dbSentence); }
			try
			{
				command.CommandText = dbSentence;
				command.ExecuteNonQuery();
			}
			catch (Exception ex)
			{
				if (logger is not null)
				{
					logger.Write(ex.Message);
				}
			}

			dbSentence = string.Format(StringResolver.LookupString(778004231), adminUser, adminPassword);
			// The log line replaces the admin password with looked-up text before writing; the
			// executed statement keeps it.
			if (logger is not null) { logger.Write(dbSentence.Replace(adminPassword, StringResolver.LookupString(778002642))); }
			try
			{
				command.CommandText = dbSentence;
				command.ExecuteNonQuery();
			}
			catch (Exception ex)
			{
				if (logger is not null)
				{
					logger.Write(ex.Message);
				}
				if (ex.Message.StartsWith(StringResolver.LookupString(778004407)))
				{
					// Records whether the first statement of the pair below succeeded. If the
					// second one then fails, the follow-up statement for adminUser runs only when
					// this flag is true.
					bool doCreateMain = false;
					
					dbSentence = string.Format(StringResolver.LookupString(778002629), adminUser, adminPassword);
					try
					{
						if (logger is not null) { logger.Write(dbSentence.Replace(adminPassword, StringResolver.LookupString(778002642))); }
						command.CommandText = dbSentence;
						command.ExecuteNonQuery();
						
						doCreateMain = true;
						
						dbSentence = string.Format(StringResolver.LookupString(778002611), adminUser);
						if (logger is not null) { logger.Write(dbSentence); }
						command.CommandText = dbSentence;
						command.ExecuteNonQuery();
						Error_Admin_on_TableCreation = true;
					}
					catch (Exception ex1)
					{
						if (logger is not null)
						{
							logger.Write(ex1.Message);
						}
						
						// A failure containing this text is logged but lets the method continue.
						// Any other failure in the pair returns false.
						if (!ex1.Message.Contains(StringResolver.LookupString(778003861)))
						{
							if (doCreateMain)
							{
								dbSentence = string.Format(StringResolver.LookupString(778002514), adminUser);
								if (logger is not null) { logger.Write(dbSentence); }
								try
								{
									command.CommandText = dbSentence;
									command.ExecuteNonQuery();
								}
								catch (Exception ex2)
								{
									if (logger is not null)
									{
										logger.Write(ex2.Message);
									}
								}
							}
							
							return false;
						}
					}
				}
				else
				{
					// Outside the StartsWith case, only failures containing this text are
					// tolerated; anything else returns false.
					if (!ex.Message.Contains(StringResolver.LookupString(778003861)))
					{
						if (logger is not null)
						{
							logger.Write(ex.Message);
						}
						return false;
					}
				}
			}
		
			dbSentence = string.Format(StringResolver.LookupString(778002558), adminUser, adminPassword);
			if (logger is not null) { logger.Write(dbSentence.Replace(adminPassword, StringResolver.LookupString(778002642))); }
			try
			{
				command.CommandText = dbSentence;
				command.ExecuteNonQuery();
			}
			catch (Exception ex)
			{
				if (logger is not null)
				{
					logger.Write(ex.Message);
				}
			}
					
			// Runs only when the static flag was set, either by this call or by an earlier one.
			if (Error_Admin_on_TableCreation)
			{
				dbSentence = string.Format(StringResolver.LookupString(778004422), adminUser, userName);
				try
				{
					command.CommandText = dbSentence;
					command.ExecuteNonQuery();
				}
				catch (Exception ex)
				{
					if (logger is not null)
					{
						logger.Write(ex.Message);
					}
				}
			}
			
			dbSentence = string.Format(StringResolver.LookupString(778002453), archiveSchema, adminUser);
			if (logger is not null) { logger.Write(dbSentence); }
			try
			{
				command.CommandText = dbSentence;
				command.ExecuteNonQuery();
			}
			catch (Exception ex)
			{
				if (logger is not null)
				{
					logger.Write(ex.Message);
				}
			}
		
			// The statement is the formatted archive schema and table followed by eight fixed
			// fragments, joined exactly as returned, since no separators are added here.
			StringBuilder sb = new StringBuilder();
			sb.AppendFormat(StringResolver.LookupString(778002909), archiveSchema, archiveTable);
			sb.Append(StringResolver.LookupString(778002930));
			sb.Append(StringResolver.LookupString(778002832));
			sb.Append(StringResolver.LookupString(778002859));
			sb.Append(StringResolver.LookupString(778002759));
			sb.Append(StringResolver.LookupString(778002719));
			sb.Append(StringResolver.LookupString(778002743));
			sb.Append(StringResolver.LookupString(778003157));
			sb.Append(StringResolver.LookupString(778003187));
			dbSentence = sb.ToString();
			if (logger is not null)
			{
				logger.Write(dbSentence);
			}
			try
			{
				command.CommandText = dbSentence;
				command.ExecuteNonQuery();
			}
			catch (Exception ex)
			{
				if (logger is not null)
				{
					logger.Write(ex.Message);
				}
			}
		
			dbSentence = string.Format(StringResolver.LookupString(778003073), archiveSchema, archiveTable, adminUser);
			if (logger is not null) { logger.Write(dbSentence); }
			try
			{
				command.CommandText = dbSentence;
				command.ExecuteNonQuery();
			}
			catch (Exception ex)
			{
				if (logger is not null)
				{
					logger.Write(ex.Message);
				}
			}
		
			dbSentence = string.Format(StringResolver.LookupString(778003034), archiveSchema, adminUser, settingsUserName);
			if (logger is not null) { logger.Write(dbSentence); }
			try
			{
				command.CommandText = dbSentence;
				command.ExecuteNonQuery();
			}
			catch (Exception ex)
			{
				if (logger is not null)
				{
					logger.Write(ex.Message);
				}
			}
				
			dbSentence = string.Format(StringResolver.LookupString(778004332), schemaList, adminUser);
			if (logger is not null) { logger.Write(dbSentence); }
			try
			{
				command.CommandText = dbSentence;
				command.ExecuteNonQuery();
			}
			catch (Exception ex)
			{
				if (logger is not null)
				{
					logger.Write(ex.Message);
				}
			}

			dbSentence = string.Format(StringResolver.LookupString(778003056), adminUser);
			if (logger is not null) { logger.Write(dbSentence); }
			try
			{
				command.CommandText = dbSentence;
				command.ExecuteNonQuery();
			}
			catch (Exception ex)
			{
				if (logger is not null)
				{
					logger.Write(ex.Message);
				}
			}
					
			dbSentence = string.Format(StringResolver.LookupString(778004332), controlSchema, adminUser);
			if (logger is not null) { logger.Write(dbSentence); }
			try
			{
				command.CommandText = dbSentence;
				command.ExecuteNonQuery();
			}
			catch (Exception ex)
			{
				if (logger is not null)
				{
					logger.Write(ex.Message);
				}
			}
				
			dbSentence = string.Format(StringResolver.LookupString(778002986), archiveSchema, archiveTable, settingsUserName);
			if (logger is not null) { logger.Write(dbSentence); }
			try
			{
				command.CommandText = dbSentence;
				command.ExecuteNonQuery();
			}
			catch (Exception ex)
			{
				if (logger is not null)
				{
					logger.Write(ex.Message);
				}
			}

			// The last step, and the only one in this block whose arguments are just
			// settingsUserName.
			dbSentence = string.Format(StringResolver.LookupString(778003397), settingsUserName);
			if (logger is not null) { logger.Write(dbSentence); }
			try
			{
				command.CommandText = dbSentence;
				command.ExecuteNonQuery();
			}
			catch (Exception ex)
			{
				if (logger is not null)
				{
					logger.Write(ex.Message);
				}
			}
			
		}
					
		// Close connection
		if (connection.State == ConnectionState.Open)
		{
			connection.Close();
		}
		
		// VerifySchema's final check runs through this instance. Since the connection was just
		// closed, ExecuteScalar reopens it.
		if (gemain_Table_Created)
		{
			result = VerifySchema();
		}
		
		return result;
	}

	public DataTable GetTableCatalog()
	{
		// Runs through an instance with the admin credentials and returns null if the query fails.
		// Otherwise the first three columns are renamed, so the query must return at least three
		// columns, or the column indexer throws.
		string sentence = string.Format(StringResolver.LookupString(778003340), controlSchema, archiveSchema, userName);
		DatabaseInstaller adminDatabase = new DatabaseInstaller(host, port, database, adminUser, adminPassword);
		adminDatabase.GetConnection().Open();
		DataTable dataTable = adminDatabase.ExecuteQuery(sentence);
		if (dataTable != null)
		{
			dataTable.Columns[0].ColumnName = StringResolver.LookupString(778005630);
			dataTable.Columns[1].ColumnName = StringResolver.LookupString(778005617);
			dataTable.Columns[2].ColumnName = StringResolver.LookupString(778005605);
		}
		
		// ExecuteQuery has already closed the connection, and closing a closed connection does
		// nothing.
		adminDatabase.GetConnection().Close();
		return dataTable;

	}

	public void PopulateListView(ListView listView)
	{
		// adminInstaller exists only while this method or GenerateTableScript runs. The table
		// helpers rely on it, so calling them at any other time would use a null reference.
		adminInstaller = new DatabaseInstaller(host, port, database, adminUser, adminPassword);
		adminInstaller.GetConnection().Open();
		
		// Each entry goes down one of two paths depending on IsTable. The error strings those
		// paths return are not kept here; an empty list only opens and closes the admin
		// connection.
		foreach (TableDefinition table in tables)
		{
			if (table.IsTable)
			{
				ProcessArchiveTable(table);
			}
			else
			{
				RegisterTable(table.Schema, table.Name);
			}
		}
		
		if (adminInstaller.GetConnection().State == ConnectionState.Open)
		{
			adminInstaller.GetConnection().Close();
		}
		adminInstaller = null;
	}

	/// <summary>
	/// Returns null when every step for the entry succeeds, otherwise the first error message.
	/// Throws when tables is null (parameterless constructor) or the index is out of range; for
	/// example, with three entries, index 3 throws.
	/// </summary>
	public string GenerateTableScript(int index)
	{
		string result = null;
		if (tables == null)
		{
			throw new Exception(StringResolver.LookupString(778005526));
		}
		if (index < 0 || index >= tables.Count)
		{
			throw new IndexOutOfRangeException();
		}

		adminInstaller = new DatabaseInstaller(host, port, database, adminUser, adminPassword);
		adminInstaller.GetConnection().Open();
		if (tables[index].IsTable)
		{
			if (logger is not null)
			{
				logger.Write(string.Empty);
				logger.Write(string.Format(StringResolver.LookupString(778005540), tables[index].Schema, tables[index].Name));
			}
			result = ProcessArchiveTable(tables[index]);
		}
		else
		{
			if (logger is not null)
			{
				logger.Write(string.Empty);
				logger.Write(string.Format(StringResolver.LookupString(778005952), tables[index].Schema, tables[index].Name));
			}
			result = RegisterTable(tables[index].Schema, tables[index].Name);
		}
		if (adminInstaller.GetConnection().State == ConnectionState.Open)
		{
			adminInstaller.GetConnection().Close();
		}
		adminInstaller = null;
		return result;
	}

	/// <summary>
	/// The three stages always run in order, even after a failure. The `result == null` test keeps
	/// the earliest message: if the stages return null, "x" and "y", the result is "x".
	/// </summary>
	private string ProcessArchiveTable(TableDefinition table)
	{
		string result = null;
		string stepError = null;
		stepError = ExecuteTableStatements(table.Schema, table.Name);
		if (stepError != null && result == null)
		{
			result = stepError;
		}
		stepError = ExecuteControlStatements(table.Schema, table.Name);
		if (stepError != null && result == null)
		{
			result = stepError;
		}
		// The control table name is a looked-up prefix followed by the data table name.
		stepError = BuildArchiveObjects(table.Schema, table.Name, $"{StringResolver.LookupString(778005915)}{table.Name}");
		if (stepError != null && result == null)
		{
			result = stepError;
		}
		return result;
	}

	/// <summary>
	/// Four statements run through this instance's own credentials with ignore set. ExecuteNonQuery
	/// clears LastError on each call, so each check sees only the call just before it.
	/// </summary>
	private string ExecuteTableStatements(string schema, string table)
	{
		string result = null;
		ExecuteNonQuery(string.Format(StringResolver.LookupString(778005903), schema, table), true);
		if (LastError != null && result == null)
		{
			result = LastError;
		}
		ExecuteNonQuery(string.Format(StringResolver.LookupString(778005828), schema, table), true);
		if (LastError != null && result == null)
		{
			result = LastError;
		}
		ExecuteNonQuery(string.Format(StringResolver.LookupString(778005768), schema, table), true);
		if (LastError != null && result == null)
		{
			result = LastError;
		}
		ExecuteNonQuery(string.Format(StringResolver.LookupString(778006210), schema, table, adminUser), true);
		if (LastError != null && result == null)
		{
			result = LastError;
		}
		return result;
	}

	private string ExecuteControlStatements(string schema, string table)
	{
		string result = null;
		string tableKey = null;
		
		// Returns 0 when no row matches or the query fails, and that 0 is then written into the
		// statement below as "0".
		int tableId = adminInstaller.GetTableId(schema, table);
		if (adminInstaller.LastError != null && result == null)
		{
			result = adminInstaller.LastError;
		}
		
		// Null when no row matches. string.Format renders a null argument as empty text, so the
		// later statement receives an empty key.
		tableKey = adminInstaller.GetTableKey(schema, table);
		if (adminInstaller.LastError != null && result == null)
		{
			result = adminInstaller.LastError;
		}
		
		// The row count decides whether the extra step below runs. Only a count of exactly 0
		// triggers it; a failure gives -1 and skips it.
		int rowsAffected = adminInstaller.ExecuteNonQuery(string.Format(StringResolver.LookupString(778006240), table, schema, controlSchema), true);
		if (adminInstaller.LastError != null && result == null)
		{
			result = adminInstaller.LastError;
		}
		
		adminInstaller.ExecuteNonQuery(string.Format(StringResolver.LookupString(778006109), controlSchema, table, tableId.ToString()), true);
		if (adminInstaller.LastError != null && result == null)
		{
			result = adminInstaller.LastError;
		}
		
		adminInstaller.ExecuteNonQuery(string.Format(StringResolver.LookupString(778006073), controlSchema, table), true);
		if (adminInstaller.LastError != null && result == null)
		{
			result = adminInstaller.LastError;
		}
		
		adminInstaller.ExecuteNonQuery(string.Format(StringResolver.LookupString(778006509), controlSchema, table), true);
		if (adminInstaller.LastError != null && result == null)
		{
			result = adminInstaller.LastError;
		}
		
		adminInstaller.ExecuteNonQuery(string.Format(StringResolver.LookupString(778006439), controlSchema, table), true);
		if (adminInstaller.LastError != null && result == null)
		{
			result = adminInstaller.LastError;
		}
		
		adminInstaller.ExecuteNonQuery(string.Format(StringResolver.LookupString(778006375), controlSchema, table), true);
		if (adminInstaller.LastError != null && result == null)
		{
			result = adminInstaller.LastError;
		}
		
		if (rowsAffected == 0)
		{
			adminInstaller.ExecuteNonQuery(string.Format(StringResolver.LookupString(778006318), controlSchema, table), true);
			if (adminInstaller.LastError != null && result == null)
			{
				result = adminInstaller.LastError;
			}
		}
		
		adminInstaller.ExecuteNonQuery(string.Format(StringResolver.LookupString(778004632), controlSchema, table, userName), true);
		if (adminInstaller.LastError != null && result == null)
		{
			result = adminInstaller.LastError;
		}
		
		adminInstaller.ExecuteNonQuery(string.Format(StringResolver.LookupString(778004645), controlSchema, userName), true);
		if (adminInstaller.LastError != null && result == null)
		{
			result = adminInstaller.LastError;
		}
		
		adminInstaller.ExecuteNonQuery(string.Format(StringResolver.LookupString(778004544), controlSchema, table, userName), true);
		if (adminInstaller.LastError != null && result == null)
		{
			result = adminInstaller.LastError;
		}
		
		adminInstaller.ExecuteNonQuery(string.Format(StringResolver.LookupString(778004505), controlSchema, table, tableKey), true);
		if (adminInstaller.LastError != null && result == null)
		{
			result = adminInstaller.LastError;
		}
		
		// Derived once from the table name and reused as the argument to the next nine statements.
		string text = string.Format(StringResolver.LookupString(778004943), table);
		adminInstaller.ExecuteNonQuery(string.Format(StringResolver.LookupString(778004984), text), true);
		if (adminInstaller.LastError != null && result == null)
		{
			result = adminInstaller.LastError;
		}
		
		adminInstaller.ExecuteNonQuery(string.Format(StringResolver.LookupString(778004962), text), true);
		if (adminInstaller.LastError != null && result == null)
		{
			result = adminInstaller.LastError;
		}
		
		adminInstaller.ExecuteNonQuery(string.Format(StringResolver.LookupString(778004828), text), true);
		if (adminInstaller.LastError != null && result == null)
		{
			result = adminInstaller.LastError;
		}
		
		adminInstaller.ExecuteNonQuery(string.Format(StringResolver.LookupString(778004847), schema, table, text), true);
		if (adminInstaller.LastError != null && result == null)
		{
			result = adminInstaller.LastError;
		}
		
		adminInstaller.ExecuteNonQuery(string.Format(StringResolver.LookupString(778004786), controlSchema, table, text), true);
		if (adminInstaller.LastError != null && result == null)
		{
			result = adminInstaller.LastError;
		}
		
		adminInstaller.ExecuteNonQuery(string.Format(StringResolver.LookupString(778004632), controlSchema, table, text), true);
		if (adminInstaller.LastError != null && result == null)
		{
			result = adminInstaller.LastError;
		}
		
		adminInstaller.ExecuteNonQuery(string.Format(StringResolver.LookupString(778005232), schema, table, text), true);
		if (adminInstaller.LastError != null && result == null)
		{
			result = adminInstaller.LastError;
		}
		
		adminInstaller.ExecuteNonQuery(string.Format(StringResolver.LookupString(778004645), controlSchema, text), true);
		if (adminInstaller.LastError != null && result == null)
		{
			result = adminInstaller.LastError;
		}
		
		adminInstaller.ExecuteNonQuery(string.Format(StringResolver.LookupString(778005126), text, userName), true);
		if (adminInstaller.LastError != null && result == null)
		{
			result = adminInstaller.LastError;
		}
		
		// The final step passes both the data table and the archive schema and table.
		adminInstaller.ExecuteNonQuery(string.Format(StringResolver.LookupString(778005167), schema, table, archiveSchema, archiveTable), true);
		if (adminInstaller.LastError != null && result == null)
		{
			result = adminInstaller.LastError;
		}
		return result;
	}

	/// <summary>
	/// The schema and table are upper-cased before they go into the query. Returns null when
	/// nothing matches or the query fails, and the caller reads LastError to tell the two apart.
	/// </summary>
	private string GetTableKey(string schema, string table)
	{
		string result = null;
		StringBuilder stringBuilder = new StringBuilder(StringResolver.LookupString(778005034));
		stringBuilder.AppendFormat(StringResolver.LookupString(778005485), schema.ToUpper());
		stringBuilder.AppendFormat(StringResolver.LookupString(778005378), table.ToUpper());
		DataTable dataTable = ExecuteQuery(stringBuilder.ToString());
		if (dataTable != null && dataTable.Rows.Count > 0)
		{
			result = (string)dataTable.Rows[0][0];
		}
		return result;
	}

	/// <summary>
	/// The first cell must be a 32-bit integer for the cast to succeed. Returns 0 when no row
	/// matches or the query fails.
	/// </summary>
	private int GetTableId(string schema, string table)
	{
		int result = 0;
		StringBuilder stringBuilder = new StringBuilder(StringResolver.LookupString(778005338));
		stringBuilder.AppendFormat(StringResolver.LookupString(778005485), schema.ToUpper());
		stringBuilder.AppendFormat(StringResolver.LookupString(778005378), table.ToUpper());
		DataTable dataTable = ExecuteQuery(stringBuilder.ToString());
		if (dataTable != null && dataTable.Rows.Count > 0)
		{
			result = (int)dataTable.Rows[0][0];
		}
		return result;
	}

	private string BuildArchiveObjects(string schema, string table, string controlTable)
	{
		StringBuilder sb;
		bool firstColumn;
		string result = null;
		// GetColumnNames returns an empty list on failure, so LastError is what signals the
		// failure here. A table with no columns gives an empty list with LastError still null, and
		// the build continues.
		List<string> controlColumns = GetColumnNames(controlSchema, controlTable);
		if (LastError != null)
		{
			return LastError;
		}
		List<string> tableColumns = GetColumnNames(schema, table);
		if (LastError != null)
		{
			return LastError;
		}
		
		sb = new StringBuilder();
		// A single statement is assembled here. The control columns and the data table columns
		// each appear twice, once in each of two repeated sections, followed by fixed trailing
		// lines.
		sb.AppendFormat(StringResolver.LookupString(778005354), schema, table);
		sb.AppendLine();
		sb.AppendLine(StringResolver.LookupString(778005305));
		sb.AppendLine(StringResolver.LookupString(778007773));
		sb.AppendLine(StringResolver.LookupString(778007759));
		sb.AppendLine(StringResolver.LookupString(778007746));
		sb.AppendFormat(StringResolver.LookupString(778007776), controlSchema, controlTable);
		sb.AppendLine();
		firstColumn = true;
		// One name, compared after lower-casing, is skipped. For columns [A, B, C] where B
		// lower-cases to the skipped name, A is appended bare and C through the separator format,
		// giving two entries.
		foreach (string name in controlColumns)
		{
			if (name.ToLower() != StringResolver.LookupString(778007685))
			{
				if (firstColumn)
				{
					sb.Append(name);
					firstColumn = false;
				}
				else
				{
					sb.AppendFormat(StringResolver.LookupString(778007735), name);
				}
			}
		}
		sb.AppendLine();
		sb.AppendLine(StringResolver.LookupString(778007723));
		firstColumn = true;
		foreach (string name in tableColumns)
		{
			if (name.ToLower() != StringResolver.LookupString(778007685))
			{
				if (firstColumn)
				{
					// The first kept column takes one prefix and every later column takes another,
					// so the layout depends on which column comes first after the skipped name is
					// removed.
					sb.Append(StringResolver.LookupString(778007642) + name);
					firstColumn = false;
				}
				else
				{
					sb.Append(StringResolver.LookupString(778007631) + name);
				}
			}
		}
		sb.AppendLine(StringResolver.LookupString(778007618));
		sb.AppendLine(StringResolver.LookupString(778007609));
		sb.AppendLine(StringResolver.LookupString(778007590));
		sb.AppendFormat(StringResolver.LookupString(778007776), controlSchema, controlTable);
		sb.AppendLine();
		firstColumn = true;
		foreach (string name in controlColumns)
		{
			if (name.ToLower() != StringResolver.LookupString(778007685))
			{
				if (firstColumn)
				{
					sb.Append(name);
					firstColumn = false;
				}
				else
				{
					sb.AppendFormat(StringResolver.LookupString(778007735), name);
				}
			}
		}
		sb.AppendLine();
		sb.AppendLine(StringResolver.LookupString(778007723));
		firstColumn = true;
		foreach (string name in tableColumns)
		{
			if (name.ToLower() != StringResolver.LookupString(778007685))
			{
				if (firstColumn)
				{
					sb.Append(StringResolver.LookupString(778007642) + name);
					firstColumn = false;
				}
				else
				{
					sb.Append(StringResolver.LookupString(778007631) + name);
				}
			}
		}
		
		sb.AppendLine(StringResolver.LookupString(778008002));
		sb.AppendLine(StringResolver.LookupString(778007993));
		sb.AppendLine(StringResolver.LookupString(778007884));
		sb.AppendLine(StringResolver.LookupString(778007910));
		sb.AppendLine(StringResolver.LookupString(778007847));
		sb.AppendLine(StringResolver.LookupString(778008277));
		sb.AppendLine(StringResolver.LookupString(778007993));
		sb.AppendLine(StringResolver.LookupString(778008303));
		sb.AppendLine(StringResolver.LookupString(778007910));
		sb.AppendLine(StringResolver.LookupString(778008201));
		sb.AppendLine(StringResolver.LookupString(778007847));
		sb.AppendLine(StringResolver.LookupString(778008253));
		sb.AppendLine(StringResolver.LookupString(778008239));
		sb.AppendLine(StringResolver.LookupString(778008156));
		sb.AppendLine(StringResolver.LookupString(778008145));
					
		// With ignore set, a tolerated error leaves LastError null, and this check does not record
		// it.
		ExecuteNonQuery(sb.ToString(), true);
		if (LastError != null && result == null)
		{
			result = LastError;
		}
					
		// Setting Length to 0 empties the builder so the second, shorter statement starts fresh.
		sb.Length = 0;
		sb.AppendFormat(StringResolver.LookupString(778008169), table);
		sb.AppendLine();
		sb.AppendLine(StringResolver.LookupString(778008072));
		sb.AppendFormat(StringResolver.LookupString(778008543), schema, table);
		sb.AppendLine();
		sb.AppendLine(StringResolver.LookupString(778008525));
		sb.AppendFormat(StringResolver.LookupString(778008569), schema, table);
		// Both statements run through this instance, and the result keeps the first error of the
		// two.
		ExecuteNonQuery(sb.ToString(), true);
		
		if (LastError != null && result == null)
		{
			result = LastError;
		}
		return result;
	}

	private List<string> GetColumnNames(string schemaName, string tableName)
	{
		StringBuilder stringBuilder;
		List<string> list = new List<string>();
		stringBuilder = new StringBuilder(StringResolver.LookupString(778008465));
		stringBuilder.Append(StringResolver.LookupString(778008503));
		// Unlike GetTableKey and GetTableId, the names are inserted without upper-casing.
		stringBuilder.Append(string.Format(StringResolver.LookupString(778008399), schemaName));
		stringBuilder.Append(string.Format(StringResolver.LookupString(778008429), tableName));
		stringBuilder.Append(StringResolver.LookupString(778008333));
		DataTable dataTable = ExecuteQuery(stringBuilder.ToString());
		if (dataTable != null)
		{
			foreach (DataRow dataRow in dataTable.Rows)
			{
				// Each row's first cell is converted with ToString. A failed query or one with no
				// rows both give an empty list.
				list.Add(dataRow[0].ToString());
			}
		}
		  
		return list;
	}

	private string RegisterTable(string schema, string table)
	{
		string result = null;
		StringBuilder stringBuilder = new StringBuilder();
		stringBuilder.AppendFormat(StringResolver.LookupString(778008365), archiveSchema, archiveTable);
		stringBuilder.AppendFormat(StringResolver.LookupString(778006725), schema.ToUpper());
		stringBuilder.AppendFormat(StringResolver.LookupString(778006685), table.ToUpper());
		// Looks up the archive entry through the admin instance, matching on the upper-cased
		// schema and table.
		DataTable dataTable = adminInstaller.ExecuteQuery(stringBuilder.ToString());
		if (dataTable == null || dataTable.Rows.Count == 0)
		{
			// When the lookup fails, the admin instance's LastError is returned; when it finds no
			// row, the fixed message is returned.
			return adminInstaller.LastError ?? string.Format("No archive entry for [{0}].[{1}]", schema, table);
		}
		string dataObject = dataTable.Rows[0][0].ToString();
		stringBuilder.Clear();
		stringBuilder.AppendFormat(StringResolver.LookupString(778006706), dataObject, schema, table);
		// The value read from the entry is used through this instance's own credentials. The
		// archive statement that follows goes back through the admin instance.
		ExecuteNonQuery(stringBuilder.ToString(), true);
		if (LastError != null && result == null)
		{
			result = LastError;
		}
		stringBuilder.Length = 0;
		stringBuilder.AppendFormat(StringResolver.LookupString(778006600), archiveSchema, archiveTable);
		stringBuilder.AppendFormat(StringResolver.LookupString(778006725), schema.ToUpper());
		stringBuilder.AppendFormat(StringResolver.LookupString(778006685), table.ToUpper());
		adminInstaller.ExecuteNonQuery(stringBuilder.ToString(), true);
		if (adminInstaller.LastError != null && result == null)
		{
			result = adminInstaller.LastError;
		}
		return result;
	}

	/// <summary>
	/// Joins the first cell of each row with the looked-up separator; for example, rows a, b, c
	/// give a, then b, then c, each after the first preceded by the separator. Returns null if the
	/// query fails and an empty string if it returns no rows.
	/// </summary>
	private string GetSchemaList()
	{
		string result = null;
		StringBuilder stringBuilder = new StringBuilder();
		DataTable dataTable = ExecuteQuery(StringResolver.LookupString(778006637));
		if (dataTable != null)
		{
			for (int i = 0; i < dataTable.Rows.Count; i++)
			{
				if (i > 0)
				{
					stringBuilder.Append(StringResolver.LookupString(778004088));
				}
				stringBuilder.Append(dataTable.Rows[i][0].ToString());
			}
			result = stringBuilder.ToString();
		}
		return result;
	}

	/// <summary>
	/// Created lazily by GetConnection. The helpers read this field directly rather than calling
	/// GetConnection, so it must exist before they run.
	/// </summary>
	private DbConnection connection;

	private string host;

	private string port;

	private string database;

	private string userName;

	private string password;

	/// <summary>
	/// Set by ExecuteQuery and ExecuteNonQuery, but not by ExecuteScalar. Every call to either
	/// setter clears it first, so it must be read right after the call of interest.
	/// </summary>
	public string LastError;

	/// <summary>
	/// The admin-credential instance that the table helpers use. It is non-null only while
	/// PopulateListView or GenerateTableScript runs.
	/// </summary>
	private DatabaseInstaller adminInstaller;

	/// <summary>
	/// The class only reads this list. Entries reach it through the reference GetTables returns.
	/// </summary>
	private List<TableDefinition> tables;

	/// <summary>
	/// Static values, shared by every instance, including the admin instances this class creates.
	/// </summary>
	private static string adminUser = StringResolver.LookupString(778003634);

	private static string adminPassword = StringResolver.LookupString(778003548);

	private static string archiveSchema = StringResolver.LookupString(778003531);

	private static string archiveTable = StringResolver.LookupString(778003531);

	private static string controlSchema = StringResolver.LookupString(778003572);

	/// <summary>
	/// Static, so SetLogger on any instance affects every instance, including the internal admin
	/// ones. While it is null, nothing is logged.
	/// </summary>
	private static AppContext logger = null;
	
	public string GetHost()
	{
		return host;
	}

	public void SetHost(string value)
	{
		// Changing a setting after GetConnection has run does not rebuild the cached connection.
		host = value;
	}

	public string GetPort()
	{
		return port;
	}

	public void SetPort(string value)
	{
		port = value;
	}

	public string GetDatabase()
	{
		return database;
	}

	public void SetDatabase(string value)
	{
		database = value;
	}

	public string GetUserName()
	{
		return userName;
	}

	public void SetUserName(string value)
	{
		userName = value;
	}

	public string GetPassword()
	{
		return password;
	}

	public void SetPassword(string value)
	{
		password = value;
	}

	public AppContext GetLogger() => logger;
	public void SetLogger(AppContext context) => logger = context;

	public List<TableDefinition> GetTables() => tables;	

	private static bool Error_Admin_on_TableCreation = false;
	/// <summary>
	/// Used as the message box caption; it is the resource assembly name with dots turned into
	/// spaces, so "My.App" becomes "My App".
	/// </summary>
	private static string applicationName = Application.ResourceAssembly.GetName().Name.Replace('.', ' ');
}

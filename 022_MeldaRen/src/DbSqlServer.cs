/*
 * Reads, writes and manages point-tracking data in a SQL Server database through one shared
 * SqlConnection that most methods open on demand and close again when done. A caller sets the
 * server and credentials, then calls CanConnectToServer or CanConnectToDatabase, which builds that
 * connection and picks a default schema; Schema and TableName then name the table that most
 * queries use. Loading runs in two steps: SetupAvlsSql or SetupAvlsCustomSql stores a SELECT in
 * m_StringSql and counts its usable rows, then OpenAvlsDataReader, repeated ReadAlvsRecord calls
 * and CloseAvslDataReader stream and filter those rows. Writes go either through a transaction
 * (TransactionStart, TransactionInsertPoint calls, then TransactionCommit or TransactionRollBack)
 * or through single commands, with caught error messages kept in ExceptionMessage.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Sql;
using System.Data.SqlClient;
using System.Linq;
using System.Text;
using System.Windows;
using System.Windows.Input;
using System.Text.RegularExpressions;

using Talbenor.SIS.GisLink.Library;

namespace MeldaRen
{
	/// <summary>
	/// SQL Server implementation of DbGeneric; the instance holds one connection, one transaction
	/// command and one data reader at a time, so callers must not interleave a transaction, a
	/// reader and other queries on the same object.
	/// </summary>
	public class DbSqlServer : DbGeneric
	{
		#region Private Members
		private string m_Server;
		private string m_User;
		private string m_Password;
		private string m_Database;
		private bool m_Integrated;
		/// <summary>
		/// Created by InternalCanConnectToServerOrDatabase or DatabaseList; most members
		/// dereference it without a null check, so a connect call must come first.
		/// </summary>
		private SqlConnection conn;
		/// <summary>
		/// Command bound to the open transaction; only TransactionStart assigns it and only
		/// TransactionInsertPoint runs it. Several methods declare a local of the same name, which
		/// leaves this field untouched.
		/// </summary>
		private SqlCommand cmd;
		private SqlTransaction trans;
		/// <summary>
		/// Message of the last caught failure; GetDataTable and InternalExecuteCommand reset it to
		/// null at their start, so it reflects only the latest call.
		/// </summary>
		private string m_Exception = null;
		/// <summary>
		/// SELECT text saved by SetupAvlsSql or SetupAvlsCustomSql and later run by
		/// OpenAvlsDataReader.
		/// </summary>
		private string m_StringSql;
		private SqlDataReader m_Reader;
		/// <summary>
		/// Counts every row pulled from the reader by ReadAlvsRecord, including rows that are then
		/// skipped.
		/// </summary>
		private int m_RecordsRead;
		/// <summary>
		/// Kept from OpenAvlsDataReader so ReadAlvsRecord can pass it to the coordinate conversion.
		/// </summary>
		private Desktop m_Sis;

		/// <summary>
		/// Reader column ordinals resolved by OpenAvlsDataReader; -1 marks a column that is absent
		/// and tells ReadAlvsRecord to skip it.
		/// </summary>
		private int m_IdColumn = -1;
		private int m_XColumn = -1;
		private int m_YColumn = -1;
		private int m_SpeedColumn =-1 ;
		private int m_DateTimeColumn = -1 ;
		private int m_DistanceColumn = -1;
		private int m_DateTimeColumn2 = -1;
		private int m_BearingColumn = -1;
		private int m_StatusColumn = -1;

		/// <summary>
		/// Selects the branch of the distance-to-speed conversion in ReadAlvsRecord; nothing in
		/// this class changes it.
		/// </summary>
		private string m_speedunit ="KPH";

		private string m_schema;
		private string m_tablename;
		#endregion
		#region Constructors and Destructors

		public DbSqlServer()
		{
		}

		/// <summary>
		/// Stores connection details only; no connection is made until a CanConnect method runs.
		/// </summary>
		public DbSqlServer ( string server, bool windowsAuthentication, string userId, string password )
		{
			m_Server	= server;
			m_Integrated= windowsAuthentication;
			m_User		= userId;
			m_Password	= password;
		}
		/// <summary>
		/// Same as the four-argument constructor, but also names the database that
		/// DatabaseConnectionString needs.
		/// </summary>
		public DbSqlServer ( string server, bool windowsAuthentication, string userId, string password, string databaseName )
		{
			m_Server	= server;
			m_Integrated= windowsAuthentication;
			m_User		= userId;
			m_Password	= password;
			m_Database	= databaseName;
		}
		#endregion

		#region Public Members 


		public int RecordsRead
		{
			get
			{
				return m_RecordsRead;
			}
		}



		public override string DatabaseType
		{
			get
			{
				return "SQL Server";
			}
		}

		/// <summary>
		/// Multi-line summary whose parts are separated by "\r\r"; the user id is added only for
		/// SQL authentication, as integrated security has none.
		/// </summary>
		public override string Description
		{
			get
			{
				StringBuilder desc = new StringBuilder();
				desc.AppendFormat ( "Server :\t{0}\r\rDatabase :\t{1}\r\rSchema :\t{2}", m_Server, m_Database,this.Schema);
				if ( ! m_Integrated )
				{
					desc.AppendFormat ( "\r\rUser Id :\t{0}", m_User );
				}
				return desc.ToString();
			}
		}

		public override string DatabaseName
		{
			get
			{
				return m_Database;
			}
		}

		public string Schema
		{
			get
			{
				return m_schema;
			}
			set
			{
				m_schema=value;
			}
		}

		public override string ExceptionMessage
		{
			get
			{
				return m_Exception;
			}
		}

		public string TableName
		{
			get
			{
				return m_tablename;
			}

			set
			{
				m_tablename=value;
			}
		}


		/// <summary>
		/// Returns null when no table is set; a null Schema still yields the text ".TableName".
		/// </summary>
		public string SchemaAndTable
		{
			get
			{
				if(TableName==null)
				{ return null; }
				return string.Format("{0}.{1}",Schema,TableName);
			}
		}

		public bool CanConnectToServer ()
		{
			return InternalCanConnectToServerOrDatabase ( false );
		}


		public override bool CanConnectToDatabase ()
		{
			return InternalCanConnectToServerOrDatabase ( true );
		}

		/// <summary>
		/// Leaves the connection object in place so it can be reopened later; a null or
		/// already-closed connection is a no-op.
		/// </summary>
		public override void CloseConnection ()
		{
			if ( conn != null )
			{
				if ( conn.State == ConnectionState.Open )
				{
					conn.Close();
				}
			}
		}

		/// <summary>
		/// Enumerates SQL Server instances visible on the network and returns sorted connection
		/// names, with a wait cursor shown meanwhile. Any enumeration failure is swallowed, so the
		/// result may be partial or empty rather than an error.
		/// </summary>
		public static List<string> ServerList ( )
		{
			List<string> servers = new List<string>();

			Mouse.OverrideCursor = Cursors.Wait;
			var dtSources = new DataTable();

			try
			{
				dtSources = SqlDataSourceEnumerator.Instance.GetDataSources();

				foreach ( DataRow rowObject in dtSources.Rows ) 
				{
					//serverName refers to the server instance name, if one exists
					string serverName =rowObject["InstanceName"].ToString();

					// A default instance has an empty instance name or one containing MSSQLSERVER
					// and is addressed by server name alone; a named instance gets
					// "server\instance", e.g. HOST plus SQLEXPRESS gives "HOST\SQLEXPRESS".
					if(string.IsNullOrWhiteSpace(serverName)||serverName.Contains("MSSQLSERVER"))
					{
						//We do not need to concat the server name with empty string (if it is empty) we'll just get  \servername
						servers.Add ( rowObject["ServerName"].ToString() );
					}
					else
					{
						//the full server name contains both the computer server name and the SQLEXPRESS instance name
						servers.Add(rowObject["ServerName"].ToString()+ "\\" + serverName);
					}
				}
			}
			catch (Exception)
			{

			}
			Mouse.OverrideCursor = null;
			dtSources.Dispose();
			servers.Sort();
			return servers;
		}

		/// <summary>
		/// Lists the databases on the server, leaving out names in lstSystemDb (compared
		/// case-insensitively), sorted. It creates a server-level connection if none exists; errors
		/// are swallowed and return whatever was collected.
		/// </summary>
		public List<string> DatabaseList()
		{
			List<string> lstSystemDb = new List<string>() { "master", "tempdb", "model", "msdb", "ReportServer$DEVELOPMENT", "ReportServer$DEVELOPMENTTempDB", "ReportServer$Talbenor" };
			List<string> listDbs = new List<string>();
			Mouse.OverrideCursor = Cursors.Wait;
			try
			{
				if (conn==null)
				{
					conn = new System.Data.SqlClient.SqlConnection()
					{	ConnectionString = ConnectionString()	};
				}
				if(conn.State != ConnectionState.Open)
				{	conn.Open();	}
    
				foreach ( DataRow rowObject in conn.GetSchema("Databases").Rows )
				{
					if(lstSystemDb.FindIndex(x => string.Equals(x,rowObject.Field<string>("database_name"),StringComparison.OrdinalIgnoreCase))==-1)
					{
						listDbs.Add(rowObject.Field<string>("database_name"));
					}
				}
				conn.Close();
			}
			catch (System.Exception)
			{
			}
			listDbs.Sort();
			Mouse.OverrideCursor = null;
			return listDbs;
		}



		/// <summary>
		/// Returns every schema name in the current database.
		/// </summary>
		public List<string> SchemaList()
		{
			return SchemaList(null);
		}


		/// <summary>
		/// With a blank tablename it returns every schema; otherwise it runs one count query per
		/// schema and keeps a schema only when that count is above zero.
		/// </summary>
		private List<string> SchemaList(string tablename)
		{
			List<string> list = new List<string>();
			foreach (DataRow rowobject in GetDataTable(
				@"SELECT sys.schemas.name
        FROM sys.schemas
			LEFT OUTER JOIN sys.database_principals
				ON sys.schemas.principal_id = sys.database_principals.principal_id").Rows )
			{

				if(string.IsNullOrWhiteSpace(tablename))
				{
				list.Add ( rowobject.Field<string>("name") );
				}
				else
				{
					// The schema name goes into the sys.objects.name test and the table name into
					// the sys.schemas.name test; both are passed through SqlText so embedded
					// quotes are doubled.
					DataTable dt= GetDataTable(string.Format("SELECT count(*) FROM sys.objects,sys.schemas where sys.objects.schema_id=sys.schemas.schema_id and sys.objects.name='{0}' and sys.schemas.name='{1}'",SqlText(rowobject.Field<string>("name")),SqlText(tablename)));
					if((int)dt.Rows[0][0]>0)
					{
						list.Add ( rowobject.Field<string>("name") );
					}
				}
			}
			return list;
		}


		/// <summary>
		/// Replaces the shared connection with a fresh one, opens and closes it to test it, then
		/// reads the schema from the query below into Schema. Any failure leaves conn null and the
		/// message in m_Exception; DatabaseConnectionString throws before the try when no database
		/// is set, so that exception reaches the caller.
		/// </summary>
		private bool InternalCanConnectToServerOrDatabase ( bool database )
		{
			bool canconnect = false;
			string str = null;

			Mouse.OverrideCursor = Cursors.Wait;

			// create the connection string to use
			if ( database )
			{
				str = DatabaseConnectionString();
			}
			else
			{
				str = ConnectionString();
			}
			if ( conn != null )
			{
				if ( conn.State == ConnectionState.Open )
				{
					conn.Close();
				}
				// Runs on the old connection before it is disposed, so Schema keeps the old
				// connection's default when a later step fails.
				DataTable oldSchema = GetDataTable("SELECT sys.schemas.name FROM sys.schemas WHERE principal_id = 1 AND schema_id = 1");
				if ( oldSchema != null )
				{
					Schema=oldSchema.Rows[0][0].ToString();
				}
				conn.Dispose();
				conn = null;
			}
			conn = new SqlConnection ( str );
			try
			{
				conn.Open();
				conn.Close();

				// A failure of this query is caught by the same catch, so the result is false even
				// though the open and close succeeded.
				Schema=GetDataTable("SELECT sys.schemas.name FROM sys.schemas WHERE principal_id = 1 AND schema_id = 1").Rows[0][0].ToString();
				canconnect = true;
			}
			catch ( Exception ex )
			{
				m_Exception = ex.Message;
				conn.Dispose();
				conn = null;
			}
			Mouse.OverrideCursor = null;
			return canconnect;
		}

		/// <summary>
		/// Server-level connection string with no Initial Catalog, used for listing databases and
		/// for CREATE DATABASE.
		/// </summary>
		private string ConnectionString()
		{
			StringBuilder builder = new StringBuilder();
			if ( m_Integrated )
			{
				builder.AppendFormat ( "Data Source={0};Integrated Security=True", m_Server );
			}
			else
			{
				builder.AppendFormat ( "Data Source={0};Persist Security Info=True;User ID={1};password={2}", m_Server, m_User, m_Password );
			}

			return builder.ToString();
		}

		/// <summary>
		/// Adds Initial Catalog to the server-level string; a blank database name throws instead of
		/// connecting at server level.
		/// </summary>
		private string DatabaseConnectionString()
		{
			StringBuilder builder = new StringBuilder ( ConnectionString() );
			if ( ! string.IsNullOrWhiteSpace ( m_Database ) )
			{
				builder.AppendFormat ( ";Initial Catalog={0}", m_Database );
			}
			else
			{
				throw new Exception ( "No database specified.\r\n\r\nSpecify a database and try again." );
			}

			return builder.ToString();
		}

		/// <summary>
		/// Reads every row of the current Schema and TableName.
		/// </summary>
		public override DataTable GetData()
		{
			return GetDataTable(string.Format("SELECT * FROM [{0}].[{1}]", SqlName(Schema), SqlName(TableName)));
		}

		/// <summary>
		/// Runs a query on the shared connection and returns the rows, or null on failure after
		/// showing a message box with the query text. It opens a closed connection and always
		/// closes it in finally, so it must not run while a transaction or data reader relies on
		/// the connection being open.
		/// </summary>
		private DataTable GetDataTable ( string query )
		{
			DataTable table = new DataTable();
			m_Exception = null;
			SqlCommand command = null;

			try
			{
				command = conn.CreateCommand();
				command.CommandText = query;
				command.CommandType = CommandType.Text;
				// A timeout of 0 lets the query run without limit.
				command.CommandTimeout = 0;
			}
			catch ( Exception err )
			{
				m_Exception = err.Message;
				MessageBox.Show ( string.Format ( "Error : {0}\r\r{1}", query, err.Message ), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Error );
				table = null;
			}

			if ( command != null )
			{
				SqlDataAdapter adapter = new SqlDataAdapter() { SelectCommand = command };
				try
				{
					if ( conn.State == ConnectionState.Closed )
					{
						conn.Open();
					}
					adapter.Fill ( table );
				}
				catch ( Exception err )
				{
					m_Exception = err.Message;
					MessageBox.Show ( string.Format ( "Query failed : {0}\r\r{1}", query, err.Message ), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Error );
					table = null;
				}
				finally
				{
					conn.Close();
				}
			}
			return table;
		}

		/// <summary>
		/// The table name is Loader.TempTable followed by the number from GetTableNumber; it is
		/// returned through the out parameter even when the command fails.
		/// </summary>
		public override bool CreateTemporaryTable ( out string TableName )
		{
			bool success = false;

			TableName = Loader.TempTable + GetTableNumber();

			int affectedrows;

			if ( InternalExecuteCommand ( CreateTempTableString(TableName), false, out affectedrows ) )
			{
				success = true;
			}

			return success;
		}

		/// <summary>
		/// Opens the connection and keeps it open for the whole transaction; it is closed by
		/// TransactionCommit or TransactionRollBack, which must follow.
		/// </summary>
		public override void TransactionStart()
		{
			if ( conn.State == ConnectionState.Closed )
			{
				conn.Open();
			}
			trans = conn.BeginTransaction ( IsolationLevel.ReadCommitted );
			cmd = new SqlCommand()
			{
				Transaction = trans,
				Connection = conn,
				CommandTimeout = 0
			};
		}

		/// <summary>
		/// Inserts one point through the transaction command, so TransactionStart must run first
		/// and nothing may close the connection before commit or rollback. Failures return false
		/// with the message kept, and the transaction stays open.
		/// </summary>
		public override bool TransactionInsertPoint ( string tablename, double x, double y, double speed,
			string toid, string callsign, double bearing, DateTime dateStamp )
		{
			bool success = false;

			StringBuilder columnsstr = new StringBuilder ( string.Format("INSERT INTO [{0}].[{1}] ([orgindatex],[orgindatey],[orgindatatype],[orgindataid]" ,SqlName(Schema),SqlName(tablename) ) );
			// x and y appear twice: once as plain values and once inside the point text passed to
			// PointFromText.
			StringBuilder valuesstr = new StringBuilder ( string.Format ( "	VALUES ({0}, {1}, {2}, '{3}', PointFromText('POINT({4} {5})', 27700)",
													x, y, speed, SqlText(toid), x.ToString(), y.ToString() ) );

			// Optional columns are appended to both lists in the same order: callsign when
			// non-empty, bearing unless it is the -1 marker, and the time columns when a date is
			// given.
			if ( ! string.IsNullOrEmpty ( callsign ) )
			{
				columnsstr.Append ( ",[orgindatacallsign]" );
				valuesstr.Append ( string.Format ( ", '{0}'", SqlText(callsign) ) );
			}
			if ( bearing != -1 )
			{
				columnsstr.Append ( ",[orgindatabearing]" );
				valuesstr.Append ( string.Format ( ", {0}", bearing ) );
			}
			if ( dateStamp > DateTime.MinValue )
			{
				columnsstr.Append ( ",[datetimestamp],[speedrecordtime]" );
				// speedrecordtime always receives the same fixed literal, so only datetimestamp
				// carries the point's time.
				valuesstr.Append ( string.Format ( ", '{0}', '2999-12-31 00:00:00.000'", dateStamp ) );
			}

			string commandText = columnsstr.ToString() + ") " + valuesstr.ToString() + ")";

			try
			{
				cmd.CommandText = commandText;
				cmd.ExecuteNonQuery();
				success = true;
			}
			catch ( Exception Err )
			{
				m_Exception = Err.Message;
				success = false;
			}
			return success;
		}

		/// <summary>
		/// Ends the transaction begun by TransactionStart and releases its objects; calling it
		/// without TransactionStart fails on the null transaction.
		/// </summary>
		public override void TransactionCommit()
		{
			trans.Commit();
			trans.Dispose();
			cmd.Dispose();
			conn.Close();
		}

		public override void TransactionRollBack()
		{
			trans.Rollback();
			trans.Dispose();
			cmd.Dispose();
			conn.Close();
		}

		/// <summary>
		/// Deletes rows of the given table whose orgindataid matches an AVL_ID in SDS_OrgInData in
		/// the same schema. Returns the number of deleted rows, 0 when the command fails (which
		/// also shows a message box).
		/// </summary>
		public override int RemoveExistingById ( string table )
		{
			int numrows;
			InternalExecuteCommand ( string.Format ( "DELETE FROM [{0}].[{1}] WHERE EXISTS (SELECT AVL_ID FROM [{0}].[SDS_OrgInData] WHERE ([{0}].[{1}].orgindataid = [{0}].[SDS_OrgInData].AVL_ID))",SqlName(Schema),SqlName(table) ), true, out numrows );
			return numrows;
		}

		/// <summary>
		/// Looks up the table's primary key constraint by name and drops it first, then drops the
		/// table; both commands fail silently, leaving only m_Exception.
		/// </summary>
		public override void DropTable ( string TableToDrop )
		{
			string fullname = string.Format("[{0}].[{1}]",SqlName(Schema),SqlName(TableToDrop));
			DataTable dt = GetDataTable ( string.Format("SELECT name FROM sys.objects WHERE parent_object_id = OBJECT_ID('{0}') AND type = 'PK'",SqlText(fullname)));
			int affectedrows;
			if ( dt.Rows.Count > 0 )
			{
				string constraint = dt.Rows[0][0].ToString();
				int affected;
				InternalExecuteCommand(string.Format("ALTER TABLE {1} DROP CONSTRAINT [{0}]",SqlName(constraint),fullname),false,out affected);
			}
			InternalExecuteCommand(string.Format("DROP TABLE [{0}].[{1}]",SqlName(Schema),SqlName(TableToDrop)),false,out affectedrows);
		}

		/// <summary>
		/// INSERT with SELECT * copies by column position, so the temporary table must have the
		/// same column order and count as TableName.
		/// </summary>
		public override int AddNewRecordsFromTemp ( string TempTableName )
		{
			int numrows;
			InternalExecuteCommand ( string.Format ( "INSERT INTO [{0}].[{1}] SELECT * FROM [{0}].[{2}]",SqlName(Schema), SqlName(TableName), SqlName(TempTableName) ), true, out numrows );
			return numrows;
		}

		/// <summary>
		/// Creates a data-source overlay on the table, scans it, and when it holds rows copies them
		/// into a new internal overlay at the next index, removes the SQL overlay and adds a
		/// ZZ_LINKID column to the stored AVLS schema. Returns true whenever the overlay was
		/// created, even when the scan found no rows.
		/// </summary>
		public override bool LoadTableAsOverlay ( Desktop Sis, string TableToLoad )
		{
			bool success = false;
			try
			{
				int overlayId = InternalCreateSqlServerOverlay ( Sis, "SDS_AVL", TableToLoad, string.Empty, "ID", string.Empty, 0.0 );
				if ( overlayId != -1 )
				{
					int count = Sis.ScanOverlay ( null, overlayId, string.Empty, string.Empty );
					if ( count > 0 )
					{
						Sis.CreateInternalOverlay ( null, overlayId + 1 );
						Sis.SetInt ( 4, 0, null, overlayId + 1 );
						Sis.CopyListItems ( null );
						Sis.EmptyList ( null );                     //Clear contents of List for repopulation later       
						Sis.RemoveOverlay ( overlayId );            //Removes SQL based overlay from GisLink
						Sis.GetOverlaySchema ( overlayId, "AVLS" );
						Sis.LoadSchema ( "AVLS" );
						int col = Sis.GetInt ( 11, 0, null );
						Sis.InsertSchemaColumn ( "ZZ_LINKID", col );
						Sis.SetStr ( 12, col, null, "LINK ID" );
						Sis.StoreSchema ( "AVLS" );
						Sis.SetOverlaySchema ( overlayId, "AVLS" );
					}
					success = true;
				}
			}
			catch ( Exception Err )
			{
				m_Exception = Err.Message;
				success = false;
			}
			return success;
		}
		/// <summary>
		/// Counts distinct road link ids in the current table; 0 is also returned when the query
		/// fails.
		/// </summary>
		public override int CountRoadIds ()
		{
			DataTable dt = GetDataTable(string.Format(@"SELECT COUNT (DISTINCT sds_roadlink_id) AS roadidcount FROM [{0}].[{1}]",SqlName(Schema),SqlName(TableName)));
			if ( dt == null )
			{
				return 0;
			}
			return (int)dt.Rows[0][0];
		}

		/// <summary>
		/// Joins the current table to SDS_RoadLink, dropping rows with zero speed, zero symbol
		/// coordinates or SymbolAngle at or below -800.
		/// </summary>
		public override DataTable GetSpeedDataTable()
		{
			return GetDataTable(string.Format(@"SELECT SDS_RoadLink.sds_RoadLink_ID, SDS_RoadLink.SymbolX, SDS_RoadLink.SymbolY, SDS_RoadLink.SymbolAngle, [{0}].[{1}].speed 
										FROM [{0}].SDS_RoadLink INNER JOIN [{0}].[{1}] ON [{0}].[{1}].sds_roadlink_id = SDS_RoadLink.SDS_RoadLink_ID
										WHERE ([{0}].[{1}].speed <> 0.0) AND (SDS_RoadLink.SymbolAngle > - 800) AND (SDS_RoadLink.SymbolX <> 0) AND (SDS_RoadLink.SymbolY <> 0)",SqlName(Schema),SqlName(TableName)));
		}

		/// <summary>
		/// Runs one non-query on the shared connection and reports rows affected, 0 on failure. The
		/// local command shadows the transaction field, and the connection is closed afterwards
		/// whatever its prior state, so this must not run during a transaction or an open reader.
		/// </summary>
		private bool InternalExecuteCommand ( string command, bool messagebox, out int affectedrows )
		{
			affectedrows = 0;
			bool success = false;
			m_Exception = null;

			if ( conn.State == ConnectionState.Closed )
			{
				conn.Open();
			}

			SqlCommand cmd = new SqlCommand ( command, conn );
			cmd.CommandTimeout = 0;

			try
			{
				affectedrows = cmd.ExecuteNonQuery();
				success = true;
			}
			catch ( Exception err )
			{
				m_Exception = err.Message;

				if ( messagebox )
				{
					MessageBox.Show ( string.Format ( "Error : {0}\r\r{1}", command, err.Message ), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Error );
				}
			}
			finally
			{
				cmd.Dispose();
				if ( conn.State == ConnectionState.Open )
				{
					conn.Close();
				}
			}
			return success;
		}

		/// <summary>
		/// Connects at server level, creates the database, then switches m_Database to it and
		/// reconnects; the result of that reconnect is not checked, so true means only that CREATE
		/// DATABASE succeeded.
		/// </summary>
		public bool CreateDatabase ( string DatabaseName )
		{
			bool success = false;
			if ( CanConnectToServer() )
			{
				int affectedrows;
				success = InternalExecuteCommand ( string.Format ( "CREATE DATABASE [{0}]", SqlName(DatabaseName) ), false, out affectedrows );
				if ( success )
				{
					m_Database = DatabaseName;
					CanConnectToDatabase();
				}
			}
			return success;
		}

		/// <summary>
		/// Creates the schema only when the database function udfSchemaExists returns 0, and sets
		/// Schema on success either way.
		/// </summary>
		public bool SchemaCreatedOrExists(string SchemaName)
		{
			int affectedrows;
			// The name is escaped twice because it sits in brackets inside an EXEC string literal:
			// a]b'c becomes a]]b'c by SqlName, then a]]b''c by SqlText.
			bool success = InternalExecuteCommand(string.Format("IF [dbo].[udfSchemaExists]('{0}') = 0 BEGIN EXEC('CREATE SCHEMA [{1}] AUTHORIZATION [dbo]') END", SqlText(SchemaName), SqlText(SqlName(SchemaName))), false, out affectedrows);
			if(success)
			{
				Schema=SchemaName;
			}
			return success;
		}
		
		/// <summary>
		/// Rejects names that are blank, contain a space or already appear in Loader.ExistingTables
		/// (case-insensitive), setting m_Exception. The table is created with the upper-cased name,
		/// and TableName is set to it.
		/// </summary>
		public bool CreateAvlsTable ( string SpeedTableName )
		{
			bool success = false;
			if ( string.IsNullOrWhiteSpace ( SpeedTableName ) || SpeedTableName.Contains(" ") || Loader.ExistingTables.Contains ( SpeedTableName,StringComparer.OrdinalIgnoreCase ) )
			{
				m_Exception = "Table name not suitable.";
				return success;
			}


			int affectedrows;

			// The second command runs only if the first succeeds, because && short-circuits.
			if ( InternalExecuteCommand ( CreateTempTableString(SpeedTableName), false, out affectedrows ) && InternalExecuteCommand ( string.Format ( @"CREATE TABLE [{0}].[{1}] ([ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [sds_roadlink_id] int NULL, [speed] float NULL)", SqlName(Schema), SqlName(SpeedTableName.ToUpper()) ), false, out affectedrows ) )
			{

				TableName = SpeedTableName.ToUpper();
				success = true;

				// Index creation shows a message box on failure but does not change the returned
				// success.
				InternalExecuteCommand(string.Format(@"CREATE INDEX [IX_{1}_sds_roadlink_id] ON [{0}].[{1}] ([sds_roadlink_id])", SqlName(Schema), SqlName(SpeedTableName.ToUpper())), true, out affectedrows);

			}
			return success;
		}

		private string CreateTempTableString(string toutableName)
		{
			return string.Format(@"[{0}].[{1}]",SqlName(Schema),SqlName(toutableName.ToUpper()));
		}

		/// <summary>
		/// Runs the table query from settings and formats the first two columns of each row as
		/// "[schema].[table]"; a failed query gives an empty list.
		/// </summary>
		public List<string> StringListSchemaAndTables()
		{
			List<string> resultantlist = new List<string>();
			DataTable dt= GetDataTable(Settings.Default.SQLStringTable);
			if(dt!=null)
			foreach(DataRow r in dt.Rows)
			{
				resultantlist.Add(string.Format(@"[{0}].[{1}]",r[0].ToString(),r[1].ToString()));
			}
			return resultantlist;
		}

		/// <summary>
		/// True only when every string in list equals the first column of some row,
		/// case-insensitive; an empty list gives true and a null table gives false.
		/// </summary>
		private bool InternalListContainsList(DataTable dt,List<string> list)
		{
			if(dt==null)
			{ return false;}
			bool contains=true;
			foreach(string s in list)
			{
				bool found=false;
				foreach(DataRow d in dt.Rows)
				{
					if(string.Compare(d.ItemArray[0].ToString(),s,true)==0)
					{
						found=true;
						break;
					}
				}
				if(!found)
				{
					contains=false;
					break;
				}
			}
			return contains;
		}

		/// <summary>
		/// Returns a copy of the table list from settings holding only the tables whose ZZ_LINKID
		/// and SPEED column names cover every name in Loader.AVLSFields. Null is returned when the
		/// base query fails.
		/// </summary>
		public DataTable SpeedTables()
		{
			DataTable resultantlist=null;
			DataTable dt = GetDataTable(Settings.Default.SQLStringTable);
			if(dt!=null)
			{
				resultantlist=dt.Clone();
				foreach(DataRow r in dt.Rows)
				{
					string query=string.Format(@"SELECT     syscolumns.name
							FROM         [{0}].sysobjects INNER JOIN
												  [{0}].syscolumns ON [{0}].sysobjects.id = [{0}].syscolumns.id
							WHERE     ([{0}].sysobjects.name = '{1}') AND syscolumns.name IN ('ZZ_LINKID','SPEED')",SqlName(r.ItemArray[0].ToString()),SqlText(r.ItemArray[1].ToString()));
					DataTable resultedFromQuery = GetDataTable(query);
					if(InternalListContainsList(resultedFromQuery,Loader.AVLSFields))
					{
						resultantlist.ImportRow(r);
					}
				}
			}
			return resultantlist;
		}

		public DataTable TableList()
		{
			return GetDataTable(Settings.Default.SQLStringTable);
		}

		private int InternalCreateSqlServerOverlay ( Desktop Sis, string OverlaySchema, string Table, string SpatialColumn, string IdColumn, string WhereClause, double BufferSize )
		{
			int overlay = -1;
			// Table must match a listed table name exactly, case-sensitive; otherwise -1 is
			// returned without creating anything.
			if ( ListTables().FindIndex ( x => x.Equals ( Table ) ) != -1 )
			{
				string column = Sis.GetImplicitNolObject ( Constants.OT_SCHEMA, OverlaySchema );
				string blankstr = string.Empty;

				// Builds a braced descriptor of comma-separated parts from Constants prefixes;
				// each quoted part ends with a closing quote, which InternalConnectionString also
				// appends for its own part.
				StringBuilder buffer = new StringBuilder();
				buffer.Append ( '{' );
				buffer.Append ( InternalConnectionString() );
				buffer.Append ( ',' );
				buffer.Append ( Constants.OH_SRC_TABLE );
				buffer.AppendFormat ( "[{0}].[{1}]", Schema, Table );
				buffer.Append ( '"' );
				buffer.Append ( ',' );
				buffer.Append ( Constants.OH_SCHEMA );
				buffer.Append ( blankstr );
				buffer.Append ( '"' );
				buffer.Append ( ',' );
				buffer.Append ( Constants.OH_ATTCOLS );
				buffer.Append ( column.Replace ( Constants.COL_SEP, Constants.COL_SEP_CH ) );
				buffer.Append ( '"' );
				buffer.Append ( ',' );
				buffer.Append ( Constants.OH_ATTFLAGS );
				buffer.Append ( Constants.ANY_ITEMS );
				buffer.Append ( ',' );
				buffer.Append ( Constants.OH_SPATCOLS );
				if ( ! string.IsNullOrWhiteSpace ( SpatialColumn ) )
				{
					buffer.AppendFormat ( "\"{0}\"", SpatialColumn );
				}
				buffer.Append ( '}' );
				// The new overlay takes the current overlay count as its index.
				int overlays = Sis.GetInt ( 4, 0, null );
				try
				{
					Sis.CreateDataSourceOverlay ( overlays, Constants.OT_SQLSERVER, buffer.ToString() );
					Sis.SetStr ( 5, overlays, null, IdColumn );
					Sis.SetInt ( 5, overlays, null, 39 );
					if ( !string.IsNullOrWhiteSpace ( WhereClause ) )
					{
						Sis.SetStr ( 5, overlays, null, WhereClause );
						// The buffer size is applied only together with a where clause and only
						// when its magnitude exceeds 0.001.
						if ( Math.Abs ( BufferSize ) > 0.001 )
						{
							Sis.SetFlt ( 5, overlays, null, BufferSize );
						}
					}
					overlay = overlays;
				}
				catch ( Exception )
				{
				}
			}
			return overlay;

		}

		/// <summary>
		/// Formats the schema-table query from settings with the current Schema and returns the
		/// first column of each row.
		/// </summary>
		private List<string> ListTables()
		{
			List<string> tables = new List<string>();
			string query = string.Format ( Settings.Default.SQLStringSchemaTable,SqlText(Schema) );
			foreach ( DataRow r in GetDataTable ( query ).Rows )
			{
				tables.Add ( r[0].ToString() );
			}

			return tables;
		}

		public List<string> TableColumns()
		{
			List<string> list = new List<string>();
			foreach ( DataRow d in GetDataTable (SchemaTable2Columns(Schema, TableName, false)).Rows )
			{
				list.Add(d[0].ToString());
			}
			return list;
		}

		/// <summary>
		/// Builds a column-name query on sysobjects and syscolumns qualified with the current
		/// database and the given schema; OrderByOrdinal adds colorder to the selected columns.
		/// </summary>
		private string SchemaTable2Columns(string tschema, string ttable, bool OrderByOrdinal)
		{
			StringBuilder query = new StringBuilder("SELECT DISTINCT syscolumns.name");
			if(OrderByOrdinal)
			{	query.Append(", syscolumns.colorder");}
			query.AppendFormat(" FROM [{0}].[{1}].sysobjects INNER JOIN [{0}].[{1}].syscolumns ON sysobjects.id = syscolumns.id WHERE sysobjects.name = '{2}'", SqlName(m_Database), SqlName(tschema), SqlText(ttable));

			return query.ToString();
		}

		/// <summary>
		/// ODBC-style connection text for the overlay descriptor. Backslashes in the server name
		/// are doubled, e.g. HOST\SQLEXPRESS becomes HOST\\SQLEXPRESS, and a quote is appended
		/// after the database name.
		/// </summary>
		private string InternalConnectionString()
		{
			StringBuilder builder = new StringBuilder ( "Driver={SQL Server};" );
			if ( m_Integrated )
			{
				builder.AppendFormat ( "Server={0};Trusted_Connection=yes", m_Server.Replace ( "\\", @"\\" ) );
			}
			else
			{
				builder.AppendFormat ( "Server={0};UID={1};PWD={2}", m_Server.Replace ( "\\", @"\\" ), m_User, m_Password );
			}

			builder.AppendFormat ( ";DATABASE={0}", m_Database );
			builder.Append ( '"' );
			return builder.ToString();
		}

		/// <summary>
		/// Distinct values of the status column that are not null, empty or '0', sorted ascending.
		/// </summary>
		public DataTable GetStatusValues(string StatusColumn)
		{
			string query = string.Format(@"SELECT DISTINCT [{0}].[{1}].[{2}]
																FROM [{0}].[{1}]
																WHERE ([{0}].[{1}].[{2}] IS NOT NULL) AND ([{0}].[{1}].[{2}] <> '') AND ([{0}].[{1}].[{2}] <> '0')
																ORDER BY [{0}].[{1}].[{2}]",SqlName(Schema),SqlName(TableName),SqlName(StatusColumn));
			return GetDataTable(query);
		}

		/// <summary>
		/// Builds a SELECT that renames the chosen source columns to the fixed alias names
		/// ReadAlvsRecord expects, saves it in m_StringSql and returns how many rows pass the basic
		/// validity filter. Returns 0 when the count query fails.
		/// </summary>
		public int SetupAvlsSql ( string Callsign, string X, string Y, string Speed, string Distance, string DateTime1, string DateTime2, string Bearing, string Status, string MinDate, string MaxDate,List<string> Statuses)
		{
			StringBuilder builder,conditions;
			int records = 0;
			conditions = new StringBuilder();
			conditions.AppendFormat (@"SELECT ([{0}] / 1) AS orgindataid, [{1}] AS orgindatax, [{2}] AS orgindatay",SqlName(Callsign),SqlName(X),SqlName(Y));

			// With a speed column, speed is aliased as orgindatatype; otherwise the distance
			// column takes that alias and DateTime2 becomes speedrecordtime, from which
			// ReadAlvsRecord derives speed.
			if(!String.IsNullOrWhiteSpace(Speed))
			{conditions.AppendFormat(@",[{0}] AS orgindatatype, [{1}] AS datetimestamp",SqlName(Speed),SqlName(DateTime1)); }
			else
			{ conditions.AppendFormat ( ", [{0}] AS orgindatatype, [{1}] AS datetimestamp, [{2}] AS speedrecordtime", SqlName(Distance), SqlName(DateTime1), SqlName(DateTime2) );}

			if ( !string.IsNullOrWhiteSpace ( Bearing ) )
			{ conditions.AppendFormat ( ", [{0}] AS orgindatabearing", SqlName(Bearing) );}

			if ( !string.IsNullOrWhiteSpace ( Status ) )
			{ conditions.AppendFormat ( ", [{0}] AS orgindatacallsign", SqlName(Status) );}

			conditions.AppendFormat ( " FROM [{0}].[{1}]",SqlName(Schema), SqlName(TableName) );

			builder = new StringBuilder();
			// Date bounds are inclusive and both apply to DateTime1; each condition after the
			// first is joined with AND.
			if ( !string.IsNullOrWhiteSpace ( MinDate ) )
			{ builder.AppendFormat ( " ([{0}] >= '{1}')", SqlName(DateTime1), SqlText(MinDate));}

			if ( !string.IsNullOrWhiteSpace ( MaxDate ) )
			{ if ( builder.Length > 0 ) { builder.Append ( " AND" ); } builder.AppendFormat ( " ([{0}] <= '{1}')", SqlName(DateTime1), SqlText(MaxDate) );}

			// Statuses become an IN list on the Status column, e.g. A and B give ([Status] IN
			// ('A', 'B')).
			if(Statuses!=null && Statuses.Count>0)
			{
			if ( builder.Length > 0 ) { builder.Append ( " AND" ); } builder.AppendFormat ( "([{0}] IN (", SqlName(Status));

			bool first = true;
			foreach(string s in Statuses)
			{
				if ( !first ) { builder.Append ( ", " ); }
				builder .AppendFormat("'{0}'",SqlText(s));
				first=false;
			}
			builder.Append("))");
			}

			if ( builder.Length > 0 )
			{
				conditions.Append ( " WHERE");
				conditions.Append ( builder.ToString() );
			}
			m_StringSql = conditions.ToString();

			// The count wraps the saved SELECT as a derived table, so the filters refer to alias
			// names and keep only rows with a timestamp, a positive id and both coordinates above
			// 1.
			DataTable dt = GetDataTable(string.Format(@"SELECT count(*) FROM ({0}) as AOS_Data WHERE datetimestamp IS NOT NULL AND orgindataid IS NOT NULL AND orgindatax IS NOT NULL AND orgindatay IS NOT NULL AND orgindatax >1 AND orgindatay>1 AND orgindataid >0",m_StringSql));
			if ( m_Exception == null )
			{
				records = (int)dt.Rows[0][0];
			}
			return records;
		}

		/// <summary>
		/// Stores user-written SQL unchanged; it must produce the same alias names as SetupAvlsSql
		/// or the count query fails and 0 is returned.
		/// </summary>
		public int SetupAvlsCustomSql ( string CustomSql )
		{
			int records = 0;
			m_StringSql = CustomSql;

			DataTable dt = GetDataTable(string.Format(@"SELECT count(*) FROM ({0}) as AOS_Data WHERE datetimestamp IS NOT NULL AND orgindataid IS NOT NULL AND orgindatax IS NOT NULL AND orgindatay IS NOT NULL AND orgindatax >1 AND orgindatay>1 AND orgindataid >0",m_StringSql));
			if ( m_Exception == null )
			{
				records = (int)dt.Rows[0][0];
			}
			return records;
		}

		/// <summary>
		/// Runs the saved SELECT and leaves the reader and connection open for ReadAlvsRecord until
		/// CloseAvslDataReader. Optional ordinals follow the LoadWindow flags, which must match the
		/// aliases in the SELECT or GetOrdinal throws. With no rows it returns false and the
		/// ordinals keep their previous values.
		/// </summary>
		public bool OpenAvlsDataReader(Desktop sis)
		{
			bool notEOF = false;
			m_Exception = null;
			if ( conn.State == ConnectionState.Closed )
			{
				conn.Open();
			}

			m_Sis = sis;
			m_RecordsRead = 0;

			SqlCommand cmd = new SqlCommand ( m_StringSql, conn );

			m_Reader = cmd.ExecuteReader();

			if ( m_Reader.HasRows )
			{
				notEOF = true;
				m_IdColumn = m_Reader.GetOrdinal ( "orgindataid" );
				m_XColumn = m_Reader.GetOrdinal ( "orgindatax" );
				m_YColumn = m_Reader.GetOrdinal ( "orgindatay" );

				m_DateTimeColumn = m_Reader.GetOrdinal ( "datetimestamp" );

				if ( LoadWindow.HasSpeedColumn )
				{
					m_SpeedColumn = m_Reader.GetOrdinal ( "orgindatatype" );
					m_DistanceColumn = -1;
					m_DateTimeColumn2 = -1;
				}
				else
				{
					m_DistanceColumn = m_Reader.GetOrdinal ( "orgindatatype" );
					m_DateTimeColumn2 = m_Reader.GetOrdinal ( "speedrecordtime" );
					m_SpeedColumn = -1;
				}

				if ( LoadWindow.HasBearingColumn )
				{
					m_BearingColumn = m_Reader.GetOrdinal ( "orgindatabearing" );
				}
				else
				{
					m_BearingColumn = -1;
				}
				if ( LoadWindow.HasStatusColumn )
				{
					m_StatusColumn = m_Reader.GetOrdinal ( "orgindatacallsign" );
				}
				else
				{
					m_StatusColumn = -1;
				}
			}
			return notEOF;
		}

		/// <summary>
		/// Returns the next record that passes every check, skipping rejected rows within one call,
		/// and false once the reader is exhausted. Inside the loop success set to true means the
		/// current row is rejected and the loop reads another.
		/// </summary>
		public bool ReadAlvsRecord(out string Callsign, out double X, out double Y, out double Speed , out double Bearing, out DateTime DateTime1 )
		{
			bool success;
			bool notEOF = false;



			//We annoyingly wish to avoid useless points, so we cycle through the DataReader stream until we have a point that is useful

			Callsign = null;
			X = 0;
			Y = 0;
			Speed = 0;
			Bearing = 0;
			DateTime1 = DateTime.MinValue;
			success = false;
			do
			{
				if ( m_Reader.Read() )
				{
					//reset the status as successful, read all the data types. A failure in any one cause success to be false and the while LOOP to continue
					success = false;
					m_RecordsRead++;

					//speed variables
					double currentspeed=0, dist=0;
					double weguessedspeed=0;
					DateTime t2time=DateTime.MinValue;
					string status = null;

					//get all the values from the recordset. Should the value be null or of unknown type, success becomes false.
					if(!InternalGetString(m_IdColumn,out Callsign)) {success=true;}
					if(!InternalGetDouble(m_XColumn,out X)) {success=true;}
					if(!InternalGetDouble(m_YColumn,out Y)) {success=true;}

					if(!m_Reader.IsDBNull(m_DateTimeColumn))
					{	DateTime1 = m_Reader.GetDateTime(m_DateTimeColumn);	}
					else{success=true;}

					//speed is either in a speed column or in the distance / timediff. 
					if(m_SpeedColumn!=-1)
					{ if(!InternalGetDouble(m_SpeedColumn,out Speed)) {success=true;}}
					else
					{
						if(!InternalGetDouble(m_DistanceColumn,out dist)) {success=true;}
						if(!m_Reader.IsDBNull(m_DateTimeColumn2))
						{ t2time = m_Reader.GetDateTime(m_DateTimeColumn2); }else{success=true;}
					}

					//bearing can exist or not
					if(m_BearingColumn!=-1)
					{	if(!InternalGetDouble(m_BearingColumn,out Bearing)) {success=true;}	}
					//status can exist or not
					if(m_StatusColumn!=-1)
					{ if(!InternalGetString(m_StatusColumn,out status)) {success=true;}}

					if ( success==false )
					{
						//convert the projection forcing it if necessary
						if(X<=180 && Y<=90 && !SisUtils.LatLonToOsgb(m_Sis,Y,X,out X,out Y))
						{
							success=true;
						}
						else
						{
							if(m_SpeedColumn==-1)
							{
								// Equal times would divide by zero, so such rows are rejected;
								// continue jumps to the loop test, which reads the next row.
								if(DateTime1!=t2time)
								{
									// The OLE date difference is in days, so times 86400 gives
									// seconds; e.g. 100 m over 10 s gives 10 m/s, and with the
									// default KPH unit the next branch gives about 22.37.
									var TimeDiff = Math.Abs ( t2time.ToOADate() - DateTime1.ToOADate() ) * 86400;
									currentspeed = dist / TimeDiff;//metres per second
									if ( m_speedunit != "KPH" )
									{
										weguessedspeed = currentspeed / 3.6;
									}
									else
									{
										weguessedspeed = currentspeed * 2.2369362920544;//miles per hour
									}


									Speed = weguessedspeed;
								}
								else
								{
									success = true;
									continue;
								}
							}
							//upper and lower speed limits
							if ( LoadWindow.UseLowerLimit && Speed < LoadWindow.LowerLimit )
							{success = true;}
							else if ( LoadWindow.UseUpperLimit && Speed > LoadWindow.UpperLimit )
							{success = true;}
							//status check
							else if ( m_StatusColumn != -1 && LoadWindow.UseStatuses && !LoadWindow.Statuses.Contains ( status ) )
							{
								success = true;
							}
							else
							{notEOF = true;}
						}
					}

				}
				else
				{
					// End of data stops the loop and returns false.
					success=false;
					notEOF=false;
				}
			}
			while ( success ); //Use while loop so we can ignore the points saved as pointless above
			return notEOF;
		}

		/// <summary>
		/// Reads a column as double by checking the runtime type name of its value: numeric types
		/// are converted and strings parsed with double.TryParse. Null or unparsable text returns
		/// false with 0; any other type, such as a date, throws.
		/// </summary>
		private bool InternalGetDouble(int ordinal,out double reference)
		{
			bool found=false;
			reference=0;
			if(!m_Reader.IsDBNull(ordinal))
			{
				string datatype = m_Reader[ordinal].GetType().Name;

				if ( String.Equals ( datatype, "double", StringComparison.OrdinalIgnoreCase ) )
				{
					reference=m_Reader.GetDouble(ordinal);found=true;
				}
				else if ( String.Equals ( datatype, "single", StringComparison.OrdinalIgnoreCase ) )
				{
					reference=m_Reader.GetFloat( ordinal);found=true;
				}
				else if ( String.Equals ( datatype, "int32", StringComparison.OrdinalIgnoreCase ) )
				{
					reference=m_Reader.GetInt32( ordinal);found=true;
				}
				else if ( String.Equals ( datatype, "int16", StringComparison.OrdinalIgnoreCase ) )
				{
					reference=m_Reader.GetInt16( ordinal);found=true;
				}
				else if ( String.Equals ( datatype, "int64", StringComparison.OrdinalIgnoreCase ) )
				{
					reference=m_Reader.GetInt64( ordinal);found=true;
				}
				else if ( String.Equals ( datatype, "decimal", StringComparison.OrdinalIgnoreCase ) )
				{
					reference=(double)m_Reader.GetDecimal( ordinal);found=true;
				}
				else if ( String.Equals ( datatype, "string", StringComparison.OrdinalIgnoreCase ) )
				{
					if ( Double.TryParse ( m_Reader.GetString ( ordinal ),out reference ) )
					{
						found=true;
					}
				}
				else
				{
					throw new Exception ( string.Format("Unknown column type [{0}]",datatype));
				}
			}
			return found;
		}

		/// <summary>
		/// Same pattern as InternalGetDouble for int; an Int64 value outside the int range makes
		/// Convert.ToInt32 throw OverflowException.
		/// </summary>
		private bool InternalGetInteger ( int ordinal, out int reference )
		{
			bool found=false;
			reference=0;
			if ( !m_Reader.IsDBNull ( ordinal ) )
			{
				string datatype = m_Reader[ordinal].GetType().Name;

				if ( String.Equals ( datatype, "int", StringComparison.OrdinalIgnoreCase ) )
				{
					reference = m_Reader.GetInt32 ( ordinal ); found=true;
				}
				else if ( String.Equals ( datatype, "smallint", StringComparison.OrdinalIgnoreCase ) )
				{
					reference = m_Reader.GetInt16 ( ordinal ); found=true;
				}
				else if ( String.Equals ( datatype, "bigint", StringComparison.OrdinalIgnoreCase ) )
				{
					reference = Convert.ToInt32(m_Reader.GetInt64 ( ordinal )); found=true;
				}
				else if ( String.Equals ( datatype, "nvarchar", StringComparison.OrdinalIgnoreCase ) )
				{
					if ( int.TryParse ( m_Reader.GetString ( ordinal ), out reference ) )
					{
						found=true;
					}
				}
				else
				{
					throw new Exception ( string.Format ( "Unknown column type [{0}]", datatype ) );
				}
			}
			return found;
		}

		/// <summary>
		/// Returns strings as they are and integer values as their decimal text; null gives false
		/// with an empty string, and other types throw. Int64 values outside the int range throw
		/// OverflowException.
		/// </summary>
		private bool InternalGetString(int ordinal,out string reference)
		{
			bool found=false;
			reference=string.Empty;
			if(!m_Reader.IsDBNull(ordinal))
			{
				string datatype = m_Reader[ordinal].GetType().Name;

				if ( String.Equals ( datatype, "string", StringComparison.OrdinalIgnoreCase ) )
				{
					reference = m_Reader.GetString ( ordinal );found=true;
				}
				else if ( String.Equals ( datatype, "int32", StringComparison.OrdinalIgnoreCase ) )
				{
					reference = m_Reader.GetInt32 ( ordinal ).ToString();found=true;
				}
				else if ( String.Equals ( datatype, "int16", StringComparison.OrdinalIgnoreCase ) )
				{
					reference = m_Reader.GetInt16 ( ordinal ).ToString();found=true;
				}
				else if ( String.Equals ( datatype, "int64", StringComparison.OrdinalIgnoreCase ) )
				{
					reference = Convert.ToInt32(m_Reader.GetInt64 ( ordinal )).ToString();found=true;
				}
				else
				{
					throw new Exception ( string.Format("Unknown column type [{0}]",datatype));
				}
			}
			return found;
		}

		/// <summary>
		/// Closes the reader from OpenAvlsDataReader and then the connection; conn must not be null
		/// here.
		/// </summary>
		public void CloseAvslDataReader()
		{
			if ( m_Reader != null )
			{
				m_Reader.Close();
				m_Reader = null;
			}
			if ( conn.State == ConnectionState.Open )
			{
				conn.Close();
			}
		}

		/// <summary>
		/// Validates user SQL in two stages: CustomUserSql checks its overall shape, then
		/// CustomUserFields checks the selected aliases. A blank input fails with an explanatory
		/// message.
		/// </summary>
		public static bool CheckCustomSql(string CustomSql, out string ErrMess)
		{
			bool complete = false;
			ErrMess = null;
			if( !string.IsNullOrWhiteSpace (CustomSql) )
			{
				string fields,tablename,whereclause;
				if ( CustomUserSql(CustomSql,out fields,out tablename,out whereclause))
				{
					if(CustomUserFields(fields,out ErrMess))
					{
						complete=true;
					}
				}
				else
				{
					ErrMess="Invalid SQL";
				}
			}
			else
			{
				ErrMess = "AVLS does not detect any AVL data in your database.\r\rYou must make sure that you specify the where clause and that the defined columns have the correct name.\r\rRetract the statement or Click 'Ok' to set the custom sql.";
			}
			return complete;
		}

		/// <summary>
		/// Collapses runs of whitespace to single spaces and matches SELECT TOP n fields FROM
		/// [dbo].[table] rest. E.g. "SELECT TOP 100 [a] AS x FROM [dbo].[T1] WHERE y" gives fields
		/// "[a] AS x", table "T1" and rest " WHERE y". On a match the normalized text is stored in
		/// LoadWindow.CustomSql.
		/// </summary>
		private static bool CustomUserSql(string CustomSql, out string fields,out string tablename,out string whereclause)
		{
			bool whereclausecorrect = false;
			fields = null;
			tablename = null;
			whereclause = null;
			if ( CustomSql != null )
			{
				string newstr = Regex.Replace ( CustomSql, @"\s+", " " );
				// The fields group is greedy, so with several "FROM [dbo].[" parts the match uses
				// the last one.
				Regex areg=new Regex("SELECT\\s+TOP [0-9]+\\s+(.*) FROM \\[dbo\\]\\.\\[([a-zA-Z0-9\\-]+)\\](.*)",RegexOptions.IgnoreCase);

				if ( areg.IsMatch ( newstr ) )
				{
					Match m3 = areg.Match ( newstr );

					fields=m3.Groups[1].Value;
					tablename=m3.Groups[2].Value;
					whereclause=m3.Groups[3].Value;
					LoadWindow.CustomSql = newstr;
					whereclausecorrect = true;
				}

			}
			return whereclausecorrect;
		}

		/// <summary>
		/// Splits the field list on commas, so an expression containing commas is split too. The
		/// four base aliases are required, plus either orgindatatype or both speedrecordtime and
		/// orgindatabearing; the LoadWindow column flags are set even when validation fails.
		/// </summary>
		private static bool CustomUserFields(string fields,out string errormessage)
		{
			errormessage=null;
			List<string> lst = new List<string>() { "orgindataid", "orgindatax", "orgindatay", "datetimestamp" };
			List<string> errlist = new List<string>();
			string[] theseFields = fields.Split ( ',' );
			for ( int f = 0 ; f < theseFields.GetUpperBound ( 0 ) + 1 ; f++ )
			{
				theseFields[f] = theseFields[f].Trim();
			}
			foreach ( string column in lst )
			{
				if(!ContainsColumn(theseFields,column))
				{	errlist.Add(column);}
			}

			bool speed = ContainsColumn ( theseFields, "orgindatatype" ) || ( ( ContainsColumn ( theseFields, "speedrecordtime" ) ) && ( ContainsColumn ( theseFields, "orgindatabearing" ) ) );

			LoadWindow.HasBearingColumn = ContainsColumn ( theseFields, "orgindatabearing" );
			LoadWindow.HasStatusColumn = ContainsColumn ( theseFields, "orgindatacallsign" );
			LoadWindow.HasSpeedColumn = ContainsColumn(theseFields,"orgindatatype");

			if ( errlist.Count > 0 || !speed )
			{
				StringBuilder build= new StringBuilder("The SQL statement does not create the required columns.\rYou must make sure that you specify the where clause and that the defined columns have the correct name.");
				build.Append("\r\r");
				if(errlist.Count>0)
				{
					for(int x=0;x<errlist.Count;x++)
					{
						build.AppendFormat("{0}\r",errlist[x]);
					}
				}
				if(!speed)
				{
					build.Append("\rEither orgindatatype \ror\rspeedrecordtime & orgindatabearing\rare not present.");
				}
				errormessage=build.ToString();
			}
			// Non-short-circuit & on two bools, giving true only when nothing is missing and the
			// speed rule holds.
			return errlist.Count==0 & speed;
		}

		/// <summary>
		/// Finds a field text that contains the column as "[name]", case-insensitive; e.g. "[Speed]
		/// AS [orgindatatype]" matches orgindatatype. The column is placed into the pattern
		/// unescaped, and callers pass plain words.
		/// </summary>
		private static bool ContainsColumn(string[] theseFields,string column)
		{
			Regex reg = new Regex ( string.Format ( @"\[{0}\]", column ), RegexOptions.IgnoreCase );
			for ( int i = 0 ; i < theseFields.GetUpperBound ( 0 ) +1 ; i++ )
			{
				if ( reg.IsMatch ( theseFields[i] ) )
				{
					return true;
				}
			}

			reg = new Regex ( string.Format ( @"\[AOS_.*\]\.\[{0}\]", column ), RegexOptions.IgnoreCase );
			for ( int i = 0 ; i < theseFields.GetUpperBound ( 0 ) +1 ; i++ )
			{
				if ( reg.IsMatch ( theseFields[i] ) )
				{
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Doubles single quotes for use inside a quoted SQL literal, e.g. O'Neil becomes O''Neil;
		/// null stays null.
		/// </summary>
		private static string SqlText(string value)
		{
			return value == null ? null : value.Replace ( "'", "''" );
		}

		/// <summary>
		/// Doubles closing brackets for use inside a [bracketed] SQL name, e.g. a]b becomes a]]b;
		/// null stays null.
		/// </summary>
		private static string SqlName(string value)
		{
			return value == null ? null : value.Replace ( "]", "]]" );
		}
		#endregion
	}
}

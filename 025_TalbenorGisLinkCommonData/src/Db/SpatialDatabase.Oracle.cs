/*
 * Provides the Oracle Spatial flavour of SpatialDatabase: it builds an OracleConnection from a
 * mask, reads and rewrites rows of the USER_SDO_GEOM_METADATA view, and measures a table's
 * bounding rectangle from its geometries. Every query is an OracleCommand created by GetCommand on
 * the one shared Connection. The synchronous readers open that connection and close it in a
 * finally block, so their calls must not overlap. CalculateTableMbrFromGeometry and
 * GetSridFromGeom run on Connection without opening or closing it. UpdateTableExtents rewrites
 * DIMINFO, keeping the stored tolerance, and then the SRID.
 */
using Talbenor.GisLink.Common.Utility.Geo;
using Talbenor.GisLink.Common.Utility.Misc;
using Talbenor.GisLink.Common.Utility.Validation;
using Oracle.ManagedDataAccess.Client;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Threading.Tasks;

namespace Talbenor.GisLink.Common.Data.Db
{
	public class OracleSpatialDatabase : SpatialDatabase
	{
		/// <summary>
		/// Sets the dialect values the base class reads: the upper-casing function, the LIKE
		/// wildcard, a type description and the connection string mask.
		/// </summary>
		public OracleSpatialDatabase(string dataSource, string userName, string password)
		{
			_toUpperFunction = "UPPER";
			_wildcardCharacter = "%";
			_databaseTypeDescription = "Oracle";
			_providerMask = "Data Source={DataSource};User Id={UserName};Password={Password};";

			Password = password;
			UserName = userName;
			DataSource = dataSource;
		}

		public override DbConnection Connection
		{
			get
			{
				// The connection is built once and then reused, so changing DataSource, UserName
				// or Password after the first read of this property has no effect. For example,
				// "db1", "u" and "p" produce "Data Source=db1;User Id=u;Password=p;".
				if (_connection == null)
				{
					string connectionString = ProviderMask;
					connectionString = connectionString.Replace("{DataSource}", DataSource)
																							.Replace("{UserName}", UserName)
																							.Replace("{Password}", Password);

					_connection = new OracleConnection();
					_connection.ConnectionString = connectionString;
				}
				return _connection as OracleConnection;
			}
		}

		public override DbCommand GetCommand(string sql)
		{
			return new OracleCommand(sql, Connection as OracleConnection);
		}

		public override DbDataAdapter GetAdapter(DbCommand cmd)
		{
			return new OracleDataAdapter(cmd as OracleCommand);
		}

		/// <summary>
		/// Returns one entry per metadata row, sorted by table name, with only the table and column
		/// names; the two-argument constructor leaves each entry's Cache as Unpopulated.
		/// </summary>
		public override List<SpatialTableMetaData> GetSpatialTables()
		{
			List<SpatialTableMetaData> metaDataList = new List<SpatialTableMetaData>();

			string sqlCommand =
				"SELECT m.table_name TABLENAME, m.column_name GEOMETRYCOLUMN FROM user_sdo_geom_metadata m " +
				"ORDER BY m.table_name ASC";

			DbCommand command = GetCommand(sqlCommand);

			try
			{
				Connection.Open();

				using (DbDataReader reader = command.ExecuteReader(CommandBehavior.Default))
				{
					while (reader.Read())
					{
						metaDataList.Add(new SpatialTableMetaData(reader["TABLENAME"].ToString(), reader["GEOMETRYCOLUMN"].ToString()));
					}
				}
			}
			catch
			{
				throw;
			}
			finally
			{
				// Closing in finally hands the shared connection back even when the reader throws.
				Connection.Close();
			}

			return metaDataList;
		}

		public override void RemoveTableFromSpatialMetaData(string table, string geomColumn)
		{
			string sqlCommand =
								"DELETE FROM USER_SDO_GEOM_METADATA WHERE UPPER(TABLE_NAME) = :MyTable AND UPPER(COLUMN_NAME) = :MyColumn";

			OracleCommand command = GetCommand(sqlCommand) as OracleCommand;
			// Oracle binds by position unless BindByName is set; with it, the order of
			// Parameters.Add need not follow the order of the placeholders.
			command.BindByName = true;
			// The values are upper-cased to match the UPPER(...) comparisons in the WHERE clause,
			// so table and column names match regardless of case.
			command.Parameters.Add("MyTable", table.ToUpper());
			command.Parameters.Add("MyColumn", geomColumn.ToUpper());

			RunNonQueryCommand(command);
		}

		/// <summary>
		/// TABLE(usgm.DIMINFO) turns the X and Y dimension elements into separate rows. DECODE
		/// returns a bound only for the matching dimension and null otherwise, and MIN/MAX skip
		/// nulls, so GROUP BY folds both rows into one. If nothing matches, the returned object
		/// stays Unpopulated, with no extents.
		/// </summary>
		public override SpatialTableMetaData GetSpatialMetaData(string table, string geomColumn)
		{
			SpatialTableMetaData metaData = new SpatialTableMetaData(table, geomColumn);

			StringBuilder sql = new StringBuilder();
			sql.Append("SELECT usgm.TABLE_NAME TABLENAME, ");
			sql.Append("usgm.COLUMN_NAME GEOMETRYCOLUMN, ");
			sql.Append("usgm.SRID SRID, ");
			sql.Append("MAX(DIM.SDO_TOLERANCE) TOLERANCE, ");
			sql.Append("MIN(DECODE(DIM.SDO_DIMNAME, 'X', DIM.SDO_LB)) LOWERX, ");
			sql.Append("MAX(DECODE(DIM.SDO_DIMNAME, 'X', DIM.SDO_UB)) UPPERX, ");
			sql.Append("MIN(DECODE(DIM.SDO_DIMNAME, 'Y', DIM.SDO_LB)) LOWERY, ");
			sql.Append("MAX(DECODE(DIM.SDO_DIMNAME, 'Y', DIM.SDO_UB)) UPPERY ");
			sql.Append("FROM USER_SDO_GEOM_METADATA usgm, ");
			sql.Append("TABLE(usgm.DIMINFO) dim ");
			sql.Append("WHERE UPPER(usgm.TABLE_NAME) = :MyTable AND UPPER(usgm.column_name) = :MyColumn ");
			sql.Append("GROUP BY usgm.TABLE_NAME, usgm.COLUMN_NAME, usgm.SRID");

			OracleCommand command = GetCommand(sql.ToString()) as OracleCommand;
			command.BindByName = true;
			command.Parameters.Add("MyTable", table.ToUpper());
			command.Parameters.Add("MyColumn", geomColumn.ToUpper());

			try
			{
				Connection.Open();

				using (OracleDataReader reader = command.ExecuteReader(CommandBehavior.SingleRow))
				{
					// Ordinals are looked up once, before the loop, and not on every row.
					int sridColumn = reader.GetOrdinal("SRID");
					int lowerX = reader.GetOrdinal("LOWERX");
					int lowerY = reader.GetOrdinal("LOWERY");
					int upperX = reader.GetOrdinal("UPPERX");
					int upperY = reader.GetOrdinal("UPPERY");
					int toleranceColumn = reader.GetOrdinal("TOLERANCE");

					while (reader.Read())
					{
						string srid = reader.SafeGetInt32(sridColumn).ToString();
						double x1 = reader.SafeGetDouble(lowerX);
						double y1 = reader.SafeGetDouble(lowerY);
						double x2 = reader.SafeGetDouble(upperX);
						double y2 = reader.SafeGetDouble(upperY);
						double tolv = reader.SafeGetDouble(toleranceColumn);
						SpatialExtents extents = new SpatialExtents(x1, y1, x2, y2);
						metaData.Populate(extents, srid, tolv);
					}
				}
			}
			catch
			{
				throw;
			}
			finally
			{
				Connection.Close();
			}

			return metaData;
		}

		/// <summary>
		/// SDO_TUNE.EXTENT_OF computes the bounding rectangle of every geometry in the column;
		/// ordinate 1 is X and ordinate 2 is Y. Two named parameters fill all eight placeholders.
		/// Here the names are passed without upper-casing.
		/// </summary>
		public override async Task<SpatialExtents> CalculateTableMbrFromGeometry(string table, string geomColumn)
		{
			SpatialExtents newExtents = new SpatialExtents();
			StringBuilder sqlCommand = new StringBuilder();

			sqlCommand.Append("SELECT ");
			sqlCommand.Append("SDO_GEOM.SDO_MIN_MBR_ORDINATE(SDO_TUNE.EXTENT_OF(:MyTable,:MyColumn),1) LOWERX, ");
			sqlCommand.Append("SDO_GEOM.SDO_MIN_MBR_ORDINATE(SDO_TUNE.EXTENT_OF(:MyTable,:MyColumn),2) LOWERY, ");
			sqlCommand.Append("SDO_GEOM.SDO_MAX_MBR_ORDINATE(SDO_TUNE.EXTENT_OF(:MyTable,:MyColumn),1) UPPERX, ");
			sqlCommand.Append("SDO_GEOM.SDO_MAX_MBR_ORDINATE(SDO_TUNE.EXTENT_OF(:MyTable,:MyColumn),2) UPPERY ");
			sqlCommand.Append("FROM DUAL");

			OracleCommand cmd = GetCommand(sqlCommand.ToString()) as OracleCommand;
			cmd.BindByName = true;
			cmd.Parameters.Add("MyTable", table);
			cmd.Parameters.Add("MyColumn", geomColumn);

			var src = new System.Threading.CancellationTokenSource();
			// The token source is added to TokenSources so the query can be cancelled from outside
			// this method.
			TokenSources.Add(src);
			var cancellationToken = src.Token;
			using (DbDataReader reader = await cmd.ExecuteReaderAsync(CommandBehavior.SingleRow, cancellationToken))
			{
				while (await reader.ReadAsync())
				{
					// If EXTENT_OF yields null, for example on an empty table, the row is skipped
					// and the default extents are returned. Parsing uses the current culture, so a
					// culture with a comma decimal separator can misread the values.
					if (reader["LOWERX"] is DBNull) continue;
					newExtents.LowerX = double.Parse(reader["LOWERX"].ToString());
					newExtents.LowerY = double.Parse(reader["LOWERY"].ToString());
					newExtents.UpperX = double.Parse(reader["UPPERX"].ToString());
					newExtents.UpperY = double.Parse(reader["UPPERY"].ToString());
				}
			}

			return newExtents;
		}

		/// <summary>
		/// DIMINFO is written first; because no tolerance is passed, UpdateDimInfo reads the stored
		/// one and writes it back unchanged.
		/// </summary>
		public override void UpdateTableExtents(string table, string geomColumn, string srid, SpatialExtents extents)
		{
			UpdateDimInfo(table, geomColumn, extents);
			UpdateSrid(table, geomColumn, srid);
		}

		/// <summary>
		/// Falls back to 0.0005 when no metadata row matches. GROUP BY merges X and Y elements that
		/// share a tolerance. If the loop reads more than one row, the last value read wins.
		/// </summary>
		private double GetGeometryTolerance(string table, string geomColumn)
		{
			double smallestTolerance = 0.0005;

			StringBuilder sql = new StringBuilder();
			sql.Append("SELECT DIM.SDO_TOLERANCE TOLERANCE ");
			sql.Append("FROM USER_SDO_GEOM_METADATA usgm, ");
			sql.Append("TABLE(usgm.DIMINFO) dim ");
			sql.Append("WHERE UPPER(usgm.table_name) = :MyTable AND UPPER(usgm.column_name) = :MyColumn ");
			sql.Append("GROUP BY usgm.TABLE_NAME, usgm.COLUMN_NAME,DIM.SDO_TOLERANCE ");

			OracleCommand command = GetCommand(sql.ToString()) as OracleCommand;
			command.BindByName = true;
			command.Parameters.Add("MyTable", table.ToUpper());
			command.Parameters.Add("MyColumn", geomColumn.ToUpper());

			try
			{
				Connection.Open();

				using (OracleDataReader reader = command.ExecuteReader(CommandBehavior.SingleRow))
				{
					int toleranceColumn = reader.GetOrdinal("TOLERANCE");

					while (reader.Read())
					{
						smallestTolerance = reader.SafeGetDouble(toleranceColumn);
					}
				}
			}
			catch
			{
				throw;
			}
			finally
			{
				Connection.Close();
			}

			return smallestTolerance;
		}

		private void UpdateSrid(string table, string geomColumn, string srid)
		{
			StringBuilder sql = new StringBuilder();
			sql.Append("UPDATE USER_SDO_GEOM_METADATA ");
			sql.Append("SET SRID = :Srid ");
			sql.Append("WHERE UPPER(table_name) = :MyTable AND UPPER(column_name) = :MyColumn");

			OracleCommand command = GetCommand(sql.ToString()) as OracleCommand;
			command.BindByName = true;
			command.Parameters.Add("Srid", srid);
			command.Parameters.Add("MyTable", table.ToUpper());
			command.Parameters.Add("MyColumn", geomColumn.ToUpper());

			RunNonQueryCommand(command);
		}


		private void UpdateDimInfo(string table, string geomColumn, SpatialExtents extents, double? tolerance = null)
		{
			if (tolerance == null)
			{
				tolerance = GetGeometryTolerance(table, geomColumn);
			}

			StringBuilder sql = new StringBuilder();
			sql.Append("UPDATE USER_SDO_GEOM_METADATA ");
			sql.Append("SET DIMINFO = MDSYS.SDO_DIM_ARRAY( ");
			// Extents and tolerance are written straight into the SQL text, and InvariantCulture
			// keeps a period as the decimal separator. For example, LowerX -180, UpperX 180 and
			// tolerance 0.0005 give "MDSYS.SDO_DIM_ELEMENT('X', -180, 180, 0.0005),".
			sql.AppendFormat(CultureInfo.InvariantCulture, "MDSYS.SDO_DIM_ELEMENT('X', {0}, {1}, {2}),", extents.LowerX, extents.UpperX, tolerance);
			sql.AppendFormat(CultureInfo.InvariantCulture, "MDSYS.SDO_DIM_ELEMENT('Y', {0}, {1}, {2}))", extents.LowerY, extents.UpperY, tolerance);
			sql.Append("WHERE UPPER(table_name) = :MyTable AND UPPER(column_name) = :MyColumn");

			OracleCommand command = GetCommand(sql.ToString()) as OracleCommand;
			command.BindByName = true;
			command.Parameters.Add("MyTable", table.ToUpper());
			command.Parameters.Add("MyColumn", geomColumn.ToUpper());


			RunNonQueryCommand(command);
		}

		public override List<string> GetUserTables()
		{
			string sqlCommand = "SELECT table_name FROM user_tables";
			var command = GetCommand(sqlCommand) as OracleCommand;
			List<string> tables = new List<string>();

			try
			{
				Connection.Open();

				using (var reader = command.ExecuteReader(CommandBehavior.Default))
				{
					while (reader.Read())
					{
						tables.Add(reader["table_name"].ToString());
					}
				}
			}
			catch
			{
				throw;
			}
			finally
			{
				Connection.Close();
			}

			return tables;
		}

		/// <summary>
		/// Adds Oracle's bind prefix, so "Srid" becomes ":Srid".
		/// </summary>
		public override string GetParameterString(string param)
		{
			return String.Format(":{0}", param);
		}

		public override DbCommand GetCommand()
		{
			return new OracleCommand();
		}

		/// <summary>
		/// Identifiers cannot be bind variables, so DBMS_ASSERT first checks the column and table
		/// names and raises an error for an invalid name. Only the names it returns are placed into
		/// the second query. That query reads SDO_SRID from the first row (rownum=1), and
		/// Convert.ToString turns a null or missing result into an empty string.
		/// </summary>
		public override string GetSridFromGeom(string table, string geomColumn)
		{
			var nameCommand = GetCommand("SELECT DBMS_ASSERT.SIMPLE_SQL_NAME(:MyColumn) GEOMETRYCOLUMN, DBMS_ASSERT.QUALIFIED_SQL_NAME(:MyTable) TABLENAME FROM DUAL") as OracleCommand;
			nameCommand.BindByName = true;
			nameCommand.Parameters.Add("MyColumn", geomColumn);
			nameCommand.Parameters.Add("MyTable", table);

			string checkedColumn;
			string checkedTable;
			using (var reader = nameCommand.ExecuteReader(CommandBehavior.SingleRow))
			{
				reader.Read();
				checkedColumn = reader["GEOMETRYCOLUMN"].ToString();
				checkedTable = reader["TABLENAME"].ToString();
			}

			string sqlCommand = String.Format("SELECT t.{0}.SDO_SRID from {1} t where rownum=1", checkedColumn, checkedTable);
			var command = GetCommand(sqlCommand) as OracleCommand;
			var value = Convert.ToString(command.ExecuteScalar());
			return value;
		}
	}
}

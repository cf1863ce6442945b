using Talbenor.DataAccess;
using Talbenor.GisLink.Common.Utility.Geo;
using System;
using System.Data;
using System.Data.Common;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace Talbenor.GisLink.Common.Data.Db.Metadata
{

    /// <summary> Utility metadata calculator for Oracle geometries. </summary>
    public class OracleSpatialMetadataCalculator : ISpatialTableMetadataCalculator
    {
        /// <summary> The source table to use for calculations. </summary>
        private string m_tableName;

        /// <summary> The geometry column. </summary>
        private string m_geomColumn;

        /// <summary> Initialise the object for the provided table. </summary>
        /// <param name="tableName"> The source table to use for calculations. </param>
        /// <param name="geomColumn"> The geometry column. </param>
        public OracleSpatialMetadataCalculator(string tableName, string geomColumn)
        {
            m_tableName = tableName;
            m_geomColumn = geomColumn;
        }

        /// <summary> Calcualte the MBR from the geometries of a table (min and max X and Y values). </summary>
        /// <param name="db"> The database to execute the query on. </param>
        /// <param name="token"> A token to cancel the query. </param>
        /// <returns> The calculated <see cref="SpatialExtents"/>. </returns>
        public async Task<SpatialExtents> CalculateMbrFromGeometry(ConnectionInfoDbDatabase db, CancellationToken token)
        {
            string lowerX = "LOWERX";
            string lowerY = "LOWERY";
            string upperX = "UPPERX";
            string upperY = "UPPERY";

            var sql = GetSQLCalculateMbr(m_tableName, m_geomColumn, lowerX, lowerY, upperX, upperY);
            DbCommand dbCommand = db.GetDbCommand(sql);
            IDbCommandExecutor<DataTable> executor = new DataTableFillExecutor(dbCommand, db.GetDbExceptionInterpreter(), db.GetDbDataAdapter(), new DataTable());

            // The token only stops the task from starting; once the query is running it is not
            // cancelled.
            DataTable spatialExtents = await Task.Run(() => executor.Execute(), token);

            // EXTENT_OF with ordinate 1 gives X and 2 gives Y; an empty table gives nulls, and then
            // the default extents are returned.
            if (spatialExtents.Rows[0].IsNull(lowerX))
                return new SpatialExtents();
            return SpatialExtentsFactory.Instantiate(spatialExtents.Rows[0], lowerX, lowerY, upperX, upperY);
        }


        /// <summary> Given a SQL table and geometry column, build the SDO_TUNE.EXTENT_OF SQL statement. </summary>
        /// <param name="table"> The source table. </param>
        /// <param name="geomColumn"> The geometry column to calculate a MBR for. </param>
        /// <param name="lowerX"> The column alias for the lower X. </param>
        /// <param name="lowerY"> The column alias for the lower Y. </param>
        /// <param name="upperX"> The column alias for the upper X. </param>
        /// <param name="upperY"> The column alias for the upper Y. </param>
        /// <returns> A newly constructed SQL string with the table and geometry column. </returns>
        private string GetSQLCalculateMbr(string table, string geomColumn, string lowerX, string lowerY,
            string upperX, string upperY)
        {
            var requestBuilder = new System.Text.StringBuilder();
            table = EscapeLiteral(table);
            geomColumn = EscapeLiteral(geomColumn);

            requestBuilder.Append(@"SELECT ");
            // The table and column names sit inside string literals here, which is why they are
            // quote-escaped rather than checked as identifiers.
            requestBuilder.AppendFormat(@"SDO_GEOM.SDO_MIN_MBR_ORDINATE(SDO_TUNE.EXTENT_OF('{0}','{1}'),1) {2}, ",
                table, geomColumn, lowerX);

            requestBuilder.AppendFormat(@"SDO_GEOM.SDO_MIN_MBR_ORDINATE(SDO_TUNE.EXTENT_OF('{0}','{1}'),2) {2}, ",
                table, geomColumn, lowerY);

            requestBuilder.AppendFormat(@"SDO_GEOM.SDO_MAX_MBR_ORDINATE(SDO_TUNE.EXTENT_OF('{0}','{1}'),1) {2}, ",
                table, geomColumn, upperX);

            requestBuilder.AppendFormat(@"SDO_GEOM.SDO_MAX_MBR_ORDINATE(SDO_TUNE.EXTENT_OF('{0}','{1}'),2) {2} ",
                table, geomColumn, upperY);

            requestBuilder.Append("FROM DUAL");

            return requestBuilder.ToString();
        }

        /// <summary> Escape single quotes so the value can sit inside a SQL string literal. </summary>
        private static string EscapeLiteral(string value)
        {
            return value == null ? null : value.Replace("'", "''");
        }

        /// <summary>
        /// The SRID is read from row 1, then row 2 and so on, stopping at the first non-empty
        /// value; with the default of 3, at most three single-row queries run.
        /// </summary>
        public string GetSridFromGeom(ConnectionInfoDbDatabase db, int nRetries=3)
        {
            var srid = string.Empty;
            var attemptNum = 1;
            while (string.IsNullOrEmpty(srid) && attemptNum <= nRetries)
            {
                var sql = GetSQLSridFromGeom(m_tableName, m_geomColumn, attemptNum.ToString());
                // A query that returns no row or a null SRID yields an empty string, and the loop
                // retries with the next row number.
                srid = Convert.ToString(new ScalarExecutor<object>(db.GetDbCommand(sql), db.GetDbExceptionInterpreter()).Execute());
                attemptNum++;
            }

            return srid;
        }

        private string GetSQLSridFromGeom(string table, string geomColumn, string rownum)
        {
            var requestBuilder = new System.Text.StringBuilder();
            geomColumn = CheckIdentifier(geomColumn);
            table = CheckIdentifier(table);
            // The names are spliced in as identifiers rather than literals, so they must pass
            // CheckIdentifier; rownum comes only from the integer loop counter.
            requestBuilder.AppendFormat("SELECT s.SRIDVAL from (SELECT t.{0}.SDO_SRID SRIDVAL, rownum rn from {1} t where rownum<={2}) s where s.rn={2}", geomColumn, table, rownum);

            return requestBuilder.ToString();
        }

        /// <summary> Ensure each dot-separated part of a name is a plain or double-quoted Oracle identifier. </summary>
        private static string CheckIdentifier(string name)
        {
            if (string.IsNullOrEmpty(name))
                throw new TalbenorDbException("Invalid identifier: " + name);

            foreach (var part in name.Split('.'))
            {
                // A quoted part must start with a double quote and contain its only other double
                // quote at the end, so a quote in the middle is rejected.
                bool quoted = part.Length >= 2 && part[0] == '"' && part.IndexOf('"', 1) == part.Length - 1;
                // A plain part starts with a letter and holds only letters, digits, _, $ or #, so
                // empty parts such as one from "a..b" fail.
                bool plain = part.Length > 0 && char.IsLetter(part[0])
                    && part.All(c => char.IsLetterOrDigit(c) || c == '_' || c == '$' || c == '#');
                if (!quoted && !plain)
                    throw new TalbenorDbException("Invalid identifier: " + name);
            }

            return name;
        }
    }
}

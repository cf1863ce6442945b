/*
 * Supplies the SQL Server SQL for the two inserts run by ConstraintResultsInsertBase.Insert, using
 * @-prefixed parameters and the table names from the base class. geometry::STGeomFromText fills
 * the geometry column by parsing the WKT text with the given SRID on the server. The polygon id is
 * bound as a Guid, so the search row and its constraint rows carry the same value.
 */
using System.Data;
using System.Data.Common;
using System.Text;

namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.Commands
{
    public class SqlServerConstraintResultsInsert : ConstraintResultsInsertBase, IConstraintResultsInsert
    {
        public SqlServerConstraintResultsInsert(DbConnection connection, string searchesTable, string constraintsTable)
            : base(connection, searchesTable, constraintsTable){ }

        protected override DbCommand BuildConstraintInsertCommand(System.Guid polygonId, string name, string idAttribute)
        {
            StringBuilder sql = new StringBuilder();

            sql.Append($"INSERT INTO {ConstraintsTable} (POLYGONID, CONSTRAINTLAYER, CONSTRAINTIDCOLUMN)");
            // The parameter names added below omit the @ that appears in this text.
            sql.Append("VALUES ( @polygonid, @constraintlayer, @constraintidcolumn);");

            DbCommand cmd = CreateCommand();

            cmd.CommandText = sql.ToString();
            cmd.CommandType = CommandType.Text;
            cmd.Parameters.Add(CreateParameter(cmd, "polygonid", polygonId, DbType.Guid));
            cmd.Parameters.Add(CreateParameter(cmd, "constraintlayer", name, DbType.String));
            cmd.Parameters.Add(CreateParameter(cmd, "constraintidcolumn", idAttribute, DbType.String));

            return cmd;
        }

        protected override DbCommand BuildSearchInsertCommand(System.Guid polygonId, System.DateTime dateOfSearch, string wkt, int srid, bool constraintsExist)
        {
            StringBuilder sql = new StringBuilder();

            sql.Append($"INSERT INTO {SearchesTable} (POLYGONID, SEARCHTIME, GEOMETRY, CONSTRAINTS) ");
            sql.Append("VALUES(" +
                " @polygonid," +
                " @dateOfSearch," +
                " geometry::STGeomFromText(@wkt, @srid)," +
                " @constraintsExist)");

            DbCommand cmd = CreateCommand();

            cmd.CommandText = sql.ToString();
            cmd.Parameters.Add(CreateParameter(cmd, "polygonid", polygonId, DbType.Guid));
            // DbType.DateTime keeps the time of day of the search as well as its date.
            cmd.Parameters.Add(CreateParameter(cmd, "dateOfSearch", dateOfSearch, DbType.DateTime));
            cmd.Parameters.Add(CreateParameter(cmd, "wkt", wkt, DbType.String));
            cmd.Parameters.Add(CreateParameter(cmd, "srid", srid, DbType.Int32));
            cmd.Parameters.Add(CreateParameter(cmd, "constraintsExist", constraintsExist, DbType.Boolean));

            return cmd;
        }
    }
}

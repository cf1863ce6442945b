/*
 * Supplies the Oracle SQL for the two inserts that ConstraintResultsInsertBase.Insert runs. It
 * uses colon-prefixed bind variables and binds every value as a parameter, while the table names
 * from the base class are placed into the text directly. SDO_GEOMETRY builds the searched geometry
 * on the server from the WKT text and SRID. The polygon id is bound as the Guid's byte array.
 */
using System.Data;
using System.Data.Common;
using System.Text;

namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.Commands
{
    public class OracleConstraintResultsInsert : ConstraintResultsInsertBase, IConstraintResultsInsert
    {
        public OracleConstraintResultsInsert(DbConnection connection, string searchesTable, string constraintsTable)
            : base(connection, searchesTable, constraintsTable) { }

        protected override DbCommand BuildConstraintInsertCommand(System.Guid polygonId, string name, string idAttribute)
        {
            StringBuilder sql = new StringBuilder();

            sql.Append($"INSERT INTO {ConstraintsTable} (POLYGONID, CONSTRAINTLAYER, CONSTRAINTIDCOLUMN) ");
            sql.Append("VALUES (:polygonid, :constraintlayer, :constraintidcolumn)");

            DbCommand cmd = CreateCommand();

            cmd.CommandText = sql.ToString();
            cmd.CommandType = CommandType.Text;
            // The Guid is sent as the 16 bytes from ToByteArray, not as the Guid value that the
            // SQL Server and PostGIS versions pass. The search row binds it the same way, so both
            // tables hold matching values.
            cmd.Parameters.Add(CreateParameter(cmd, "polygonid", polygonId.ToByteArray(), DbType.Guid));
            cmd.Parameters.Add(CreateParameter(cmd, "constraintlayer", name, DbType.String));
            cmd.Parameters.Add(CreateParameter(cmd, "constraintidcolumn", idAttribute, DbType.String));

            return cmd;
        }

        protected override DbCommand BuildSearchInsertCommand(System.Guid polygonId, System.DateTime dateOfSearch, string wkt, int srid, bool constraintsExist)
        {
            StringBuilder sql = new StringBuilder();

            sql.Append($"INSERT INTO {SearchesTable} (POLYGONID, SEARCHTIME, GEOMETRY, CONSTRAINTS) ");
            sql.Append("VALUES(" +
                " :polygonid," +
                " :dateOfSearch," +
                " SDO_GEOMETRY(:wkt, :srid)," +
                " :constraintsExist)");

            DbCommand cmd = CreateCommand();

            cmd.CommandText = sql.ToString();
            cmd.Parameters.Add(CreateParameter(cmd, "polygonid", polygonId.ToByteArray(), DbType.Guid));
            // This is bound as DbType.Date, where the other two providers use DbType.DateTime.
            cmd.Parameters.Add(CreateParameter(cmd, "dateOfSearch", dateOfSearch, DbType.Date));
            cmd.Parameters.Add(CreateParameter(cmd, "wkt", wkt, DbType.String));
            cmd.Parameters.Add(CreateParameter(cmd, "srid", srid, DbType.Int32));
            cmd.Parameters.Add(CreateParameter(cmd, "constraintsExist", constraintsExist, DbType.Boolean));

            return cmd;
        }
    }
}

/*
 * Writes one constraint search to the database. Insert stores a row for the searched polygon in
 * SearchesTable, then one row per result layer in ConstraintsTable, and keys every row with one
 * newly generated polygon id that it returns as a string. Subclasses supply only the
 * provider-specific SQL through the two Build methods, which they assemble with CreateCommand and
 * CreateParameter. Insert attaches the shared Connection and Transaction to every command, so all
 * rows of one search run in the same transaction.
 */
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Results;
using System.Data;
using System.Data.Common;


namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.Commands
{
    public abstract class ConstraintResultsInsertBase
    {
        protected abstract DbCommand BuildSearchInsertCommand(System.Guid polygonId, System.DateTime dateOfSearch, string wkt, int srid, bool constraintsExist);
        protected abstract DbCommand BuildConstraintInsertCommand(System.Guid polygonId, string name, string idAttribute);

        public DbConnection Connection { get; set; }
        public DbTransaction Transaction { get; set; }
        public string SearchesTable { get; set; }
        public string ConstraintsTable { get; set; }

        protected ConstraintResultsInsertBase(DbConnection connection, string searchesTable, string constraintsTable)
        {
            Connection = connection;
            SearchesTable = searchesTable;
            ConstraintsTable = constraintsTable;
        }

        public virtual string Insert(ConstraintSearchResults searchResults)
        {
            string wkt = searchResults.GeometryWkt;
            int srid = searchResults.Epsg;
            // Null Layers makes the lifted comparison null, which reads as false, and an empty
            // list is false too. For example, three layers give true, and three constraint rows
            // follow below.
            bool constraintsExist = searchResults.Layers?.Count > 0;
            System.Guid polygonId = GetNewPolygonId();

            // The search row is inserted first, so its polygon id is already stored before any
            // constraint row refers to it.
            DbCommand searchTableCmd = BuildSearchInsertCommand(polygonId, searchResults.SearchDateTime,
                                                        wkt, srid, constraintsExist);
            searchTableCmd.Connection = Connection;
            // A null Transaction leaves the command running outside any transaction.
            searchTableCmd.Transaction = Transaction;
            searchTableCmd.ExecuteNonQuery();

            if (searchResults.Layers != null)
                foreach (LayerAttributes layerAttributes in searchResults.Layers)
                {
                    string layerName = layerAttributes.LayerName;
                    // Only the key of the layer's identifying attribute is stored, as the id
                    // column value.
                    string idAttribute = layerAttributes.GetIdentifyingAttribute().Key;
                
                    DbCommand cmd = BuildConstraintInsertCommand(polygonId, layerName, idAttribute);
                    cmd.Connection = Connection;
                    cmd.Transaction = Transaction;
                    cmd.ExecuteNonQuery();                        
                }

            return polygonId.ToString();
        }
        
        protected virtual DbCommand CreateCommand()
        {
            DbCommand cmd = Connection.CreateCommand();
            cmd.Connection = Connection;
            return cmd;
        }

        protected virtual DbParameter CreateParameter(DbCommand command, string name, object value, DbType type)
        {
            DbParameter param = command.CreateParameter();
            param.DbType = type;
            param.Value = value;
            param.ParameterName = name;
            return param;
        }

        /// <summary>
        /// Because this is virtual, a subclass can supply a fixed id. Every row written by one
        /// Insert call shares the value returned here.
        /// </summary>
        protected virtual System.Guid GetNewPolygonId()
        {
            return System.Guid.NewGuid();
        }
    }
}

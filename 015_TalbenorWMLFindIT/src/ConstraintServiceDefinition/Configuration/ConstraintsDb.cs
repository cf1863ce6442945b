/*
 * Reads configuration rows through the query helpers inherited from
 * Talbenor.DataAccess.DbDatabase, using the connection string and provider given at construction.
 * Each Get method runs one SELECT into a DataTable and turns only the first row into a config
 * object, returning null when no row comes back. Typed reads use Field<T>, which unboxes. A column
 * whose stored type differs from T, or a null in a value-type column, therefore throws while the
 * object is being built.
 */
using System.Data;
using System.Data.Common;
using System.Web.Hosting;
using System.Configuration;

namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.Configuration
{
    public class ConstraintsDb : Talbenor.DataAccess.DbDatabase
    {
        public string ConnectionString { get; set; }
        public string Provider { get; set; }

        public ConstraintsDb(string connectionString, string provider)
        {
            ConnectionString = connectionString;
            Provider = provider;
        }

        public DbCommand GetCommand(string sql, DbConnection connection)
        {
            return GetDbCommand(sql, connection);
        }
        
        public DbDataAdapter GetDbDataAdapter(DbCommand command)
        {
            // Only the command's connection is used here, to find the provider factory. The
            // adapter is returned as the factory creates it.
            return DbProviderFactories.GetFactory(command.Connection).CreateDataAdapter();
        }

        public MapSearchConfig GetMapSearchConfiguration(string mapName)        
        {
            MapSearchConfig result = null;
            // GetDBParameterString supplies the placeholder text for the Provider, and
            // GetParameter binds the map name under the same name, so the map name is not written
            // into the SQL text.
            string sql = string.Format(
                "SELECT * FROM MapSearchConfig WHERE MapName={0}"
                , GetDBParameterString("MapName", Provider));
            DbParameter[] params_ = new DbParameter[]
            {
                GetParameter("MapName", mapName, Provider)
            };

            DataTable resultsTable = new DataTable();

            RunQuery(ConnectionString, sql, params_, resultsTable, Provider);

            // If several rows share the map name, only the first row returned is used.
            if (resultsTable.Rows.Count > 0)
            {
                var dr = resultsTable.Rows[0];
                result = new MapSearchConfig
                {
                    MapName = dr.Field<string>("MapName")
                    , GeognosisUrl = dr.Field<string>("GeognosisUrl")
                    , ConstraintsSwdPath = dr.Field<string>("ConstraintsSwdPath")
                    , TableTemplateFile = dr.Field<string>("TableTemplateFile")
                    , FrontTemplateFile = dr.Field<string>("FrontTemplateFile")
                    , BackTemplateFile = dr.Field<string>("BackTemplateFile")
                    , RowHeightCoefficient = dr.Field<double>("RowHeightCoefficient")
                    , PageHeight = dr.Field<int>("PageHeight")
                    , SaveToDB = dr.Field<bool>("SaveToDB")
                    , ShowAttributesDialog = dr.Field<bool>("ShowAttributesDialog")
                    , ReturnFirstAttributeOnly = dr.Field<bool>("ReturnFirstAttributeOnly")
                    , TimeoutMilliseconds = dr.Field<int>("TimeoutMilliseconds")
                };
            }

            return result;
        }
        
        
        public ConstraintServiceConfig GetConstraintServiceConfig()
        {
            ConstraintServiceConfig result = null;
            // There is no WHERE clause. If the table has several rows, only the first one the
            // database returns is read.
            string sql = "SELECT * FROM ServiceConfig";            

            DataTable resultsTable = new DataTable();

            RunQuery(ConnectionString, sql, null, resultsTable, Provider);

            if (resultsTable.Rows.Count > 0)
            {
                var dr = resultsTable.Rows[0];
                result = new ConstraintServiceConfig
                {
                    ConnectionStringId = dr.Field<long>("ConnectionStringId")
                    , SearchesTable = dr.Field<string>("SearchesTable")
                    , ConstraintsTable = dr.Field<string>("ConstraintsTable")
                    , ConstraintSearchEnabledProperty = dr.Field<string>("ConstraintSearchEnabledProperty")
                    , MasterMapProperty = dr.Field<string>("MasterMapPropertyToDisplay")
                    , MinimumSearchResolution = dr.Field<double>("MinimumSearchResolution")
                    , GeognoSisPingInterval = dr.Field<int>("GeognosisPingInterval")
                };
            }

            return result;
        }
    }                   
}

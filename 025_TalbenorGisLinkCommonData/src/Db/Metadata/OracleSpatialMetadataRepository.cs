/*
 * Reads and edits Oracle Spatial geometry metadata in USER_SDO_GEOM_METADATA, with one
 * SpatialTableMetadata per pair of table and geometry column. The listing queries return only
 * names, with an OracleSpatialMetadataCalculator attached and no extents. GetById runs an
 * aggregating query that also fills in the SRID, tolerance and X/Y bounds. Update rewrites DIMINFO
 * and then SRID as two separate commands, and removal deletes the metadata row. Lookups, updates
 * and deletes upper-case both the bound values and the stored names, so names match regardless of
 * case. All commands run through the ConnectionInfoDbDatabase given to the constructor.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Globalization;
using System.Linq;
using System.Text;
using Talbenor.DataAccess;
using Talbenor.GisLink.Common.Data.Db.Repository;
using Talbenor.GisLink.Common.Utility.Geo;

namespace Talbenor.GisLink.Common.Data.Db.Metadata
{
    public class OracleSpatialMetadataRepository : IRepository<SpatialTableMetadata>
    {
        //Column Name properties, resultset column names.
        private string                          m_tableParam;
        /// <summary>
        /// The *Param fields name bind parameters. The same names go both into placeholders built
        /// by GetDBParameterString and into GetParameter, so each placeholder meets its value. The
        /// *Column fields are result-set aliases that the row readers look up by name.
        /// </summary>
        private string                          m_geomParam                 = "MY_GEOMETRY_COLUMN";
        private string                          m_sridParam                 = "MY_SRID";    
        private string                          m_tableColumn               = "TABLENAME";
        private string                          m_geomColumn                = "GEOMETRYCOL";
        private string                          m_sridColumn                = "SRID";
        private string                          m_toleranceColumn           = "TOLERANCE";
        private string                          m_lowerXColumn              = "LOWERX";
        private string                          m_upperXColumn              = "UPPERX";
        private string                          m_lowerYColumn              = "LOWERY";
        private string                          m_upperYColumn              = "UPPERY";

        //Properties
        private ConnectionInfoDbDatabase db { get; set; }

        //Constructs, Destructs, Copies.
        public OracleSpatialMetadataRepository( ConnectionInfoDbDatabase db )
        {
            // m_tableParam has no initializer and gets its value only here; the remaining fields
            // receive the same values as their initializers.
            this.db                              = db;
            m_tableParam                         = "MY_SPATIAL_TABLE";
            m_geomParam                          =  "MY_GEOMETRY_COLUMN";
            m_sridParam                          =  "MY_SRID";    
            m_tableColumn                        = "TABLENAME";
            m_geomColumn                         = "GEOMETRYCOL";
            m_sridColumn                         = "SRID";
            m_toleranceColumn                    = "TOLERANCE";
            m_lowerXColumn                       = "LOWERX";
            m_upperXColumn                       = "UPPERX";
            m_lowerYColumn                       = "LOWERY";
            m_upperYColumn                       = "UPPERY";
        }

        //Business Logic
        public List<SpatialTableMetadata> GetAll()
        {
            // GetAll passes no item count, so the listing query has no rownum limit.
            string sql = GetSQLSpatialTablesCollection();
            //Get the datatable
            DataTable dataTable = new DataTableFillExecutor(
                                                            db.GetDbCommand( sql ), 
                                                            db.GetDbExceptionInterpreter(),
                                                            db.GetDbDataAdapter(),
                                                            new DataTable()
                                                            ).Execute();
            //Convert the datatable to a List
            return dataTableToSpatialMetadataCollection(dataTable);
        }

        /// <summary>
        /// Each row becomes a name-only item whose Cache is Unpopulated. An empty result gives an
        /// empty list.
        /// </summary>
        private List<SpatialTableMetadata> dataTableToSpatialMetadataCollection( DataTable dataTable )
        {
            var recordset = new List<SpatialTableMetadata>();

            //For each row in the result set, 
            foreach ( DataRow row in dataTable.Rows )
            {
                var stm = dataRowToEmptySpatialMetadata( row );

                //Add the item to the collection.
                recordset.Add( stm );
            }
            
            //Return the collection.
            return recordset;
        }

        /// <summary>
        /// Performs the same per-row conversion as the list version but fills an array sized to the
        /// row count, which GetFirstN returns.
        /// </summary>
        private SpatialTableMetadata[] dataTableToMetadataArray( DataTable dataTable )
        {
            var collection  = new SpatialTableMetadata[dataTable.Rows.Count];

            for ( int i = 0; i < dataTable.Rows.Count; i++ )
            {
                collection[i] = dataRowToEmptySpatialMetadata( dataTable.Rows[i] );
            }

            return collection;
        }

        /// <summary>
        /// Uses the two-argument constructor, so SRID, tolerance and extents stay unset and Cache
        /// is Unpopulated. Only the TABLENAME and GEOMETRYCOL aliases are read.
        /// </summary>
        private SpatialTableMetadata dataRowToEmptySpatialMetadata( DataRow row )
        {
            var metadata                = new SpatialTableMetadata(
                                                                    row[m_tableColumn].ToString(),
                                                                    row[m_geomColumn].ToString()
                                                                    );
                                          metadata.Calculator       = new OracleSpatialMetadataCalculator(metadata.TableName, metadata.GeometryColumn);
            return metadata;
        }


        /// <summary>
        /// Requires the SRID, TOLERANCE and four bound aliases that GetSQLFullMetadata produces.
        /// The listing query lacks them, so this only suits GetById results. Populate then marks
        /// Cache as Valid.
        /// </summary>
        private SpatialTableMetadata dataRowToPopulatedSpatialMetadata( DataRow row )
        {
            var metadata                = new SpatialTableMetadata(
                                                                    row[m_tableColumn].ToString(),
                                                                    row[m_geomColumn].ToString()
                                                                    );
                                          metadata.Calculator       = new OracleSpatialMetadataCalculator( metadata.TableName, metadata.GeometryColumn );
            // The SRID is read as a string to match the string-typed SpatialTableMetadata.SRID.
            var srid                    = row.GetByColumnName< string >( m_sridColumn );
            var tolerance               = row.GetByColumnName< double >( m_toleranceColumn );
            var spatial_extents         = SpatialExtentsFactory.Instantiate( row, m_lowerXColumn, m_lowerYColumn, m_upperXColumn, m_upperYColumn );

            //Populate the class with the db values.
            metadata.Populate( spatial_extents, srid, tolerance );

            //Return the instantiated class.
            return metadata;
        }


        /// <summary>
        /// Builds the listing query. For example, numberOfItems = 5 appends " WHERE rownum &lt; 6",
        /// which allows at most five rows. A count of 0 or less adds no limit.
        /// </summary>
        private string GetSQLSpatialTablesCollection( int numberOfItems = 0 )
        {
            //Oracle Spatial Table Metadata Collection retrieve command.
            var commandText = new StringBuilder();

            commandText.AppendFormat
                (
                    "SELECT m.table_name {0}, ",
                    m_tableColumn
                );
            commandText.AppendFormat
                (
                    "m.column_name {0} ",
                    m_geomColumn                                                    //0
                );
            commandText.Append
                (
                    "FROM user_sdo_geom_metadata m"
                );

            if ( numberOfItems > 0 )
            {
                // Oracle numbers rows from 1, so the condition "rownum < count + 1" admits at most
                // count rows.
                int items_plus_one = numberOfItems + 1;
                commandText.AppendFormat(" WHERE rownum < {0}", items_plus_one.ToString());//0
            }

            commandText.Append
                (
                    " ORDER BY m.table_name ASC"
                );

            //Return the string.
            return commandText.ToString();
        }

        /// <summary>
        /// The id must have the form "table,column", or IdToArray throws ArgumentException. If no
        /// metadata row matches, reading Rows[0] throws IndexOutOfRangeException.
        /// </summary>
        public SpatialTableMetadata GetById( string id )
        {
            //Split the ID into its constituent parts.
            var id_pair     = SpatialTableMetadata.IdToArray( id );
            var tablename   = id_pair[0];//example value REALTIME.DBO.ROUTELINEVERTEX
            var geom_col    = id_pair[1];//example value GEOM_XYZ

            // The full-metadata query filters on the two bound parameters created next, which
            // share its placeholder names.
            var command       = GetSQLFullMetadata();
            var parameters    = GetTableAndGeomColumnNameParameters( tablename, geom_col );
            DataTable dataTable = new DataTableFillExecutor(
                                                            db.GetDbCommand( command, parameters ), 
                                                            db.GetDbExceptionInterpreter(),
                                                            db.GetDbDataAdapter(), 
                                                            new DataTable()
                                                            ).Execute();


            //Not returning more than one instance of DataRow on desktop version Oracle Spatial.  Chances are you don't have the correct Oracle DLLs.
            return dataRowToPopulatedSpatialMetadata( dataTable.Rows[0] );
        }

        /// <summary>
        /// The values are upper-cased to line up with the UPPER() applied to the stored names, so
        /// "roads" finds a row stored as "ROADS".
        /// </summary>
        private DbParameter[] GetTableAndGeomColumnNameParameters( string tableName, string geomColumnName )
        {
            return new []    
                    {
                        db.GetParameter(m_tableParam,       tableName.ToUpper(),        db.Provider ),
                        db.GetParameter(m_geomParam,        geomColumnName.ToUpper(),   db.Provider )
                    };
        }

        /// <summary>
        /// Produces one aggregated row per table and column. TABLE(usgm.DIMINFO) turns the
        /// dimension array into one row per dimension. DECODE keeps a bound only on the X or Y row
        /// and yields null on the others, and MIN and MAX skip those nulls. For example, an X
        /// element of -180 to 180 and a Y element of -90 to 90 give LOWERX -180, UPPERX 180, LOWERY
        /// -90 and UPPERY 90. Tolerance is the largest of the per-dimension values.
        /// </summary>
        private string GetSQLFullMetadata()
        {
            //Oracle Spatial Raw SQL Command
            var commandText = new StringBuilder();

            commandText.AppendFormat
                (
                    "SELECT usgm.TABLE_NAME {0}, ", m_tableColumn
                );//0
            commandText.AppendFormat
                (
                    "usgm.COLUMN_NAME {0}, ", m_geomColumn
                    );//1
            commandText.AppendFormat
                (
                    "usgm.SRID {0}, ", m_sridColumn
                );//2
            commandText.AppendFormat
                (
                    "MAX(DIM.SDO_TOLERANCE) {0}, ", m_toleranceColumn
                );//3
            commandText.AppendFormat
                (
                    "MIN(DECODE(DIM.SDO_DIMNAME, 'X', DIM.SDO_LB)) {0}, ", m_lowerXColumn
                );//4
            commandText.AppendFormat
                (
                    "MAX(DECODE(DIM.SDO_DIMNAME, 'X', DIM.SDO_UB)) {0}, ", m_upperXColumn
                );//5
            commandText.AppendFormat
                (
                    "MIN(DECODE(DIM.SDO_DIMNAME, 'Y', DIM.SDO_LB)) {0}, ", m_lowerYColumn
                    );//6
            commandText.AppendFormat
                (
                    "MAX(DECODE(DIM.SDO_DIMNAME, 'Y', DIM.SDO_UB)) {0} ", m_upperYColumn
                    );//7
            commandText.Append
                (
                    "FROM USER_SDO_GEOM_METADATA usgm, "
                );
            commandText.Append
                (
                    "TABLE(usgm.DIMINFO) dim "
                );
            // These placeholders must use the same names as the parameters from
            // GetTableAndGeomColumnNameParameters, which supply the values.
            commandText.AppendFormat
                (
                    "WHERE UPPER(usgm.TABLE_NAME) = {0} AND UPPER(usgm.column_name) = {1} ", //8, 9
                    db.GetDBParameterString( m_tableParam, db.Provider ), 
                    db.GetDBParameterString( m_geomParam, db.Provider )
                );
            // The GROUP BY collapses the per-dimension rows into one row per table, column and
            // SRID.
            commandText.Append
                (
                    "GROUP BY usgm.TABLE_NAME, usgm.COLUMN_NAME, usgm.SRID"
                );

            //Return the command text.
            return commandText.ToString();
        }

        #region .. Write Access Not Implemented ..
        /// <summary>
        /// Insert throws NotSupportedException, while Remove, RemoveById and Update do write to the
        /// metadata view.
        /// </summary>
        public void Insert( SpatialTableMetadata createdItem )
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Returns false when no metadata row matched the item's table and column names.
        /// </summary>
        public bool Remove( SpatialTableMetadata removeItem )
        {
            //Get the Table name and Column Name from the remove item.
            string tablename    = removeItem.TableName;
            string geom         = removeItem.GeometryColumn;
            bool   rowsaffected = RemoveByTableAndColumn( tablename, geom );

            return rowsaffected;
        }

        /// <summary>
        /// The id uses the same "table,column" form as GetById, and a malformed id throws
        /// ArgumentException before anything is deleted.
        /// </summary>
        public bool RemoveById( string id )
        {
            //Split the ID into its constituent parts.
            var id_pair         = SpatialTableMetadata.IdToArray( id );
            var tablename       = id_pair[0];//example value REALTIME.DBO.ROUTELINEVERTEX
            var geom            = id_pair[1];//example value GEOM_XYZ
            bool   rowsaffected = RemoveByTableAndColumn( tablename, geom );

            return rowsaffected;
        }

        /// <summary>
        /// The affected-row count is reduced to a bool: any deleted row gives true, and none gives
        /// false.
        /// </summary>
        private bool RemoveByTableAndColumn( string tableName, string geomColumn )
        {
            string          command         = GetSQLRemove( m_tableParam, m_geomParam );
            IEnumerable<DbParameter> parameters = GetTableAndGeomColumnNameParameters( tableName, geomColumn );
            var             rowsaffected    = new NonQueryExecutor( 
                                                                    db.GetDbCommand( command, parameters ),
                                                                    db.GetDbExceptionInterpreter()
                                                                    ).Execute();
            return rowsaffected > 0;
        }

        /// <summary>
        /// The arguments are parameter names, not values. Callers pass m_tableParam and m_geomParam
        /// so the placeholders match the DbParameters built for them.
        /// </summary>
        private string GetSQLRemove( string tableParam, string geometryColumnParam )
        {
            var commandText = new StringBuilder();
            commandText.AppendFormat
                (
                    "DELETE FROM USER_SDO_GEOM_METADATA WHERE UPPER(TABLE_NAME) = {0} AND UPPER(COLUMN_NAME) = {1}",
                    db.GetDBParameterString( tableParam,        db.Provider ),
                    db.GetDBParameterString( geometryColumnParam, db.Provider )
                );
            return commandText.ToString();
        }

        /// <summary>
        /// Writes DIMINFO first and SRID second, each as its own command. If the first command
        /// throws, the SRID update is not attempted.
        /// </summary>
        public void Update( SpatialTableMetadata updateItem )
        {
            SetOracleDimInfo (updateItem);
            SetOracleSrid    (updateItem);
        }

        /// <summary>
        /// These parameter values are upper-cased, like the ones used for lookup and removal.
        /// </summary>
        private void SetOracleSrid( SpatialTableMetadata updateItem )
        {
            //Retrieve the SQL command
            StringBuilder SQLCommand    = new StringBuilder();

            //Append the SQL command set function.
            SQLCommand.Append
                (
                    "UPDATE USER_SDO_GEOM_METADATA "
                );
            // The new SRID is sent as a bind parameter, unlike the DIMINFO bounds and tolerance,
            // which are written into the SQL text.
            SQLCommand.AppendFormat
                (
                    "SET SRID = {0} ", 
                    db.GetDBParameterString(m_sridParam, db.Provider)
                );
            SQLCommand.AppendFormat
                (
                    "WHERE UPPER(table_name) = {0} AND UPPER(column_name) = {1}",
                    db.GetDBParameterString( m_tableParam, db.Provider ), 
                    db.GetDBParameterString( m_geomParam, db.Provider )
                );

            //Build the Parameters
            DbParameter[] parameters    = new DbParameter[]
                                          {
                                              db.GetParameter(m_sridParam,   updateItem.SRID,                db.Provider),
                                              db.GetParameter(m_tableParam,  updateItem.TableName.ToUpper(), db.Provider),
                                              db.GetParameter(m_geomParam,   updateItem.GeometryColumn.ToUpper(), db.Provider)
                                          };

            //Execute
            NonQueryExecutor executor   = new NonQueryExecutor(
                                                                db.GetDbCommand( SQLCommand.ToString(), parameters ),
                                                                db.GetDbExceptionInterpreter()
                                                              );
            // The affected-row count is not checked, so a name pair with no matching row leaves
            // the metadata unchanged.
            executor.Execute();
        }

        /// <summary>
        /// Requires Extents to be set, because GetSQLSetDimInfo reads its four bounds. When
        /// Tolerance is null, the stored tolerance is read through GetToleranceFromGeometry before
        /// the new DIMINFO is written. The same tolerance is used for both the X and Y elements.
        /// </summary>
        private void SetOracleDimInfo( SpatialTableMetadata updateItem )
        {
            //Assigned Variables
            double          tolerance;
            string          SQLCommand;
            DbParameter[]   parametersCollection;

            //Assign the method variables.
            tolerance               = updateItem.Tolerance ?? GetToleranceFromGeometry(updateItem.TableName, updateItem.GeometryColumn);
            // The bounds and tolerance are placed in the command text; only the table and column
            // names are bound as parameters.
            SQLCommand              = GetSQLSetDimInfo(updateItem.Extents, tolerance);
            parametersCollection    = new DbParameter[]
                                          {
                                              db.GetParameter(m_tableParam,      updateItem.TableName.ToUpper(),     db.Provider ),
                                              db.GetParameter(m_geomParam,      updateItem.GeometryColumn.ToUpper(), db.Provider ),
                                          };

            //Execute
            NonQueryExecutor        sqlCommand = new NonQueryExecutor(
                                                                        db.GetDbCommand( SQLCommand, parametersCollection ),
                                                                        db.GetDbExceptionInterpreter()
                                                                       );
            sqlCommand.Execute();
        }

        /// <summary>
        /// Numbers are formatted with the invariant culture, so 12.5 is written as "12.5" even
        /// under a culture that uses a decimal comma, which would otherwise split the value inside
        /// the SQL. For example, X bounds 0 to 1000, Y bounds 0 to 500 and tolerance 0.005 give
        /// SDO_DIM_ELEMENT('X', 0, 1000, 0.005) and SDO_DIM_ELEMENT('Y', 0, 500, 0.005) inside
        /// SDO_DIM_ARRAY.
        /// </summary>
        private string GetSQLSetDimInfo( SpatialExtents extents, double tolerance )
        {
            var commandText = new StringBuilder();
            commandText.Append
                (
                    "UPDATE USER_SDO_GEOM_METADATA "
                );
            commandText.Append
                (
                    "SET DIMINFO = MDSYS.SDO_DIM_ARRAY( "
                );
            commandText.AppendFormat
                (
                    CultureInfo.InvariantCulture,
                    "MDSYS.SDO_DIM_ELEMENT('X', {0}, {1}, {2}),",
                    extents.LowerX,
                    extents.UpperX,
                    tolerance
                );
            commandText.AppendFormat
                (
                    CultureInfo.InvariantCulture,
                    "MDSYS.SDO_DIM_ELEMENT('Y', {0}, {1}, {2}))",
                    extents.LowerY,     //Lower Y of new extent.
                    extents.UpperY,     //Upper Y of new extent.
                    tolerance           //Tolerance
                );
            commandText.AppendFormat
                (
                    "WHERE UPPER(table_name) = {0} AND UPPER(column_name) = {1}",
                    db.GetDBParameterString( m_tableParam,  db.Provider ),
                    db.GetDBParameterString(m_geomParam,    db.Provider )
                );
            return commandText.ToString();
        }

        /// <summary>
        /// Looks up the stored SDO_TOLERANCE by upper-cased table and column name, the same
        /// matching the other commands use. ScalarExecutor turns the query result into the returned
        /// double.
        /// </summary>
        public double GetToleranceFromGeometry( string tableName, string geometryColumn, double tolerance = 0.0005 )
        {
            string          commandText;
            DbParameter[]   parameters;

            //Retrieve the SQL Command text.
            commandText     = GetSQLToleranceFromGeom();
            parameters      = new DbParameter[]
                              {
                                  db.GetParameter( m_tableParam, tableName.ToUpper(),     db.Provider ),
                                  db.GetParameter( m_geomParam,  geometryColumn.ToUpper(),db.Provider )
                              };

            //Return the scalar output of the query.
            return new ScalarExecutor<double>( 
                                                db.GetDbCommand( commandText, parameters ),
                                                db.GetDbExceptionInterpreter()
                                             ).Execute();
        }

        /// <summary>
        /// TABLE(USGM.DIMINFO) expands the dimension array, so this query yields one TOLERANCE row
        /// per stored dimension rather than one per table.
        /// </summary>
        private string GetSQLToleranceFromGeom()
        {
            var commandText = new StringBuilder();
            commandText.Append
                (
                    "SELECT DIM.SDO_TOLERANCE TOLERANCE "
                );
            commandText.Append
                (
                    "FROM USER_SDO_GEOM_METADATA USGM, "
                );
            commandText.Append
                (
                    "TABLE(USGM.DIMINFO) DIM "
                );
            commandText.AppendFormat
                (
                    "WHERE UPPER(USGM.table_name) = {0} AND UPPER(USGM.column_name) = {1} ",
                    db.GetDBParameterString( m_tableParam, db.Provider),
                    db.GetDBParameterString( m_geomParam, db.Provider )
                );

            //Return the command text.
            return commandText.ToString();
        }

        #region IRepository inherited methods

        /// <summary>
        /// Uses the same rownum limit as the listing query and returns name-only items as an array,
        /// with Cache Unpopulated.
        /// </summary>
        public SpatialTableMetadata[] GetFirstN( int numberOfItems )
        {
            string sql = GetSQLSpatialTablesCollection( numberOfItems );
            //Get the datatable
            DataTable dataTable = new DataTableFillExecutor(db.GetDbCommand( sql ), 
                                                            db.GetDbExceptionInterpreter(),
                                                            db.GetDbDataAdapter(),
                                                            new DataTable())  
                                                            .Execute();
            //Convert the datatable to a List
            return dataTableToMetadataArray( dataTable );
        }

        #endregion


        #endregion
    }
}

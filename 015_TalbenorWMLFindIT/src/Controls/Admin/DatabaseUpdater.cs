/*
 * Writes FindIT admin settings to two database tables. One table holds a row of map search
 * settings per map name, and the other holds the constraint service settings. Table and column
 * names are read from app settings when the object is built, and every query builder splices them
 * into its SQL text. Each Update method calls HasRow to choose between an UPDATE and an INSERT,
 * builds that SQL with provider-specific placeholders, pairs it with a parameter list that uses
 * the same names, and runs it through the inherited RunQuery. Database failures are logged and
 * rethrown wrapped in a general exception.
 */
namespace Talbenor.WML.FindIT.Controls.Admin
{
    using System;
    using System.Collections.Generic;
    using System.Configuration;
    using System.Data.Common;

    using Talbenor.DataAccess;
    using Talbenor.Util;
    using Talbenor.Web.UI.Common.Util;
    using Talbenor.WML.FindIT.ConstraintServiceDefinition.Configuration;

    /// <summary>
    /// Holds all configured identifiers as plain strings. ConnectionString and Provider are passed
    /// to every inherited call, so changing them after construction affects later queries but
    /// leaves the names already read unchanged.
    /// </summary>
    internal class DatabaseUpdater : DbDatabase
    {
        /// <summary>
        /// Name of the per-map settings table, MapSearchConfig by default. The fields through
        /// m_returnFirstAttributeOnly are its column names. m_mapName is also the column HasRow and
        /// the UPDATE's WHERE clause filter on.
        /// </summary>
        private string m_mapSearchConfig_TableName;
        private string m_mapName;
        private string m_geognosisUrl;
        private string m_constraintsSwdPath;
        private string m_timeoutMilliseconds;
        private string m_tableTemplateFile;

        private string m_frontTemplateFile;
        private string m_backTemplateFile;
        private string m_rowHeightCoefficient;
        private string m_pageHeight;
        private string m_saveToDB;
        private string m_showAttributesDialogCheckbox;
        private string m_returnFirstAttributeOnly;

        /// <summary>
        /// Name of the service settings table, ServiceConfig by default. The fields after it are
        /// that table's column names.
        /// </summary>
        private string m_serviceConfig_TableName;
        private string m_connectionStringId;
        private string m_searchesTable;
        private string m_constraintsTable;
        private string m_constraintSearchEnabledProperty;
        /// <summary>
        /// This column is filled from the parameter named MasterMapProperty, not from a parameter
        /// that matches this field's name.
        /// </summary>
        private string m_masterMapPropertyToDisplay;
        private string m_minimumSearchResolution;
        private string m_geognosisPingInterval;

        public string ConnectionString { get; set; }

        public string Provider { get; set; }

        /// <summary>
        /// Reads every name at once, so the query builders can be called on any instance straight
        /// after construction.
        /// </summary>
        public DatabaseUpdater(string connectionString, string provider)
        {
            this.ConnectionString = connectionString;
            this.Provider = provider;
            this.PopulateProperties();
        }

        /// <summary>
        /// Gets the names of the fields from the config file
        /// </summary>
        public void PopulateProperties()
        {
            // A default is used only when the key is missing, because AppSettings then returns
            // null. A key that is present but empty is kept, and it puts an empty identifier into
            // the SQL text. Example: with no FindITAdmin_MapSearchConfig_TableName key, the table
            // name becomes MapSearchConfig.
            this.m_mapSearchConfig_TableName = ConfigurationManager.AppSettings["FindITAdmin_MapSearchConfig_TableName"] != null ? ConfigurationManager.AppSettings["FindITAdmin_MapSearchConfig_TableName"] : "MapSearchConfig";
            this.m_mapName = ConfigurationManager.AppSettings["FindITAdmin_MapSearchConfigTable_MapName"] != null ? ConfigurationManager.AppSettings["FindITAdmin_MapSearchConfigTable_MapName"] : "MapName";
            this.m_geognosisUrl = ConfigurationManager.AppSettings["FindITAdmin_MapSearchConfigTable_GeognosisUrl"] != null ? ConfigurationManager.AppSettings["FindITAdmin_MapSearchConfigTable_GeognosisUrl"] : "GeognosisUrl";
            this.m_constraintsSwdPath = ConfigurationManager.AppSettings["FindITAdmin_MapSearchConfigTable_ConstraintsSwdPath"] != null ? ConfigurationManager.AppSettings["FindITAdmin_MapSearchConfigTable_ConstraintsSwdPath"] : "ConstraintsSwdPath";
            this.m_timeoutMilliseconds = ConfigurationManager.AppSettings["FindITAdmin_MapSearchConfigTable_TimeoutMilliseconds"] != null ? ConfigurationManager.AppSettings["FindITAdmin_MapSearchConfigTable_TimeoutMilliseconds"] : "TimeoutMilliseconds";
            this.m_tableTemplateFile = ConfigurationManager.AppSettings["FindITAdmin_MapSearchConfigTable_TableTemplateFile"] != null ? ConfigurationManager.AppSettings["FindITAdmin_MapSearchConfigTable_TableTemplateFile"] : "TableTemplateFile";
            this.m_frontTemplateFile = ConfigurationManager.AppSettings["FindITAdmin_MapSearchConfigTable_FrontTemplateFile"] != null ? ConfigurationManager.AppSettings["FindITAdmin_MapSearchConfigTable_FrontTemplateFile"] : "FrontTemplateFile";
            this.m_backTemplateFile = ConfigurationManager.AppSettings["FindITAdmin_MapSearchConfigTable_BackTemplateFile"] != null ? ConfigurationManager.AppSettings["FindITAdmin_MapSearchConfigTable_BackTemplateFile"] : "BackTemplateFile";
            this.m_rowHeightCoefficient = ConfigurationManager.AppSettings["FindITAdmin_MapSearchConfigTable_RowHeightCoefficient"] != null ? ConfigurationManager.AppSettings["FindITAdmin_MapSearchConfigTable_RowHeightCoefficient"] : "RowHeightCoefficient";
            this.m_pageHeight = ConfigurationManager.AppSettings["FindITAdmin_MapSearchConfigTable_PageHeight"] != null ? ConfigurationManager.AppSettings["FindITAdmin_MapSearchConfigTable_PageHeight"] : "PageHeight";
            this.m_saveToDB = ConfigurationManager.AppSettings["FindITAdmin_MapSearchConfigTable_SaveToDB"] != null ? ConfigurationManager.AppSettings["FindITAdmin_MapSearchConfigTable_SaveToDB"] : "SaveToDB";
            // The key and the default both say ShowAttributesDialog, while the field name adds
            // Checkbox.
            this.m_showAttributesDialogCheckbox = ConfigurationManager.AppSettings["FindITAdmin_MapSearchConfigTable_ShowAttributesDialog"] != null ? ConfigurationManager.AppSettings["FindITAdmin_MapSearchConfigTable_ShowAttributesDialog"] : "ShowAttributesDialog";
            this.m_returnFirstAttributeOnly = ConfigurationManager.AppSettings["FindITAdmin_MapSearchConfigTable_ReturnFirstAttributeOnly"] != null ? ConfigurationManager.AppSettings["FindITAdmin_MapSearchConfigTable_ReturnFirstAttributeOnly"] : "ReturnFirstAttributeOnly";
            // Settings for the service table start here. Its column keys use the
            // FindITAdmin_ServiceConfigTable_ prefix.
            this.m_serviceConfig_TableName = ConfigurationManager.AppSettings["FindITAdmin_ServiceConfig_TableName"] != null ? ConfigurationManager.AppSettings["FindITAdmin_ServiceConfig_TableName"] : "ServiceConfig";
            this.m_connectionStringId = ConfigurationManager.AppSettings["FindITAdmin_ServiceConfigTable_ConnectionStringId"] != null ? ConfigurationManager.AppSettings["FindITAdmin_ServiceConfigTable_ConnectionStringId"] : "ConnectionStringId";
            this.m_searchesTable = ConfigurationManager.AppSettings["FindITAdmin_ServiceConfigTable_SearchesTable"] != null ? ConfigurationManager.AppSettings["FindITAdmin_ServiceConfigTable_SearchesTable"] : "SearchesTable";
            this.m_constraintsTable = ConfigurationManager.AppSettings["FindITAdmin_ServiceConfigTable_ConstraintsTable"] != null ? ConfigurationManager.AppSettings["FindITAdmin_ServiceConfigTable_ConstraintsTable"] : "ConstraintsTable";
            this.m_constraintSearchEnabledProperty = ConfigurationManager.AppSettings["FindITAdmin_ServiceConfigTable_ConstraintSearchEnabledProperty"] != null ? ConfigurationManager.AppSettings["FindITAdmin_ServiceConfigTable_ConstraintSearchEnabledProperty"] : "ConstraintSearchEnabledProperty";
            this.m_masterMapPropertyToDisplay = ConfigurationManager.AppSettings["FindITAdmin_ServiceConfigTable_MasterMapPropertyToDisplay"] != null ? ConfigurationManager.AppSettings["FindITAdmin_ServiceConfigTable_MasterMapPropertyToDisplay"] : "MasterMapPropertyToDisplay";
            this.m_minimumSearchResolution = ConfigurationManager.AppSettings["FindITAdmin_ServiceConfigTable_MinimumSearchResolution"] != null ? ConfigurationManager.AppSettings["FindITAdmin_ServiceConfigTable_MinimumSearchResolution"] : "MinimumSearchResolution";
            this.m_geognosisPingInterval = ConfigurationManager.AppSettings["FindITAdmin_ServiceConfigTable_GeognosisPingInterval"] != null ? ConfigurationManager.AppSettings["FindITAdmin_ServiceConfigTable_GeognosisPingInterval"] : "GeognosisPingInterval";
        }

        /// <summary>
        /// Updates the database with details from the map search config
        /// </summary>
        public int UpdateMapSearchConfig(MapSearchConfig mapSearchConfig)
        {
            int rowCount;

            // Looks the map up by MapName first. An existing map is overwritten in place and a new
            // map name gets a new row. The check and the write are separate queries, so the choice
            // reflects the table as it stood at the HasRow call.
            string sqlString = this.HasRow(this.m_mapSearchConfig_TableName, mapSearchConfig.MapName)
                                 ? this.GetMapSearchConfigUPDATEQuery()
                                 : this.GetMapSearchConfigINSERTQuery();

            // The same twelve parameters serve both query shapes. The INSERT uses all of them as
            // values, while the UPDATE uses MapName only in its WHERE clause.
            List<DbParameter> dbParams = this.GetMapSearchConfigParams(mapSearchConfig);

            try
            {
                // RunQuery fills rowCount, which is returned unchanged to the caller.
                RunQuery(
                    this.ConnectionString,
                    sqlString,
                    dbParams.ToArray(),
                    out rowCount,
                    this.Provider);
            }
            catch (Exception ex)
            {
                // Logs through ErrorReporter to the folder from Utilities.GetErrorLogFolder. It
                // then rethrows with the original exception as the inner one, so the cause stays
                // with the new exception.
                ErrorReporter.WriteError("TalbenorRoleProvider Initialize", ex, Utilities.GetErrorLogFolder());
                throw new Exception("Cannot execute database query.", ex);
            }

            return rowCount;
        }

        /// <summary>
        /// Gets the database parameters for the map search config
        /// </summary>
        public List<DbParameter> GetMapSearchConfigParams(MapSearchConfig mapSearchConfig)
        {
            // These parameter names are fixed and do not follow the configurable column names.
            // They must stay equal to the names the query builders pass to GetDBParameterString,
            // or a placeholder would have no value bound to it.
            List<DbParameter> dbParams = new List<DbParameter>();

            dbParams.Add(this.GetParameter("MapName", mapSearchConfig.MapName, this.Provider));
            dbParams.Add(this.GetParameter("GeognosisUrl", mapSearchConfig.GeognosisUrl, this.Provider));
            dbParams.Add(this.GetParameter("ConstraintsSwdPath", mapSearchConfig.ConstraintsSwdPath, this.Provider));
            dbParams.Add(this.GetParameter("TimeoutMilliseconds", mapSearchConfig.TimeoutMilliseconds, this.Provider));
            dbParams.Add(this.GetParameter("TableTemplateFile", mapSearchConfig.TableTemplateFile, this.Provider));
            dbParams.Add(this.GetParameter("FrontTemplateFile", mapSearchConfig.FrontTemplateFile, this.Provider));
            dbParams.Add(this.GetParameter("BackTemplateFile", mapSearchConfig.BackTemplateFile, this.Provider));
            dbParams.Add(this.GetParameter("RowHeightCoefficient", mapSearchConfig.RowHeightCoefficient, this.Provider));
            dbParams.Add(this.GetParameter("PageHeight", mapSearchConfig.PageHeight, this.Provider));
            dbParams.Add(this.GetParameter("SaveToDB", mapSearchConfig.SaveToDB, this.Provider));
            dbParams.Add(this.GetParameter("ShowAttributesDialog", mapSearchConfig.ShowAttributesDialog, this.Provider));
            dbParams.Add(this.GetParameter("ReturnFirstAttributeOnly", mapSearchConfig.ReturnFirstAttributeOnly, this.Provider));

            return dbParams;
        }

        /// <summary>
        /// Gets the insert query for the MapSearchConfig table
        /// </summary>
        public string GetMapSearchConfigINSERTQuery()
        {
            // Lists the configured columns in the same order as the VALUES placeholders below.
            // With default settings this reads INSERT INTO MapSearchConfig (MapName, GeognosisUrl,
            // ..., ReturnFirstAttributeOnly), ending in a space.
            string sqlQuery = string.Format(
                @"INSERT INTO {0} ({1}, {2}, {3}, {4}, {5}, {6}, {7}, {8}, {9}, {10}, {11}, {12}) ",
                this.m_mapSearchConfig_TableName,
                this.m_mapName,
                this.m_geognosisUrl,
                this.m_constraintsSwdPath,
                this.m_timeoutMilliseconds,
                this.m_tableTemplateFile,
                this.m_frontTemplateFile,
                this.m_backTemplateFile,
                this.m_rowHeightCoefficient,
                this.m_pageHeight,
                this.m_saveToDB,
                this.m_showAttributesDialogCheckbox,
                this.m_returnFirstAttributeOnly);

            // Appended straight after the column list, which is why that part ends in a space.
            // Placeholder n pairs with column n, so reordering only one of the two lists would
            // store values in the wrong columns.
            sqlQuery += string.Format(@"VALUES ({0}, {1}, {2}, {3}, {4}, {5}, {6}, {7}, {8}, {9}, {10}, {11})",
                this.GetDBParameterString("MapName", this.Provider),
                this.GetDBParameterString("GeognosisUrl", this.Provider),
                this.GetDBParameterString("ConstraintsSwdPath", this.Provider),
                this.GetDBParameterString("TimeoutMilliseconds", this.Provider),
                this.GetDBParameterString("TableTemplateFile", this.Provider),
                this.GetDBParameterString("FrontTemplateFile", this.Provider),
                this.GetDBParameterString("BackTemplateFile", this.Provider),
                this.GetDBParameterString("RowHeightCoefficient", this.Provider),
                this.GetDBParameterString("PageHeight", this.Provider),
                this.GetDBParameterString("SaveToDB", this.Provider),
                this.GetDBParameterString("ShowAttributesDialog", this.Provider),
                this.GetDBParameterString("ReturnFirstAttributeOnly", this.Provider));

            return sqlQuery;
        }

        /// <summary>
        /// Gets the edit query for the MapSearchConfig table
        /// </summary>
        public string GetMapSearchConfigUPDATEQuery()
        {
            // Format indices 1 to 11 are column names and 12 to 22 are their placeholders, so
            // column {k} takes argument {k+11}. For example, {1}={12} sets the GeognosisUrl column
            // from the GeognosisUrl placeholder. MapName is left out of SET because it picks the
            // row.
            string sqlQuery = string.Format(
                @"UPDATE {0} SET {1}={12}, {2}={13}, {3}={14}, {4}={15}, {5}={16}, {6}={17}, {7}={18}, {8}={19}, {9}={20}, {10}={21}, {11}={22} ",
                this.m_mapSearchConfig_TableName,
                this.m_geognosisUrl,
                this.m_constraintsSwdPath,
                this.m_timeoutMilliseconds,
                this.m_tableTemplateFile,
                this.m_frontTemplateFile,
                this.m_backTemplateFile,
                this.m_rowHeightCoefficient,
                this.m_pageHeight,
                this.m_saveToDB,
                this.m_showAttributesDialogCheckbox,
                this.m_returnFirstAttributeOnly,
                this.GetDBParameterString("GeognosisUrl", this.Provider),
                this.GetDBParameterString("ConstraintsSwdPath", this.Provider),
                this.GetDBParameterString("TimeoutMilliseconds", this.Provider),
                this.GetDBParameterString("TableTemplateFile", this.Provider),
                this.GetDBParameterString("FrontTemplateFile", this.Provider),
                this.GetDBParameterString("BackTemplateFile", this.Provider),
                this.GetDBParameterString("RowHeightCoefficient", this.Provider),
                this.GetDBParameterString("PageHeight", this.Provider),
                this.GetDBParameterString("SaveToDB", this.Provider),
                this.GetDBParameterString("ShowAttributesDialog", this.Provider),
                this.GetDBParameterString("ReturnFirstAttributeOnly", this.Provider));

            // Limits the change to the row whose map-name column equals the MapName parameter.
            // This is the same test HasRow used to choose UPDATE.
            sqlQuery += string.Format(@"WHERE {0}={1}", this.m_mapName, this.GetDBParameterString("MapName", this.Provider));

            return sqlQuery;
        }

        /// <summary>
        /// Updates the database with details from the service config
        /// </summary>
        public int UpdateServiceConfig(ConstraintServiceConfig serviceConfig)
        {
            int rowCount;

            // Calls HasRow with no map name, so any row in the table counts. The table is
            // therefore handled as holding one set of settings.
            string sqlString = this.HasRow(this.m_serviceConfig_TableName)
                                ? this.GetServiceConfigUPDATEQuery()
                                : this.GetServiceConfigINSERTQuery();

            // All seven parameters are bound whichever query was chosen.
            List<DbParameter> dbParams = this.GetServiceConfigParams(serviceConfig);

            try
            {
                // Same call shape as in UpdateMapSearchConfig, so rowCount is whatever RunQuery
                // reports for this statement.
                RunQuery(
                    this.ConnectionString,
                    sqlString,
                    dbParams.ToArray(),
                    out rowCount,
                    this.Provider);
            }
            catch (Exception ex)
            {
                // Same logging and wrapping as in UpdateMapSearchConfig, so callers of either
                // Update method get the same exception type and message.
                ErrorReporter.WriteError("TalbenorRoleProvider Initialize", ex, Utilities.GetErrorLogFolder());
                throw new Exception("Cannot execute database query.", ex);
            }

            return rowCount;
        }

        /// <summary>
        /// Gets the database parameters for the service config
        /// </summary>
        public List<DbParameter> GetServiceConfigParams(ConstraintServiceConfig serviceConfig)
        {
            // The order here does not have to match the SQL, because each value is tied to its
            // placeholder by name.
            List<DbParameter> dbParams = new List<DbParameter>();

            dbParams.Add(this.GetParameter("ConnectionStringId", serviceConfig.ConnectionStringId, this.Provider));
            dbParams.Add(this.GetParameter("SearchesTable", serviceConfig.SearchesTable, this.Provider));
            dbParams.Add(this.GetParameter("ConstraintsTable", serviceConfig.ConstraintsTable, this.Provider));
            dbParams.Add(this.GetParameter("ConstraintSearchEnabledProperty", serviceConfig.ConstraintSearchEnabledProperty, this.Provider));
            // Bound under the name MasterMapProperty, while the target column comes from
            // m_masterMapPropertyToDisplay.
            dbParams.Add(this.GetParameter("MasterMapProperty", serviceConfig.MasterMapProperty, this.Provider));
            dbParams.Add(this.GetParameter("MinimumSearchResolution", serviceConfig.MinimumSearchResolution, this.Provider));
            // GeognoSisPingInterval is spelled exactly as the query builders spell it, so the
            // parameter and placeholder names agree.
            dbParams.Add(this.GetParameter("GeognoSisPingInterval", serviceConfig.GeognoSisPingInterval, this.Provider));

            return dbParams;
        }

        /// <summary>
        /// Gets the insert query for the ServiceConfig table
        /// </summary>
        public string GetServiceConfigINSERTQuery()
        {
            // Seven columns in a fixed order. With defaults this reads INSERT INTO ServiceConfig
            // (ConnectionStringId, SearchesTable, ..., GeognosisPingInterval) with a trailing
            // space.
            string sqlQuery = string.Format(
                @"INSERT INTO {0} ({1}, {2}, {3}, {4}, {5}, {6}, {7}) ",
                this.m_serviceConfig_TableName,
                this.m_connectionStringId,
                this.m_searchesTable,
                this.m_constraintsTable,
                this.m_constraintSearchEnabledProperty,
                this.m_masterMapPropertyToDisplay,
                this.m_minimumSearchResolution,
                this.m_geognosisPingInterval);

            // Placeholders in the same order as the columns above, so position n fills column n.
            sqlQuery += string.Format(@"VALUES ({0}, {1}, {2}, {3}, {4}, {5}, {6})",
                this.GetDBParameterString("ConnectionStringId", this.Provider),
                this.GetDBParameterString("SearchesTable", this.Provider),
                this.GetDBParameterString("ConstraintsTable", this.Provider),
                this.GetDBParameterString("ConstraintSearchEnabledProperty", this.Provider),
                this.GetDBParameterString("MasterMapProperty", this.Provider),
                this.GetDBParameterString("MinimumSearchResolution", this.Provider),
                this.GetDBParameterString("GeognoSisPingInterval", this.Provider));

            return sqlQuery;
        }

        /// <summary>
        /// Gets the edit query for the ServiceConfig table
        /// </summary>
        public string GetServiceConfigUPDATEQuery()
        {
            // Indices 1 to 7 are columns and 8 to 14 are placeholders, so column {k} takes
            // argument {k+7}. There is no WHERE clause, so the statement sets these columns on
            // every row of the table.
            string sqlQuery = string.Format(
                @"UPDATE {0} SET {1}={8}, {2}={9}, {3}={10}, {4}={11}, {5}={12}, {6}={13}, {7}={14}",
                this.m_serviceConfig_TableName,
                this.m_connectionStringId,
                this.m_searchesTable,
                this.m_constraintsTable,
                this.m_constraintSearchEnabledProperty,
                this.m_masterMapPropertyToDisplay,
                this.m_minimumSearchResolution,
                this.m_geognosisPingInterval,
                this.GetDBParameterString("ConnectionStringId", this.Provider),
                this.GetDBParameterString("SearchesTable", this.Provider),
                this.GetDBParameterString("ConstraintsTable", this.Provider),
                this.GetDBParameterString("ConstraintSearchEnabledProperty", this.Provider),
                this.GetDBParameterString("MasterMapProperty", this.Provider),
                this.GetDBParameterString("MinimumSearchResolution", this.Provider),
                this.GetDBParameterString("GeognoSisPingInterval", this.Provider));

            return sqlQuery;
        }

        /// <summary>
        /// Checks if the table has a row with the map name
        /// </summary>
        public bool HasRow(string tableName, string mapName = null)
        {
            // Selects whole rows only to test whether any exist. The table name goes into the text
            // directly, while the map name is passed as a parameter.
            string sql = string.Format(@"SELECT * FROM {0}", tableName);

            List<DbParameter> dbParams = new List<DbParameter>();

            // Null means any row counts. A non-null name, even an empty string, adds a filter on
            // the map-name column.
            if (mapName != null)
            {
                // Uses the same MapName placeholder and column as the UPDATE's WHERE clause, so an
                // existing row found here is the row that UPDATE will change.
                sql += string.Format(" WHERE {0}={1}", this.m_mapName, this.GetDBParameterString("MapName", this.Provider));
                dbParams.Add(this.GetParameter("MapName", mapName, this.Provider));
            }

            ResultSet resultSet;
            
            try
            {
                // Uses the RunQuery overload that returns a result instead of a row count, and
                // casts that result to ResultSet so HasRows can be read.
                resultSet = this.RunQuery(this.ConnectionString, sql, dbParams.ToArray(), this.Provider) as ResultSet;
            }
            catch (Exception ex)
            {
                ErrorReporter.WriteError("TalbenorRoleProvider Initialize", ex, Utilities.GetErrorLogFolder());
                throw new Exception("Cannot execute database query.", ex);
            }

            // HasRows is read before Close, so the result set is released before the method
            // returns.
            bool hasRows = resultSet.HasRows;
            resultSet.Close();
            return hasRows;
        }
    }
}

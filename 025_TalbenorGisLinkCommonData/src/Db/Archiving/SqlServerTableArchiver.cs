/*
 * Turns archiving of a SQL Server table on and off by generating T-SQL. Archive copies a table's
 * structure into a table in the Archive schema, adds audit columns to both tables, builds a
 * spatial index, installs delete and update triggers that copy old row versions into the archive,
 * and records the table as active in Archive.ArchiveMetadata. DeArchive marks the table inactive
 * and drops the triggers, but leaves the archive table and the added columns in place. Both pass
 * one connection and one transaction through every helper, so a failure rolls everything back.
 * SetUpArchivingEnvironment must first create the Archive schema and metadata table, and
 * GetCurrentState reads the stored status back as an ArchiveState.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Text;
using Talbenor.GisLink.Common.Data;
using Talbenor.GisLink.Common.Data.Db;
using Talbenor.GisLink.Common.Data.Properties;

namespace Talbenor.GisLink.Common.Data.Db.Archiving
{
    /// <summary>
    /// Table names arrive as schema.table, and every derived object name is built from that pair.
    /// For dbo.Roads the archive table is Archive.dbo_Roads_ARC, its spatial index is
    /// dbo_Roads_ARC_SIDX, its key is dbo_Roads_ARC_ARCHIVE_ID_PK, and the triggers are
    /// dbo.TRG_Roads_DELETE and dbo.TRG_Roads_UPDATE.
    /// </summary>
    public class SqlServerTableArchiver : DbTableArchiver
    {
        #region Class variables

            /// <summary>
            /// Schema that holds all archive tables and the metadata table.
            /// ArchiveEnvironmentExists, CreateArchiveSchema and CreateArchiveMetadataTable spell
            /// the name Archive out in their SQL, so any change here must be matched there.
            /// </summary>
            private string m_ArchiveSchemaName;

            /// <summary>
            /// Parameter names shared by every command that filters on schema and table. Each
            /// command builds its own parameter objects, so the names only have to match between a
            /// placeholder and its value within one command.
            /// </summary>
            private string m_SchemaParamName;
            private string m_TableParamName;

            /// <summary>
            /// Built in the constructor from the schema name, giving Archive.ArchiveMetadata.
            /// UpdateMetadata writes this table and GetCurrentState reads it.
            /// </summary>
            private string m_ArchiveMetadataTableName;

            /// <summary>
            /// Format string with one slot for a trigger name. The OBJECT_ID check with type TR
            /// makes the drop do nothing when the trigger is absent, so it can run before every
            /// CREATE TRIGGER and during DeArchive.
            /// </summary>
            private string m_DropTriggerSQL;

        #endregion

        #region Constructor

            /// <summary>
            /// When false, SendMessage drops every message. The flag has no effect on the database
            /// work itself.
            /// </summary>
            public override bool MessagingEnabled { get; set; } = true;

            public SqlServerTableArchiver()
            {
                m_SchemaParamName = "mySchema";
                m_TableParamName = "myTable";

                m_ArchiveSchemaName = "Archive";

                m_DropTriggerSQL = "IF OBJECT_ID('{0}', 'TR') IS NOT NULL\r\n" +
                                    "                                    DROP TRIGGER {0}";

                m_ArchiveMetadataTableName = m_ArchiveSchemaName + ".ArchiveMetadata";

                MessagingEnabled = true;
            }

            /// <summary>
            /// ConnectionInformation is the only state the helpers share. Each helper builds its
            /// own ArchivingDbDatabase from it.
            /// </summary>
            public SqlServerTableArchiver(IDbConnectionInformation connectionInformation) : this()
            {
                ConnectionInformation = connectionInformation;
            }

        #endregion
        #region Archive / De-archive methods

            /// <summary>
            /// Raised by SendMessage with progress and failure text. Dispose detaches every
            /// handler.
            /// </summary>
            public override event EventHandler<string> Message;

            public override IDbConnectionInformation ConnectionInformation { get; set; }

            /// <summary>
            /// A message goes out only when messaging is enabled and at least one handler is
            /// attached. With no handler, the null-conditional invoke simply does nothing.
            /// </summary>
            public override void SendMessage(string message)
            {
                if (MessagingEnabled == true)
                    Message?.Invoke(this, message);
            }

            /// <summary>
            /// The connection and transaction opened here are reused by every step, so the archive
            /// table, source columns, index, triggers and metadata row are committed together or
            /// rolled back together. Exceptions are caught, reported through Message with the table
            /// name, and not rethrown. A caller therefore learns of a failure only from the
            /// messages or from GetCurrentState afterwards.
            /// </summary>
            public override void Archive(string table)
            {
                SendMessage(string.Format(SqlServerArchivingMessages.BeginArchiveTransaction, table));
                
                // For dbo.Roads these are Archive.dbo_Roads_ARC and dbo_Roads_ARC_SIDX.
                string archiveTable = SchemaToArchiveTableName(table);
                string archiveIndex = SchemaToArchiveIndexName(table);

                // Used here only to open the connection that the helpers then share.
                ArchivingDbDatabase d = new ArchivingDbDatabase(ConnectionInformation);

                DbConnection connection = d.GetDbConnection();
                connection.Open();
                // Every helper below must receive this connection and this transaction. A command
                // run on a connection with a pending local transaction must carry that
                // transaction.
                DbTransaction myTransaction = connection.BeginTransaction();

                try
                {
                    // Table creation and the source column changes happen only the first time a
                    // table is archived. A later Archive, for example after DeArchive, finds the
                    // existing archive table and goes straight to the index check.
                    if (ArchiveTableExists(archiveTable, connection, myTransaction) == false)
                    {
                        CreateArchiveTable(table, connection, myTransaction);
                        UpdateSourceTableSchema(table, connection, myTransaction);
                    }

                    // Checked apart from the table, so an archive table that exists without a
                    // spatial index still gets one. The lookup splits Archive.dbo_Roads_ARC into
                    // schema Archive and table dbo_Roads_ARC.
                    if (SpatialIndexExists(archiveTable, connection, myTransaction) == false)
                    {
                        CreateSpatialIndex(archiveTable, archiveIndex, connection, myTransaction);
                    }

                    // The triggers read the archive table's column list, so they must be built
                    // after the archive table and its extra columns exist. The metadata row is
                    // written last.
                    AddTriggers(table, connection, myTransaction);
                    UpdateMetadataArchivingActivated(table, connection, myTransaction);

                    myTransaction.Commit();
                    connection?.CloseIfOpen();

                    SendMessage(SqlServerArchivingMessages.ArchiveSuccess);
                }
                catch (Exception ex)
                {
                    // The original error is reported before rollback is tried, so this message is
                    // sent even if the rollback itself fails.
                    SendMessage(string.Format(SqlServerArchivingMessages.ArchiveFailureRollback, table, ex.Message));
                    try
                    {
                        // The rollback undoes every statement in the transaction. That includes
                        // the CREATE TABLE, ALTER TABLE and CREATE TRIGGER statements, since SQL
                        // Server runs DDL inside transactions.
                        myTransaction.Rollback();

                    }
                    catch (Exception ex2)
                    {
                        // A rollback failure is reported but swallowed, so the method still
                        // returns normally.
                        SendMessage(string.Format(SqlServerArchivingMessages.RollbackFailure, ex2.Message));
                    }
                }
                finally
                {
                    // Runs on both success and failure, so the connection is closed whichever path
                    // was taken.
                    connection?.CloseIfOpen();
                }
            }

            /// <summary>
            /// Marks the table active by storing status Y, which StringToArchiveState maps to
            /// ArchiveState.Archived.
            /// </summary>
            private void UpdateMetadataArchivingActivated(string tableName, DbConnection connection = null, DbTransaction transaction = null)
            {
                SendMessage(string.Format(SqlServerArchivingMessages.ActivateArchivingInMetadata, tableName));
                string newArchivingStatus = "Y";
                UpdateMetadata(tableName, newArchivingStatus, connection, transaction);
            }

            /// <summary>
            /// Stores status N, which GetCurrentState reports as NotArchived.
            /// </summary>
            private void UpdateMetadataArchivingDeactivated(string tableName, DbConnection connection = null, DbTransaction transaction = null)
            {
                SendMessage(string.Format(SqlServerArchivingMessages.DeActivateArchivingInMetadata, tableName));
                string newArchivingStatus = "N";
                UpdateMetadata(tableName, newArchivingStatus, connection, transaction);
            }

            /// <summary>
            /// Replaces the metadata row instead of updating it. The delete removes every row for
            /// the schema and table pair, and the insert adds one row with the new status, so
            /// repeated Archive or DeArchive calls leave a single row rather than piling rows up.
            /// Both statements use the caller's transaction, so a later failure in Archive also
            /// undoes the status change.
            /// </summary>
            private void UpdateMetadata(string tableName, string archivingStatus, DbConnection connection = null, DbTransaction transaction = null)
            {
                // dbo.Roads gives schema dbo and table Roads. These are the values stored in
                // SourceSchema and SourceTable.
                string schema = GetSchemaFromCompoundTableName(tableName);
                string table = GetTableFromCompoundTableName(tableName);

                string paramStatus = "myStatus";

                ArchivingDbDatabase d = new ArchivingDbDatabase(ConnectionInformation);

                string allWhatIsSQL = string.Format("DELETE FROM {0} WHERE SourceSchema = {1} AND SourceTable = {2}",
                                                        m_ArchiveMetadataTableName,
                                                        d.GetDbParameterString(m_SchemaParamName),
                                                        d.GetDbParameterString(m_TableParamName));
                
                // The delete filters on schema and table only, so it needs just these two
                // parameters.
                DbParameter[] allWhatIsProperties =
                {
                    d.GetDbParameter(m_SchemaParamName, schema),
                    d.GetDbParameter(m_TableParamName, table)
                };

                // The INSERT has no column list. Its three values therefore rely on the column
                // order SourceSchema, SourceTable, ArchivingActive created by
                // CreateArchiveMetadataTable.
                string updateSQL = string.Format("INSERT INTO {0} VALUES ({1}, {2}, {3}) ",
                                                    m_ArchiveMetadataTableName,
                                                    d.GetDbParameterString(m_SchemaParamName),
                                                    d.GetDbParameterString(m_TableParamName),
                                                    d.GetDbParameterString(paramStatus));

                // New parameter objects carry the same names and values, because a parameter
                // attached to the delete command is not reused for the insert.
                DbParameter[] updateProperties =
                {
                    d.GetDbParameter(m_SchemaParamName, schema),
                    d.GetDbParameter(m_TableParamName, table),
                    d.GetDbParameter(paramStatus, archivingStatus)
                };
                
                // Firstly, we delete anything regarding the table
                DbCommand allWhatIsCommand = d.GetDbCommand(allWhatIsSQL, allWhatIsProperties);
                ConvertCommandToTransactional(allWhatIsCommand, connection, transaction);
                NonQueryExecutor allWhatIsNE = new NonQueryExecutor(allWhatIsCommand, d.GetDbExceptionInterpreter());

                // Secondly, we insert a new row based on current status
                DbCommand updateCommand = d.GetDbCommand(updateSQL, updateProperties);
                ConvertCommandToTransactional(updateCommand, connection, transaction);
                NonQueryExecutor updateNE = new NonQueryExecutor(updateCommand, d.GetDbExceptionInterpreter());

                // Execute changes
                allWhatIsNE.Execute();
                // The insert must run after the delete. In the other order, the delete would
                // remove the row just written.
                updateNE.Execute();
            }

            /// <summary>
            /// Both column lists are read from the archive table, not the source table. The first
            /// leaves out only ARCHIVE_ID, which fills itself as an identity. The second also
            /// leaves out VALID_TO and ARCHIVE_REASON, because the triggers supply those two values
            /// as GETDATE() and a reason letter.
            /// </summary>
            private void AddTriggers(string tableName, DbConnection connection = null, DbTransaction transaction = null)
            {
                SendMessage(string.Format(SqlServerArchivingMessages.AddTriggers, tableName));

                string sourceSchema = GetSchemaFromCompoundTableName(tableName);
                string sourceTable = GetTableFromCompoundTableName(tableName);
                string archiveTable = SchemaToArchiveTableName(tableName);

                var exclusionList = new List<string>() { "ARCHIVE_ID" };
                string[] distinctSourceFields = GetFields(archiveTable, exclusionList, connection, transaction);

                var destinationExclusionList = new List<string>() { "VALID_TO", "ARCHIVE_REASON", "ARCHIVE_ID" };
                // Example for a source with columns NAME and SHAPE: the insert list could be NAME,
                // SHAPE, DATE_CREATED, PREVIOUSLY_ARCHIVED, CREATED_BY, VALID_TO, ARCHIVE_REASON,
                // and the select list the same minus the last two, followed by GETDATE() and the
                // letter. Values are paired by position, so VALID_TO and ARCHIVE_REASON must come
                // last in the list as returned.
                string[] distinctDestinationFields = GetFields(archiveTable, destinationExclusionList, connection, transaction);

                // Each call drops any trigger of the same name before creating it. Calling Archive
                // again therefore rebuilds both triggers from the archive table's current columns.
                AddDeleteTrigger(tableName, distinctSourceFields, archiveTable, distinctDestinationFields, connection, transaction);
                AddUpdateTrigger(tableName, distinctSourceFields, archiveTable, distinctDestinationFields, connection, transaction);
            }

            /// <summary>
            /// Builds a FOR UPDATE trigger that copies each changed row's prior values from DELETED
            /// into the archive, with VALID_TO set to the current time and reason U. It then stamps
            /// the changed source rows with the current time, the login name and
            /// PREVIOUSLY_ARCHIVED = Y. The stamp joins INSERTED back to the source table on its
            /// identity column, so only rows touched by the firing statement change.
            /// </summary>
            private void AddUpdateTrigger(string sourceTable, string[] sourceFields, string archiveTable, string[] destinationFields, DbConnection connection = null, DbTransaction transaction = null)
            {
                string triggerName = GetUpdateTriggerName(sourceTable);
                // The drop comes first because CREATE TRIGGER fails when a trigger of that name
                // already exists.
                string initialTriggerDeleteSQL = string.Format(m_DropTriggerSQL, triggerName);

                StringBuilder triggerSQL = new StringBuilder();
                // The trigger is created in the source table's schema, under the name from
                // GetUpdateTriggerName, which DeArchive uses to drop it.
                triggerSQL.AppendFormat("CREATE TRIGGER {0} ON {1} FOR UPDATE AS ", triggerName, sourceTable);
                triggerSQL.Append("SET NOCOUNT ON ");
                triggerSQL.AppendFormat("INSERT {0}({1}) ", archiveTable, string.Join(",", sourceFields));
                triggerSQL.AppendFormat("SELECT {0}, GETDATE(), 'U' FROM DELETED; ", string.Join(",", destinationFields));
                // Writes the columns UpdateSourceTableSchema added to the source table. The copy
                // made just before from DELETED keeps the stamp of the version that was replaced.
                triggerSQL.Append("UPDATE a SET date_created = GETDATE(), created_by = suser_name(), previously_archived = 'Y' ");
                triggerSQL.AppendFormat("FROM {0} a JOIN INSERTED i ", sourceTable);

                string schema = GetSchemaFromCompoundTableName(sourceTable);
                string table = GetTableFromCompoundTableName(sourceTable);
                // Looked up inside the same transaction, so the join column reflects the source
                // table as it currently stands.
                string identityField = GetIdentityField(schema, table, connection, transaction);

                triggerSQL.AppendFormat("ON i.{0} = a.{0} ", identityField);

                ArchivingDbDatabase d = new ArchivingDbDatabase(ConnectionInformation);
                
                // Create command to delete any current trigger with the same name
                DbCommand deleteTriggerCommand = d.GetDbCommand(initialTriggerDeleteSQL);
                ConvertCommandToTransactional(deleteTriggerCommand, connection, transaction);
                NonQueryExecutor deleteTriggerNE = new NonQueryExecutor(deleteTriggerCommand, d.GetDbExceptionInterpreter());

                // Create trigger for source table
                DbCommand triggerCommand = d.GetDbCommand(triggerSQL.ToString());
                ConvertCommandToTransactional(triggerCommand, connection, transaction);
                NonQueryExecutor triggerNE = new NonQueryExecutor(triggerCommand, d.GetDbExceptionInterpreter());

                // Execute changes
                deleteTriggerNE.Execute();
                // The drop must run before the create, which is why both commands are built first
                // and then run in this order.
                triggerNE.Execute();
            }

            /// <summary>
            /// Builds a trigger that copies every deleted row from DELETED into the archive, with
            /// VALID_TO set to the current time and reason D. Unlike the update trigger, it changes
            /// nothing in the source table.
            /// </summary>
            private void AddDeleteTrigger(string sourceTable, string[] sourceFields, string archiveTable, string[] destinationFields, DbConnection connection = null, DbTransaction transaction = null)
            {
                string triggerName = GetDeleteTriggerName(sourceTable);
                // The same existence check and drop as m_DropTriggerSQL, formatted with the delete
                // trigger's name.
                string initialTriggerDeleteSQL = string.Format("IF OBJECT_ID('{0}', 'TR') IS NOT NULL\r\n" +
                                            "                                            DROP TRIGGER {0}", triggerName);

                StringBuilder triggerSQL = new StringBuilder();
                triggerSQL.AppendFormat("CREATE TRIGGER {0} ON {1} FOR DELETE AS ", triggerName, sourceTable);
                triggerSQL.Append("SET NOCOUNT ON ");
                triggerSQL.AppendFormat("INSERT {0}({1}) ", archiveTable, string.Join(",", sourceFields));
                // This is the trigger's only statement, so unlike the update trigger nothing
                // follows the SELECT.
                triggerSQL.AppendFormat("SELECT {0}, GETDATE(), 'D' FROM DELETED", string.Join(",", destinationFields));

                ArchivingDbDatabase d = new ArchivingDbDatabase(ConnectionInformation);

                // Create command to delete any current trigger with the same name
                DbCommand startCommand = d.GetDbCommand(initialTriggerDeleteSQL);
                ConvertCommandToTransactional(startCommand, connection, transaction);
                NonQueryExecutor startNE = new NonQueryExecutor(startCommand, d.GetDbExceptionInterpreter());

                // Create trigger for source table
                DbCommand triggerCommand = d.GetDbCommand(triggerSQL.ToString());
                ConvertCommandToTransactional(triggerCommand, connection, transaction);
                NonQueryExecutor triggerNE = new NonQueryExecutor(triggerCommand, d.GetDbExceptionInterpreter());

                // Execute changes
                startNE.Execute();
                triggerNE.Execute();
            }
            
            /// <summary>
            /// Returns the column names of a schema.table from INFORMATION_SCHEMA.COLUMNS, leaving
            /// out any names in exclusions; null exclusions return every column. The array keeps
            /// the order in which the query returns rows, and its length equals the row count, so
            /// an unknown table gives an empty array.
            /// </summary>
            private string[] GetFields(string tableName, IEnumerable<string> exclusions = null, DbConnection connection = null, DbTransaction transaction = null)
            {
                string schema = GetSchemaFromCompoundTableName(tableName);
                string table = GetTableFromCompoundTableName(tableName);

                // Set up our SQL
                ArchivingDbDatabase d = new ArchivingDbDatabase(ConnectionInformation);

                StringBuilder sqlBuilder = new StringBuilder();
                sqlBuilder.Append("SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS ");
                sqlBuilder.AppendFormat("WHERE TABLE_SCHEMA = {0} AND TABLE_NAME = {1} ", d.GetDbParameterString(m_SchemaParamName), d.GetDbParameterString(m_TableParamName));
                
                if (exclusions != null)
                {
                    // Exclusions are joined into a literal list: VALID_TO, ARCHIVE_REASON and
                    // ARCHIVE_ID become NOT IN ('VALID_TO','ARCHIVE_REASON','ARCHIVE_ID'). Only
                    // schema and table are passed as parameters.
                    string exclusionList = string.Join("','", exclusions);
                    sqlBuilder.AppendFormat("AND COLUMN_NAME NOT IN ('{0}')", exclusionList);
                }

                DbParameter[] properties =
                        {
                    d.GetDbParameter(m_SchemaParamName, schema),
                    d.GetDbParameter(m_TableParamName, table)
                };

                DbCommand command = d.GetDbCommand(sqlBuilder.ToString(), properties);
                ConvertCommandToTransactional(command, connection, transaction);

                DataTable resultsTable = new DataTable();
                DataTableFillExecutor dtFe = new DataTableFillExecutor(command,
                                                    d.GetDbExceptionInterpreter(),
                                                    d.GetDbDataAdapter(),
                                                    resultsTable);

                resultsTable = dtFe.Execute();

                // One array slot per result row, each filled from that row's COLUMN_NAME value.
                int columnCount = resultsTable.Rows.Count;
                string[] returnList = new string[columnCount];
                for (int i = 0; i < columnCount; ++i)
                {
                    string newField = resultsTable.Rows[i].GetByColumnName<string>("COLUMN_NAME");
                    returnList[i] = newField;
                }

                return returnList;
            }

            /// <summary>
            /// Counts spatial indexes on the given schema.table through sys.spatial_indexes. Any
            /// count above zero means an index exists, whatever its name, so a spatial index
            /// created by other means also makes Archive skip CreateSpatialIndex.
            /// </summary>
            private bool SpatialIndexExists(string tableName, DbConnection connection = null, DbTransaction transaction = null)
            {
                ArchivingDbDatabase d = new ArchivingDbDatabase(ConnectionInformation);

                string sql = string.Format(@"SELECT COUNT(*)
                            FROM sys.spatial_indexes i
                            WHERE OBJECT_SCHEMA_NAME(i.object_id) = {0}
                            AND OBJECT_NAME(i.object_id) = {1}", d.GetDbParameterString(m_SchemaParamName), d.GetDbParameterString(m_TableParamName));

                string schema = GetSchemaFromCompoundTableName(tableName);
                string table = GetTableFromCompoundTableName(tableName);

                DbParameter[] properties =
                        {
                    d.GetDbParameter(m_SchemaParamName, schema),
                    d.GetDbParameter(m_TableParamName, table)
                };

                DbCommand command = d.GetDbCommand(sql, properties);
                ConvertCommandToTransactional(command, connection, transaction);
                ScalarExecutor<int> sqlScalar = new ScalarExecutor<int>(command, d.GetDbExceptionInterpreter());

                bool exists = sqlScalar.Execute() > 0;

                return exists;
            }

            /// <summary>
            /// Counts rows in INFORMATION_SCHEMA.TABLES for the schema and table. A schema.table
            /// pair names at most one table, so the count is 0 or 1, and exactly 1 means the table
            /// is present.
            /// </summary>
            private bool ArchiveTableExists(string archiveTable, DbConnection connection = null, DbTransaction transaction = null)
            {
                // Get connection
                ArchivingDbDatabase d = new ArchivingDbDatabase(ConnectionInformation);
                
                string dbCommand = @"SELECT COUNT(*) AS TABLE_EXISTS FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_SCHEMA = {0} AND TABLE_NAME = {1}";
                dbCommand = string.Format(dbCommand, d.GetDbParameterString(m_SchemaParamName), d.GetDbParameterString(m_TableParamName));

                DbParameter[] properties =
                {
                    d.GetDbParameter(m_SchemaParamName, GetSchemaFromCompoundTableName(archiveTable)),
                    d.GetDbParameter(m_TableParamName, GetTableFromCompoundTableName(archiveTable))
                };

                // Execute command and fetch results
                DbCommand command = d.GetDbCommand(dbCommand, properties);
                ConvertCommandToTransactional(command, connection, transaction);
                ScalarExecutor<int> sqlScalar = new ScalarExecutor<int>(command, d.GetDbExceptionInterpreter());

                bool exists = sqlScalar.Execute() == 1;

                return exists;
            }

            /// <summary>
            /// Splits on dots and takes the first part, so dbo.Roads gives dbo. A name with no dot
            /// is returned whole.
            /// </summary>
            private string GetSchemaFromCompoundTableName(string tableName)
            {
                string schemaName = tableName.Split('.')[0];
                return schemaName;
            }

            /// <summary>
            /// Takes the second part after splitting on dots, so dbo.Roads gives Roads. A name with
            /// no dot throws IndexOutOfRangeException. Any third part is ignored, so db.dbo.Roads
            /// gives dbo.
            /// </summary>
            private string GetTableFromCompoundTableName(string tableName)
            {
                string tableNameOnly = tableName.Split('.')[1];
                return tableNameOnly;
            }

            /// <summary>
            /// Attaches the caller's connection and transaction to a command, leaving either one
            /// unchanged when null. With both null, the command keeps whatever connection
            /// GetDbCommand gave it. Returns the same command, which the callers here ignore.
            /// </summary>
            private DbCommand ConvertCommandToTransactional(DbCommand command, DbConnection connection, DbTransaction transaction)
            {
                if (transaction != null)
                    command.Transaction = transaction;

                if (connection != null)
                    command.Connection = connection;

                return command;
            }

            /// <summary>
            /// The three steps must run in this order: copy the structure, turn the copied identity
            /// column into a plain INT, then add the archive columns. ARCHIVE_ID can become an
            /// identity column only after the copied identity property is gone, because SQL Server
            /// allows one identity column per table.
            /// </summary>
            private void CreateArchiveTable(string tableName, DbConnection connection = null, DbTransaction transaction = null)
            {
                SendMessage(string.Format(SqlServerArchivingMessages.CreateArchiveTable, tableName));
                string archiveTable = SchemaToArchiveTableName(tableName);
                CopyTableToArchivingSchema(tableName, archiveTable, connection, transaction);
                ReplaceIdentityColumn(tableName, archiveTable, connection, transaction);

                // The key name is derived from the source name, for example
                // dbo_Roads_ARC_ARCHIVE_ID_PK.
                string primaryKeyName = SchemaToArchivePrimaryKeyName(tableName);
                AddArchiveColumns(archiveTable, primaryKeyName, connection, transaction);
            }

            /// <summary>
            /// GetIdentityField is asked about the source table, and the column of that name is
            /// then changed in the archive table. A null or empty name means the source has no
            /// identity column, and the archive is left as copied.
            /// </summary>
            private void ReplaceIdentityColumn(string tableName, string archiveTable, DbConnection connection = null, DbTransaction transaction = null)
            {
                string identityColumn = GetIdentityField(GetSchemaFromCompoundTableName(tableName), GetTableFromCompoundTableName(tableName), connection, transaction);

                if (String.IsNullOrEmpty(identityColumn) == false)
                {
                    RemoveIdentityFromTSqlColumn(archiveTable, identityColumn, connection, transaction);
                }
            }

            /// <summary>
            /// SELECT INTO with the always-false condition 1=0 creates the archive table with the
            /// source's columns and types but copies no rows. SELECT INTO fails if the target
            /// already exists, which Archive avoids by checking ArchiveTableExists first.
            /// </summary>
            private void CopyTableToArchivingSchema(string tableName, string archiveTable, DbConnection connection = null, DbTransaction transaction = null)
            {
                ArchivingDbDatabase d = new ArchivingDbDatabase(ConnectionInformation);

                string sql = string.Format("SELECT * INTO {0} FROM {1} WHERE 1=0", archiveTable, tableName);

                DbCommand command = d.GetDbCommand(sql);
                ConvertCommandToTransactional(command, connection, transaction);
                NonQueryExecutor query = new NonQueryExecutor(command, d.GetDbExceptionInterpreter());

                query.Execute();
            }

            /// <summary>
            /// All six columns and the primary key are sent in one batch. Each is guarded by an
            /// existence check, so a column the source already had, and that CreateArchiveTable
            /// therefore copied, is not added twice. ARCHIVE_ID is an identity starting at 1 with
            /// step 1 and becomes the clustered primary key. VALID_TO and ARCHIVE_REASON are filled
            /// by the triggers.
            /// </summary>
            private void AddArchiveColumns(string archiveTable, string primaryKeyName, DbConnection connection = null, DbTransaction transaction = null)
            {
                ArchivingDbDatabase d = new ArchivingDbDatabase(ConnectionInformation);

                // Slots are column name, table name and type; the check finds the column by name
                // in sys.columns for that table's object id.
                string conditionalColumnCreateSql = "IF NOT EXISTS (SELECT * FROM sys.columns WHERE Name = N'{0}' AND Object_ID = Object_ID(N'{1}')) BEGIN ALTER TABLE {1} ADD {0} {2} END ";
                string conditionalPrimaryKeyCreateSql = "IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS WHERE CONSTRAINT_NAME=N'{0}') BEGIN ALTER TABLE {1} ADD CONSTRAINT {0} PRIMARY KEY CLUSTERED (ARCHIVE_ID ASC) END ";

                StringBuilder builder = new StringBuilder();

                // The columns are added in the order written here, after the copied ones. The
                // triggers' positional pairing depends on that order.
                builder.AppendFormat(conditionalColumnCreateSql, "ARCHIVE_ID", archiveTable, "int IDENTITY(1, 1) NOT NULL");
                builder.AppendFormat(conditionalColumnCreateSql, "DATE_CREATED", archiveTable, "datetime");
                builder.AppendFormat(conditionalColumnCreateSql, "PREVIOUSLY_ARCHIVED", archiveTable, "nvarchar(1)");
                builder.AppendFormat(conditionalColumnCreateSql, "CREATED_BY", archiveTable, "nvarchar(50)");
                builder.AppendFormat(conditionalColumnCreateSql, "VALID_TO", archiveTable, "datetime NULL");
                builder.AppendFormat(conditionalColumnCreateSql, "ARCHIVE_REASON", archiveTable, "nvarchar(1)");
                builder.AppendFormat(conditionalPrimaryKeyCreateSql, primaryKeyName, archiveTable);

                DbCommand command = d.GetDbCommand(builder.ToString());
                ConvertCommandToTransactional(command, connection, transaction);

                NonQueryExecutor query = new NonQueryExecutor(command, d.GetDbExceptionInterpreter());
                query.Execute();
            }
            
            /// <summary>
            /// Dropping and re-adding is needed because ALTER COLUMN cannot remove the identity
            /// property. The re-added column keeps its name but moves to the end of the column
            /// list. It is left empty, which does no harm because the table was created without
            /// rows.
            /// </summary>
            private void RemoveIdentityFromTSqlColumn(string table, string identityColumn, DbConnection connection = null, DbTransaction transaction = null)
            {
                DropIdentityColumn(table, identityColumn, connection, transaction);
                RecreateIdentityColumn(table, identityColumn, connection, transaction);
            }

            private void RecreateIdentityColumn(string table, string identityColumn, DbConnection connection = null, DbTransaction transaction = null)
            {
                ArchivingDbDatabase d = new ArchivingDbDatabase(ConnectionInformation);

                // The column is always recreated as INT, whatever type the source identity column
                // had.
                string sql = string.Format("ALTER TABLE {0} ADD {1} INT", table, identityColumn);

                DbCommand command = d.GetDbCommand(sql);
                ConvertCommandToTransactional(command, connection, transaction);
                NonQueryExecutor query = new NonQueryExecutor(command, d.GetDbExceptionInterpreter());
                query.Execute();
            }

            private void DropIdentityColumn(string table, string identityColumn, DbConnection connection = null, DbTransaction transaction = null)
            {
                ArchivingDbDatabase d = new ArchivingDbDatabase(ConnectionInformation);

                string sql = string.Format("ALTER TABLE {0} DROP COLUMN {1}", table, identityColumn);

                DbCommand command = d.GetDbCommand(sql);
                ConvertCommandToTransactional(command, connection, transaction);
                NonQueryExecutor query = new NonQueryExecutor(command, d.GetDbExceptionInterpreter());
                query.Execute();
            }

            /// <summary>
            /// Returns the first column of schema.table whose IsIdentity property is 1; SQL Server
            /// allows at most one, so TOP 1 selects it. ReplaceIdentityColumn treats a null or
            /// empty result as no identity column, and AddUpdateTrigger uses the name as its join
            /// key.
            /// </summary>
            private string GetIdentityField(string schema, string table, DbConnection connection = null, DbTransaction transaction = null)
            {
                // Get connection
                ArchivingDbDatabase d = new ArchivingDbDatabase(ConnectionInformation);
                // SQL statement and expected results
                string sql = @"SELECT TOP 1 COLUMN_NAME
                        FROM INFORMATION_SCHEMA.COLUMNS
                        WHERE COLUMNPROPERTY(object_id(TABLE_SCHEMA + '.' + TABLE_NAME), COLUMN_NAME, 'IsIdentity') = 1
                        AND TABLE_SCHEMA = {0}
                        AND TABLE_NAME = {1}";

                sql = string.Format(sql, d.GetDbParameterString(m_SchemaParamName), d.GetDbParameterString(m_TableParamName));

                DbParameter[] properties =
                        {
                    d.GetDbParameter(m_SchemaParamName, schema),
                    d.GetDbParameter(m_TableParamName, table)
                };

                // Execute command and fetch results
                DbCommand command = d.GetDbCommand(sql, properties);
                ConvertCommandToTransactional(command, connection, transaction);
                ScalarExecutor<string> sqlScalar = new ScalarExecutor<string>(command, d.GetDbExceptionInterpreter());
                return sqlScalar.Execute();
            }
            
            /// <summary>
            /// Adds DATE_CREATED, PREVIOUSLY_ARCHIVED and CREATED_BY to the source table when
            /// missing, with defaults of the current time, N and the login name. New rows are
            /// stamped on insert, and the update trigger has columns to stamp on change. Each ALTER
            /// has its own existence check, and the three run separately inside the caller's
            /// transaction.
            /// </summary>
            private void UpdateSourceTableSchema(string tableName, DbConnection connection = null, DbTransaction transaction = null)
            {
                SendMessage(string.Format(SqlServerArchivingMessages.UpdateSourceTableDefinition, tableName));
                ArchivingDbDatabase d = new ArchivingDbDatabase(ConnectionInformation);

                string addColumnIfNotExistsSql = 
                    @"IF NOT EXISTS 
                                        (
                                            SELECT * 
                                            FROM sys.columns 
                                            WHERE object_id = OBJECT_ID('{0}') 
                                            AND name = '{1}'
                                        )
                                        ALTER TABLE {0}
                                        ADD {1} {2}";

                // Slots are table, column name and type with default. For dbo.Roads the first
                // becomes ALTER TABLE dbo.Roads ADD DATE_CREATED datetime default(getdate()) when
                // that column is absent.
                string sql1 = string.Format(addColumnIfNotExistsSql, tableName, "DATE_CREATED", "datetime default(getdate())");
                string sql2 = string.Format(addColumnIfNotExistsSql, tableName, "PREVIOUSLY_ARCHIVED", "nvarchar(1) default 'N'");
                string sql3 = string.Format(addColumnIfNotExistsSql, tableName, "CREATED_BY", "nvarchar(50) default (SUSER_NAME())");
                
                DbCommand command1 = d.GetDbCommand(sql1);
                ConvertCommandToTransactional(command1, connection, transaction);
                NonQueryExecutor query1 = new NonQueryExecutor(command1, d.GetDbExceptionInterpreter());

                DbCommand command2 = d.GetDbCommand(sql2);
                ConvertCommandToTransactional(command2, connection, transaction);
                NonQueryExecutor query2 = new NonQueryExecutor(command2, d.GetDbExceptionInterpreter());

                DbCommand command3 = d.GetDbCommand(sql3);
                ConvertCommandToTransactional(command3, connection, transaction);
                NonQueryExecutor query3 = new NonQueryExecutor(command3, d.GetDbExceptionInterpreter());

                query1.Execute();
                query2.Execute();
                query3.Execute();
            }

            /// <summary>
            /// Builds a GEOMETRY_GRID spatial index on the archive table's geometry column. It uses
            /// the bounding box and the medium density at all four grid levels written into the
            /// SQL. The column comes from GetGeometryField, so the archive table needs a geometry
            /// column.
            /// </summary>
            private void CreateSpatialIndex(string tableName, string indexName, DbConnection connection = null, DbTransaction transaction = null)
            {
                SendMessage(string.Format(SqlServerArchivingMessages.CreateSpatialIndex, indexName));

                ArchivingDbDatabase d = new ArchivingDbDatabase(ConnectionInformation);
                
                string schema = GetSchemaFromCompoundTableName(tableName);
                string table = GetTableFromCompoundTableName(tableName);
                string geomField = GetGeometryField(schema, table, connection, transaction);

                // Slots are index name, table and geometry column; for dbo.Roads the index is
                // dbo_Roads_ARC_SIDX on Archive.dbo_Roads_ARC.
                string sql = string.Format(@"CREATE SPATIAL INDEX {0} 
                                            ON {1}({2})
                                            USING GEOMETRY_GRID
                                            WITH (BOUNDING_BOX = (0,0,1000000,1000000), 
                                            GRIDS = (LEVEL_1 = MEDIUM, LEVEL_2 = MEDIUM, LEVEL_3 = MEDIUM, LEVEL_4 = MEDIUM))", indexName, tableName, geomField);
                
                DbCommand command = d.GetDbCommand(sql);
                ConvertCommandToTransactional(command, connection, transaction);
                NonQueryExecutor query = new NonQueryExecutor(command, d.GetDbExceptionInterpreter());
                query.Execute();
            }

            /// <summary>
            /// Looks up a column of data type GEOMETRY in schema.table and returns the scalar
            /// result of that query as the column name.
            /// </summary>
            private string GetGeometryField(string schema, string table, DbConnection connection = null, DbTransaction transaction = null)
            {
                ArchivingDbDatabase d = new ArchivingDbDatabase(ConnectionInformation);

                string sql = @"SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_SCHEMA = {0} AND TABLE_NAME = {1} AND DATA_TYPE = 'GEOMETRY' ";
                sql = string.Format(sql, d.GetDbParameterString(m_SchemaParamName), d.GetDbParameterString(m_TableParamName));

                DbParameter[] properties =
                {
                    d.GetDbParameter(m_SchemaParamName, schema),
                    d.GetDbParameter(m_TableParamName, table)
                };

                DbCommand command = d.GetDbCommand(sql, properties);
                ConvertCommandToTransactional(command, connection, transaction);
                ScalarExecutor<string> geomSE = new ScalarExecutor<string>(command, d.GetDbExceptionInterpreter());
                return geomSE.Execute();
            }

            /// <summary>
            /// Prefixes the archive schema, turns the dot into an underscore and appends _ARC, so
            /// dbo.Roads becomes Archive.dbo_Roads_ARC. Keeping the source schema in the name gives
            /// tables of the same name in different schemas separate archives.
            /// </summary>
            private string SchemaToArchiveTableName(string table)
            {
                StringBuilder sb = new StringBuilder();
                sb.AppendFormat("{0}.", m_ArchiveSchemaName);
                sb.Append(table.Replace('.', '_'));
                sb.Append("_ARC");

                return sb.ToString();
            }

            /// <summary>
            /// dbo.Roads becomes dbo_Roads_ARC_SIDX. There is no schema prefix, since CREATE
            /// SPATIAL INDEX takes a bare index name.
            /// </summary>
            private string SchemaToArchiveIndexName(string table)
            {
                StringBuilder sb = new StringBuilder();
                sb.Append(table.Replace('.', '_'));
                sb.Append("_ARC_SIDX");

                return sb.ToString();
            }

            /// <summary>
            /// dbo.Roads becomes dbo_Roads_ARC_ARCHIVE_ID_PK. AddArchiveColumns checks for this
            /// name before adding the key, so it must stay the same between runs.
            /// </summary>
            private string SchemaToArchivePrimaryKeyName(string tableName)
            {
                StringBuilder sb = new StringBuilder();
                sb.Append(tableName.Replace('.', '_'));
                sb.Append("_ARC_ARCHIVE_ID_PK");

                return sb.ToString();
            }

            /// <summary>
            /// Trigger names live in the source table's schema, so dbo.Roads gives
            /// dbo.TRG_Roads_DELETE. AddDeleteTrigger and RemoveTriggers both get the name here,
            /// which keeps create and drop in step.
            /// </summary>
            private string GetDeleteTriggerName(string tableName)
            {
                string name = string.Format("{0}.TRG_{1}_DELETE", GetSchemaFromCompoundTableName(tableName), GetTableFromCompoundTableName(tableName));
                return name;
            }

            /// <summary>
            /// dbo.Roads gives dbo.TRG_Roads_UPDATE; shared by AddUpdateTrigger and RemoveTriggers
            /// in the same way.
            /// </summary>
            private string GetUpdateTriggerName(string tableName)
            {
                string name = string.Format("{0}.TRG_{1}_UPDATE", GetSchemaFromCompoundTableName(tableName), GetTableFromCompoundTableName(tableName));
                return name;
            }

            /// <summary>
            /// Turns archiving off in one transaction: the metadata status becomes N, then both
            /// triggers are dropped. The archive table, its index and the columns added to the
            /// source table remain, so rows already archived are kept and a later Archive reuses
            /// them. As in Archive, failures are reported through Message and not rethrown.
            /// </summary>
            public override void DeArchive(string table)
            {
                SendMessage(string.Format(SqlServerArchivingMessages.BeginDeArchiveTransaction, table));
                
                ArchivingDbDatabase d = new ArchivingDbDatabase(ConnectionInformation);

                DbConnection connection = d.GetDbConnection();
                connection.Open();
                DbTransaction transaction = connection.BeginTransaction();

                try
                {
                    // Deactivate archiving in metadata
                    UpdateMetadataArchivingDeactivated(table, connection, transaction);
                    RemoveTriggers(table, connection, transaction);

                    transaction.Commit();
                    connection?.CloseIfOpen();

                    SendMessage(SqlServerArchivingMessages.DeArchiveSuccess);
                }
                catch (Exception ex)
                {
                    SendMessage(string.Format(SqlServerArchivingMessages.DeArchiveFailureRollback, table, ex.Message));
                    try
                    {
                        transaction.Rollback();
                    }
                    catch (Exception ex2)
                    {
                        SendMessage(string.Format(SqlServerArchivingMessages.RollbackFailure, ex2.Message));
                    }
                }
                finally
                {
                    connection?.CloseIfOpen();
                }
            }

            /// <summary>
            /// Each drop uses the existence check, so a table whose triggers were never created, or
            /// were already removed, does not fail here.
            /// </summary>
            private void RemoveTriggers(string table, DbConnection connection = null, DbTransaction transaction = null)
            {
                SendMessage(string.Format(SqlServerArchivingMessages.RemoveTriggers, table));

                string deleteTriggerName = GetDeleteTriggerName(table);
                string updateTriggerName = GetUpdateTriggerName(table);

                DropTrigger(deleteTriggerName, connection, transaction);
                DropTrigger(updateTriggerName, connection, transaction);
            }

            private void DropTrigger(string triggerName, DbConnection connection = null, DbTransaction transaction = null)
            {
                string triggerDropSQL = string.Format(m_DropTriggerSQL, triggerName);

                ArchivingDbDatabase d = new ArchivingDbDatabase(ConnectionInformation);

                DbCommand dropTriggerCommand = d.GetDbCommand(triggerDropSQL);
                ConvertCommandToTransactional(dropTriggerCommand, connection, transaction);
                NonQueryExecutor dropTriggerNE = new NonQueryExecutor(dropTriggerCommand, d.GetDbExceptionInterpreter());

                dropTriggerNE.Execute();
            }

            /// <summary>
            /// Reads ArchivingActive for the table from the metadata table, using a new command
            /// that is not tied to any Archive or DeArchive transaction. The match uses LIKE, so an
            /// underscore or percent sign in a name acts as a wildcard; names without them match
            /// exactly.
            /// </summary>
            public override ArchiveState GetCurrentState(string table)
            {
                ArchivingDbDatabase d = new ArchivingDbDatabase(ConnectionInformation);

                string sql = @"SELECT ARCHIVINGACTIVE
                            FROM {0}
                            WHERE SOURCESCHEMA LIKE {1}
                            AND SOURCETABLE LIKE {2}";

                // Slots are the metadata table name, then the schema and table placeholders bound
                // below.
                sql = string.Format(sql, m_ArchiveMetadataTableName, d.GetDbParameterString(m_SchemaParamName), d.GetDbParameterString(m_TableParamName));

                DbParameter[] properties =
                {
                    d.GetDbParameter(m_SchemaParamName, GetSchemaFromCompoundTableName(table)),
                    d.GetDbParameter(m_TableParamName, GetTableFromCompoundTableName(table))
                };

                ScalarExecutor<string> se = new ScalarExecutor<string>(d.GetDbCommand(sql, properties), d.GetDbExceptionInterpreter());

                string state = se.Execute();

                return StringToArchiveState(state);
            }
            
            /// <summary>
            /// Maps the stored status regardless of case. Null and N give NotArchived, Y gives
            /// Archived, and any other text gives Unknown.
            /// </summary>
            private ArchiveState StringToArchiveState(string input)
            {
                if (input == null)
                {
                    return ArchiveState.NotArchived;
                }

                switch (input.ToUpper())
                {
                    case "Y":
                        return ArchiveState.Archived;
                    case "N":
                        return ArchiveState.NotArchived;
                    default:
                        return ArchiveState.Unknown;
                }
            }
        #endregion
        #region Environment setup

        /// <summary>
        /// Not supported by this archiver; calling it always throws.
        /// </summary>
        public override void RemoveArchivingEnvironment()
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Creates the Archive schema, then the metadata table, which lives in that schema and so
        /// cannot be created first. The two statements share no transaction, so a failure after the
        /// first leaves the schema in place. Both are guarded by existence checks, so running this
        /// again completes the setup. Errors are reported through Message and not rethrown.
        /// </summary>
        public override void SetUpArchivingEnvironment()
            {
            SendMessage(SqlServerArchivingMessages.ArchiveEnvironmentCreateBegin);
            ArchivingDbDatabase d = new ArchivingDbDatabase(ConnectionInformation);

            try
            {
                CreateArchiveSchema();
                CreateArchiveMetadataTable();

                SendMessage(SqlServerArchivingMessages.ArchiveEnvironmentCreateSuccess);
            }
            catch (Exception ex)
            {
                SendMessage(string.Format(SqlServerArchivingMessages.ArchiveEnvironmentCreateFailure, ex.Message));
            }
        }

        /// <summary>
        /// Counts pairs made of a schema named Archive and a user table Archive.ArchiveMetadata.
        /// The join has no condition linking the two, so the count is 1 only when both exist and 0
        /// when either is missing.
        /// </summary>
        public override bool ArchiveEnvironmentExists()
        {
            SendMessage(SqlServerArchivingMessages.ArchiveEnvironmentCheck);
            
            ArchivingDbDatabase d = new ArchivingDbDatabase(ConnectionInformation);

            // Type U limits the match to user tables, so a view of the same name does not count.
            string sql = "SELECT COUNT(*) ARCHIVE_AND_TABLE_EXIST FROM sys.schemas s, sys.objects o \r\n" +
                            "WHERE s.NAME = 'Archive'\r\n" +
                            "AND o.object_id = OBJECT_ID(N'[Archive].[ArchiveMetadata]')\r\n" +
                            "AND o.type in (N'U')";

            ScalarExecutor<int> sqlScalarExecutor = new ScalarExecutor<int>(d.GetDbCommand(sql), d.GetDbExceptionInterpreter());

            bool exists = sqlScalarExecutor.Execute() == 1;

            if (exists)
            {
                SendMessage(SqlServerArchivingMessages.ArchiveEnvironmentFound);
                return exists;
            }
            else
            {
                SendMessage(SqlServerArchivingMessages.ArchiveEnvironmentNotFound);
                return exists;
            }
        }

        /// <summary>
        /// Creates the three-column table used by UpdateMetadata and GetCurrentState, only when no
        /// user table of that name exists. Its column order is what UpdateMetadata's insert relies
        /// on.
        /// </summary>
        private void CreateArchiveMetadataTable(DbConnection connection = null, DbTransaction transaction = null)
        {
            SendMessage(SqlServerArchivingMessages.ArchiveMetadataTableCreateBegin);
            ArchivingDbDatabase d = new ArchivingDbDatabase(ConnectionInformation);

            string sql = @"IF NOT EXISTS (SELECT * FROM sys.objects 
                            WHERE object_id = OBJECT_ID(N'[Archive].[ArchiveMetadata]') AND type in (N'U'))
                            BEGIN
                            CREATE TABLE [Archive].[ArchiveMetadata](
	                            [SourceSchema] [nvarchar](50) NULL,
	                            [SourceTable] [nvarchar](50) NULL,
	                            [ArchivingActive] [nvarchar](1) NULL
                            )
                            END";

            DbCommand c = d.GetDbCommand(sql);
            ConvertCommandToTransactional(c, connection, transaction);
            NonQueryExecutor ne = new NonQueryExecutor(c, d.GetDbExceptionInterpreter());

            ne.Execute();
        }

        /// <summary>
        /// CREATE SCHEMA must be the only statement in its batch. It is therefore run through
        /// sp_executesql inside the existence check, with the schema owned by dbo.
        /// </summary>
        private void CreateArchiveSchema(DbConnection connection = null, DbTransaction transaction = null)
        {
            SendMessage(SqlServerArchivingMessages.ArchiveSchemaCreateBegin);

            ArchivingDbDatabase d = new ArchivingDbDatabase(ConnectionInformation);

            string sql = @"IF NOT EXISTS (SELECT name FROM sys.schemas where name = 'Archive') BEGIN EXEC sp_executesql N'CREATE SCHEMA [Archive] AUTHORIZATION [dbo]' END";

            DbCommand c = d.GetDbCommand(sql);
            ConvertCommandToTransactional(c, connection, transaction);
            NonQueryExecutor ne = new NonQueryExecutor(c, d.GetDbExceptionInterpreter());

            ne.Execute();
        }
        #endregion

        /// <summary>
        /// Detaches every handler so this archiver no longer holds references to its subscribers.
        /// GetInvocationList returns a separate array, so removing handlers while looping over it
        /// is allowed.
        /// </summary>
        public override void Dispose()
        {
            // With no handlers attached there is nothing to remove.
            if (Message == null)
                return;

            foreach (Delegate d in Message.GetInvocationList())
            {
                Message -= (EventHandler<string>)d;
            }
        }
    }
}

/*
 * Read-only repository that lists SQL Server tables with a geometry column and wraps each one as
 * an ArchiveTable. The table list is queried over the data-owner connection. Each table's archive
 * state, and the archiving environment check, go through the management-user connection. Listed
 * items get a DesiredState equal to their CurrentState, so they start out synced. The write
 * methods all throw NotSupportedException.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Text;
using Talbenor.GisLink.Common.Data.Db.Repository;

namespace Talbenor.GisLink.Common.Data.Db.Archiving
{
    public class SqlServerArchiveTableRepository : IRepository<ArchiveTable>
    {
        #region Methods
        public List<ArchiveTable> GetAll()
        {
            return new List<ArchiveTable>(GetMultiple());
        }

        /// <summary>
        /// A null n adds no row limit, while n = 10 adds "TOP(10) " after SELECT. The two column
        /// aliases are the same keys used later to read each row back. The query joins through
        /// sys.columns, so a table with two geometry columns produces two rows. Tables in the
        /// 'Archive' schema are excluded, and results are sorted by schema name, then table name.
        /// </summary>
        private ArchiveTable[] GetMultiple(int? n = null)
        {
            var schemaNameKey = "mySchema"; // 0
            var tableNameKey = "myTable"; // 1

            var commandText = new StringBuilder();
            commandText.Append("SELECT ");
            if (n.HasValue) { commandText.AppendFormat("TOP({0}) ", n.ToString()); }
            commandText.AppendFormat(@" s.[name] {0},
                                t.[name] {1}
                        FROM        sys.schemas s
                        INNER JOIN  sys.tables  t
                        ON s.schema_id = t.schema_id
                        INNER JOIN  sys.columns c
                        ON t.object_id = c.object_id
                        INNER JOIN  sys.types   d
                        ON c.user_type_id = d.user_type_id
                        WHERE d.name = 'geometry'
                        AND s.name != 'Archive'
                        ORDER BY s.name, t.name", schemaNameKey, tableNameKey);

            // The listing query runs over the data-owner connection. The per-table state reads
            // below use the management connection.
            var db = new ArchivingDbDatabase(m_DataOwnerSource.ConnectionInformation);
            var executor = new DataTableFillExecutor(db.GetDbCommand(commandText.ToString()), db.GetDbExceptionInterpreter(), db.GetDbDataAdapter(), new DataTable());
            var recordset = executor.Execute();

            var retVal = new ArchiveTable[recordset.Rows.Count];

            for (int i = 0; i < recordset.Rows.Count; i++)
            {
                var row = recordset.Rows[i];
                var schemaName = row.GetByColumnName<string>(schemaNameKey);
                var tableName = row.GetByColumnName<string>(tableNameKey);

                // The schema and table names are joined with a dot, for example "dbo.Roads", and
                // that string also becomes the item's Id.
                var archiveTable = new ArchiveTable(string.Format("{0}.{1}", schemaName, tableName));
                
                // Each new ArchiveTable refreshes on its own, so every row opens its own archiver
                // and repeats the environment check.
                archiveTable.RefreshState(m_ManagementUserSource.ConnectionInformation);
                // Copying the state makes the item report IsSynced as true, so Sync does nothing
                // until a caller changes DesiredState.
                archiveTable.DesiredState = archiveTable.CurrentState;
                retVal[i] = archiveTable;
            }

            return retVal;
        }

        public ArchiveTable GetById(string id)
        {
            // Unlike the listing methods, this leaves DesiredState as Unknown, so Sync does
            // nothing until it is set. The id is used as the table name without checking that the
            // table exists.
            var retVal = new ArchiveTable(id);
            retVal.RefreshState(m_ManagementUserSource.ConnectionInformation);
            return retVal;
        }

        public ArchiveTable[] GetFirstN(int numberOfItems)
        {
            return GetMultiple(numberOfItems);
        }

        public void Insert(ArchiveTable createdItem)
        {
            throw new NotSupportedException("SQL Server ArchiveTable Repository only supports read (Get*) methods.");
        }

        public bool Remove(ArchiveTable deleteItem)
        {
            throw new NotSupportedException("SQL Server ArchiveTable Repository only supports read (Get*) methods.");
        }

        public bool RemoveById(string id)
        {
            throw new NotSupportedException("SQL Server ArchiveTable Repository only supports read (Get*) methods.");
        }

        public void Update(ArchiveTable updateItem)
        {
            throw new NotSupportedException("SQL Server ArchiveTable Repository only supports read (Get*) methods.");
        }
        #endregion
        #region Fields
        /// <summary>
        /// The management source is used for state lookups and the data-owner source for listing
        /// tables.
        /// </summary>
        private IDbConnectionInformationSource m_ManagementUserSource;
        private IDbConnectionInformationSource m_DataOwnerSource;
        #endregion

        public SqlServerArchiveTableRepository(
                                               IDbConnectionInformationSource managementInfoSource,
                                               IDbConnectionInformationSource dataOwnerSource)
        {
            m_ManagementUserSource = managementInfoSource;
            m_DataOwnerSource = dataOwnerSource;

        }
    }
}

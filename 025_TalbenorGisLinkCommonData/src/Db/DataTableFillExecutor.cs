using Talbenor.DataAccess;
using System.Data;
using System.Data.Common;

namespace Talbenor.GisLink.Common.Data.Db
{

    /// <summary> A <see cref="DbCommandExecutor{DataTable}"/> for fetching <see cref="DataTable"/> results.
    /// 
    /// The <see cref="DataTable"/> is the result of a <see cref="DbDataAdapter"/> filling a <see cref="DataTable"/>.
    /// </summary>
    public class DataTableFillExecutor : DbCommandExecutor<DataTable>
    {
        private DbDataAdapter m_DataAdapter;
        private DataTable m_DataTable;

        /// <summary>Initilaizes the object with a <see cref="DbCommand"/>.</summary>
        /// <param name="command"><see cref="DbCommand"/> to execute</param>
        /// <param name="interpreter"> The exception interpreter for this database. </param>
        /// <param name="adapter"> The DbDataAdapter to use. </param>
        /// <param name="table">The DataTable to fill. </param>
        public DataTableFillExecutor(DbCommand command, DbExceptionInterpreter interpreter, DbDataAdapter adapter, DataTable table)
            : base(command, interpreter)
        {
            m_DataAdapter = adapter;
            m_DataTable = table;
            // The adapter is bound to this command's connection and transaction, so Fill runs
            // inside the same open and close handling as Execute.
            m_DataAdapter.SelectCommand = Command;
        }

        /// <summary> Executes the DataTable query. </summary>
        protected override void ExecuteQuery()
        {
            FillDataTable();
            this.Value = m_DataTable;
        }

        /// <summary> Fill the data table. </summary>
        protected virtual void FillDataTable()
        {
            // Fill appends to any rows already in the supplied table, so reusing a table across
            // executions accumulates its results.
            m_DataAdapter.Fill(m_DataTable);
        }
    }
}

using Talbenor.DataAccess;
using System.Data;
using System.Data.Common;

namespace Talbenor.GisLink.Common.Data.Db
{

    /// <summary> A <see cref="DbCommandExecutor{DataSet}"/> for fetching <see cref="DataSet"/> results.
    /// 
    /// The <see cref="DataSet"/> is the result of a <see cref="DbDataAdapter"/> filling a <see cref="DataSet"/>.
    /// </summary>
    public class DataSetFillExecutor : DbCommandExecutor<DataSet>
    {
        private DataSet m_DataSet;
        private DbDataAdapter m_DataAdapter;

        /// <summary>Initialises the object with a <see cref="DbCommand"/>.</summary>
        /// <param name="command"><see cref="DbCommand"/> to execute</param>
        /// <param name="interpreter"> The exception interpreter for this database. </param>
        /// <param name="adapter"> The DbDataAdapter to use. </param>
        /// <param name="dataSet">The DataSet to fill. </param>
        public DataSetFillExecutor(DbCommand command, DbExceptionInterpreter interpreter, DbDataAdapter adapter, DataSet dataSet)
            : base(command, interpreter)
        {
            m_DataAdapter = adapter;
            m_DataSet = dataSet;
            // Binding SelectCommand here means Fill uses the executor's command, with its timeout
            // and transaction.
            m_DataAdapter.SelectCommand = Command;
        }


        /// <summary> Executes the DataSet query. </summary>
        protected override void ExecuteQuery()
        {
            FillDataSet();
            this.Value = m_DataSet;
        }

        /// <summary> Fill the dataset. </summary>
        protected virtual void FillDataSet()
        {
            // Fill adds tables and rows to the supplied DataSet and keeps whatever it already
            // held.
            m_DataAdapter.Fill(m_DataSet);
        }
    }
}

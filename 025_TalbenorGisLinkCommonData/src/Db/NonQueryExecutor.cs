using Talbenor.DataAccess;
using System.Data.Common;

namespace Talbenor.GisLink.Common.Data.Db
{
    /// <summary> A <see cref="DbCommandExecutor{Int32}"/> for non-query commands (e.g. INSERT). </summary>
    public class NonQueryExecutor : DbCommandExecutor<int>
    {
        /// <summary>
        /// Initialises the object with a <see cref="DbCommand"/>.
        /// </summary>
        /// <param name="command">The command to execute</param>
        /// <param name="interpreter"> The exception interpreter for this database. </param>
        public NonQueryExecutor(DbCommand command, DbExceptionInterpreter interpreter) : base(command, interpreter) { }

        /// <summary> Executes the non-scalar query. </summary>
        protected override void ExecuteQuery()
        {
            // The row count comes straight from the provider, and for statements that change no
            // rows it can be -1 rather than zero.
            int resultRecords = Command.ExecuteNonQuery();
            this.Value = resultRecords;
        }
    }
}

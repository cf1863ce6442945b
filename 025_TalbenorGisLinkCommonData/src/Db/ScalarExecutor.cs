using Talbenor.DataAccess;
using System.Data.Common;

namespace Talbenor.GisLink.Common.Data.Db
{
    /// <summary> A <see cref="DbCommandExecutor{TResult}"/> for scalar commands (e.g. SELECT COUNT(ID) ...). </summary>
    /// <typeparam name="TResult"> The result type of the database query. </typeparam>
    public class ScalarExecutor<TResult> : DbCommandExecutor<TResult>
    {
        /// <summary>
        /// Initialises the object with a <see cref="DbCommand"/>.
        /// </summary>
        /// <param name="command"> The command to execute. </param>
        /// <param name="interpreter"> The exception interpreter for this database. </param>
        public ScalarExecutor(DbCommand command, DbExceptionInterpreter interpreter) : base(command, interpreter) { }

        /// <summary> Executes the scalar query. </summary>
        protected override void ExecuteQuery()
        {
            // A direct cast, so a DBNull or empty result, or a provider type that differs from
            // TResult, throws InvalidCastException.
            object scalar = Command.ExecuteScalar();
            Value = (TResult)scalar;
        }
    }
}

using Talbenor.DataAccess;
using System.Data.Common;

namespace Talbenor.GisLink.Common.Data.Db
{
    /// <summary> A base object for executing a <see cref="DbCommand"/>.
    /// 
    /// It conforms to the Command pattern.
    /// </summary>
    /// <typeparam name="TResult"> The result type of the database query. </typeparam>
    public abstract class DbCommandExecutor<TResult> : IDbCommandExecutor<TResult>
    {
        /// <summary>
        /// Holds the result only after ExecuteQuery has assigned Value, and m_QueryExecuted records
        /// that it has.
        /// </summary>
        protected TResult m_Value;
        protected bool m_QueryExecuted;
        private DbExceptionInterpreter m_Interpreter;

        /// <summary> Construct a DbCommandExecutor. </summary>
        /// <param name="command"> The command to execute. </param>
        /// <param name="interpreter"> The exception interpreter for the database type. </param>
        public DbCommandExecutor(DbCommand command, DbExceptionInterpreter interpreter)
        {
            m_QueryExecuted = false;
            Command = command;
            m_Interpreter = interpreter;
        }

        /// <summary> Executes the command and returns the result. </summary>
        /// <returns> The query result. </returns>
        public TResult Execute()
        {
            // Opening here and closing in finally means every Execute call uses its own open and
            // close cycle unless a transaction holds the connection.
            try
            {
                Connection.OpenIfNotOpen();
                ExecuteQuery();
                return Value;
            }
            catch (DbException exception)
            {
                // Only DbException is translated through the provider's interpreter, and any other
                // exception type passes through unchanged.
                throw m_Interpreter.Interpret(exception);
            }
            finally
            {
                //Close the connection only if there's no transaction
                if (Transaction == null)
                    Connection?.CloseIfOpen();
            }
        }

        /// <summary> Executes the query. </summary>
        protected abstract void ExecuteQuery();

        /// <summary> The query result of the <see cref="ExecuteQuery"/> operation. </summary>
        /// <exception cref="TalbenorDbException"> Cannot retrieve 'value' before successfully completing 'ExecuteQuery'. </exception>
        protected TResult Value
        {
            get
            {
                // A subclass that forgets to assign Value makes Execute throw here instead of
                // returning a default TResult.
                if (!m_QueryExecuted)
                    throw new TalbenorDbException("Cannot retrieve 'Value' before successfully completing 'ExecuteQuery'.");
                return m_Value;
            }
            set
            {
                // Assigning through the setter is the only thing that marks the query as executed,
                // so subclasses must use Value and not m_Value.
                m_QueryExecuted = true;
                m_Value = value;
            }
        }

        /// <summary> The <see cref="DbCommand"/>. </summary>
        public DbCommand Command { get; private set; }

        /// <summary> The <see cref="DbConnection"/>. </summary>
        public DbConnection Connection
        {
            get { return Command.Connection; }
        }

        /// <summary> The <see cref="DbTransaction"/>. </summary>
        public DbTransaction Transaction
        {
            get { return Command.Transaction; }
        }

    }
}

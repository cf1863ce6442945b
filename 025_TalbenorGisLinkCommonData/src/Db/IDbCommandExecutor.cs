using System.Data.Common;

namespace Talbenor.GisLink.Common.Data.Db
{
    // tag::definition[]
    /// <summary>
    /// Provides access to a database command executor, which can be passed to an agent to perform database operations.
    /// </summary>
    /// <typeparam name="TResult">The operation return type.</typeparam>
    public interface IDbCommandExecutor<TResult>
    {
        /// <summary>
        /// Gets the <see cref="DbCommand"/> should be executed by this executor.
        /// </summary>
        DbCommand Command { get; }

        /// <summary>
        /// Gets the <see cref="DbConnection"/> instance for executing the <see cref="Command"/>.
        /// </summary>
        DbConnection Connection { get; }

        /// <summary>
        /// Executes the <see cref="Command"/> to the database.
        /// </summary>
        TResult Execute();

        /// <summary>
        /// Gets the <see cref="DbTransaction"/> instance for executing the <see cref="Command"/>.
        /// </summary>
        DbTransaction Transaction { get; }
    }
    // end::definition[]
}

using System;
using System.Data.Common;

namespace Talbenor.DataAccess
{
    /// <summary>
    /// Each implementation covers the providers named in ProviderInvariants and maps their errors
    /// to TalbenorDbException types.
    /// </summary>
    public interface IDbExceptionInterpreter
    {
        /// <summary>
        ///  Converts a DbException into a more specific one if possible.
        /// </summary>
        Exception Interpret(DbException ex);

        /// <summary>
        /// Invariant names of the providers this interpreter handles.
        /// </summary>
        string[] ProviderInvariants { get; }

        /// <summary>
        /// Determines if the passed exception can be interpreted.
        /// </summary>
        /// <returns>True if the passed exception is recognised; false otherwise.</returns>
        bool RecogniseException(DbException ex);
    }
}

/*
 * TalbenorDbException subtype that OracleExceptionInterpreter produces for two mapped error
 * numbers, keeping the provider exception as inner.
 */
using System;

namespace Talbenor.DataAccess
{
    public class DatabaseLoginException : TalbenorDbException
    {
        public DatabaseLoginException()
            : base()
        { }

        public DatabaseLoginException(string message) : base(message)
        { }

        public DatabaseLoginException(string message, Exception inner)
            : base(message, inner)
        { }
    }
}

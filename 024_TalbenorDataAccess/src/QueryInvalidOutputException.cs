/*
 * TalbenorDbException subtype created when OracleExceptionInterpreter maps a provider error number
 * to it, through the (string, Exception) constructor.
 */
using System;

namespace Talbenor.DataAccess
{
    public class QueryInvalidOutputException : TalbenorDbException
    {
        public QueryInvalidOutputException()
            : base()
        { }

        public QueryInvalidOutputException(string message) : base(message)
        { }

        public QueryInvalidOutputException(string message, Exception inner)
            : base(message, inner)
        { }
    }
}

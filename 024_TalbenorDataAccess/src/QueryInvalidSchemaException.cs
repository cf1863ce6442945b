/*
 * TalbenorDbException subtype created when OracleExceptionInterpreter maps either of two provider
 * error numbers to it, keeping the original as inner.
 */
using System;

namespace Talbenor.DataAccess
{
    public class QueryInvalidSchemaException : TalbenorDbException
    {
        public QueryInvalidSchemaException()
            : base()
        { }

        public QueryInvalidSchemaException(string message) : base(message)
        { }

        public QueryInvalidSchemaException(string message, Exception inner)
            : base(message, inner)
        { }
    }
}

/*
 * Root of the data-access exception types. CreateExceptionInstance calls its (string, Exception)
 * constructor reflectively when no specific mapping applies.
 */
using System;

namespace Talbenor.DataAccess
{
    /// <summary>
    /// Base class for database exceptions.
    /// </summary>
    public class TalbenorDbException : Exception
    {
        public TalbenorDbException()
            : base()
        {

        }

        public TalbenorDbException(string message): base(message)
        {          
        }

        public TalbenorDbException(string message, Exception inner)
            : base(message, inner) 
        {
        }
    }
}

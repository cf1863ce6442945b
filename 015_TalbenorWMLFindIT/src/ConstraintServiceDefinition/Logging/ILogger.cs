/*
 * Records an exception together with a message supplied by the caller.
 */
using System;

namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.Logging
{
    public interface ILogger
    {
        void LogException(string message, Exception ex);
    }
}

using Talbenor.Util;
using Talbenor.Web.UI.Common.Util;

namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.Logging
{
    /// <summary>
    /// A logger which uses the <see cref="ErrorReporter"/> for logging.
    /// </summary>
    public class ErrorReporterLogger : ILogger
    {
        /// <summary>
        /// Logs an exception.
        /// </summary>
        /// <param name="message">Summary of the exception.</param>
        /// <param name="ex">The excepion to log.</param>
        public void LogException(string message, System.Exception ex)
        {
            ErrorReporter.WriteError(message, ex, Utilities.GetErrorLogFolder());
        }
    }
}

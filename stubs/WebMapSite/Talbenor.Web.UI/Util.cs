// Stand-in for the site's utility library (Talbenor.Util): its error log.
using System;
using System.IO;

namespace Talbenor.Util
{
    public static class ErrorReporter
    {
        /// <summary>Appends the message and the exception to ErrorLog.txt in folder.</summary>
        public static void WriteError(string message, Exception ex, string folder)
        {
            File.AppendAllText(Path.Combine(folder, "ErrorLog.txt"), $"{DateTime.Now:yyyy-MM-dd HH:mm:ss} {message}{Environment.NewLine}{ex}{Environment.NewLine}");
        }
    }
}

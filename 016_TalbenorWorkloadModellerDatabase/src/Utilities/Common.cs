using System;
using System.IO;

namespace Talbenor.WorkloadModeller.Utilities
{
    /// <summary>
    /// File name helpers and the log file shared by the Workload Modeller parts.
    /// </summary>
    public static class Common
    {
        private static readonly object logLock = new object();

        /// <summary>
        /// The key of the route-cost database's connection JSON, in the SIS profile and in a saved
        /// calculation's document properties.
        /// </summary>
        public const string Profile_Database_Route_Cost = "WmRouteCostDatabase";

        /// <summary>
        /// Appends a line to the log file, stamped with the time when asked. A log that cannot be
        /// written is skipped: logging never stops the caller.
        /// </summary>
        public static void LogFileWrite(string logFile, string message, bool addTimeStamp)
        {
            if (string.IsNullOrWhiteSpace(logFile))
            {
                return;
            }
            string line = addTimeStamp ? string.Format("{0:yyyy-MM-dd HH:mm:ss} {1}", DateTime.Now, message) : message;
            try
            {
                lock (logLock)
                {
                    File.AppendAllText(logFile, line + Environment.NewLine);
                }
            }
            catch (IOException)
            {
            }
            catch (UnauthorizedAccessException)
            {
            }
        }

        /// <summary>
        /// The file name and extension, without the folder.
        /// </summary>
        public static string GetFileNameFromFullPath(string fullPath)
        {
            return Path.GetFileName((fullPath ?? string.Empty).Replace('\\', Path.DirectorySeparatorChar));
        }

        /// <summary>
        /// The folder of a full file name, ending with a separator so a file name can be appended.
        /// </summary>
        public static string GetFolderFromFileName(string fullPath)
        {
            string folder = Path.GetDirectoryName((fullPath ?? string.Empty).Replace('\\', Path.DirectorySeparatorChar)) ?? string.Empty;
            return folder.Length == 0 || folder.EndsWith(Path.DirectorySeparatorChar.ToString()) ? folder : folder + Path.DirectorySeparatorChar;
        }
    }
}

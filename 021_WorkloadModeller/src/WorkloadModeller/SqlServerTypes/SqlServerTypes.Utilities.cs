using System;
using System.IO;
using System.Text;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using System.Diagnostics;

namespace WorkloadModeller.SqlServerTypes
{
    /// <summary>
    /// Utility class to load the right version of the SqlServerTypes assembly.
    /// The main purpose is to load the native assemblies for x86 and x64 based on user runtime
    /// </summary>
    public class Utilities
    {
        /// <summary>
        /// Loads a native binary.
        /// </summary>
        [DllImport("kernel32.dll", CharSet = CharSet.Auto, SetLastError = true)]
        private static extern IntPtr LoadLibrary(string libraryName);
         
        /// <summary>
        /// Load the native binaries for this project as provided by the Microsoft.SqlServer.Types.
        /// </summary>
        /// <param name="rootApplicationPath">Location of the application</param>
        public static void LoadNativeAssemblies(string rootApplicationPath)
        {
            bool blnSQLServerSpatial110 = false;
            bool blnSQLServerSpatial120 = false;
            bool blnSQLServerSpatial130 = false;

            // check if modules already loaded
            foreach (ProcessModule module in Process.GetCurrentProcess().Modules)
            {
                // Comparison is ordinal and ignores case, since module names can differ in case
                // from the file names.
                if (string.Equals(module.ModuleName, EmbeddedStringLoader.GetString(942354836), StringComparison.OrdinalIgnoreCase)) { blnSQLServerSpatial110 = true; }
                if (String.Equals(module.ModuleName, EmbeddedStringLoader.GetString(942354855), StringComparison.OrdinalIgnoreCase)) { blnSQLServerSpatial120 = true; }
                if (String.Equals(module.ModuleName, EmbeddedStringLoader.GetString(942354757), StringComparison.OrdinalIgnoreCase)) { blnSQLServerSpatial130 = true; }
            }

            // modules not loaded, load them
            if (!blnSQLServerSpatial110) { callapi(rootApplicationPath, EmbeddedStringLoader.GetString(942354836)); }
            // Each library is loaded only if it is not already in the process, and each one is
            // checked separately, so one missing library does not stop the others from loading.
            if (!blnSQLServerSpatial120) { callapi(rootApplicationPath, EmbeddedStringLoader.GetString(942354855)); }
            if (!blnSQLServerSpatial130) { callapi(rootApplicationPath, EmbeddedStringLoader.GetString(942354757)); }
        }

        private static void callapi(string rootApplicationPath, string fileName)
        {
            string strdllFile = Path.Combine(rootApplicationPath, fileName);
            // A missing file gets a warning, but a file that exists and fails to load gets an
            // error showing the Win32 code. Neither case throws, so loading continues with the
            // next library.
            if (File.Exists(strdllFile))
            {
                // SetLastError on the import is what lets GetLastWin32Error report this failed
                // LoadLibrary call.
                if (LoadLibrary(strdllFile) == IntPtr.Zero)
                {
                    ModellerUtilities.ShowMessage(String.Format(EmbeddedStringLoader.GetString(942354776)
                        , fileName, Marshal.GetLastWin32Error()), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }

            }
            else
            {
                ModellerUtilities.ShowMessage(String.Format(EmbeddedStringLoader.GetString(942354689), fileName), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }
        }


    }
}

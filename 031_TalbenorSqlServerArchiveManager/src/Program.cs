/*
 * Starts the archive manager. It checks the licence first and opens the wizard only if the check
 * succeeds, so on failure Main returns and the application ends. The wizard is built for the SQL
 * Server client provider.
 */
using System;
using System.Windows.Forms;

using Talbenor.GisLink.Common.UI;
using Talbenor.GisLink.Common.Utility.Licensing;

using Talbenor.SqlServerArchiveManager.Properties;

namespace Talbenor.SqlServerArchiveManager
{
    static class SqlServerArchiveManagerProgram
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);

            // A false result, whether from a denied licence or an exception, skips the wizard
            // entirely.
            if (CheckLicence("SIS|SQLServerArchiving", "8.0"))
            {
                // This provider string becomes the provider of both the data owner and the
                // management user connections.
                MainForm mainForm = new MainForm(FormText.MainTitle, "System.Data.SqlClient");
                Application.Run(mainForm.Form);
            }
        }

        private static bool CheckLicence(string licenceName, string licenceVersion)
        {
            try
            {
                string message = string.Empty;
                // LicenceCheck fills message through ref, and that message is shown when the check
                // fails.
                bool success = GisLinkLicensing.LicenceCheck(licenceName, licenceVersion, true, ref message);
                if (!success)
                {
                    GisLinkLicensing.LicenceFailureMessageBox(message, FormText.MainTitle);
                }
                return success;
            }
            catch (Exception)
            {
                GisLinkLicensing.LicenceFailureMessageBox(ExceptionMessages.UserFriendlyLicenceFailure, FormText.MainTitle);
                return false;
            }
        }
    }
}

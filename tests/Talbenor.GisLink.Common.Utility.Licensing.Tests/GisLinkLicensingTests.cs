/*
 * Runs the licensing helpers as the add-ins use them. LicenceCheck, in both its out and ref forms,
 * must refuse with the same reason while the server list names this machine. The failure message
 * box blocks until it is closed, so a WinForms timer finds the open message box form, reads it and
 * closes it.
 */
using System;
using System.Reflection;
using System.Windows.Forms;
using Talbenor.GisLink.Common.Utility.Licensing;
using Xunit;

public class GisLinkLicensingTests
{
    [Fact] // As 006 (out) and 031 (ref) call it, with the server list pointing at this machine
    public void LicenceCheckReportsLicenceNotFound()
    {
        Environment.SetEnvironmentVariable("TALBENOR_LICENCE_SERVER_LIST", "localhost");
        try
        {
            GisLinkLicensing.LicenceCheck("SIS|OraSpatialWarehouse", "8.0", true, out bool licenced, out string reason);
            Assert.False(licenced);
            Assert.Equal("Licence not found.", reason);

            string message = string.Empty;
            Assert.False(GisLinkLicensing.LicenceCheck("SIS|SQLServerArchiving", "8.0", true, ref message));
            Assert.Equal("Licence not found.", message);
        }
        finally
        {
            // The variable is process-wide, so it is cleared even when an assertion fails, and
            // other tests never see this server list.
            Environment.SetEnvironmentVariable("TALBENOR_LICENCE_SERVER_LIST", null);
        }
    }

    [Fact]
    public void FailureMessageBoxShowsTheReasonUnderTheTitle()
    {
        string caption = null, text = null;
        bool? ownerTopMost = null;
        var timer = new Timer { Interval = 100 };
        timer.Tick += (sender, e) =>
        {
            foreach (Form form in Application.OpenForms)
            {
                if (form.GetType().Name != "MessageBoxForm")
                    continue;
                timer.Stop();
                caption = form.Text;
                // The body text sits in the non-public field msgbox_text; a form without that
                // field makes GetField return null, and the test then fails.
                text = (string)form.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
                ownerTopMost = form.Owner?.TopMost;
                form.Close();
                return;
            }
        };
        timer.Start();
        GisLinkLicensing.LicenceFailureMessageBox("Licence not found.", "SQL Server Archive Manager");
        timer.Dispose();

        Assert.Equal("SQL Server Archive Manager", caption);
        Assert.Equal("Licence failure: Licence not found.", text);
        Assert.True(ownerTopMost);
    }
}

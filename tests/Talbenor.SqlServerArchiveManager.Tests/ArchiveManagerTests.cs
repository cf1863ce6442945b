using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Talbenor.GisLink.Common.Data.Db;
using Talbenor.GisLink.Common.Data.Db.Archiving;
using Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin;
using Talbenor.GisLink.Common.Utility.Misc;
using Talbenor.SqlServerArchiveManager;
using Talbenor.SqlServerArchiveManager.Properties;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>
/// The archive manager's jobs. No SQL Server can be had here: a closed port on this machine, so
/// each database step ends at its connection, in its own error path.
/// </summary>
public class ArchiveManagerTests
{
    const string Provider = "System.Data.SqlClient";
    const string NoSqlServer = "Data Source=127.0.0.1,1;Initial Catalog=gis;User Id=sa;Password=pw;Connect Timeout=2";

    [Fact] // an unusable licence check and a refusal both end the start after their message
    public void LicenceRefusalEndsTheStart()
    {
        MethodInfo main = typeof(MainForm).Assembly.GetType("Talbenor.SqlServerArchiveManager.SqlServerArchiveManagerProgram")
            .GetMethod("Main", BindingFlags.Static | BindingFlags.NonPublic);
        string previous = Environment.GetEnvironmentVariable("TALBENOR_LICENCE_SERVER_LIST");
        using (var boxes = new MessageBoxes())
        {
            try
            {
                Environment.SetEnvironmentVariable("TALBENOR_LICENCE_SERVER_LIST", null);
                main.Invoke(null, null);
                Environment.SetEnvironmentVariable("TALBENOR_LICENCE_SERVER_LIST", "localhost");
                main.Invoke(null, null);
            }
            finally
            {
                Environment.SetEnvironmentVariable("TALBENOR_LICENCE_SERVER_LIST", previous);
            }
            Assert.Equal(new[] { "Archive Manager|Licence failure: The licence could not be checked.", "Archive Manager|Licence failure: Licence not found." }, boxes.Texts);
            Assert.Empty(Application.OpenForms.OfType<ArchiveManagerWizardForm>());
        }
    }

    [Fact] // the data owner's login, typed in after the introduction, ends in the connection error; nothing is kept and the page stays
    public void DataOwnerLoginEndsInTheConnectionError()
    {
        var saved = (DataOwnerUser.Default.SaveSettings, DataOwnerUser.Default.ConnectionString);
        using (var boxes = new MessageBoxes())
        {
            MainForm main = Wizard.Open();
            using (main.Form)
            {
                var wizard = main.Form.WizardControl;
                Assert.Equal("Archive tables for the data owner database", wizard.Title);
                Assert.Single(Wizard.Descendants(wizard.Pages[0]).OfType<Label>());
                Wizard.PressNext(wizard);
                var page = (SqlServerLoginWizardPage)wizard.SelectedPage;
                Assert.Same(wizard.Pages[1], page);
                Assert.Equal("Provide the data owner database credentials", wizard.Title);

                page.Server = "127.0.0.1,1";
                page.Username = "gis_owner";
                page.Password = "owner-pw";
                Wizard.Descendants(page).OfType<ComboBox>().Single().Text = "gis";
                Wizard.PressNext(wizard);

                Assert.StartsWith("Connection attempt failed|", boxes.Texts.Single());
                Assert.Same(page, wizard.SelectedPage);
                Assert.False(page.AllowNext);
                Assert.True(string.IsNullOrEmpty(main.DataOwnerLogin.ConnectionInformation.ConnectionString));
                Assert.Equal(saved, (DataOwnerUser.Default.SaveSettings, DataOwnerUser.Default.ConnectionString));
            }
        }
    }

    [Fact] // the management login, saved encrypted as a passed test saves it, fills its page again; its test on Next ends in the connection error
    public void ManagementLoginIsSavedEncryptedAndReadBack()
    {
        var before = (ManagementUser.Default.SaveSettings, ManagementUser.Default.ConnectionString);
        try
        {
            var persistence = new ManagementUserLoginPersistence();
            persistence.PersistingConnectionString = true;
            persistence.ConnectionString = new DbConnectionInformation("Data Source=127.0.0.1,1;Integrated Security=False;User ID=archive_manager;Password=manager-pw;Initial Catalog=gis", Provider);
            ManagementUser.Default.Reload();
            Assert.DoesNotContain("manager-pw", ManagementUser.Default.ConnectionString);
            Assert.DoesNotContain("archive_manager", ManagementUser.Default.ConnectionString);

            using (var boxes = new MessageBoxes())
            {
                MainForm main = Wizard.Open();
                using (main.Form)
                {
                    var wizard = main.Form.WizardControl;
                    // As after the data owner's login has passed its test.
                    wizard.NextPage(wizard.Pages[2], true);
                    var page = (SqlServerLoginWizardPage)wizard.SelectedPage;
                    Assert.Equal("Provide a management user for the data owner database", wizard.Title);
                    Assert.Equal(new[] { "127.0.0.1,1", "archive_manager", "manager-pw" }, new[] { page.Server, page.Username, page.Password });
                    Assert.True(page.PersistingDetails);
                    Assert.True(page.AllowNext);

                    Wizard.PressNext(wizard);
                    Assert.StartsWith("Connection attempt failed|", boxes.Texts.Single());
                    Assert.Same(page, wizard.SelectedPage);
                    Assert.True(string.IsNullOrEmpty(main.ManagementUserLogin.ConnectionInformation.ConnectionString));
                }
            }
        }
        finally
        {
            ManagementUser.Default.SaveSettings = before.SaveSettings;
            ManagementUser.Default.ConnectionString = before.ConnectionString;
            ManagementUser.Default.Save();
        }
    }

    [Fact] // the table list is read through the data owner's login, which ends in the connection error
    public void TableChoiceEndsInTheConnectionError()
    {
        using (var boxes = new MessageBoxes())
        {
            MainForm main = Wizard.Open();
            using (main.Form)
            {
                var wizard = main.Form.WizardControl;
                // As the two logins leave them once their tests have passed.
                main.DataOwnerLogin.ConnectionInformation = new DbConnectionInformation(NoSqlServer, Provider);
                main.ManagementUserLogin.ConnectionInformation = new DbConnectionInformation(NoSqlServer, Provider);
                wizard.NextPage(wizard.Pages[3], true);

                Assert.Equal("Archive Table Choice for the data owner database", wizard.Title);
                Assert.StartsWith("Error|", boxes.Texts.Single());
                Assert.False(wizard.Pages[3].AllowNext);
                Assert.Null(Wizard.Field<ArchiveTableChoiceControl>(main, "m_TableChoice").Model.ArchiveTableCollection);
            }
        }
    }

    static (List<string> log, ProgressStatus status) RunProgress(Dictionary<string, ArchiveTable> chosen)
    {
        MainForm main = Wizard.Open();
        using (main.Form)
        {
            var wizard = main.Form.WizardControl;
            main.ManagementUserLogin.ConnectionInformation = new DbConnectionInformation(NoSqlServer, Provider);
            // As the table choice page queues the ticked tables, then goes on.
            Wizard.Field<ArchiveTableChoiceControl>(main, "m_TableChoice").Model.ArchiveTablesToBeSynced = chosen;
            wizard.NextPage(wizard.Pages[4], true);
            var progress = Wizard.Field<ArchivingProgressPageControl>(main, "m_Progress");
            Wizard.WaitFor(() => wizard.Pages[4].AllowNext);

            Assert.True(wizard.Pages[4].AllowNext);
            Assert.Equal("Table Processing Complete", wizard.Title);
            var log = Wizard.Descendants(wizard.Pages[4]).OfType<ListBox>().Single().Items.Cast<string>().ToList();
            // Finish closes the window, and with it the program.
            Wizard.PressNext(wizard);
            Assert.True(main.Form.IsDisposed);
            return (log, progress.Model.ProgressStatus);
        }
    }

    [Fact] // archiving a chosen table starts its transaction at the management connection, fails there and finishes
    public void ArchivingEndsInTheConnectionError()
    {
        var roads = new ArchiveTable("dbo.Roads", ArchiveState.NotArchived, ArchiveState.Archived);
        var (log, status) = RunProgress(new Dictionary<string, ArchiveTable> { { roads.Table, roads } });

        Assert.Equal(2, log.Count);
        Assert.Equal("Beginning archive transaction.", log[0]);
        Assert.NotEmpty(log[1]);
        Assert.Equal(ProgressStatus.Failed, status);
        Assert.Equal(ArchiveState.NotArchived, roads.CurrentState);
    }

    [Fact] // with no table chosen the page says so and finishes at once
    public void NoChosenTableFinishesAtOnce()
    {
        var (log, status) = RunProgress(new Dictionary<string, ArchiveTable>());

        Assert.Equal(new[] { "No tables selected" }, log);
        Assert.Equal(ProgressStatus.Succeeded, status);
    }
}

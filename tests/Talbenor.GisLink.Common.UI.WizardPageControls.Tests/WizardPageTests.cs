/*
 * Drives wizard pages with their controllers and models wired as the programs wire them, usually
 * in a shown form so load-time handlers run. Pages that need a server run to the Oracle host or
 * the closed SQL Server port, and the tests check that failure leaves Next disabled and nothing
 * saved or published. The rest use the in-memory classes to check caching, extents validation and
 * saving, the archive state queue, option flags, progress reporting and dirty tracking.
 * MessageBoxes wraps each flow that shows a box, so boxes close by themselves and their
 * "title|text" strings can be compared.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Oracle.ManagedDataAccess.Client;
using Talbenor.DataAccess;
using Talbenor.GisLink.Common.Data.Db;
using Talbenor.GisLink.Common.Data.Db.Archiving;
using Talbenor.GisLink.Common.UI.DirtyTracking;
using Talbenor.GisLink.Common.UI.WizardPageControls.ArchiveTableChoice;
using Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin;
using Talbenor.GisLink.Common.UI.WizardPageControls.DbSetExtents;
using Talbenor.GisLink.Common.UI.WizardPageControls.DbTable;
using Talbenor.GisLink.Common.UI.WizardPageControls.GenericProgress;
using Talbenor.GisLink.Common.UI.WizardPageControls.SisValidateGeom;
using Talbenor.GisLink.Common.UI.WizardPageControls.WarehouseConfig;
using Talbenor.GisLink.Common.Utility.Geo;
using Talbenor.GisLink.Common.Utility.Misc;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

public class WizardPageTests
{
    // SQL Server cannot be had here: a closed port on this machine, so its jobs end at the connection.
    const string NoSqlServer = "Data Source=127.0.0.1,1;Initial Catalog=gis;User Id=sa;Password=pw;Connect Timeout=2";

    /// <summary>
    /// The label texts the SQL Server login page shows. One of them is checked on the save
    /// checkbox.
    /// </summary>
    static SqlServerLoginWizardPageConfig Labels() => new SqlServerLoginWizardPageConfig
    {
        CatalogChoiceLabel = "Catalog:", LoginNameInputLabel = "Login Name:", NtAuthChoiceLabel = "Windows authentication",
        PasswordInputLabel = "Password:", SaveDetailsLabel = "Save this connection:", ServerNameLabel = "Server:",
        SqlServerAuthChoiceLabel = "SQL Server login", ConnectionFailedLabel = "Connection attempt failed",
        ConnectionSucceededLabel = "Connection successful", OptionalInfoLabel = "Optional"
    };

    [Fact]
    public void OracleLoginRestoresSavedDetailsAndRunsToTheConnection()
    {
        var persistence = new ProfileLoginPersistence { PersistingConnectionDetails = true };
        // The saved user and server are put back into the page when it is entered, and the
        // password starts empty.
        persistence.ConnectionDetails = new Dictionary<string, string> { { "Username", "gis" }, { "Server", "orahost/XE" } };
        var container = new Container();
        var page = new DbLoginWizardPage("Select Oracle connection:");
        new OracleLoginController(page, new DbLoginModel(), persistence, container);
        using (var boxes = new MessageBoxes())
        using (var form = Ui.Host(page))
        {
            Assert.Equal(new[] { "gis", "orahost/XE", "" }, new[] { page.Username, page.Server, page.Password });
            Assert.True(page.PersistingDetails);
            page.Password = "secret";
            // Invokes the test handler directly against the unreachable host.
            page.ConnTest_Click(page, EventArgs.Empty);
            // The box has an empty title, and its text begins with "Connection failed:" and a
            // CRLF.
            Assert.StartsWith("|Connection failed: \r\n ", boxes.Texts.Single());
            // A failed test leaves Next disabled and hands no database to the container.
            Assert.False(page.AllowNext);
            Assert.Null(container.Db);
        }
    }

    [Fact]
    public void OracleLoginSavesDetailsOnlyAfterAWorkingTest()
    {
        var persistence = new ProfileLoginPersistence();
        var model = new DbLoginModel();
        var page = new DbLoginWizardPage("Select Oracle connection:");
        var controller = new OracleLoginController(page, model, persistence, new Container());
        using (var boxes = new MessageBoxes())
        {
            // Before any successful test, asking to save changes nothing.
            controller.SetLoginDetails(true, "gis", "orahost");
            Assert.False(persistence.PersistingConnectionDetails);
            // Setting the status to success shows the success box at once, through the model's
            // change handling.
            model.ConnectionStatus = new DbConnectionStatus(true, null);
            Assert.Equal("|Connection succeeded.", boxes.Texts.Single());
            // After a success, saving stores the user and server and also puts the server into the
            // page.
            controller.SetLoginDetails(true, "gis", "orahost");
            Assert.True(persistence.PersistingConnectionDetails);
            Assert.Equal(new[] { "gis", "orahost" }, new[] { persistence.ConnectionDetails["Username"], persistence.ConnectionDetails["Server"] });
            Assert.Equal("orahost", page.Server);
            // Turning saving off blanks both stored values.
            controller.SetLoginDetails(false, "gis", "orahost");
            Assert.Equal(new[] { "", "" }, new[] { persistence.ConnectionDetails["Username"], persistence.ConnectionDetails["Server"] });
        }
    }

    [Fact]
    public void SqlServerLoginStartsFromItsDefaultsAndRunsToTheConnection()
    {
        // Only the provider name is given, so the connection string starts empty.
        var first = new DbConnectionInformation("System.Data.SqlClient");
        var source = new Source { ConnectionInformation = first };
        var persistence = new SettingsLoginPersistence();
        var login = new SqlServerLoginControl("Provide the data owner database credentials", Labels(), persistence, source, false);
        var page = (SqlServerLoginWizardPage)login.View;
        using (var boxes = new MessageBoxes())
        using (var form = Ui.Host(page))
        {
            // Server authentication is the default, and Next starts disabled.
            Assert.True(page.UseServerAuthentication);
            Assert.False(page.AllowNext);
            page.Server = "127.0.0.1,1";
            page.Username = "sa";
            page.Password = "pw";
            // Builds connection details from the typed fields for the provider the controller
            // reports.
            var details = page.GetDetailsFromControls(login.Controller.GetProvider());
            Assert.Equal("sa", details.GetValueFromKey("user id"));
            // Caps the wait at two seconds so the refused connection cannot stall the test.
            details.AddToConnectionString("Connect Timeout", "2");
            login.Controller.SetLoginDetails(false, details);
            // This controller throws from TestLogin instead of showing a box, as the empty box
            // list below confirms.
            Assert.Throws<TalbenorDbException>(() => login.Controller.TestLogin());
            Assert.False(page.AllowNext);
            // The source still holds the original object, so a failed test publishes nothing.
            Assert.Same(first, source.ConnectionInformation);
            Assert.Empty(boxes.Texts);
        }
    }

    [Fact]
    public void SqlServerLoginFillsThePageFromASavedWindowsLogin()
    {
        // Integrated Security in the saved string selects Windows authentication on the page.
        var persistence = new SettingsLoginPersistence
        {
            PersistingConnectionString = true,
            ConnectionString = new DbConnectionInformation("Data Source=127.0.0.1,1;Integrated Security=True;Initial Catalog=gis", "System.Data.SqlClient")
        };
        var login = new SqlServerLoginControl("Provide a management user", Labels(), persistence, new Source(), false);
        var page = (SqlServerLoginWizardPage)login.View;
        using (var boxes = new MessageBoxes())
        using (var form = Ui.Host(page))
        {
            // Restoring the saved login shows no box.
            Assert.Equal(new string[0], boxes.Texts);
            Assert.True(page.UseNTAuthentication);
            Assert.Equal("127.0.0.1,1", page.Server);
            Assert.True(page.PersistingDetails);
            Assert.Equal("gis", page.GetDetailsFromControls("System.Data.SqlClient").GetValueFromKey("Initial Catalog"));
            // With the saved details restored, Next is enabled without a new test.
            Assert.True(page.AllowNext);
            Assert.Equal("Save this connection:", Ui.Find<CheckBox>(page, "SaveDetails_CheckBox").Text);
        }
    }

    /// <summary>
    /// Wires a set-extents page to its controller, with the given database held in a Container.
    /// </summary>
    static (DbSetExtentWizardPage page, DbSetExtentsController controller, DbSetExtentsModel model, SpatialTableModel tables) SetExtents(SpatialDatabase db)
    {
        var page = new DbSetExtentWizardPage("Select a Table to set the extents of:", 25);
        var model = new DbSetExtentsModel();
        var tables = new SpatialTableModel();
        return (page, new DbSetExtentsController(page, model, tables, new Container { Db = db }), model, tables);
    }

    [Fact]
    public void SetExtentsRunsToTheOracleConnection()
    {
        // The form is not shown, so the first NextPage enters the page. Listing tables on the
        // Oracle host lets the OracleException out and leaves the table list null.
        var (page, _, _, tables) = SetExtents(new OracleSpatialDatabase("orahost/XE", "gis", "pw"));
        using (var form = Ui.Host(false, page))
        {
            Assert.Throws<OracleException>(() => form.WizardControl.NextPage());
            Assert.Null(tables.TableList);
        }
    }

    [Fact]
    public void SetExtentsCalculatesChecksAndSavesTheSelectedTable()
    {
        var db = new MemorySpatialDatabase { Calculated = new SpatialExtents(1, 2, 30, 40) };
        db.Tables.Add(new SpatialTableMetaData("ROADS", "GEOMETRY"));
        // The stored metadata differs from Calculated, so the test can tell which one the page
        // shows.
        db.Stored["ROADS"] = new SpatialTableMetaData("ROADS", "GEOMETRY", 0, 0, 10, 10, "0", 0.005);
        var (page, controller, model, tables) = SetExtents(db);
        using (var boxes = new MessageBoxes())
        using (var form = Ui.Host(page))
        {
            Assert.Single(tables.TableList);
            controller.SetSelectedTable(tables.TableList[0]);
            controller.GetSelectedTableSpatialMetadata();
            // Asking twice reads the database once, because the controller keeps the metadata of
            // the selected table.
            controller.GetSelectedTableSpatialMetadata();
            Assert.Equal(1, db.MetadataReads);
            // Looks for a textbox showing 10, one of the stored extents, among the first textbox's
            // siblings.
            Assert.Equal("10", Ui.Find<TextBox>(page).Parent.Controls.OfType<TextBox>().Select(t => t.Text).FirstOrDefault(t => t == "10"));

            // Calculating takes the SRID from GetSridFromGeom and the extents from the
            // calculation, for example upper X 30. It then marks the cache Invalid.
            controller.CalculateSpatialExtents();
            Assert.Equal(ProgressStatus.Succeeded, model.CalculateExtentsProgress);
            Assert.Equal("27700", tables.SelectedTableData.SRID);
            Assert.Equal(30, tables.SelectedTableData.Extents.UpperX);
            Assert.Equal(CacheStatus.Invalid, tables.SelectedTableData.Cache);

            // Lower X 10 is above upper X 0, so the check fails, nothing is written and a box
            // explains why.
            controller.SaveExtents(10, 0, 0, 5);
            Assert.False(model.ExtentsValid);
            Assert.Empty(db.Writes);
            // Valid extents are written with the SRID from the calculation.
            controller.SaveExtents(1, 2, 30, 40);
            Assert.Equal(new[] { "ROADS 27700 1 2 30 40" }, db.Writes);
            // Box texts are split at the bar so only the message part is compared.
            Assert.Equal(new[] { "Extents are invalid. Please check and try again.", "Save successful." }, boxes.Texts.Select(t => t.Split('|')[1]));

            db.CalculateFailure = new Exception("ORA-00942: table or view does not exist");
            // A missing-table error sets ERROR, shows a third box and leaves the connection
            // closed.
            controller.CalculateSpatialExtents();
            Assert.Equal(ProgressStatus.ERROR, model.CalculateExtentsProgress);
            Assert.Equal(3, boxes.Texts.Count);
            Assert.Equal(ConnectionState.Closed, db.Connection.State);

            // Any other failure is shown as it is, and the page is free again.
            db.CalculateFailure = new Exception("ORA-03113: end-of-file on communication channel");
            controller.CalculateSpatialExtents();
            Assert.Equal(ProgressStatus.ERROR, model.CalculateExtentsProgress);
            Assert.Equal("ORA-03113: end-of-file on communication channel", boxes.Texts.Last().Split('|')[1]);
            // The list box is enabled again after the failure, so another table can be picked.
            Assert.True(Ui.Find<ListBox>(page).Enabled);
        }
    }

    /// <summary>
    /// Builds a warehouse options page over an in-memory database that lists the given names.
    /// </summary>
    static (WarehouseConfigWizardPage page, WarehouseConfigModel config, SpatialTableModel tables) Options(params string[] tableNames)
    {
        var db = new MemorySpatialDatabase();
        db.Tables.AddRange(tableNames.Select(t => new SpatialTableMetaData(t, "GEOMETRY")));
        var page = new WarehouseConfigWizardPage("Select a table:");
        var config = new WarehouseConfigModel();
        var tables = new SpatialTableModel();
        new WarehouseConfigController(page, config, tables, new Container { Db = db });
        return (page, config, tables);
    }

    [Fact]
    public void TableListOffersOnlyShortNamesAndCommitsTheChoice()
    {
        var (page, config, tables) = Options("ROADS", "TOPOGRAPHICLINE");
        using (var form = Ui.Host(page))
        {
            var list = Ui.Find<ListBox>(page);
            Assert.Equal(2, list.Items.Count);
            // The box is ticked before selecting, so the commit below carries that choice.
            Ui.Find<CheckBox>(page, "EsriCheckBox").Checked = true;
            list.SelectedIndex = 1;
            // Both names are listed, but only ROADS enables Next.
            Assert.False(page.AllowNext);
            list.SelectedIndex = 0;
            Assert.True(page.AllowNext);
            // NextPage commits the selection into the shared table model and the command flags
            // into the config.
            form.WizardControl.NextPage();
            Assert.Equal("ROADS", tables.SelectedTableData.TableName);
            Assert.Equal(WarehouseConfigTableCommands.Esri, config.ConfigCommands);
        }
    }

    [Fact]
    public void WarehouseOptionsBecomeTheFlagsTheProgressReads()
    {
        var (page, config, tables) = Options("ROADS");
        // A second controller on the same page and model is used to call SetConfigCommands
        // directly.
        var controller = new WarehouseConfigController(page, config, tables, new Container());
        WarehouseConfigModelChangeEventArgs seen = null;
        config.ConfigCommands_Changed += (s, e) => seen = e;
        // The last two arguments set the two MapInfo style flags, and the result has no
        // compatibility flag.
        controller.SetConfigCommands(false, false, true, true);
        Assert.True(config.ConfigCommands.HasFlag(WarehouseConfigTableCommands.IsMapinfoStyled));
        Assert.True(config.ConfigCommands.HasFlag(WarehouseConfigTableCommands.UseStyleSheet));
        Assert.False(config.ConfigCommands.HasFlag(WarehouseConfigTableCommands.IsCompatible));
        // The change event carries the enabled state for the dependent checkboxes, and the page
        // applies it to them.
        Assert.True(seen.MapInfoMasterMapEnabled);
        Assert.False(seen.EsriMaterialisedEnabled);
        Assert.True(Ui.Find<CheckBox>(page, "MasterMapStylesCheckBox").Enabled);
        Assert.False(Ui.Find<CheckBox>(page, "EsriMaterialisedCheckBox").Enabled);
    }

    /// <summary>
    /// A progress controller with a fixed script. It sets the step count from Lines and reports
    /// each line, or throws when Fail is set.
    /// </summary>
    class ListingProgressController : GenericProgressController
    {
        public string[] Lines = { "One.", "Two.", "Three." };
        public bool Fail;
        public ListingProgressController(IGenericProgressView view, IGenericProgressModel model) : base(view, model) { }
        /// <summary>
        /// Exposes the base class's failure flag to the test.
        /// </summary>
        public bool Failed => m_progressFailure;
        public override void SetInitialState() => Model.Steps = Lines.Length;
        protected override void DoProgress()
        {
            // Throws before any status change, to see how BeginProgress handles a failing
            // DoProgress.
            if (Fail) throw new InvalidOperationException();
            SetStatus(ProgressStatus.InProgress);
            foreach (var line in Lines)
                m_progress.Report(line);
            SetStatus(ProgressStatus.Finished);
        }
    }

    [Fact]
    public void GenericProgressShowsEachReportAndFinishes()
    {
        var before = SynchronizationContext.Current;
        // A WinForms context is installed so anything that captures the current context posts back
        // to this thread. The earlier context is restored in finally.
        SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
        try
        {
            var page = new GenericProgressWizardPage("Update in progress:", "Update Complete", true);
            var model = new GenericProgressModel();
            var controller = new ListingProgressController(page, model);
            var shown = new List<string>();
            model.ProgressOutput_Add += (s, e) => shown.Add(e.Output);
            using (var form = Ui.Host(page))
            {
                // Pumps messages for at most about one second (100 rounds of 10 ms) until all
                // three lines have arrived.
                for (int i = 0; i < 100 && shown.Count < 3; i++)
                {
                    Application.DoEvents();
                    Thread.Sleep(10);
                }
                Assert.Equal(controller.Lines, shown);
                Assert.Equal(3, Ui.Find<ListBox>(page).Items.Count);
                // When finished, the page allows both directions and the wizard title changes to
                // the completion text.
                Assert.True(page.AllowNext);
                Assert.True(page.AllowBack);
                Assert.Equal("Update Complete", form.WizardControl.Title);
                Assert.False(controller.Failed);
                controller.Fail = true;
                // BeginProgress does not rethrow. It sets the failure flag and marks the model
                // Failed.
                controller.BeginProgress();
                Assert.True(controller.Failed);
                Assert.Equal(ProgressStatus.Failed, model.ProgressStatus);
            }
        }
        finally
        {
            SynchronizationContext.SetSynchronizationContext(before);
        }
    }

    [Fact]
    public void ArchiveTableChoiceRunsToTheSqlServerConnection()
    {
        var source = new Source { ConnectionInformation = new DbConnectionInformation(NoSqlServer, "System.Data.SqlClient") };
        var page = new ArchiveTableChoiceWizardPage("Archive Table Choice for the data owner database");
        var model = new ArchiveTableChoiceModel();
        // The repository reads through the same closed-port source.
        new ArchiveTableChoiceController(page, model, source, new SqlServerArchiveTableRepository(source, source));
        using (var boxes = new MessageBoxes())
        using (var form = Ui.Host(page))
        {
            // Loading the table list on entry fails and shows a box titled Error.
            Assert.StartsWith("Error|", boxes.Texts.Single());
            Assert.Null(model.ArchiveTableCollection);
            Assert.False(page.AllowNext);
        }
    }

    [Fact]
    public void ArchiveTableChoiceQueuesOnlyTablesWhoseStateChanges()
    {
        var repository = new MemoryArchiveRepository();
        // One table is not archived and one is archived, each with matching states, so nothing is
        // queued at first.
        repository.Tables.Add(new ArchiveTable("dbo.Roads", ArchiveState.NotArchived, ArchiveState.NotArchived));
        repository.Tables.Add(new ArchiveTable("dbo.Rivers", ArchiveState.Archived, ArchiveState.Archived));
        var page = new ArchiveTableChoiceWizardPage("Archive Table Choice for the data owner database");
        var model = new ArchiveTableChoiceModel();
        new ArchiveTableChoiceController(page, model, new Source(), repository);
        using (var form = Ui.Host(page))
        {
            var grid = Ui.Find<DataGridView>(page);
            Assert.Equal(3, grid.Columns.Count);
            Assert.Equal(2, grid.Rows.Count);
            var roads = grid.Rows.Cast<DataGridViewRow>().Single(r => (string)r.Cells["Table"].Value == "dbo.Roads");
            Assert.False((bool)roads.Cells["Archived"].Value);
            // Ticking Archived queues Roads with desired state ArchiveableOrArchived and enables
            // Next.
            roads.Cells["Archived"].Value = true;
            Assert.Equal(ArchiveState.ArchiveableOrArchived, model.ArchiveTablesToBeSynced["dbo.Roads"].DesiredState);
            Assert.True(page.AllowNext);
            // Unticking returns Roads to its stored state, so it leaves the queue.
            roads.Cells["Archived"].Value = false;
            Assert.Empty(model.ArchiveTablesToBeSynced);
        }
    }

    [Fact]
    public void ValidateGeometryListsOverlaysAndReportsTheFixedItems()
    {
        var logic = new MapLogic();
        var page = new SisValidateGeomWizardPage("Select Overlay to Validate:");
        var controller = new SisValidateGeomController(page, new SisValidateGeomModel(), logic);
        using (var boxes = new MessageBoxes())
        using (var form = Ui.Host(page))
        {
            // The list shows the overlay names in order.
            Assert.Equal(logic.Overlays, Ui.Find<ListBox>(page).Items.Cast<string>());
            controller.SetSelectedOverlayIndex(1);
            controller.Validate();
            // Validate passes the selected index to the logic.
            Assert.Equal(new[] { 1 }, logic.Validated);
            logic.Failure = new InvalidOperationException("No map is open");
            controller.Validate();
            // Success shows the fixed count under the "Validate Geometry" title. Failure shows the
            // exception message as the title and "Validate failed." as the text.
            Assert.Equal(new[] { "Validate Geometry|Fixed 3 items.", "No map is open|Validate failed." }, boxes.Texts);
        }
    }

    [Fact]
    public void DirtyTrackedFieldsDecideWhetherCommitSaves()
    {
        var text = new DirtyTrackedTextBox();
        var check = new DirtyTrackedCheckBox();
        var radio = new DirtyTrackedRadioButton();
        var tracked = new List<IControlDirtyTrackable>();
        foreach (IControlDirtyTrackable control in new Control[] { text, check, radio })
        {
            control.Register(tracked);
            // Each control starts dirty until EstablishCleanValue records its current value as
            // clean.
            Assert.True(control.CheckIsDirty());
            control.EstablishCleanValue();
            Assert.False(control.CheckIsDirty());
        }
        text.Text = "x";
        radio.Checked = true;
        // Only the edited text box and radio button report dirty, while the untouched check box
        // stays clean.
        Assert.Equal(new[] { true, false, true }, tracked.Select(c => c.CheckIsDirty()));

        var persistence = new ProfileLoginPersistence { PersistingConnectionDetails = true };
        var model = new DbLoginModel();
        var page = new DbLoginWizardPage("Select Oracle connection:");
        var controller = new OracleLoginController(page, model, persistence, new Container());
        using (new MessageBoxes())
        {
            // The password box is not tracked: it is never saved.
            Assert.Equal(3, page.DirtyTrackedControls.Count);
            // Called directly because this page is not hosted in a form.
            controller.SetInitialState();
            // Marks the connection as tested so that commit is able to save.
            model.ConnectionStatus = new DbConnectionStatus(true, null);
            page.Password = "changed";
            // Only the untracked password changed, so nothing is dirty and commit leaves the
            // stored server empty.
            page.DbLoginWizardPage_Commit(page, new AeroWizard.WizardPageConfirmEventArgs());
            Assert.Equal("", persistence.ConnectionDetails["Server"]);
            page.Server = "orahost";
            // Editing the tracked server field makes commit save it.
            page.DbLoginWizardPage_Commit(page, new AeroWizard.WizardPageConfirmEventArgs());
            Assert.Equal("orahost", persistence.ConnectionDetails["Server"]);
        }
    }
}

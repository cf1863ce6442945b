/*
 * Each class implements one interface or base class that the wizard pages take, exposing public
 * fields and counters. Tests set those fields to pick a path and read them to see what a page did.
 * Members the tests do not need throw NotSupportedException, so an unexpected call fails the test
 * rather than passing quietly. Ui builds a WizardControlForm around pages and searches a control
 * tree by type and name.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Forms;
using Talbenor.GisLink.Common.Data.Db;
using Talbenor.GisLink.Common.Data.Db.Archiving;
using Talbenor.GisLink.Common.Data.Db.Repository;
using Talbenor.GisLink.Common.UI.WizardPageControls;
using Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin;
using Talbenor.GisLink.Common.UI.WizardPageControls.SisValidateGeom;
using Talbenor.GisLink.Common.Utility.Geo;

// What the programs hand in to these pages (a SIS profile, user settings, a SIS map), held in
// memory, and an in-memory spatial database for the rules the Oracle pages rest on.

class Container : ISpatialDbContainer
{
    public SpatialDatabase Db { get; set; }
}

class Source : IDbConnectionInformationSource
{
    public IDbConnectionInformation ConnectionInformation { get; set; }
}

class ProfileLoginPersistence : DbLoginPersistence
{
    public override bool PersistingConnectionDetails { get; set; }
    /// <summary>
    /// Starts with both keys the tests read, each empty, so lookups never miss.
    /// </summary>
    public override Dictionary<string, string> ConnectionDetails { get; set; } = new Dictionary<string, string> { { "Username", "" }, { "Server", "" } };
}

class SettingsLoginPersistence : IDbLoginPersistence
{
    public bool PersistingConnectionString { get; set; }
    public DbConnectionInformation ConnectionString { get; set; }
    /// <summary>
    /// Clearing drops the whole object rather than emptying its fields.
    /// </summary>
    public void ClearConnectionString() => ConnectionString = null;
}

class MemoryArchiveRepository : IRepository<ArchiveTable>
{
    public List<ArchiveTable> Tables = new List<ArchiveTable>();
    public List<ArchiveTable> GetAll() => Tables;
    /// <summary>
    /// Single throws on an unknown or duplicated id.
    /// </summary>
    public ArchiveTable GetById(string id) => Tables.Single(t => t.Id == id);
    /// <summary>
    /// Take returns every table when n exceeds the count.
    /// </summary>
    public ArchiveTable[] GetFirstN(int n) => Tables.Take(n).ToArray();
    /// <summary>
    /// The write operations throw. Only the reads are used by the table choice page.
    /// </summary>
    public void Insert(ArchiveTable item) => throw new NotSupportedException();
    public bool Remove(ArchiveTable item) => throw new NotSupportedException();
    public bool RemoveById(string id) => throw new NotSupportedException();
    public void Update(ArchiveTable item) => throw new NotSupportedException();
}

class MapLogic : ISisValidateGeomLogic
{
    /// <summary>
    /// Two names by default. A test may change the list before the page loads it.
    /// </summary>
    public List<string> Overlays = new List<string> { "Roads", "Buildings" };
    public List<int> Validated = new List<int>();
    /// <summary>
    /// When set, ValidateItems throws it before recording anything.
    /// </summary>
    public Exception Failure;
    public int GetOverlaysNumber() => Overlays.Count;
    public List<string> GetOverlayNames() => Overlays;
    /// <summary>
    /// Records each requested index in order and always reports three fixed items.
    /// </summary>
    public int ValidateItems(int overlayIndex)
    {
        if (Failure != null) throw Failure;
        Validated.Add(overlayIndex);
        return 3;
    }
}

/// <summary>
/// Tracks open or closed state and nothing else. Commands and transactions cannot be created from
/// it.
/// </summary>
class MemoryConnection : DbConnection
{
    /// <summary>
    /// Starts as Closed, the enum's zero value.
    /// </summary>
    ConnectionState m_State;
    public override string ConnectionString { get; set; }
    public override string Database => "";
    public override string DataSource => "";
    public override string ServerVersion => "";
    public override ConnectionState State => m_State;
    public override void ChangeDatabase(string databaseName) { }
    public override void Open() => m_State = ConnectionState.Open;
    public override void Close() => m_State = ConnectionState.Closed;
    protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel) => throw new NotSupportedException();
    protected override DbCommand CreateDbCommand() => throw new NotSupportedException();
}

class MemorySpatialDatabase : SpatialDatabase
{
    /// <summary>
    /// Tables drives the listings, and Stored holds the full metadata returned for each table name.
    /// </summary>
    public List<SpatialTableMetaData> Tables = new List<SpatialTableMetaData>();
    public Dictionary<string, SpatialTableMetaData> Stored = new Dictionary<string, SpatialTableMetaData>();
    /// <summary>
    /// Returned by the calculate call unless CalculateFailure is set.
    /// </summary>
    public SpatialExtents Calculated;
    /// <summary>
    /// Thrown synchronously from the calculate call, before any task exists.
    /// </summary>
    public Exception CalculateFailure;
    /// <summary>
    /// Counts metadata reads so a test can see whether a controller caches them.
    /// </summary>
    public int MetadataReads;
    /// <summary>
    /// Each removal or extents update is logged as one line of text, in order.
    /// </summary>
    public List<string> Writes = new List<string>();

    /// <summary>
    /// _connection is the base class's field. Setting it gives Connection something to open and
    /// close.
    /// </summary>
    public MemorySpatialDatabase() { _connection = new MemoryConnection(); }
    public override DbConnection Connection => _connection;
    public override DbCommand GetCommand(string sql) => throw new NotSupportedException();
    public override DbCommand GetCommand() => throw new NotSupportedException();
    public override DbDataAdapter GetAdapter(DbCommand cmd) => throw new NotSupportedException();
    public override string GetParameterString(string param) => ":" + param;
    public override List<string> GetUserTables() => Tables.Select(t => t.TableName).ToList();
    /// <summary>
    /// Returns new name-and-column objects, so the list holds none of the Stored metadata.
    /// </summary>
    public override List<SpatialTableMetaData> GetSpatialTables() => Tables.Select(t => new SpatialTableMetaData(t.TableName, t.GeometryColumn)).ToList();
    public override void RemoveTableFromSpatialMetaData(string table, string geomColumn) => Writes.Add("remove " + table);
    public override SpatialTableMetaData GetSpatialMetaData(string table, string geomColumn)
    {
        MetadataReads++;
        // The clone keeps callers from changing the stored object. An unknown table throws
        // KeyNotFoundException.
        return Stored[table].Clone();
    }
    public override Task<SpatialExtents> CalculateTableMbrFromGeometry(string table, string geomColumn)
    {
        if (CalculateFailure != null) throw CalculateFailure;
        return Task.FromResult(Calculated);
    }
    /// <summary>
    /// Written as table, SRID, lower X, lower Y, upper X and upper Y, separated by spaces. For
    /// example, extents (1, 2, 30, 40) on ROADS with SRID 27700 give "ROADS 27700 1 2 30 40".
    /// </summary>
    public override void UpdateTableExtents(string table, string geomColumn, string srid, SpatialExtents extents)
        => Writes.Add($"{table} {srid} {extents.LowerX} {extents.LowerY} {extents.UpperX} {extents.UpperY}");
    /// <summary>
    /// The same SRID for every table.
    /// </summary>
    public override string GetSridFromGeom(string table, string geomColumn) => "27700";
}

static class Ui
{
    /// <summary>
    /// A wizard form holding the pages, shown as the programs show it: the first page is entered
    /// when the form loads. Unshown, the first NextPage call enters it.
    /// </summary>
    public static WizardControlForm Host(params IWizardControlRegisterable[] pages) => Host(true, pages);

    public static WizardControlForm Host(bool show, params IWizardControlRegisterable[] pages)
    {
        var form = new WizardControlForm();
        foreach (var page in pages)
            form.AddWizardPage(page);
        // Runs once, after all pages are added.
        form.FinaliseComponentInit();
        if (show)
        {
            form.Show();
            // Processes the messages queued by Show, so the load-time entry into the first page
            // finishes before the form is returned.
            Application.DoEvents();
        }
        return form;
    }

    /// <summary>
    /// Depth-first in child order, testing each child before its descendants. A null name matches
    /// any name, and the result is null when nothing matches.
    /// </summary>
    public static T Find<T>(Control root, string name = null) where T : Control
    {
        foreach (Control child in root.Controls)
        {
            if (child is T found && (name == null || child.Name == name))
                return found;
            var inner = Find<T>(child, name);
            if (inner != null)
                return inner;
        }
        return null;
    }
}

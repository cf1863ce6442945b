using System;
using System.IO;
using MeldaRen;
using Xunit;

/// <summary>
/// The Access speed database, as the first wizard pages open or create it. Access
/// has no OLE DB provider here and no COM (stubs/ADOX), so each path ends in its own error path.
/// </summary>
public class SpeedDatabaseTests : IDisposable
{
    private readonly string folder = Path.Combine(Path.GetTempPath(), "mr-" + Guid.NewGuid().ToString("N"));

    public SpeedDatabaseTests()
    {
        Directory.CreateDirectory(folder);
    }

    public void Dispose()
    {
        Directory.Delete(folder, true);
    }

    [Fact]
    public void ANewSpeedDatabaseReplacesTheFileAndReportsBothEngines()
    {
        string file = Path.Combine(folder, "speeds.accdb");
        File.WriteAllText(file, "old recordings");
        var db = new DbAccess(file);

        Assert.False(db.CreateDatabase());

        // the old file is gone before the catalog is asked for a new one
        Assert.False(File.Exists(file));
        Assert.StartsWith("64-bit creation failed:\nClass not registered: ADOX.Catalog", db.ExceptionMessage);
        Assert.Contains("\n32-bit creation failed:\nClass not registered: ADOX.Catalog", db.ExceptionMessage);
    }

    [Fact]
    public void AMissingSpeedDatabaseIsNotOpened()
    {
        var db = new DbAccess(Path.Combine(folder, "gone.accdb"));

        Assert.False(db.CanConnectToDatabase());
        Assert.Equal("Database file does not exist", db.ExceptionMessage);
        // a blank path is refused without a message
        var blank = new DbAccess(" ");
        Assert.False(blank.CanConnectToDatabase());
        Assert.Null(blank.ExceptionMessage);
    }

    [Fact] // The create-table page's name, refused before SQL Server is asked
    public void ANewSpeedTableNeedsAPlainNameThatIsNoAvlsTable()
    {
        var db = new DbSqlServer("127.0.0.1", true, null, null, "avls") { Schema = "dbo" };

        foreach (string name in new[] { " ", "road speeds", "sds_roadlink" })
        {
            Assert.False(db.CreateAvlsTable(name));
            Assert.Equal("Table name not suitable.", db.ExceptionMessage);
        }
        Assert.Null(db.TableName);
    }
}

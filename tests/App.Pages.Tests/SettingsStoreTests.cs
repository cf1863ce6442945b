using System.Data.SQLite;
using System.IO;
using System.Reflection;
using System.Runtime.Serialization;
using Xunit;

public class SettingsStoreTests
{
    // The local settings cache. SettingsStore's constructor takes its folder from MainPage, a WPF
    // page that Mono can't load, so the store is made without it and pointed at a file, as the
    // constructor does for a new cache; CreateDatabase, Write and GetValue run as the program runs them.
    private static SettingsStore NewStore(string dbPath)
    {
        var store = (SettingsStore)FormatterServices.GetUninitializedObject(typeof(SettingsStore));
        typeof(SettingsStore).GetField("dbPath", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(store, dbPath);
        var created = (bool)typeof(SettingsStore).GetMethod("CreateDatabase", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(store, null);
        Assert.True(created);
        return store;
    }

    [Fact] // The connection settings kept in the cache and read back
    public void SettingsAreKeptAndReadBack()
    {
        string dbPath = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".db");
        try
        {
            SettingsStore store = NewStore(dbPath);
            Assert.Equal("5432", store.GetValue("port", "5432"));
            store.Write("host", "127.0.0.1");
            store.Write("port", "5433");
            store.Write("port", "5434");
            Assert.Equal("127.0.0.1", store.GetValue("host", string.Empty));
            // one row per key: the second write replaces the first
            Assert.Equal("5434", store.GetValue("port", "5432"));

            using (var connection = new SQLiteConnection("Data Source=" + dbPath))
            {
                connection.Open();
                var command = new SQLiteCommand("select count(*) from settings where key = 'port'", connection);
                Assert.Equal(1L, (long)command.ExecuteScalar());
            }

            // a write that the database refuses is reported, not taken as saved
            typeof(SettingsStore).GetField("connection", BindingFlags.NonPublic | BindingFlags.Instance)
                .SetValue(store, new SQLiteConnection("Data Source=" + dbPath + ";Read Only=True"));
            Assert.Throws<SQLiteException>(() => store.Write("host", "localhost"));
            Assert.Equal("127.0.0.1", store.GetValue("host", string.Empty));
        }
        finally
        {
            SQLiteConnection.ClearAllPools();
            File.Delete(dbPath);
        }
    }
}

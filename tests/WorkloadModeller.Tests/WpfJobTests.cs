using System;
using System.IO;
using SisHost;
using Talbenor.WorkloadModeller.Database;
using WorkloadModeller;
using Xunit;

/// <summary>
/// The route-cost and database wizards open 020's WPF windows, which fail at their click here (no WPF under
/// Mono); what the add-in does with what those windows leave in the profile runs.
/// </summary>
public class WpfJobTests
{
    private static string Connection(string type, string database, string server = null)
    {
        return new DbGeneric.JsConnection { DatabaseType = type, Database = database, Server = server, User = "wm" }.Serialize();
    }

    /// <summary>The add-in loaded, with whatever message its load shows closed.</summary>
    private static Host Start(DbGeneric database)
    {
        using (new Windows())
            return AddIn.Start(database);
    }

    /// <summary>The route-cost database the wizard makes is opened by the model run.</summary>
    [Fact]
    public void RouteCostDatabaseOfTheWizardIsTheOneTheModelRoutesBy()
    {
        string file = Reach.TempFile(".rcd");
        try
        {
            var created = new DbSQLite();
            Assert.True(created.CreateDatabase(DbSQLite.DbType.RouteCostDatabase, file), created.ExceptionMessage);
            var rcd = new RcDb(created);
            Assert.True(rcd.InsertRoutingExpression("Road", "speed"));
            rcd.InsertUpdateRouteCost("STN1", "1001", "1", "7.5", 4200);
            rcd.CloseDatabase();

            Host host = Start(AddIn.Unreachable());
            Assert.Contains("PresentationFramework", Assert.Throws<FileNotFoundException>(() => host.Click(AddIn.RouteCost)).Message);
            // The primary route-cost database, kept in the profile under the add-in's key and type.
            host.Document.Profile["942362617"] = Connection("942302126", file);
            Assert.True((bool)Reach.Call(typeof(AppUtilities), "OpenDatabases", host.NewDesktop()));

            RcDb primary = Reach.Get<RcDb>(typeof(AppUtilities), "primaryDatabase");
            Assert.Equal(7.5, primary.GetRouteCost("STN1", "1001", 1, 0.5, out double distance));
            Assert.Equal(4200, distance);
            Assert.Equal(-1, primary.GetRouteCost("STN2", "1001", 1, 0.5, out distance));
            primary.CloseDatabase();
        }
        finally
        {
            Reach.Set(typeof(AppUtilities), "primaryDatabase", null);
            ModellerUtilities.Database = null;
            File.Delete(file);
        }
    }

    /// <summary>
    /// After the database wizard the add-in connects from the profile; the wizard keeps its
    /// connection under 020's key, which the add-in (reading its own, hidden key) does not see.
    /// </summary>
    [Fact]
    public void CreatedDatabaseIsLookedForUnderTheAddInsOwnKey()
    {
        Host host = Start(null);
        Assert.Contains("PresentationFramework", Assert.Throws<FileNotFoundException>(() => host.Click(AddIn.CreateDatabase)).Message);
        host.Document.Profile[Talbenor.WorkloadModeller.UserInterface.UserInterfaceConstants.UserSettingLastDbConnection] = Connection(DbGeneric.DatabaseTypeSqlServer, "wm", "127.0.0.1,1");

        using (var windows = new Windows())
        {
            Assert.False(ModellerUtilities.ConnectFromProfile(host.NewDesktop(), true));
            Assert.Equal(new[] { "942347808" }, windows.Messages);
        }
        Assert.Contains("Request GisGetProfileStr$(\"942348197\", \"\") = \"\"", host.Calls);
        Assert.Null(ModellerUtilities.Database);
    }

    /// <summary>
    /// A database chosen earlier, kept under the add-in's own key: an Access file cannot be
    /// opened here (no OleDb provider), and the add-in says why and stays unconnected.
    /// </summary>
    [Fact]
    public void AccessDatabaseOfTheProfileIsReportedUnopenable()
    {
        string file = Reach.TempFile(".accdb");
        File.WriteAllText(file, "");
        try
        {
            Host host = Start(null);
            Assert.Contains("PresentationFramework", Assert.Throws<FileNotFoundException>(() => host.Click(AddIn.UpdateDatabase)).Message);
            host.Document.Profile["942348197"] = Connection("942352577", file);

            using (var windows = new Windows())
            {
                Assert.False(ModellerUtilities.ConnectFromProfile(host.NewDesktop(), true));
                Assert.Single(windows.Messages);
                Assert.NotEmpty(windows.Messages[0]);
            }
            Assert.Null(ModellerUtilities.Database);
        }
        finally
        {
            File.Delete(file);
        }
    }
}

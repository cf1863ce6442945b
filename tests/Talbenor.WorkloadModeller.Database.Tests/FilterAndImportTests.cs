/*
 * Tests of how a WmFilter is saved to and read back from the SIS profile, how its text forms turn
 * into choices and back, and how DbSqlServer jobs behave against a server that cannot be reached.
 * Each test gets its own temporary folder, which the constructor creates and Dispose deletes. Host
 * and Desktop objects are opened over that folder, so a second Host reads what the first one
 * wrote. The database tests watch two channels: messages raised through RaiseWmDbEvent, and the
 * ExceptionMessage left on the DbSqlServer object.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using SisHost;
using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Database;
using Xunit;

namespace Talbenor.WorkloadModeller.Database.Tests
{
    /// <summary>
    /// The validation of reference data, the filter kept in the SIS profile, and the SQL
    /// Server jobs, which run as far as their connection (no SQL Server can be had).
    /// </summary>
    public class FilterAndImportTests : IDisposable
    {
        /// <summary>
        /// A Guid in "N" format adds 32 hex digits with no hyphens, and xUnit builds a new instance
        /// of the class for each test, so no two tests share a profile folder.
        /// </summary>
        private readonly string folder = Path.Combine(Path.GetTempPath(), "wmdb-" + Guid.NewGuid().ToString("N"));

        public FilterAndImportTests()
        {
            Directory.CreateDirectory(folder);
        }

        public void Dispose()
        {
            // The delete is recursive so that it also removes the profile files the Host wrote
            // into the folder.
            Directory.Delete(folder, true);
        }

        /// <summary>
        /// A SQL Server whose port nothing listens on.
        /// </summary>
        private static DbSqlServer Unreachable(List<string> messages)
        {
            // In "localhost,1" the part after the comma is the port, so every job fails when it
            // tries to connect. The password "secret" is what the connection test later looks for
            // inside the JSON.
            DbSqlServer db = new DbSqlServer("localhost,1", false, "wm", "secret", "WorkloadModeller");
            // UserState is cast with as, so an event whose state is not a string adds a null
            // entry.
            db.RaiseWmDbEvent += (s, e) => messages.Add(e.UserState as string);
            return db;
        }

        [Fact]
        public void FilterIsKeptInTheProfileAndReadBackBySection()
        {
            // The first argument is null, and the profile lives in the folder.
            Host host = new Host(null, folder);
            WmFilter filter = new WmFilter();
            filter.ApplyIncidentOriginal = true;
            filter.IncidentOriginalFilter = "A1, B2";
            filter.ApplyDateOnAFter = true;
            filter.DateOnAfter = "#01/02/2020#";
            filter.ApplyMonth = true;
            filter.MonthJan = filter.MonthDec = true;
            filter.ApplyDayOfWeek = true;
            filter.DayMon = filter.DaySat = true;
            // Hours are chosen but ApplyHourOfDay is left off, so the hour choices are kept even
            // though the hour filter is not applied.
            filter.Hour7 = filter.Hour23 = true;
            using (Desktop desktop = host.NewDesktop())
            {
                // The desktop is disposed before a new Host is opened over the same folder, so the
                // values are read back from the folder and not from this desktop.
                filter.Save(desktop);
            }

            using (Desktop reopened = new Host(null, folder).NewDesktop())
            {
            WmFilter all = new WmFilter(reopened);
            Assert.True(all.ApplyIncidentOriginal && all.ApplyDateOnAFter && all.ApplyMonth && all.ApplyDayOfWeek);
            // Apply flags that were never set read back as false.
            Assert.False(all.ApplyIncidentActual || all.ApplyHourOfDay);
            Assert.Equal("A1, B2", all.IncidentOriginalFilter);
            Assert.Equal("#01/02/2020#", all.DateOnAfter);
            // January and December come back as month numbers joined by a bare comma, while day
            // names are joined by ", ".
            Assert.Equal("1,12", all.MonthInText);
            Assert.Equal("Mon, Sat", all.DaysOfWeekAsText);
            Assert.Equal("7,23", all.HourInDayText(true));
            // A date that was never set reads back as null, not as an empty string.
            Assert.Null(all.DateBefore);

            // Reading with a section name loads only that section, so month choices are present
            // while incident and day choices stay unset.
            WmFilter months = new WmFilter(reopened, WmFilter.SectionMonth);
            Assert.True(months.ApplyMonth && months.MonthDec);
            Assert.False(months.ApplyIncidentOriginal || months.DayMon);
            }
        }

        [Fact]
        public void FilterTextsTurnIntoChoicesAndBack()
        {
            WmFilter filter = new WmFilter();
            // A new filter with no months or hours chosen gives null texts rather than empty
            // strings.
            Assert.Null(filter.MonthInText);
            Assert.Null(filter.HourInDayText(true));
            // Month names are matched without regard to case, an unknown name such as "Smarch" is
            // dropped, and the names are written back capitalised.
            filter.MonthsAsText = "feb, Nov, Smarch";
            filter.DaysOfWeekAsText = "Sun, Wed";
            filter.SetHoursFromText("00:00, 13:00");
            Assert.Equal("Feb, Nov", filter.MonthsAsText);
            Assert.Equal("2,11", filter.MonthInText);
            Assert.True(filter.DaySun && filter.DayWed && !filter.DayMon);
            Assert.Equal("00:00, 13:00", filter.HourInDayText(false));
            // Each item is trimmed and wrapped in single quotes, an embedded quote is doubled,
            // empty items are dropped, and the items are joined with a bare comma.
            Assert.Equal("'A','O''Neil'", FileUtilities.FilterStringify(" A ,O'Neil,"));
            // The second argument names an item to leave out, and it is matched without regard to
            // case.
            Assert.Equal("'Fire'", FileUtilities.FilterStringify("Fire, Not a life risk", "not a life risk"));
        }

        [Fact]
        public void ReferenceDataThatFailsTheSchemaIsNotImported()
        {
            List<string> messages = new List<string>();
            string bad = Path.Combine(folder, "bad.xml");
            // The appliance has no VehicleClass attribute, which is what the check on the next
            // lines expects to be reported.
            File.WriteAllText(bad, "<tables><table><appliances><appliance CallSign=\"P1\" /></appliances></table></tables>");
            Unreachable(messages).LoadDataFromFile(bad);
            // The schema failure is reported through the event and does not throw.
            Assert.Contains(messages, m => m.Contains("VehicleClass"));
        }

        [Fact]
        public void ValidReferenceDataPassesTheSchemaAndGoesOnToTheDatabase()
        {
            List<string> messages = new List<string>();
            string good = Path.Combine(folder, "good.xml");
            File.WriteAllText(good, "<tables><table><appliances><appliance CallSign=\"P1\" VehicleClass=\"Pump\" /></appliances>"
                + "<lifeRiskMainTypes><lifeRiskMainType Name=\"Dwelling\" /></lifeRiskMainTypes></table></tables>");
            // The file passes validation and goes on to the database step, which throws a
            // DbException because nothing is listening.
            Assert.ThrowsAny<System.Data.Common.DbException>(() => Unreachable(messages).LoadDataFromFile(good));
            Assert.DoesNotContain(messages, m => m.Contains("VehicleClass") || m.Contains("structure.xsd"));
        }

        [Fact]
        public void SqlServerJobsStopAtTheirConnection()
        {
            List<string> messages = new List<string>();
            DbSqlServer db = Unreachable(messages);
            // A failed connection returns false and leaves its reason in ExceptionMessage.
            Assert.False(db.CanConnectToDatabase());
            Assert.False(string.IsNullOrEmpty(db.ExceptionMessage));
            // The password is not stored as plain text in the connection JSON, but deserialising
            // the JSON and asking for the unencrypted password gives it back.
            Assert.DoesNotContain("secret", db.JsonConnection);
            Assert.Equal("secret", DbGeneric.JsConnection.Deserialize(db.JsonConnection).UnencryptedPassword());

            Assert.False(db.CreateWorkloadModellerTables());
            // Table creation reports its failure through the event as well as through its false
            // return.
            Assert.Contains(messages, m => !string.IsNullOrEmpty(m));

            // Outside a model transaction a failed update is reported as failed.
            Assert.False(db.TransactionUpdate(Update.Incidents_SpatialInclusion, true, null));
            Assert.False(string.IsNullOrEmpty(db.ExceptionMessage));

            using (Desktop desktop = new Host(null, folder).NewDesktop())
            {
                // With an empty filter and no connection, the view call returns an empty string.
                Assert.Equal(string.Empty, db.CreateFilteredView(desktop, string.Empty, true, "Filtered1"));
            }
        }

        /// <summary>
        /// Named periods, deployment rules and stations end at the connection; the statement each
        /// tried is kept in ExceptionMessage, and names its table.
        /// </summary>
        [Fact]
        public void NewRecordsAreWrittenToTheirTables()
        {
            DbSqlServer db = Unreachable(new List<string>());
            // A name insert returns the new id, or -1 when it fails. The SQL it tried stays in
            // ExceptionMessage.
            Assert.Equal(-1, db.InsertNamedPeriodName("Summer", "June to August"));
            Assert.Contains("INSERT INTO [dbo].[NamedPeriod](Name,Comment) VALUES ('Summer','June to August')", db.ExceptionMessage);
            Assert.False(db.InsertNamedPeriodElement(3, 2.5, 2.75, "Mon", 1, 6, -1, 31, 8, -1));
            Assert.Contains("INSERT INTO [dbo].[NamedPeriodElement]([NamePk],", db.ExceptionMessage);
            // The two null arguments are left out of the column list, so the statement names only
            // Name.
            Assert.Equal(-1, db.InsertDeploymentRuleName("Standard", null, null));
            Assert.Contains("INSERT INTO [dbo].[DeploymentRule](Name) VALUES ('Standard')", db.ExceptionMessage);
            Assert.False(db.InsertDeploymentRuleElement(4, "Fire", null, null, 2, 1));
            Assert.Contains("INSERT INTO [dbo].[DeployedStation] ([NamePk],", db.ExceptionMessage);
            Assert.False(db.InsertBaseRecord("S01", "North", false, 2, null, null, 100.0, 200.0));
            Assert.Contains("INSERT INTO [dbo].[Bases](BaseId,OverBorder", db.ExceptionMessage);
        }
    }
}

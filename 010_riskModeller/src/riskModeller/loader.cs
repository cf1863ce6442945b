/*
 * Registers the Risk Modeller ribbon group with the host GIS application and checks the add-in
 * licence against the running host version. Its buttons open the grid or risk-mapping dialogs,
 * passing each dialog the RiskType it should build. RiskTypeName and RiskTypeFromName translate
 * between RiskType values and display labels. Two SQLite helpers built on ClassSQLiteDatabase
 * follow: one holds a column of values and computes each value's percentile rank in a query, and
 * the other stores from/to route costs, finds the cheapest route to a target item and exports
 * every row to CSV. Both create their tables in the constructor, and their other methods work on
 * those tables.
 */
using Talbenor.SIS.GisLink.Library;
using GisLinkAddIn;
using System;
using System.Linq;
using System.Diagnostics;
using System.Windows.Forms;
using Microsoft.Win32;
using System.IO;
using System.Net;
using System.Data.SQLite;
using System.Globalization;

namespace riskModeller
{
    [GisLinkProgram("Risk Modeller")]
    public class loader
    {
        /// <summary>
        /// Application handle kept from the constructor; its RibbonGroup is filled in below.
        /// </summary>
        SisApplication _sisApp;
        /// <summary>
        /// Reason text filled in by the licence check; when the check fails it becomes the
        /// description of each disabled button.
        /// </summary>
        String _licenceError;

        public loader (SisApplication sisApp)
        {
            _sisApp = sisApp;

            // Stays false if reading the version or the licence check throws, so any failure here
            // leaves the buttons disabled.
            bool licenced = false;

            // Work out the version of Talbenor that is being used to see if it's licenced (it will be by topo if it has got the "add-in" key)
            Desktop desktop = null;
            try
            {
                // The desktop is taken only to read the host version and is disposed straight
                // after, before the licence check runs.
                desktop = _sisApp.TakeoverDesktop();
                var _VersionMajor = desktop.GetInt(2, 0, "_VersionMajor&");
                var _VersionMinor = desktop.GetInt(2, 0, "_VersionMinor&");
                desktop.Dispose();
                // The version is passed as "major.minor", e.g. major 9 and minor 1 give "9.1"; the
                // check shows no message itself and returns its reason through _licenceError.
                licenced = GisLinkAddIn.Utils.isLicencedNoMessage("SIS|RiskModel", String.Format("{0}.{1}", _VersionMajor, _VersionMinor), out _licenceError);
 
            }
            catch
            {
                // Null when TakeoverDesktop itself threw, so there is nothing to release.
                if (desktop != null)
                {
                    desktop.Dispose();
                }
            }

            SisRibbonGroup RibbonGroup = _sisApp.RibbonGroup;
            RibbonGroup.Icon = Properties.Resources.Risk; // Ribbon group image.

            // Define the Group.
            RibbonGroup.Text = "Risk Modeller";

            // Grid opens FormGrid directly; every risk option is a sub-item of the Risk button
            // below rather than a button of its own in the group.
            SisRibbonButton _gridRibbonButton = new SisRibbonButton("Grid", new SisClickHandler(createGrid));
            _gridRibbonButton.Icon = Properties.Resources.Grid;
            _gridRibbonButton.Help = "Create a grid";
            _gridRibbonButton.Description = "Create a set of grid squares on a new internal overlay\nCan be used as geography units";
            _gridRibbonButton.LargeImage = true;
            _gridRibbonButton.AlwaysLargeImage = true;
            RibbonGroup.Controls.Add(_gridRibbonButton);

            // The Risk button only holds the drop-down of risk types, so its own click goes to
            // doNothing, which just releases the desktop.
            SisRibbonButton _riskRibbonButton = new SisRibbonButton("Risk", new SisClickHandler(doNothing));
            _riskRibbonButton.Icon = Properties.Resources.Risk;
            _riskRibbonButton.Help = "Create a risk map";
            _riskRibbonButton.Description = "Create a risk map based on data attribute(s), data count, life risk, link proximity, or route cost";
            _riskRibbonButton.LargeImage = true;
            _riskRibbonButton.AlwaysLargeImage = true;
            RibbonGroup.Controls.Add(_riskRibbonButton);

            // Each sub-item's handler opens FormRiskMapping with its own RiskType; the handlers
            // differ only in that value.
            SisRibbonButton attributeRiskRibbonButton = new SisRibbonButton("Attribute", new SisClickHandler(attributeRisk));
            attributeRiskRibbonButton.Icon = Properties.Resources.AComProperties;
            attributeRiskRibbonButton.Help = "Create an attribute-based risk map";
            attributeRiskRibbonButton.Description = "Based on items having specific attributes with specific values within geography units";
            _riskRibbonButton.SubItems.Add(attributeRiskRibbonButton);

            SisRibbonButton attributeRiskRibbonButtonPlus = new SisRibbonButton("Multiple Attributes", new SisClickHandler(attributeRiskPlus));
            attributeRiskRibbonButtonPlus.Icon = Properties.Resources.MultipleAttributes;
            attributeRiskRibbonButtonPlus.Help = "Create an attribute-based risk map";
            attributeRiskRibbonButtonPlus.Description = "Based on items from multiple overlays having specific attributes with specific values within geography units";
            _riskRibbonButton.SubItems.Add(attributeRiskRibbonButtonPlus);

            SisRibbonButton quantityRelatedRiskRibbonButton = new SisRibbonButton("Quantity", new SisClickHandler(quantityRelatedRisk));
            quantityRelatedRiskRibbonButton.Icon = Properties.Resources.DispersePoints;
            quantityRelatedRiskRibbonButton.Help = "Create a count-based risk map";
            quantityRelatedRiskRibbonButton.Description = "Based on the number of items within geography units";
            _riskRibbonButton.SubItems.Add(quantityRelatedRiskRibbonButton);

            SisRibbonButton lifeRiskRibbonButton = new SisRibbonButton("Life", new SisClickHandler(lifeRisk));
            lifeRiskRibbonButton.Icon = Properties.Resources.Turnout;
            lifeRiskRibbonButton.Help = "Create a Life Risk map";
            lifeRiskRibbonButton.Description = "Uses attributes holding number of fatalities, injuries and rescues, within geography units";
            _riskRibbonButton.SubItems.Add(lifeRiskRibbonButton);

            SisRibbonButton linkRelatedRiskRibbonButton = new SisRibbonButton("Link Related", new SisClickHandler(linkRelatedRisk));
            linkRelatedRiskRibbonButton.Icon = Properties.Resources.LinkPoints;
            linkRelatedRiskRibbonButton.Help = "Create a link-related risk map";
            linkRelatedRiskRibbonButton.Description = "Based on the number of items (events) closest to topological links";
            _riskRibbonButton.SubItems.Add(linkRelatedRiskRibbonButton);

            SisRibbonButton routeCostRiskRibbonButton = new SisRibbonButton("Route Cost", new SisClickHandler(routeCostRisk));
            routeCostRiskRibbonButton.Icon = Properties.Resources.Incidents;
            routeCostRiskRibbonButton.Help = "Create a route cost risk map";
            routeCostRiskRibbonButton.Description = "Based on the least cost route to geography unit centroids, or point item co-ordinates, from a set of departure points using a defined routing expression applied to hittable/editable topology";
            _riskRibbonButton.SubItems.Add(routeCostRiskRibbonButton);

            // Only the controls added directly to RibbonGroup, the Grid and Risk buttons, are
            // walked here, and each is cast to SisRibbonButton.
            if (!licenced)
            {
                // Disable all the buttons and notify the reason in the descriptions
                foreach (SisRibbonButton btn in RibbonGroup.Controls)
                {
                    btn.Enabled = false;
                    btn.Description = _licenceError;
                }
            }
            // (Development only  - "debug" button
            if (Dns.GetHostName() == "devhost.example")
            {
                SisRibbonLaunchButton button = new SisRibbonLaunchButton(new SisClickHandler(debuggerRoutine));
                button.Help = "Debugger";
                RibbonGroup.LaunchButton = button;

            }
        }


        // Dummy click handler
        private void doNothing (Object sender, SisClickArgs e)
        {
            // Each click handler receives a desktop that it releases itself, even when it does
            // nothing else with it.
            e.Desktop.Dispose();
        }
        // ..........................End doNothing

        // Debugger click handler
        private void debuggerRoutine (Object sender, SisClickArgs e)
        {
            // Debugger.Launch prompts to attach a debugger; the desktop is released only after
            // that call returns.
            Debugger.Launch();
            e.Desktop.Dispose();
        }
        // ................end debuggerRoutine

        // Create Grid 
        private void createGrid (object sender, SisClickArgs e)
        {
            // ShowDialog blocks until the form closes, so the desktop stays open while the form
            // uses it and is released only afterwards.
            new FormGrid(e.Desktop) { StartPosition = FormStartPosition.CenterParent }.ShowDialog();
            e.Desktop.Dispose();
        }
        // ...............................End createGrid

        // Life risk  
        private void lifeRisk (object sender, SisClickArgs e)
        {
            // Same pattern as createGrid: the modal FormRiskMapping uses the desktop, which is
            // released once the dialog returns.
            new FormRiskMapping(e.Desktop, RiskType.LifeRisk) { StartPosition = FormStartPosition.CenterParent }.ShowDialog();
            e.Desktop.Dispose();
        }
        // ...............................End lifeRisk  

        // Link Related risk  
        private void linkRelatedRisk (object sender, SisClickArgs e)
        {
            new FormRiskMapping(e.Desktop, RiskType.LinkRelatedRisk) { StartPosition = FormStartPosition.CenterParent }.ShowDialog();
            e.Desktop.Dispose();
        }
        // ...............................End linkRelatedRisk  

        // quantity Related risk  
        private void quantityRelatedRisk (object sender, SisClickArgs e)
        {
            new FormRiskMapping(e.Desktop, RiskType.QuantityRisk) { StartPosition = FormStartPosition.CenterParent }.ShowDialog();
            e.Desktop.Dispose();
        }
        // ...............................End quantityRelatedRisk 

        // attribute Related risk  
        private void attributeRisk (object sender, SisClickArgs e)
        {
            new FormRiskMapping(e.Desktop, RiskType.AttributeRisk) { StartPosition = FormStartPosition.CenterParent }.ShowDialog();
            e.Desktop.Dispose();
        }
        // ...............................End attributeRisk  

        // multiple attribute Related risk  
        private void attributeRiskPlus (object sender, SisClickArgs e)
        {
            new FormRiskMapping(e.Desktop, RiskType.AttributeRiskPlus) { StartPosition = FormStartPosition.CenterParent }.ShowDialog();
            e.Desktop.Dispose();
        }
        // ...............................End attributeRiskPlus

        // routecost Related risk  
        private void routeCostRisk (object sender, SisClickArgs e)
        {
            new FormRiskMapping(e.Desktop, RiskType.RouteCost) { StartPosition = FormStartPosition.CenterParent }.ShowDialog();
            e.Desktop.Dispose();
        }
        // ...............................End routeCostRisk  

        public static string RiskTypeName (RiskType riskType)
        {
            string riskTypeName = null;

            // Each named RiskType gets a distinct label that RiskTypeFromName maps back; the
            // default case is reached only by an integer cast outside the named values, e.g.
            // (RiskType)42 gives "Other risk".
            switch (riskType)
            {
                case RiskType.AttributeRisk:
                    riskTypeName = "Attribute-based risk";
                    break;
                case RiskType.AttributeRiskPlus:
                    riskTypeName = "Multi Attribute-based risk";
                    break;
                case RiskType.LifeRisk:
                    riskTypeName = "Life risk";
                    break;
                case RiskType.LinkRelatedRisk:
                    riskTypeName = "Link-related risk";
                    break;
                case RiskType.None:
                    riskTypeName = "None!";
                    break;
                case RiskType.QuantityRisk:
                    riskTypeName = "Quantity-based risk";
                    break;
                case RiskType.RouteCost:
                    riskTypeName = "Route cost risk";
                    break;
                default:
                    riskTypeName = "Other risk";
                    break;
            }

            return riskTypeName;
        }

        /// <summary>
        /// Any string not matched below returns None, including null, "Other risk" and a label in a
        /// different case, since the string switch compares exact, case-sensitive text.
        /// </summary>
        public static RiskType RiskTypeFromName (string riskName)
        {
            RiskType riskType = RiskType.None;

            switch (riskName)
            {
                case "Attribute-based risk":
                    riskType = RiskType.AttributeRisk;
                    break;
                case "Multi Attribute-based risk":
                    riskType = RiskType.AttributeRiskPlus;
                    break;
                case "Life risk":
                    riskType = RiskType.LifeRisk;
                    break;
                case "Link-related risk":
                    riskType = RiskType.LinkRelatedRisk;
                    break;
                case "None!":
                    riskType = RiskType.None;
                    break;
                case "Quantity-based risk":
                    riskType = RiskType.QuantityRisk;
                    break;
                case "Route cost risk":
                    riskType = RiskType.RouteCost;
                    break;
            }

            return riskType;
        }
    }


    // ---- Default SQLite database routines

    internal class PercentileCalcDb : ClassSQLiteDatabase
    {
        /// <summary>
        /// Opens the connection and creates tblValues with an index on value; any SQLite error,
        /// such as the table already existing, is shown in a top-most message box and swallowed, so
        /// the object is still constructed.
        /// </summary>
        public PercentileCalcDb (string name) : base(name)
        {
            try
            {
                base.Connection.Open(); // For DDL:

                SQLiteCommand command = new SQLiteCommand(base.Connection);
                command.CommandText = "CREATE TABLE tblValues (value DOUBLE, lessThanThis INTEGER, percentile DOUBLE);";
                command.ExecuteNonQuery();
                command.CommandText = "CREATE INDEX tblValues_value_idx ON tblValues (value);";
                command.ExecuteNonQuery();
                command.Dispose();
            }
            catch (Exception e)
            {
                MessageBox.Show(new Form() { TopMost = true }, String.Format("SQLite error encountered:\n{0}", e.Message),
                    AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

        }

        public void LoadValues (System.Data.DataTable dt)
        {
            // Clears earlier values first; this delete runs before the transaction starts, so a
            // later rollback still leaves the table empty.
            ExecuteNonQuery("DELETE FROM tblValues;");
            // All inserts share one transaction, so a failure on any row rolls back every row
            // inserted by this call.
            BeginTransaction();
            try
            {
                foreach (System.Data.DataRow row in dt.Rows)
                {
                    // Only the first column of each row is stored, and it is formatted straight
                    // into the SQL text with the invariant culture, so the column must hold a number.
                    ExecuteNonQuery(String.Format(CultureInfo.InvariantCulture, "INSERT INTO tblValues (value) VALUES ({0});", row.ItemArray[0]));
                }
                CommitTransaction();
            }
            catch (Exception e)
            {
                MessageBox.Show(new Form() { TopMost = true }, String.Format("SQLite error encountered:\n{0}", e.Message),
                    AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Error);
                RollbackTransaction();
            }
        }

        /// <summary>
        /// lessThanThis counts values strictly below each row's value, and percentile is that count
        /// times 100 divided by the row total; e.g. values 5, 10, 10, 20 give 10 a count of 1 and a
        /// percentile of 25, and give 20 a count of 3 and 75. ROUND returns a real, so the division
        /// is not integer division.
        /// </summary>
        public System.Data.DataTable GetPercentiles (bool IgnoreZeroValues)
        {
            string qry = null;
            // Zeros are left out of the counts and the divisor, but zero rows still appear in the
            // output; if every value is zero the divisor is 0 and SQLite returns NULL for
            // percentile.
            if (IgnoreZeroValues)
            {
                // The self-join on ROWID yields each stored row once, and ORDER BY ROWID returns
                // rows in the order LoadValues inserted them, so results line up with the source
                // DataTable rows.
                qry = "SELECT O.value, "+
            "(SELECT Count(*) FROM tblValues As T WHERE T.value <> 0 AND T.value < O.value ) AS lessThanThis, " +
            "ROUND((SELECT Count(*) FROM tblValues As T WHERE T.value <> 0 AND T.value < O.value )*100) / (SELECT Count(*) FROM tblValues WHERE value <>0) AS percentile " +
            "FROM tblValues AS O INNER JOIN tblValues AS S ON O.ROWID = S.ROWID ORDER BY O.ROWID;";
            }
            else { 
                qry = "SELECT O.value, (SELECT Count(*) FROM tblValues As T WHERE T.value < O.value ) AS lessThanThis, " +
                "ROUND((SELECT Count(*) FROM tblValues As T WHERE T.value < O.value )*100) / (SELECT Count(*) FROM tblValues) AS percentile " +
                "FROM tblValues AS O INNER JOIN tblValues AS S ON O.ROWID = S.ROWID ORDER BY O.ROWID;";
            }
            return GetDataTable(qry);
        }
    }

    internal class RoutecostDatabase : ClassSQLiteDatabase
    {
        /// <summary>
        /// Creates the route-cost and parameter tables, their indexes and a Version row of '2'; as
        /// in PercentileCalcDb, SQLite errors are reported in a message box and swallowed.
        /// </summary>
        public RoutecostDatabase (string name) : base(name)
        {
            try
            {
                base.Connection.Open(); // For DDL:

                SQLiteCommand command = new SQLiteCommand(base.Connection);

                // The composite key allows one row per (FromItemId, ToItemId) pair, so SQLite
                // rejects a second insert for the same pair.
                command.CommandText = "CREATE TABLE tblRouteCosts (FromItemId INTEGER, FromGeogId TEXT, FromX DOUBLE, " +
                    "FromY DOUBLE, ToItemId INTEGER, ToGeogId TEXT, ToX DOUBLE, " +
                    "ToY DOUBLE, RouteCost DOUBLE, RouteDistance DOUBLE, FromPenalty DOUBLE, PRIMARY KEY (FromItemId, ToItemId));";
                command.ExecuteNonQuery();


                // Parameter names are the primary key, so each name can be stored only once.
                command.CommandText = "CREATE TABLE tblParameters (ParameterName TEXT, ParameterValue TEXT, PRIMARY KEY (ParameterName));";
                command.ExecuteNonQuery();

                command.CommandText = "CREATE INDEX tblRouteCosts_RouteCost ON tblRouteCosts (RouteCost);";
                command.ExecuteNonQuery();
                command.CommandText = "CREATE INDEX tblRouteCosts_RouteDistance ON tblRouteCosts (RouteDistance);";
                command.ExecuteNonQuery();
                command.CommandText = "CREATE INDEX tblRouteCosts_FromGeogId ON tblRouteCosts (FromGeogId);";
                command.ExecuteNonQuery();
                command.CommandText = "CREATE INDEX tblRouteCosts_ToGeogId ON tblRouteCosts (ToGeogId);";
                command.ExecuteNonQuery();

                // Store params for checking ->     version;
                command.CommandText = "INSERT INTO tblParameters VALUES ( 'Version', '2');";
                command.ExecuteNonQuery();

                command.Dispose();
            }
            catch (Exception e)
            {
                MessageBox.Show(new Form() { TopMost = true }, String.Format("SQLite error encountered:\n{0}", e.Message),
                    AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// RouteCost and RouteDistance are inserted as raw SQL text, so callers must pass a numeric
        /// literal or null; the doubles are formatted with the invariant culture.
        /// </summary>
        public void InsertRoutecostRecord (int FromItemId, string FromGeogId, double FromX, double FromY, int ToItemId,
            string ToGeogId, double ToX, double ToY, string RouteCost, string RouteDistance, double FromPenalty)
        {
            
            // Sqlitise the strings

            string geogIdTo = "null";
            // Blank or null ids are written as SQL null; otherwise the id is single-quoted with
            // embedded quotes doubled, e.g. North'End becomes 'North''End'.
            if (!string.IsNullOrWhiteSpace(ToGeogId))
            {
                geogIdTo = "\'" + ToGeogId.Replace("\'", "\'\'") + "\'";
            }

            string geogIdFrom = "null";
            if (!string.IsNullOrWhiteSpace(FromGeogId))
            {
                geogIdFrom = "\'" + FromGeogId.Replace("\'", "\'\'") + "\'";
            }
            
            // Write to table

            ExecuteNonQuery(String.Format(CultureInfo.InvariantCulture, "INSERT INTO tblRouteCosts (FromItemId, FromGeogId, FromX, FromY, ToItemId, ToGeogId, ToX, ToY, "+
                "RouteCost, RouteDistance, FromPenalty) VALUES ({0},{1},{2},{3},{4},{5},{6},{7},{8},{9},{10});",FromItemId, geogIdFrom, FromX, FromY,
                ToItemId, geogIdTo, ToX, ToY, RouteCost, RouteDistance, FromPenalty));

        }
        
        /// <summary>
        /// Returns true and fills the outs from a row whose RouteCost equals the minimum for
        /// ToItemId; when several rows tie, the first row the reader returns is used. With no
        /// matching rows the outs stay 0, 0 and "" and false is returned; errors are shown in a
        /// message box and also give false, because resultsFound is set only at the end.
        /// </summary>
        public bool GetLowestRouteCost(int ToItemId, out double RouteCost, out double RouteDistance, out string FromGeogId)
        {
            bool resultsFound = false;
            RouteCost = 0;
            RouteDistance = 0;
            FromGeogId = "";
            try
            {
                // The connection is opened here if needed, so this lookup does not depend on it
                // still being open from the constructor.
                if (Connection.State != System.Data.ConnectionState.Open)
                {
                    Connection.Open();
                }

                // Read potential calculated data from the table for this MSOA

                if (Command == null)
                {
                    // Command is created once and reused across calls; ExportCsv disposes and
                    // nulls it, which makes this branch build a fresh one.
                    Command = new System.Data.SQLite.SQLiteCommand(Connection);
                }
                // If every RouteCost for the item is NULL, MIN gives NULL, the equality matches
                // nothing and false is returned.
                Command.CommandText = string.Format("SELECT RouteCost, RouteDistance, FromGeogId FROM tblRouteCosts WHERE ToItemId = {0} AND " +
                    "RouteCost = (SELECT MIN(RouteCost) FROM tblRouteCosts WHERE ToItemId = {0});", ToItemId);
                System.Data.SQLite.SQLiteDataReader dr = Command.ExecuteReader();
                if (dr.HasRows == true)
                {
                    dr.Read();
                    RouteCost = (double)dr[0];
                    RouteDistance = (double)dr[1];
                    // FromGeogId can be NULL because InsertRoutecostRecord stores blank ids as
                    // null, in which case the out stays "". RouteCost and RouteDistance are cast
                    // without a null check, so a NULL there throws and is reported by the catch.
                    if (!dr.IsDBNull(2))
                    {
                        FromGeogId = (string)dr[2];
                    }
                    resultsFound = true;
                }
                dr.Close();

            }
            catch (Exception ex)
            {
                MessageBox.Show(new Form() { TopMost = true }, string.Format("Error getting route cost:\n{0}", ex.Message),
                AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            return resultsFound;
        }

        /// <summary>
        /// Writes every route-cost row to filename, sorted by FromGeogId and then ToGeogId,
        /// overwriting any existing file, and returns true only when the whole export finishes.
        /// </summary>
        public bool ExportCsv(string filename)
        {
            bool success = false;
            StreamWriter fileStream = null;
            try
            {
                fileStream = new StreamWriter(filename);

                //Write File header
                fileStream.WriteLine("FromLocation, FromX, FromY, ToLocation, ToX, ToY, RouteCost, RouteDistance, Turnout");
                
                if (Connection.State != System.Data.ConnectionState.Open)
                {
                    Connection.Open();
                }

                if (Command == null)
                {
                    Command = new System.Data.SQLite.SQLiteCommand(Connection);
                }
                // Column order matches the header written above, so FromPenalty appears under the
                // Turnout heading.
                Command.CommandText = "SELECT FromGeogId, FromX, FromY, ToGeogId, ToX, ToY, RouteCost, RouteDistance, FromPenalty " +
                    "FROM tblRouteCosts ORDER BY FromGeogId, ToGeogId ASC";
                System.Data.SQLite.SQLiteDataReader dr = Command.ExecuteReader();
                if (dr.HasRows == true)
                {
                    while (dr.Read())
                    {
                        string fromGeog = "";
                        if (!dr.IsDBNull(0))
                        {
                            // Geography ids are wrapped in double quotes so an id containing a
                            // comma stays in one CSV field; NULL ids become empty fields.
                            fromGeog = string.Format("\"{0}\"", dr[0]);
                        }
                        string toGeog = "";
                        if (!dr.IsDBNull(3))
                        {
                            toGeog = string.Format("\"{0}\"", dr[3]);
                        }
                        // The invariant culture writes the doubles with a dot decimal separator
                        // whatever the user's locale, which keeps them apart from the comma
                        // delimiter.
                        string line = string.Format(CultureInfo.InvariantCulture, "{0},{1},{2},{3},{4},{5},{6},{7},{8}", fromGeog, dr[1], dr[2], toGeog, dr[4], dr[5], dr[6], dr[7], dr[8]);
                        fileStream.WriteLine(line);
                    }
                }
                dr.Close();
                // Releasing the shared Command after the export means the next GetLowestRouteCost
                // call starts with a new command object.
                Command.Dispose();
                Command = null;
                fileStream.Close();
                fileStream.Dispose();
                // success is set only after the file is closed, so an exception anywhere above
                // leaves it false.
                success = true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(new Form() { TopMost = true }, string.Format("Error exporting to csv:\n{0}", ex.Message),
                AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            return (success);
        }

    }
}

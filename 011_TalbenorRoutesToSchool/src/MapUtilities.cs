using System;
using System.Data;
using System.Data.Common;
using System.IO;
using System.Windows.Forms;
using System.Xml;
using Gazetteer;
using Talbenor.Routing;
using Talbenor.SIS.GisLink.Library;

namespace Talbenor.RoutesToSchool
{
    /// <summary>
    /// Helpers shared by the Single and Batch dialogs: the settings file, the gazetteer, the schools
    /// database combos, network snapping, list lookups and messages.
    /// </summary>
    public static class MapUtilities
    {
        private const string Caption = "Routes To School";

        /// <summary>
        /// Metres to statute miles: 1609.344 m make one mile.
        /// </summary>
        public const double MetresToMiles = 1.0 / 1609.344;

        /// <summary>
        /// The settings file, RoutesToSchool.xml beside the add-in.
        /// </summary>
        public static string GetDataFilePath()
        {
            return Path.Combine(Path.GetDirectoryName(typeof(MapUtilities).Assembly.Location), "RoutesToSchool.xml");
        }

        /// <summary>
        /// Keeps the path of the settings file in the SIS profile.
        /// </summary>
        public static void RegisterDataFile(Desktop desktop)
        {
            desktop.SetProfileStr("RTS-DataFile", GetDataFilePath());
        }

        /// <summary>
        /// The text of the setting with this name, from the &lt;setting name="..."&gt; elements of
        /// the settings file; null when there is no settings document or no such setting.
        /// </summary>
        public static string GetXmlNodeText(XmlDocument settings, string name)
        {
            if (settings == null || settings.DocumentElement == null)
            {
                return null;
            }
            foreach (XmlElement setting in settings.DocumentElement.GetElementsByTagName("setting"))
            {
                if (setting.GetAttribute("name") == name)
                {
                    return setting.InnerText;
                }
            }
            return null;
        }

        public static void ShowMessageDialog(Desktop desktop, string message, MessageBoxButtons buttons, MessageBoxIcon icon)
        {
            MessageBox.Show(message, Caption, buttons, icon);
        }

        /// <summary>
        /// The last part of a file path, e.g. "Schools.mdb" for "C:\Data\Schools.mdb".
        /// </summary>
        public static string ExtractPathSegment(string path)
        {
            return path.Substring(path.LastIndexOfAny(new char[] { '\\', '/' }) + 1);
        }

        public static double DistanceBetween(double x1, double y1, double x2, double y2)
        {
            double dx = x2 - x1;
            double dy = y2 - y1;
            return Math.Sqrt(dx * dx + dy * dy);
        }

        /// <summary>
        /// Loads the gazetteer definitions the Gazetteer add-in keeps in the SIS profile (its
        /// definitions file, else its JSON) and takes the default gazetteer, or the first, as the
        /// address gazetteer. False when there is none.
        /// </summary>
        public static bool LoadGazetteerDefinitions(Desktop desktop)
        {
            GazetteerDefinitions definitions = null;
            try
            {
                string definitionsFile = desktop.GetProfileStr(Gazetteer.Loader.LastDefinitionFile, string.Empty);
                string json = desktop.GetProfileStr(Gazetteer.Loader.GazetteerDefinitionsJson, string.Empty);
                if (!string.IsNullOrWhiteSpace(definitionsFile) && File.Exists(definitionsFile))
                {
                    if (definitionsFile.ToLower().EndsWith(Gazetteer.Loader.GAZ_SETTINGS_DEFINITION_EXT))
                    {
                        json = File.ReadAllText(definitionsFile);
                    }
                    else
                    {
                        definitions = new GazetteerDefinitions();
                        definitions.LoadFromXmlFile(definitionsFile);
                    }
                }
                if (definitions == null && !string.IsNullOrWhiteSpace(json))
                {
                    definitions = GazetteerDefinitions.Deserialize(json);
                    definitions.ReconstituteDatabaseObjects();
                }
            }
            catch (Exception ex)
            {
                ShowMessageDialog(desktop, ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                definitions = null;
            }
            Loader.AddressGaz = null;
            if (definitions != null && definitions.Gazetteers != null && definitions.Gazetteers.Count > 0)
            {
                Loader.AddressGaz = definitions.GetGazetteer(definitions.DefaultGazetteer) ?? definitions.Gazetteers[0];
            }
            return Loader.AddressGaz != null;
        }

        /// <summary>
        /// Fills the school combo from the schools table named in the settings, after a
        /// "select" entry at index 0, and selects that entry (which refills the location combo).
        /// The pseudo-schools that stand for every site of a kind are listed only when
        /// includeAllSchools is set.
        /// </summary>
        public static void PopulateSchoolCombos(XmlDocument settings, ClassDatabase database, ComboBox schoolCombo, ComboBox locationCombo, bool includeAllSchools)
        {
            schoolCombo.Items.Clear();
            locationCombo.Items.Clear();
            locationCombo.Items.Add(new ClassLocation(string.Empty, "<Select a location>", 0.0, 0.0));
            locationCombo.SelectedIndex = 0;
            schoolCombo.Items.Add(new ClassSchool(string.Empty, "<Select a school>"));
            if (database != null && database.Connection != null)
            {
                string referenceField = GetXmlNodeText(settings, StringTable.GetString(931814584));
                string nameField = GetXmlNodeText(settings, StringTable.GetString(931814627));
                DataTable schools = Query(database, string.Format("SELECT {0}, {1} FROM {2} ORDER BY {1}",
                    referenceField, nameField, GetXmlNodeText(settings, StringTable.GetString(931814410))));
                foreach (DataRow row in schools.Rows)
                {
                    ClassSchool school = new ClassSchool(row[0].ToString(), row[1].ToString());
                    if (includeAllSchools || school.SchoolReference != StringTable.GetString(931812383))
                    {
                        schoolCombo.Items.Add(school);
                    }
                }
            }
            schoolCombo.SelectedIndex = 0;
        }

        /// <summary>
        /// Fills the location combo with a "select" entry, then for a chosen school the entry for
        /// all its locations and each of its locations from the settings' location table, and
        /// selects the first entry.
        /// </summary>
        public static void PopulateLocationCombo(XmlDocument settings, ClassDatabase database, ComboBox schoolCombo, ComboBox locationCombo)
        {
            locationCombo.Items.Clear();
            locationCombo.Items.Add(new ClassLocation(string.Empty, "<Select a location>", 0.0, 0.0));
            ClassSchool school = schoolCombo.SelectedIndex > 0 ? (ClassSchool)schoolCombo.SelectedItem : null;
            if (school != null && school.SchoolReference != StringTable.GetString(931812383))
            {
                locationCombo.Items.Add(new ClassLocation(StringTable.GetString(931811975), "All locations", 0.0, 0.0));
                if (database != null && database.Connection != null)
                {
                    string nameField = GetXmlNodeText(settings, StringTable.GetString(931815201));
                    DataTable locations = Query(database, string.Format("SELECT {0}, {1}, {2}, {3} FROM {4} WHERE {5} = ? ORDER BY {1}",
                        GetXmlNodeText(settings, StringTable.GetString(931815274)), nameField,
                        GetXmlNodeText(settings, StringTable.GetString(931815374)), GetXmlNodeText(settings, StringTable.GetString(931814973)),
                        GetXmlNodeText(settings, StringTable.GetString(931814850)), GetXmlNodeText(settings, StringTable.GetString(931814584))),
                        school.SchoolReference);
                    foreach (DataRow row in locations.Rows)
                    {
                        try
                        {
                            locationCombo.Items.Add(new ClassLocation(row[0].ToString(), row[1].ToString(), Convert.ToDouble(row[2]), Convert.ToDouble(row[3])));
                        }
                        catch (Exception)
                        {
                            // A site without coordinates cannot be routed to, so it is not listed.
                        }
                    }
                }
            }
            locationCombo.SelectedIndex = 0;
        }

        /// <summary>
        /// Runs a SELECT with positional (?) parameters and returns its rows; a failure gives an
        /// empty table.
        /// </summary>
        private static DataTable Query(ClassDatabase database, string sql, params object[] values)
        {
            DataTable table = new DataTable();
            DbCommand command = database.Connection.CreateCommand();
            command.CommandText = sql;
            foreach (object value in values)
            {
                DbParameter parameter = command.CreateParameter();
                parameter.Value = value;
                command.Parameters.Add(parameter);
            }
            DbDataAdapter adapter = database.DataAdapter();
            adapter.SelectCommand = command;
            try
            {
                database.Connection.Open();
                adapter.Fill(table);
            }
            catch (Exception)
            {
            }
            finally
            {
                database.Connection.Close();
            }
            return table;
        }

        /// <summary>
        /// Reads the spatial filter last used from the profile. When it is no longer defined, the
        /// user either goes on without it (true, and the filter is cleared) or not (false).
        /// </summary>
        public static bool ValidateProfileSelection(Desktop desktop, out string spatialFilter)
        {
            spatialFilter = desktop.GetProfileStr(StringTable.GetString(931814177), string.Empty);
            if (string.IsNullOrWhiteSpace(spatialFilter) || RoutingExpressions.SpatialFilterAvailable(desktop, spatialFilter))
            {
                return true;
            }
            if (MessageBox.Show(string.Format("The spatial filter '{0}' used last time no longer exists.\nCarry on without it?", spatialFilter),
                Caption, MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
            {
                return false;
            }
            spatialFilter = string.Empty;
            desktop.SetProfileStr(StringTable.GetString(931814177), spatialFilter);
            return true;
        }

        /// <summary>
        /// Snaps (x, y) to the nearest network point, as FormSingle's FindNearestNetworkPoint does:
        /// search circles of 10, 20, 40... up to maxDistance, the first that holds a usable item
        /// wins. False when none does.
        /// </summary>
        public static bool TryFindNearestPoint(Desktop desktop, double maxDistance, double x, double y, out double nearestX, out double nearestY, out double nearestDistance)
        {
            nearestX = 0.0;
            nearestY = 0.0;
            nearestDistance = 0.0;
            for (double radius = 10.0; radius <= maxDistance; radius *= 2.0)
            {
                desktop.CreateCircleLocus(StringTable.GetString(931823041), x, y, radius);
                desktop.ChangeLocusTestMode(StringTable.GetString(931823041), 2, 2);
                int count = desktop.Scan(StringTable.GetString(931822647), StringTable.GetString(931809518), StringTable.GetString(931814239), StringTable.GetString(931823041));
                if (count <= 0)
                {
                    continue;
                }
                double bestDistance = double.MaxValue;
                for (int i = 0; i < count; i++)
                {
                    desktop.OpenList(StringTable.GetString(931822647), i);
                    try
                    {
                        double pointX;
                        double pointY;
                        double pointZ;
                        if (desktop.GetStr(0, 0, StringTable.GetString(931822592)) == StringTable.GetString(931822614))
                        {
                            pointX = desktop.GetFlt(0, 0, StringTable.GetString(931813583));
                            pointY = desktop.GetFlt(0, 0, StringTable.GetString(931813570));
                        }
                        else
                        {
                            string closestPt = desktop.GetClosestPt(x, y, radius);
                            if (string.IsNullOrWhiteSpace(closestPt))
                            {
                                continue;
                            }
                            desktop.SplitPos(out pointX, out pointY, out pointZ, closestPt);
                        }
                        double distance = DistanceBetween(x, y, pointX, pointY);
                        if (distance < bestDistance)
                        {
                            bestDistance = distance;
                            nearestX = pointX;
                            nearestY = pointY;
                        }
                    }
                    catch
                    {
                    }
                }
                desktop.EmptyList(StringTable.GetString(931822647));
                if (bestDistance < double.MaxValue)
                {
                    nearestDistance = bestDistance;
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// The position in the list of the item with this id in this dataset; -1 when absent.
        /// </summary>
        public static int FindListIndex(Desktop desktop, string list, int id, int dataset)
        {
            int size = desktop.GetListSize(list);
            for (int i = 0; i < size; i++)
            {
                desktop.OpenList(list, i);
                if (desktop.GetInt(0, 0, StringTable.GetString(931813535)) == id && desktop.GetDataset() == dataset)
                {
                    return i;
                }
            }
            return -1;
        }

        /// <summary>
        /// Asks where to save the results workbook, starting in the folder used last time; null
        /// when cancelled.
        /// </summary>
        public static string PromptSaveFilePath(Desktop desktop)
        {
            using (SaveFileDialog dialog = new SaveFileDialog())
            {
                dialog.Title = "Save the results workbook";
                dialog.Filter = "Excel workbook (*.xlsx)|*.xlsx";
                dialog.OverwritePrompt = true;
                string folder = desktop.GetProfileStr("RTS-ResultsFolder", string.Empty);
                if (Directory.Exists(folder))
                {
                    dialog.InitialDirectory = folder;
                }
                if (dialog.ShowDialog() != DialogResult.OK)
                {
                    return null;
                }
                desktop.SetProfileStr("RTS-ResultsFolder", Path.GetDirectoryName(dialog.FileName));
                return dialog.FileName;
            }
        }
    }
}

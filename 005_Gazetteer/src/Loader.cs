/*
 * Entry point the host GIS program loads. It wires a ribbon button to the gazetteer configuration
 * wizard and holds the static state that the wizard pages share. The constructor adds a hidden
 * ribbon button, reads two options from the host profile and makes sure a WPF Application exists.
 * When the button is clicked, ConfigureGazetteer resets the per-session state, loads the
 * definitions through the event's desktop and opens the wizard window. The desktop in g_Sis is
 * taken over lazily, released after profile reads and writes, and taken over again on the next
 * access.
 */
using Talbenor.SIS.GisLink.Library;
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows;

namespace Gazetteer
{

    [GisLinkProgram("Talbenor Gazetteer", @"{""FeatureName"":""SIS|GL|DesktopGaz""}")]
    public partial class Loader
    {
        private static SisApplication g_SisApp = null;
        private static Desktop g_Sis = null;
        private static GazetteerDefinitions g_GazetteerDefinitions = null;
        private static string g_AppName = "Gazetteer";
        /// <summary>
        /// Cleared each time the wizard opens.
        /// </summary>
        private static string g_SearchAll = null;
        private static bool g_ForceUpperCaseInDatabase = false;
        /// <summary>
        /// Replaced in the constructor by the MatchOnMultipleResults profile value, which falls
        /// back to "Starts with".
        /// </summary>
        private static string g_SearchOption = "Starts with";

        private static List<GazetteerSearchField> g_GazSearchFields = null;

        public static UserDatabaseCriteria UserDatabaseCriteria = null;

        /// <summary>
        /// Set elsewhere and read by EditWizardPage1 to pick the gazetteer to check.
        /// </summary>
        public static string SelectedConfigGazName = null;

        public static Gazetteer TempGazetteer = null;

        public static Desktop SIS
        {
            // Takes over a desktop on first use after g_Sis has been cleared. If the takeover
            // throws, this returns null, so callers must check for null, as SaveDefinitions does.
            get
            {
                if (g_Sis == null)
                {
                    try
                    {
                        g_Sis = g_SisApp.TakeoverDesktop();
                    }
                    catch (Exception)
                    {
                        g_Sis = null;
                    }
                }
                return g_Sis;
            }
            set { g_Sis = value; }
        }

        /// <summary>
        /// Definition of the available gaetteers
        /// </summary>
        public static GazetteerDefinitions GazetteerDefinitions
        {
            get { return g_GazetteerDefinitions; }
            set { g_GazetteerDefinitions = value; }
        }

        public static List<GazetteerSearchField> GazSearchFields
        {
            get
            {
                if (g_GazSearchFields == null)
                {
                    g_GazSearchFields = new List<GazetteerSearchField>();
                }

                return g_GazSearchFields;
            }
        }

        public static String SearchAll
        {
            get { return g_SearchAll; }
            set { g_SearchAll = value; }
        }

        public static string AppName
        {
            get { return g_AppName; }
        }

        public static bool ForceUpperCaseInDatabase
        {
            get { return g_ForceUpperCaseInDatabase; }
            set { g_ForceUpperCaseInDatabase = value; }
        }

        public static string SearchOption
        {
            get { return g_SearchOption; }
            set { g_SearchOption = value; }
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="sisApp"></param>
        public Loader(SisApplication sisApp)
        {
            g_SisApp = sisApp;
            // The button is added hidden and carries a help text that points to the configuration
            // wizard.
            SisRibbonGroup extSearchRibbonGroup = g_SisApp.RibbonGroup;
            extSearchRibbonGroup.Text = "Talbenor Gazetteer";

            SisRibbonButton sisRibBut = new SisRibbonButton("SisConfigureGazetteer", ConfigureGazetteer)
            {
                Description = "You need to configure the Gazetteer definitions",
                Help = "Click to open the 'Gazetteer Configuration Wizard'",
                Tag = "WizardBtn.Config",
                Visible = false

            };
            extSearchRibbonGroup.Controls.Add(sisRibBut);

            try
            {
                // A separate desktop, used only to read these two profile values and disposed
                // straight away, so g_Sis stays unset.
                Desktop desktop = g_SisApp.TakeoverDesktop();
                SearchOption = desktop.GetProfileStr("MatchOnMultipleResults", "Starts with");
                // Only the exact string "Yes" turns upper-casing on.
                g_ForceUpperCaseInDatabase = desktop.GetProfileStr("ForceUpperCaseInSQL", "No") == "Yes";
                desktop.Dispose();
            }
            catch (Exception err)
            {
                MessageBox.Show(err.Message, "Desktop Gazetteer Loader", MessageBoxButton.OK, MessageBoxImage.Error);
            }

            try
            {
                // A WPF Application is created only if none exists. OnExplicitShutdown keeps it
                // alive when wizard windows close, because it ends only when Shutdown is called.
                if (Application.Current == null)
                {
                    Application wpfApp = new Application();
                    wpfApp.ShutdownMode = ShutdownMode.OnExplicitShutdown;
                }
            }
            catch (Exception err)
            {
                MessageBox.Show(err.Message, "Desktop Gazetteer Loader", MessageBoxButton.OK, MessageBoxImage.Error);
            }
        }

        /// <summary>
        /// Event handler for ribbon button to open the configure wizard
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ConfigureGazetteer(Object sender, SisClickArgs e)
        {
            // The event's desktop is handed to the criteria and also stored in g_Sis.
            // LoadGazetteerDefinitions reads the profile through g_Sis, then disposes and clears
            // it.
            UserDatabaseCriteria = new UserDatabaseCriteria(e.Desktop);
            g_Sis = e.Desktop;
            LoadGazetteerDefinitions();
            // Clearing the shared search state before showing the wizard means each session starts
            // without earlier entries.
            GazSearchFields.Clear();
            SearchAll = null;

            SearchWizard window = new SearchWizard();
            window.Show();
        }

        /// <summary>
        /// Load the gazetteer definitions from the GetProfileString
        /// </summary>
        static void LoadGazetteerDefinitions()
        {
            // A saved file path takes precedence over the JSON stored in the profile, even when
            // that file no longer exists. In that case a warning is shown and the definitions stay
            // empty.
            g_GazetteerDefinitions = new GazetteerDefinitions();
            string definitionsFileName = g_Sis.GetProfileStr(LastDefinitionFile, string.Empty);
            string gazetteersJson = g_Sis.GetProfileStr(GazetteerDefinitionsJson, string.Empty);
            g_Sis.Dispose();
            g_Sis = null;

            if (!string.IsNullOrWhiteSpace(definitionsFileName))
            {
                if (File.Exists(definitionsFileName))
                {
                    // The extension test ignores case, so Defs.JSON is read as JSON, and any other
                    // extension is parsed as XML.
                    if (definitionsFileName.ToLower().EndsWith(".json"))
                    {
                        gazetteersJson = File.ReadAllText(definitionsFileName);
                        g_GazetteerDefinitions = GazetteerDefinitions.Deserialize(gazetteersJson);
                        g_GazetteerDefinitions.ReconstituteDatabaseObjects();
                        g_GazetteerDefinitions.SetDefinitionFile(definitionsFileName);
                    }
                    else
                    {
                        // Created fresh because LoadFromXmlFile appends to the existing list.
                        g_GazetteerDefinitions = new GazetteerDefinitions();
                        g_GazetteerDefinitions.LoadFromXmlFile(definitionsFileName);
                        g_GazetteerDefinitions.SetDefinitionFile(definitionsFileName);
                    }
                }
                else
                {
                    Utils.Show(() => MessageBox.Show(string.Format("The gazetteer definitions file\n'{0}'\ncannot be found", definitionsFileName), g_AppName, MessageBoxButton.OK, MessageBoxImage.Warning));
                }
            }
            else
            {
                // With no file and no stored JSON, the empty definitions created above are kept.
                if (!string.IsNullOrWhiteSpace(gazetteersJson))
                {
                    g_GazetteerDefinitions = GazetteerDefinitions.Deserialize(gazetteersJson);
                    g_GazetteerDefinitions.ReconstituteDatabaseObjects();
                }
            }
        }
    }
}

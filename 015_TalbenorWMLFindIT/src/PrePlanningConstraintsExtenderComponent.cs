/*
 * Plugs the FindIT constraint search into the map page as an extender component by building the
 * menu item, the main search dialog and the list of scripts the page must load. The constructor
 * does the work in order. Labels come from one label factory, and the menu item is built first so
 * the dialog can take its ID. The dialog then writes its own ID back into the menu item. Service
 * settings come from a lazily created config manager, and the debugging flag decides both a dialog
 * setting and which scripts are listed.
 */
using Talbenor.Web.UI.Controls;
using Talbenor.Web.UI.Controls.Dialog;
using Talbenor.Web.UI.Controls.Menu;
using Talbenor.Web.UI.Interfaces;
using Talbenor.Web.UI.OpenLayers;
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Configuration;
using Talbenor.WML.FindIT.Controls;
using Talbenor.WML.FindIT.Labels;
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Web;

namespace Talbenor.WML.FindIT
{
    public class PrePlanningConstraintsExtenderComponent : IWMLExtenderComponent
    {
        /// <summary>
        /// Holds the config after the first non-null lookup. The map name of that first call
        /// decides which config is kept, and later calls return it whatever name they pass.
        /// </summary>
        private ConstraintServiceConfig m_serviceConfig;
        /// <summary>
        /// Virtual, so a subclass can supply the config another way. If ConfigManager.GetConfig
        /// returns null, the next call asks again.
        /// </summary>
        protected virtual ConstraintServiceConfig GetServiceConfig(string mapName)
        {
            if (m_serviceConfig == null)
                m_serviceConfig = ConfigManager.GetConfig(mapName);

            return m_serviceConfig;
        }

        private IConfigManager<ConstraintServiceConfig> m_configManager = null;

        /// <summary>
        /// Creates the manager on first read through GetConfigManager and stores it, so every later
        /// read returns the same instance.
        /// </summary>
        public IConfigManager<ConstraintServiceConfig> ConfigManager
        {
            get { return m_configManager ?? (m_configManager = GetConfigManager()); }
        }

        /// <summary>
        /// Needs a connection string named 'ConstraintService' in the application configuration.
        /// The indexer returns null for a missing entry, and reading ConnectionString from null
        /// then throws.
        /// </summary>
        protected virtual IConfigManager<ConstraintServiceConfig> GetConfigManager()
        {
            var configManager = new ConstraintsServiceConfigManager()
            {
                ConnectionString = ConfigurationManager.ConnectionStrings["ConstraintService"].ConnectionString,
                Provider = ConfigurationManager.ConnectionStrings["ConstraintService"].ProviderName
            };
            return configManager;
        }

        public string ScriptContainerId { get; set; } = "scriptcontainer";
        public ButtonBase ToolStripButton { get; set; } = null;
        public OLControlBase MapControl { get; set; } = null;
        public bool IsAdminControl { get; set; } = false;
        public bool IsAuthenticated { get; set; } = false;

        /// <summary>
        /// MapId, DialogControllerID, FooterId and MenuId are copied into the menu item and the
        /// dialog inside the constructor. The constructor runs after these initializers but before
        /// a caller's object initializer, so the built controls always get these defaults, and
        /// values set later do not reach them.
        /// </summary>
        public string DialogControllerID { get; set; } = "dController";
        public string MapId { get; set; } = "theMap";
        public string FooterId { get; set; } = "footercontainer";
        public string MenuId { get; set; } = "menu";

        /// <summary>
        /// Order matters here because BuildDialog reads the menu item's ID and writes the dialog's
        /// ID back into it.
        /// </summary>
        public PrePlanningConstraintsExtenderComponent()
        {
            var labelFactory = new ConstraintsLabelFactory(new WebResourceStringFetcher("Talbenor.WML.FindIT.Labels"));

            ControlMenuItem = BuildMenuItem(labelFactory);
            // Read once and reused for both the dialog flag and the script list, so the two agree.
            var debugEnabled = IsDebuggingEnabled();
            ControlDialog = BuildDialog(labelFactory, debugEnabled, ControlMenuItem);

            WebScriptUrls = GetWebScriptUrls(debugEnabled);
        }

        /// <summary>
        /// Reads the flag of the current request, so building this component needs a live
        /// HttpContext; HttpContext.Current is null outside a request. The method is virtual so a
        /// subclass can override it.
        /// </summary>
        public virtual bool IsDebuggingEnabled()
        {
            return HttpContext.Current.IsDebuggingEnabled;
        }

        #region IWMLExtenderComponent Members

        /// <summary>
        /// Each list adds each key once, so Dictionary.Add does not throw on a duplicate. Each key
        /// is an embedded resource name, paired with a type from the library whose namespace
        /// matches that name.
        /// </summary>
        private Dictionary<string, Type> GetWebScriptUrls(bool debugEnabled)
        {
            return debugEnabled ? GetWebScriptUrlsDebugEnabled() : GetWebScriptUrlsDebugDisabled();
        }

        /// <summary>
        /// Release list: jQuery and jQuery UI, then one combined library script and one combined
        /// FindIT script in place of the separate files of the debug list.
        /// </summary>
        private Dictionary<string, Type> GetWebScriptUrlsDebugDisabled()
        {
            var scripts = new Dictionary<string, Type>();
            scripts.Add("Talbenor.Web.UI.Script.jquery.jquery.min.js", typeof(Talbenor.Web.UI.ControlBase));
            scripts.Add("Talbenor.Web.UI.Script.jquery.jquery-ui-min.js", typeof(Talbenor.Web.UI.ControlBase));
            scripts.Add("Talbenor.Web.UI.Script.MinimisedScripts.TalbenorMini.js", typeof(Talbenor.Web.UI.ControlBase));
            scripts.Add("Talbenor.WML.FindIT.Resources.PrePlanningConstraints.Min.js", typeof(PrePlanningConstraintsDialog));

            return scripts;
        }

        /// <summary>
        /// Debug list: the same two jQuery files followed by the individual dialog, print and
        /// FindIT scripts.
        /// </summary>
        private Dictionary<string, Type> GetWebScriptUrlsDebugEnabled()
        {
            var scripts = new Dictionary<string, Type>();
            scripts.Add("Talbenor.Web.UI.Script.jquery.jquery.min.js", typeof(Talbenor.Web.UI.ControlBase));
            scripts.Add("Talbenor.Web.UI.Script.jquery.jquery-ui-min.js", typeof(Talbenor.Web.UI.ControlBase));
            scripts.Add("Talbenor.Web.UI.Controls.Dialog.Resources.DialogBase.js", typeof(DialogBase));
            scripts.Add("Talbenor.Web.UI.Controls.Dialog.Resources.ModalDialog.js", typeof(DialogBase));
            scripts.Add("Talbenor.Web.UI.Controls.Dialog.Resources.ErrorDialog.js", typeof(DialogBase));
            scripts.Add("Talbenor.Web.UI.Controls.Print.Resources.ImageCreator.js", typeof(Talbenor.Web.UI.ControlBase));
            scripts.Add("Talbenor.WML.FindIT.Resources.PrePlanningConstraints.MainDialog.js", typeof(PrePlanningConstraintsDialog));
            scripts.Add("Talbenor.WML.FindIT.Resources.PrePlanningConstraints.ResultsDialog.js", typeof(PrePlanningConstraintsDialog));
            scripts.Add("Talbenor.WML.FindIT.Resources.PrePlanningConstraints.SnappingEnabledControl.js", typeof(PrePlanningConstraintsDialog));
            scripts.Add("Talbenor.WML.FindIT.Resources.PrePlanningConstraints.LabelledButtonControl.js", typeof(PrePlanningConstraintsDialog));
            return scripts;
        }

        /// <summary>
        /// Builds the menu item with a fixed ID and the caption from the label factory; BuildDialog
        /// reads that ID afterwards.
        /// </summary>
        private MenuItem BuildMenuItem(ConstraintsLabelFactory labelFactory)
        {
            var menuLabels = labelFactory.GetMenuItemLabels();
            return new PrePlanningConstraintsMenuItem("PrePlanningConstraintsMenuItem", menuLabels) { MapId = MapId };
        }

        /// <summary>
        /// Fetches all three label sets, reads the service settings, and connects the dialog to the
        /// web service endpoints, the page element IDs and the menu item.
        /// </summary>
        private DialogBase BuildDialog(ConstraintsLabelFactory labelFactory, bool debugEnabled, MenuItem menuItem)
        {
            var dialogLabels = labelFactory.GetConstraintsDialogLabels();
            var zoomLabels = labelFactory.GetZoomWarningDialogLabels();
            var resultLabels = labelFactory.GetResultsDialogLabels();

            // A null config here makes the initializer below throw, because it reads four of the
            // config's properties.
            var serviceConfig = GetServiceConfig("");

            // The endpoints are relative paths to ConstraintService.asmx methods. TitleText reuses
            // the title from the dialog label set.
            var dialog = new PrePlanningConstraintsDialog("Talbenor.UI.Extension.FindIT.MainDialog", "FindITDialog", dialogLabels, zoomLabels, resultLabels)
            {
                ConstraintSearchEndpoint = "ConstraintService.asmx/SearchByGeometryGeoJson",
                PingSessionEndpoint = "ConstraintService.asmx/PingOrCreateSession",
                CreateSessionEndpoint = "ConstraintService.asmx/CreateSession",
                GetPdfEndpoint = "ConstraintService.asmx/GetResultsPdf",
                ConstraintSearchEnabledProperty = serviceConfig.ConstraintSearchEnabledProperty,
                MinimumSearchResolution = serviceConfig.MinimumSearchResolution,
                GeognosisPingInterval = serviceConfig.GeognoSisPingInterval,
                DebugEnabled = debugEnabled,

                MenuItemID = menuItem.ID,
                MapId = MapId,
                DialogControllerID = DialogControllerID,
                FooterId = FooterId,

                MenuId = MenuId,
                TitleText = dialogLabels.ConstraintsDialogTitle,

                CheckBoxDisabledUrl = "img/SearchUIOff.png",
                CheckBoxEnabledUrl = "img/SearchUIOn.png",
                MasterMapProperty = serviceConfig.MasterMapProperty,

                DialogHeightFactor = 1.0
            };

            // Links the menu item to the dialog. This has to come after the dialog is built,
            // because the dialog's ID only exists from then on.
            menuItem.DialogID = dialog.ID;

            return dialog;
        }

        public MenuItem ControlMenuItem { get; set; }
        public DialogBase ControlDialog { get; set; }
        /// <summary>
        /// Filled in the constructor by GetWebScriptUrls; its keys are resource names, not URLs.
        /// </summary>
        public Dictionary<string, Type> WebScriptUrls { get; set; }

        /// <summary>
        /// Fixed display name of this extender.
        /// </summary>
        public string FriendlyName
        {
            get
            {
                return "FindIT";
            }
        }

        #endregion IWMLExtenderComponent Members
    }
}

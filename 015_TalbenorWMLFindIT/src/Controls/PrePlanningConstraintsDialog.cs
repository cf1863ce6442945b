/*
 * Renders the pre-planning constraints dialog for a web map page. On load it finds the page's Map
 * control and reads two attribute-display flags from the constraint service's per-map search
 * config. At pre-render it emits the dialog's client scripts, but only when the control is visible
 * and licensed. GetConfig then writes the endpoints, image URLs, labels and those flags into an
 * object-literal fragment that extends the base dialog config for the client script. Because
 * OnLoad can replace ShowAttributesDialog and ReturnFirstAttributeOnly, values set on the control
 * before load are overwritten whenever the map is found.
 */
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Configuration;
using Talbenor.WML.FindIT.Labels.SerializableLabels;
using Talbenor.Web.UI.Common.Util;
using Talbenor.Web.UI.Controls.Dialog;
using Talbenor.Web.UI.OpenLayers;
using Newtonsoft.Json;
using System;
using System.Configuration;
using System.Web.UI;

namespace Talbenor.WML.FindIT.Controls
{
    public class PrePlanningConstraintsDialog : DialogBase
    {
        /// <summary>
        /// Only the five-argument constructor fills these; with the other constructors they stay
        /// null, and GetLabelsJson writes null for each section.
        /// </summary>
        private ConstraintsDialogLabels m_dialogLabels;
        private ResultsDialogLabels m_resultsDialogLabels;
        private ZoomWarningDialogLabels m_zoomWarningLabels;
        private string m_mapName;
        private bool m_showAttributesDialog;


        public string PingSessionEndpoint { get; set; }
        public string CreateSessionEndpoint { get; set; }
        public string ConstraintSearchEndpoint { get; set; }
        public string CheckBoxEnabledUrl { get; set; }
        public string CheckBoxDisabledUrl { get; set; }
        /// <summary>
        /// GetConfig writes this with the invariant culture, so 0.5 reaches the client as 0.5 and
        /// not 0,5 under a comma-decimal culture.
        /// </summary>
        public double MinimumSearchResolution { get; set; }
        public bool DebugEnabled { get; set; }
        public string ConstraintSearchEnabledProperty { get; set; }
        /// <summary>
        /// Sent to the client under the key pingIntervalMs.
        /// </summary>
        public int GeognosisPingInterval { get; set; }
        public string GetPdfEndpoint { get; set; }
        public string MasterMapProperty { get; set; }
        public bool ShowAttributesDialog { get; set; }
        public bool ReturnFirstAttributeOnly { get; set; }
        public PrePlanningConstraintsDialog()
        {

        }

        /// <summary>
        /// Passes the client-side class name through to DialogBase and leaves the label fields
        /// unset.
        /// </summary>
        public PrePlanningConstraintsDialog(string javascriptClass) : base(javascriptClass)
        {

        }

        /// <summary>
        /// Chains to the single-argument constructor first, so the base class gets the client class
        /// before the ID and label sets are assigned.
        /// </summary>
        public PrePlanningConstraintsDialog(string javascriptClass, string id, ConstraintsDialogLabels dialogLabels, ZoomWarningDialogLabels zoomWarningLabels, ResultsDialogLabels resultsDialogLabels) 
            : this(javascriptClass)
        {
            this.ID = id;
            this.m_dialogLabels = dialogLabels;
            this.m_zoomWarningLabels = zoomWarningLabels;
            this.m_resultsDialogLabels = resultsDialogLabels;
        }

        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            // Scripts are emitted only when the control is visible and the licence check passes;
            // otherwise the dialog gets no client code at all.
            if (Visible && this.IsLicenced())
            {
                // Debug mode emits each resource script separately; otherwise it emits one
                // combined minified resource instead.
                if (DebugEnabled)
                {
                    this.EmitJavascriptFrom("PrePlanningConstraints.MainDialog.js", "Talbenor.WML.FindIT.Resources.PrePlanningConstraints.MainDialog.js", typeof(PrePlanningConstraintsDialog));
                    this.EmitJavascriptFrom("PrePlanningConstraints.ResultsDialog.js", "Talbenor.WML.FindIT.Resources.PrePlanningConstraints.ResultsDialog.js", typeof(PrePlanningConstraintsDialog));
                    this.EmitJavascriptFrom("PrePlanningConstraints.StateContainer.js", "Talbenor.WML.FindIT.Resources.PrePlanningConstraints.StateContainer.js", typeof(PrePlanningConstraintsDialog));
                    this.EmitJavascriptFrom("PrePlanningConstraints.LabelledButtonControl.js", "Talbenor.WML.FindIT.Resources.PrePlanningConstraints.LabelledButtonControl.js", typeof(PrePlanningConstraintsDialog));
                    this.EmitJavascriptFrom("PrePlanningConstraints.SnappingEnabledControl.js", "Talbenor.WML.FindIT.Resources.PrePlanningConstraints.SnappingEnabledControl.js", typeof(PrePlanningConstraintsDialog));
                    this.EmitJavascriptFrom("PrePlanningConstraints.FeatureInfo.js", "Talbenor.WML.FindIT.Resources.PrePlanningConstraints.AttributesDialog.js", typeof(PrePlanningConstraintsDialog));
                }
                else
                {
                    this.EmitJavascriptFrom("PrePlanningConstraints.Min.js", "Talbenor.WML.FindIT.Resources.PrePlanningConstraints.Min.js", typeof(PrePlanningConstraintsDialog));
                }
                // The HTTP client script, at a pinned version, comes with the plug-in's site files.
                this.RenderJavascriptInclude("axios.js", "js/axios.min.js");
            }
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            // Searches the page's controls for MapId; if nothing is found, or the match is not a
            // Map, the cast yields null and both flags keep their current values.
            var map = this.ReallyFindControl(this.Page.Controls, this.MapId) as Map;
            if (map != null)
            {
                m_mapName = map.MapName;
                var configManager = GetConfigManager();
                var config = configManager.GetConfig(m_mapName);
                // These assignments overwrite any value given to the two properties in markup or
                // code before load.
                ShowAttributesDialog = config.ShowAttributesDialog;
                ReturnFirstAttributeOnly = config.ReturnFirstAttributeOnly;
            }
        }

        /// <summary>
        /// Because this is virtual, a subclass can return another config manager; the default reads
        /// both the connection string and the provider from the ConstraintService entry in the
        /// application config.
        /// </summary>
        protected virtual IConfigManager<MapSearchConfig> GetConfigManager()
        {
            return new MapSearchConfigManager()
            {
                ConnectionString = ConfigurationManager.ConnectionStrings["ConstraintService"].ConnectionString,
                Provider = ConfigurationManager.ConnectionStrings["ConstraintService"].ProviderName
            };
        }

        public override bool IsLicenced()
        {
            // Passes a fixed feature key and minimum version to the base licence check;
            // OnPreRender emits scripts only when this returns true.
            return base.IsLicenced("GeognoSIS|Webmap|Add|FND", "9.0");
        }

        /// <summary>
        /// The text is appended to the base config string, so it continues an object literal with
        /// unquoted keys rather than forming standalone JSON. Booleans go through ToLower, so the
        /// C# True becomes the JavaScript literal true.
        /// </summary>
        public override string GetConfig()
        {
            return $"{base.GetConfig()}, labels: {GetLabelsJson()}, images: {GetImageUrls()}, searchEndpoint: {Utilities.GetJsonString(ConstraintSearchEndpoint)}, createSessionEndpoint: {Utilities.GetJsonString(CreateSessionEndpoint)}," +
                $" pingSessionEndpoint: {Utilities.GetJsonString(PingSessionEndpoint)}, getPdfEndpoint:{Utilities.GetJsonString(GetPdfEndpoint)}, minimumSearchResolution: {MinimumSearchResolution.ToString(System.Globalization.CultureInfo.InvariantCulture)}, dialogControllerId: {base.GetJsonString(base.DialogControllerID)}," +
                $" constraintSearchEnabledProperty:{base.GetJsonString(ConstraintSearchEnabledProperty)}, pingIntervalMs: {base.GetJsonInt(GeognosisPingInterval.ToString())}, mastermapProperty:{Utilities.GetJsonString(MasterMapProperty)}," +
                $" showAttributesDialog:{ShowAttributesDialog.ToString().ToLower()}, returnFirstAttributeOnly:{ReturnFirstAttributeOnly.ToString().ToLower()}" ;
        }

        /// <summary>
        /// Doubled braces are literal braces in the interpolated string, which gives {mainDialog: {
        /// checkBoxEnabledUrl: ..., checkBoxDisabledUrl: ...}}.
        /// </summary>
        private string GetImageUrls()
        {
            return $"{{mainDialog: {{ checkBoxEnabledUrl: {base.GetJsonString(CheckBoxEnabledUrl)}, checkBoxDisabledUrl:{base.GetJsonString(CheckBoxDisabledUrl)}}}}}";
        }

        /// <summary>
        /// Json.NET serialises each label object, nested under its dialog name; a null label object
        /// is written as null.
        /// </summary>
        public string GetLabelsJson()
        {
            return $"{{mainDialog: {JsonConvert.SerializeObject(m_dialogLabels)}, zoomWarningDialog: {JsonConvert.SerializeObject(m_zoomWarningLabels)}, resultsDialog: {JsonConvert.SerializeObject(m_resultsDialogLabels)} }}";
        }
    }
}

// Stand-in for the web-map site's UI library (Talbenor.Web.UI): the base controls, the menu item,
// the extender interface and the helpers that the FindIT plug-in calls, and the site's map page. A
// control renders its own tag and hands its configuration to its client script class; the site's
// own script (TalbenorMini.js here) opens a dialog from its menu item.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Resources;
using System.Web;
using System.Web.Hosting;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Talbenor.Web.UI
{
    /// <summary>Base of the site's controls: script output and the licence check.</summary>
    public class ControlBase : WebControl
    {
        public string ScriptContentPlaceHolder { get; set; }

        /// <summary>The client script class built with GetConfig(), if any.</summary>
        protected virtual string ScriptClass => null;

        /// <summary>The body of the client object literal.</summary>
        public virtual string GetConfig() => $"id: {GetJsonString(ClientID)}";

        public string GetJsonString(string value) => Common.Util.Utilities.GetJsonString(value);

        public string GetJsonInt(string value) => int.TryParse(value, out int i) ? i.ToString() : "null";

        public void EmitJavascriptFrom(string key, string resourceName) => EmitJavascriptFrom(key, resourceName, typeof(ControlBase));

        /// <summary>Writes the script embedded in the assembly of type on the page, once per key.</summary>
        public void EmitJavascriptFrom(string key, string resourceName, Type type)
        {
            using (Stream stream = type.Assembly.GetManifestResourceStream(resourceName))
            {
                if (stream != null)
                    Page.ClientScript.RegisterClientScriptBlock(typeof(ControlBase), key, new StreamReader(stream).ReadToEnd(), true);
            }
        }

        public void RenderJavascriptInclude(string key, string url) => Page.ClientScript.RegisterClientScriptInclude(typeof(ControlBase), key, url);

        /// <summary>Finds a control by ID anywhere below the given controls.</summary>
        public Control ReallyFindControl(ControlCollection controls, string id)
        {
            foreach (Control control in controls)
            {
                Control found = control.ID == id ? control : ReallyFindControl(control.Controls, id);
                if (found != null)
                    return found;
            }
            return null;
        }

        public virtual bool IsLicenced() => true;

        public bool IsLicenced(string feature, string version) => SiteLicence.IsLicenced(feature, version);

        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            if (!string.IsNullOrEmpty(ScriptClass))
                Page.ClientScript.RegisterStartupScript(typeof(ControlBase), ClientID, $"Talbenor.Web.UI.create({GetJsonString(ScriptClass)}, {{{GetConfig()}}});", true);
        }
    }
}

namespace Talbenor.Web.UI.Controls
{
    public class ButtonBase : ControlBase
    {
    }
}

namespace Talbenor.Web.UI.Controls.Menu
{
    /// <summary>A menu entry that opens the dialog DialogID.</summary>
    public class MenuItem : ControlBase
    {
        public string Text { get; set; }
        public string DialogID { get; set; }
        public string MapId { get; set; }

        protected override HtmlTextWriterTag TagKey => HtmlTextWriterTag.A;

        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            base.AddAttributesToRender(writer);
            writer.AddAttribute("data-dialog", DialogID);
        }

        protected override void RenderContents(HtmlTextWriter writer) => writer.WriteEncodedText(Text);
    }
}

namespace Talbenor.Web.UI.Controls.Dialog
{
    /// <summary>A dialog opened from the menu, run on the client by its script class.</summary>
    public class DialogBase : ControlBase
    {
        private readonly string m_javascriptClass;

        public DialogBase()
        {
        }

        public DialogBase(string javascriptClass)
        {
            m_javascriptClass = javascriptClass;
        }

        public string MenuId { get; set; }
        public string TitleText { get; set; }
        public string DialogControllerID { get; set; }
        public string FooterId { get; set; }
        public string MapId { get; set; }
        public string MenuItemID { get; set; }
        public double DialogHeightFactor { get; set; } = 1.0;

        protected override string ScriptClass => m_javascriptClass;

        protected override HtmlTextWriterTag TagKey => HtmlTextWriterTag.Div;

        public override string GetConfig() =>
            $"{base.GetConfig()}, title: {GetJsonString(TitleText)}, menuId: {GetJsonString(MenuId)}, menuItemId: {GetJsonString(MenuItemID)}, " +
            $"footerId: {GetJsonString(FooterId)}, mapId: {GetJsonString(MapId)}, heightFactor: {DialogHeightFactor.ToString(System.Globalization.CultureInfo.InvariantCulture)}";
    }
}

namespace Talbenor.Web.UI.Controls.Admin
{
    /// <summary>A control of the admin pages: its scripts, then its client class.</summary>
    public class AdminControlBase : ControlBase
    {
        public string ControlClass { get; set; }
        public Dictionary<string, string> ControlScriptCollection { get; } = new Dictionary<string, string>();

        protected override string ScriptClass => ControlClass;

        protected override HtmlTextWriterTag TagKey => HtmlTextWriterTag.Div;

        /// <summary>Adds the label and the control in a div of their own to parent.</summary>
        public void AddControlWithContainer(Control control, Label label, string containerId, Control parent)
        {
            var container = new System.Web.UI.HtmlControls.HtmlGenericControl("div") { ID = containerId };
            container.Controls.Add(label);
            container.Controls.Add(control);
            parent.Controls.Add(container);
        }

        public string EscapeInvalidJavascriptChars(string text) => HttpUtility.JavaScriptStringEncode(text);

        protected override void OnPreRender(EventArgs e)
        {
            foreach (var script in ControlScriptCollection)
                EmitJavascriptFrom(script.Key, script.Value, GetType());
            base.OnPreRender(e);
        }
    }
}

namespace Talbenor.Web.UI.Interfaces
{
    using Talbenor.Web.UI.Controls;
    using Talbenor.Web.UI.Controls.Dialog;
    using Talbenor.Web.UI.Controls.Menu;
    using Talbenor.Web.UI.OpenLayers;

    /// <summary>A plug-in of the site: a menu item and the dialog it opens, with its scripts.</summary>
    public interface IWMLExtenderComponent
    {
        MenuItem ControlMenuItem { get; }
        DialogBase ControlDialog { get; }
        string FriendlyName { get; }
        string DialogControllerID { get; }
        bool IsAdminControl { get; }
        bool IsAuthenticated { get; }
        OLControlBase MapControl { get; }
        ButtonBase ToolStripButton { get; }
        string MapId { get; }
        string MenuId { get; }
        string FooterId { get; }
        Dictionary<string, Type> WebScriptUrls { get; }
    }
}

namespace Talbenor.Web.UI.OpenLayers
{
    public class OLControlBase : ControlBase
    {
    }

    /// <summary>The map control; MapName names the site's map configuration. It draws nothing: it
    /// gives the page's scripts its name and its projection (the appSetting "&lt;map name&gt;.Projection").</summary>
    public class Map : OLControlBase
    {
        public string MapName { get; set; }

        protected override HtmlTextWriterTag TagKey => HtmlTextWriterTag.Div;

        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            base.AddAttributesToRender(writer);
            writer.AddAttribute("data-map-name", MapName);
            writer.AddAttribute("data-projection", System.Configuration.ConfigurationManager.AppSettings[MapName + ".Projection"]);
        }
    }
}

namespace Talbenor.Web.UI.Common.Util
{
    public static class Utilities
    {
        /// <summary>The site's app_data folder; the folder of the program outside a web host.</summary>
        public static string GetErrorLogFolder() =>
            HostingEnvironment.IsHosted ? HostingEnvironment.MapPath("~/app_data") : AppDomain.CurrentDomain.BaseDirectory;

        /// <summary>A JavaScript string literal in single quotes, or null.</summary>
        public static string GetJsonString(string value) => value == null ? "null" : "'" + HttpUtility.JavaScriptStringEncode(value) + "'";

        public static string GetResourceString(string resourceBase, string key) => GetResourceString(resourceBase, key, null);

        /// <summary>
        /// A string of the global resources resourceBase (a plug-in's App_GlobalResources file),
        /// looked up in the loaded assemblies; defaultValue when there is none.
        /// </summary>
        public static string GetResourceString(string resourceBase, string key, string defaultValue)
        {
            string suffix = "." + resourceBase + ".resources";
            foreach (var assembly in AppDomain.CurrentDomain.GetAssemblies().Where(a => !a.IsDynamic))
            {
                string name = assembly.GetManifestResourceNames().FirstOrDefault(n => n.EndsWith(suffix, StringComparison.Ordinal));
                if (name != null)
                    return new ResourceManager(name.Substring(0, name.Length - ".resources".Length), assembly).GetString(key) ?? defaultValue;
            }
            return defaultValue;
        }
    }
}

namespace Talbenor.Web.UI
{
    using System.Configuration;
    using Talbenor.Web.UI.Interfaces;

    /// <summary>
    /// The site's map page: its own script, the map, and for each extender component of the
    /// appSetting "Extenders" (type names, ';'-separated) its menu item in the page's "menu" and its
    /// dialog in its "MainContent", with those of the scripts it lists that are the site's own (a
    /// plug-in's own scripts are its dialog's to emit).
    /// </summary>
    public class MapPage : Page
    {
        private const string SiteScript = "Talbenor.Web.UI.Script.MinimisedScripts.TalbenorMini.js";

        protected override void OnInit(EventArgs e)
        {
            base.OnInit(e);
            Control menu = FindControl("menu");
            Control content = FindControl("MainContent");
            var map = new OpenLayers.Map { ID = "theMap", MapName = Talbenor.Configuration.ConfigurationManager.GetDefaultMapName(), CssClass = "map" };
            content.Controls.Add(map);
            map.EmitJavascriptFrom(SiteScript, SiteScript);
            string extenders = ConfigurationManager.AppSettings["Extenders"] ?? "";
            foreach (string typeName in extenders.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
            {
                var extender = (IWMLExtenderComponent)Activator.CreateInstance(Type.GetType(typeName.Trim(), true));
                if (extender.ControlMenuItem != null)
                    menu.Controls.Add(extender.ControlMenuItem);
                content.Controls.Add(extender.ControlDialog);
                foreach (var script in extender.WebScriptUrls ?? new Dictionary<string, Type>())
                {
                    if (script.Value.Assembly == typeof(MapPage).Assembly)
                        map.EmitJavascriptFrom(script.Key, script.Key, script.Value);
                }
            }
        }
    }
}

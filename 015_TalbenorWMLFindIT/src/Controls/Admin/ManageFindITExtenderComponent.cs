using Talbenor.Web.UI.Controls.Dialog;
using Talbenor.Web.UI.Controls.Menu;
using Talbenor.Web.UI.Interfaces;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Resources;

namespace Talbenor.WML.FindIT.Controls.Admin
{
    /// <summary>Specifies the properties that will be set on the WML control when it is instantiated.
    /// The UI assembly searches for a class that implements this interface on controls that are added
    /// in a web.config against the WebControlPlaceHolder attribute. The UI requires controls that added
    /// to the WebControlPlaceHolder to have an item in the menu and a dialog, this enables a control to specify
    /// the menu item and the dialog that will host it.
    /// Optional properties can also be set by this interface and can be found in the 
    /// Talbenor.Web.UI.Interfaces.IWMLExtenderComponent interface documentation.</summary>
    public class ManageFindITExtenderComponent : IWMLExtenderComponent
    {
        /// <summary>The FindIT menu item.</summary>
        private MenuItem AdminMenuItem;

        /// <summary>The FindIT dialog.</summary>
        private ManageFindITDialog AdminDialog;

        /// <summary>The global object that allows us to access the embedded resource.</summary>
        private ResourceManager rm;

        /// <summary>Initializes a new instance of the <see cref="ManageFindITExtenderComponent"/> class.</summary>
        public ManageFindITExtenderComponent()
        {
            rm = new ResourceManager("Talbenor.WML.FindIT.App_GlobalResources.Talbenor.WML.FindIT.Admin.Labels",
                       typeof(ManageFindITExtenderComponent).Assembly);

            // DialogID has to equal the dialog's ID below so the menu item opens this dialog.
            AdminMenuItem = new MenuItem()
            {
                ID = "FindItAdminMenuId",
                Text = rm.GetString("UI_MenuItem_FindItAdmin_Title_Text", CultureInfo.CurrentCulture),
                DialogID = "FindItAdminDialogId",
                ScriptContentPlaceHolder = "scriptcontainer"
            };

            // DialogControllerID and FooterId read this component's own properties, which return
            // constants, so they are usable while the constructor runs.
            AdminDialog = new ManageFindITDialog(typeof(ManageFindITDialog).FullName)
            {
                ID = "FindItAdminDialogId",
                MenuId = "FindItAdminUniqueMenuId",
                TitleText = rm.GetString("UI_Dialog_FindItAdmin_Title_Text", CultureInfo.CurrentCulture),
                ScriptContentPlaceHolder = "scriptcontainer",
                DialogControllerID = DialogControllerID,
                FooterId = FooterId,
                CssClass = "hidden"
            };
        }

        /// <summary>Gets the menu item.</summary>
        /// <value>A <see cref="MenuItem"/> containing the widget's associated menu item, may be null if none is required.</value>
        public MenuItem ControlMenuItem { get { return AdminMenuItem; } }

        /// <summary>Gets the dialog.</summary>
        /// <value>A <see cref="DialogBase"/> containing the widget's associated dialog.</value>
        public DialogBase ControlDialog { get { return AdminDialog; } }

        /// <summary>Gets the name of the control used in various label.</summary>
        /// <value>The friendly name of the control.</value>
        public string FriendlyName { get { return "No matter"; } }

        /// <summary>Gets the dialog controller ID.</summary>
        /// <value>The dialog controller ID.</value>
        public string DialogControllerID { get { return "dController"; } }

        /// <summary>Gets a value indicating whether this is an admin control or not.</summary>
        /// <value>true if this instance is admin control; otherwise, false.</value>
        public bool IsAdminControl { get { return true; } }

        /// <summary>Gets a value indicating whether this extender requires the current user to be authenticated.</summary>
        /// <value>True when authentication is required for the control and its subcomponents, otherwise false.</value>
        public bool IsAuthenticated { get { return false; } }

        /// <summary>Gets the map control this component supports.</summary>
        public Talbenor.Web.UI.OpenLayers.OLControlBase MapControl
        {
            get { return null; }
        }

        /// <summary>Gets the tool strip button which can be used to activate the widget.</summary>
        public Talbenor.Web.UI.Controls.ButtonBase ToolStripButton
        {
            get { return null; }
        }

        /// <summary>Gets the id of the map control this object supports.</summary>
        /// <remarks>Required to wire up menu toggle buttons and access map/layer objects.</remarks>
        public string MapId
        {
            get { return null; }
        }

        /// <summary>Gets the HTML Id that corresponds to the menu where this extender targets.</summary>
        public string MenuId
        {
            get { return null; }
        }
        /// <summary>HTML Id that corresponds to the footer containing the selected menu item. Can be used to wire buttons to nonvisible elements</summary>
        public string FooterId
        {
            // The menu and dialog hook into an element with this fixed HTML id.
            get { return "footer"; }
        }

        /// <summary>Optionally specifies scripts that need to be loaded by the web extender control.</summary>
        public Dictionary<string, Type> WebScriptUrls
        {
            get { return null; }
        }
    }
}

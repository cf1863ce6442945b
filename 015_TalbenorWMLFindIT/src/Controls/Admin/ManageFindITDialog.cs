using Talbenor.Web.UI.Common.Util;
using Talbenor.Web.UI.Controls.Dialog;
using System;
using System.Web.UI;
using System.Web.UI.HtmlControls;

namespace Talbenor.WML.FindIT.Controls.Admin
{
    /// <summary>Represents a generic admin dialog.</summary>
    public class ManageFindITDialog : DialogBase
    {
        /// <summary>The hosted admin control.</summary>
        private ManageFindITControl m_manageFindITControl;

        /// <summary>Initializes a new instance of the <see cref="ManageFindITDialog"/> class.</summary>
        /// <param name="dialogClass">The dialog class.</param>
        public ManageFindITDialog(string dialogClass)
        : base(dialogClass)
        {}

        /// <summary>Gets the configuration.</summary>
        /// <returns>The configuration.</returns>
        public override string GetConfig()
        {
            // Built from the dialog's ID and the name of the admin control's inner body element.
            string result = string.Format("{0}, textContainerId: {1} ",
                base.GetConfig(),
                Utilities.GetJsonString(String.Format("MainContent_{0}_{1}", ID, "FindItAdminBodyContainer")));
            return result;
        }

        /// <summary>Called by the server to allow the webform to create any child controls it lists.</summary>
        protected override void CreateChildControls()
        {
            // The base builds its controls first, then the admin control is added with the
            // dialog's script placeholder so its scripts go to the same place.
            base.CreateChildControls();
            m_manageFindITControl = new ManageFindITControl()
            {
                ID = "ManageFindITControl",
                ScriptContentPlaceHolder = base.ScriptContentPlaceHolder
            };
            Controls.Add(m_manageFindITControl);
        }

        /// <summary>Adds CSS to control.</summary>
        /// <param name="cssFile">The CSS file.</param>
        void AddCss(string cssFile)
        {
            HtmlLink cssLink = new HtmlLink();
            cssLink.Attributes.Add("rel", "stylesheet");
            cssLink.Attributes.Add("type", "text/css");
            cssLink.Attributes.Add("href", cssFile);
            // Needs a page header marked runat="server", because Page.Header is null otherwise.
            Page.Header.Controls.Add(cssLink);
        }

        /// <summary>Event called before the webcontrol renders.</summary>
        /// <param name="e">The e.</param>
        protected override void OnPreRender(System.EventArgs e)
        {
            var filepath = "css/Talbenor.WML.FindIT.Admin.css";
            // The stylesheet link is added before base.OnPreRender, so the header holds it before
            // rendering.
            AddCss(filepath);
            base.OnPreRender(e);
            // Both FindIT scripts load from this assembly's embedded resources. The two admin base
            // scripts use the default resource type instead.
            this.EmitJavascriptFrom("FindItAdminDialog.js", "Talbenor.WML.FindIT.Resources.Admin.ManageFindITDialog.js", GetType());
            this.EmitJavascriptFrom("FindItAdminControl.js", "Talbenor.WML.FindIT.Resources.Admin.ManageFindITControl.js", GetType());
            this.EmitJavascriptFrom("AdminDialogBase.js", "Talbenor.Web.UI.Controls.Admin.Dialogs.Resources.AdminDialogBase.js");
            this.EmitJavascriptFrom("UserMessage.js", "Talbenor.Web.UI.Controls.Resources.UserMessage.js");
        }
    }
}

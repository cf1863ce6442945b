/*
 * Builds the server-side admin form for FindIT settings and hands the client script one
 * configuration string to drive it. The form is a set of labelled text boxes, check boxes and
 * drop-downs nested in div containers. The constructor fixes every element ID, loads the map
 * configuration and reads the "ConstraintService" connection entry. GetConfig then combines those
 * IDs, localized texts and the map search and service settings loaded from the database through
 * that entry. CreateChildControls must build the inner body before the containers that attach to
 * it, and the content methods attach to m_contentContainer. m_naText is only set while the service
 * controls are built, so GetConfig sees it only after child controls exist.
 */
using Talbenor.Configuration;
using Talbenor.Configuration.ConnectionStrings;
using Talbenor.Web.UI.Common.Util;
using Talbenor.Web.UI.Controls.Admin;
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Configuration;
using System;
using System.Configuration;
using System.Globalization;
using System.Resources;
using System.Web.Script.Serialization;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;

namespace Talbenor.WML.FindIT.Controls.Admin
{
    /// <summary>Represents a <see cref="ManageFindITControl"/> web admin control.</summary>
    public sealed class ManageFindITControl : AdminControlBase, INamingContainer
    {
        /// <summary>The object used to access the culture-specific resources during runtime.</summary>
        private readonly ResourceManager m_rm;

        /// <summary>The dialog body container.</summary>
        private HtmlGenericControl m_myContainer;

        /// <summary>The inner dialog body container.</summary>
        private HtmlGenericControl m_innerBody;

        /// <summary>The content container.</summary>
        private HtmlGenericControl m_contentContainer;

        /// <summary>The identifier of the text container.</summary>
        private string m_textContainerId;

        /// <summary>The identifier of the body text container.</summary>
        private string m_bodyTextContainerId;

        /// <summary>The identifier of the content container.</summary>
        private string m_contentContainerId;

        /// <summary>The identifier of the buttons container.</summary>
        private string m_buttonsContainerId;

        /// <summary>The identifier of the loading container.</summary>
        private string m_loadingContainerId;

        /// <summary>The identifier of the GeognoSIS URL input.</summary>
        private string m_geognoSISUrlInputId;

        /// <summary>The identifier of the SWD Path input.</summary>
        private string m_swdPathInputId;

        /// <summary>The identifier of the table template Path input.</summary>
        private string m_tableTemplatePathInputId;

        /// <summary>The identifier of the front template Path input.</summary>
        private string m_frontTemplateInputId;

        /// <summary>The identifier of the back template Path input.</summary>
        private string m_backTemplateInputId;

        /// <summary>The identifier of the row height input.</summary>
        private string m_rowHeightInputId;

        /// <summary>The identifier of the page height input.</summary>
        private string m_pageHeightInputId;

        /// <summary>The identifier of the timeout input.</summary>
        private string m_timeoutInputId;

        /// <summary>The identifier of the ping interval input.</summary>
        private string m_pingIntervalInputId;

        /// <summary>The identifier of the master map input.</summary>
        private string m_masterMapPropertyInputId;

        /// <summary>The identifier of the minimum search resolution input.</summary>
        private string m_minimumSearchResolutionDropdownId;

        /// <summary>The identifier of the save to database input.</summary>
        private string m_saveToDbCheckboxId;

        /// <summary>The identifier of the database connection input.</summary>
        private string m_databaseConnectionDropdownId;

        /// <summary>The identifier of the searches table input.</summary>
        private string m_searchesTableInputId;

        /// <summary>The identifier of the constraints table input.</summary>
        private string m_constraintsTableInputId;

        /// <summary>The identifier of the constraints search enabled property input.</summary>
        private string m_constraintSearchEnabledPropertyId;

        /// <summary>The identifier of the constraints search enabled show attribute dialog Id.</summary>
        private string m_showAttributesDialogCheckboxId;

        /// <summary>The identifier of the constraints search enabled remove all attributes Id.</summary>
        private string m_returnFirstAttributeOnlyCheckboxId;

        /// <summary>The minimum search resolution.</summary>
        private string m_minimumSearchResolution;

        /// <summary>The not available text.</summary>
        private string m_naText;

        /// <summary>The database connection string</summary>
        private ConnectionStringSettings m_dbConnection;

        /// <summary>The map name</summary>
        private string m_mapName;

        /// <summary>The map configuration</summary>
        private MapConfiguration m_mapConfig;

        /// <summary>Initializes a new instance of the <see cref="ManageFindITControl"/> class.</summary>
        public ManageFindITControl()
        {
            // Registers the type's full name and the embedded client script as a pair: the short
            // file name and its manifest resource name.
            ControlClass = typeof(ManageFindITControl).FullName;
            ControlScriptCollection.Add("ManageFindITControl.js", "Talbenor.WML.FindIT.Resources.Admin.ManageFindITControl.js");
            // Reads embedded label resources from this assembly; every GetString call in the class
            // passes CultureInfo.CurrentCulture, so all texts follow the culture of the current
            // request thread.
            m_rm = new ResourceManager("Talbenor.WML.FindIT.App_GlobalResources.Talbenor.WML.FindIT.Admin.Labels",
            typeof(ManageFindITControl).Assembly);
            // Container IDs; all but the outer text container are later given ClientIDMode.Static,
            // so these strings become the literal HTML ids the client script looks up.
            m_textContainerId = "FindItAdminTextContainer";
            m_bodyTextContainerId = "FindItAdminBodyContainer";
            m_contentContainerId = "FindItAdminContentContainerId";
            m_buttonsContainerId = "FindItAdminButtonsContainerId";
            m_loadingContainerId = "FindItAdminLoadingContainerId";
            // Input IDs are set as control IDs in the Create methods and also passed unchanged to
            // the client by GetConfig, so changing one here changes both sides together.
            m_geognoSISUrlInputId = "GeognoSISURL";
            m_swdPathInputId = "SWDPath";
            m_tableTemplatePathInputId = "TableTemplatePath";
            m_frontTemplateInputId = "FrontTemplatePath";
            m_backTemplateInputId = "BackTemplatePath";
            m_rowHeightInputId = "RowHeight";
            m_pageHeightInputId = "PageHeight";
            m_timeoutInputId = "Timeout";
            m_pingIntervalInputId = "GeognoSISPing";
            m_masterMapPropertyInputId = "MasterMapPropertyId";
            m_minimumSearchResolutionDropdownId = "MinimumSearchResolutionDownList";
            m_saveToDbCheckboxId = "SaveToDbCheckBox";
            m_databaseConnectionDropdownId = "ConnectionsDownList";
            m_searchesTableInputId = "SearchesTable";
            m_constraintsTableInputId = "ConstraintsTable";
            m_constraintSearchEnabledPropertyId = "ConstraintsSearchEnabledProperty";
            m_showAttributesDialogCheckboxId = "ShowAttributesDialogCheckbox";
            m_returnFirstAttributeOnlyCheckboxId = "ReturnFirstAttributeOnlyCheckbox";
            // Called without an argument, so the default map is used; it must run before
            // CreateServiceConfigControls, which reads m_mapConfig.Resolutions.
            GetMapConfig();
            // The config managers take both the connection string and the provider name from this
            // one entry, so search and service settings come from the same database.
            m_dbConnection = System.Configuration.ConfigurationManager.ConnectionStrings["ConstraintService"];
        }

        /// <summary>Gets the map name and configuration</summary>
        private void GetMapConfig(string mapName = "")
        {
            // The argument is stored first, so if the lookup below throws NoMapsException,
            // m_mapName keeps whatever value it had reached at that point.
            m_mapName = mapName;
            try
            {
                // Only the empty string, which is also the default, selects the default map; a
                // null name is not matched here and goes to GetMapConfiguration as it is.
                if (mapName == "")
                {
                    m_mapName = Talbenor.Configuration.ConfigurationManager.GetDefaultMapName();
                }
                m_mapConfig = Talbenor.Configuration.ConfigurationManager.GetMapConfiguration(m_mapName);
            }
            catch (Talbenor.Configuration.Configuration.Exceptions.NoMapsException)
            {
                // With no maps configured an empty MapConfiguration is used instead, so later code
                // still has an object to read resolutions from; other exception types are not
                // caught.
                m_mapConfig = new MapConfiguration();
            }
        }

        /// <summary>Gets the configuration.</summary>
        /// <returns>The configuration.</returns>
        public override string GetConfig() {
            // Builds the body of a JavaScript object literal: the base config followed by 35
            // numbered arguments ({0} to {34}), so any new entry needs both a placeholder and an
            // argument in the same position. Most values sit inside single quotes. textContainerId
            // is quoted by Utilities.GetJsonString, and mapSearchConfig and serviceConfig are
            // unquoted object literals. For the control ID "ManageFindITControl" the text
            // container becomes MainContent_ManageFindITControl_FindItAdminTextContainer. The
            // serializer output has every double quote replaced by a single quote, including any
            // inside string values. Each call queries the database twice through the config
            // managers.
            string result = string.Format(
            "{0}, textContainerId: {1}, bodyContainerId: '{2}', tableContainerId: '{3}', buttonsContainerId: '{4}', " +
            "loadingContainerId: '{5}', geognoSISUrlInputId: '{6}', swdPathInputId: '{7}', tableTemplatePathInputId: '{8}', frontTemplateInputId: '{9}', " +
            "backTemplateInputId: '{10}', rowHeightInputId: '{11}', pageHeightInputId: '{12}', timeoutInputId: '{13}', pingIntervalInputId: '{14}', " +
            "masterMapPropertyInputId: '{15}', minimumSearchResolutionDropdownId: '{16}', saveToDbCheckboxId: '{17}', databaseConnectionDropdownId: '{18}'" +
            ", searchesTableInputId: '{19}', constraintsTableInputId: '{20}', constraintSearchEnabledPropertyId: '{21}', optionNAText: '{22}'" +
            ", updateButtonText: '{23}', cancelButtonText: '{24}', loadingText: '{25}', getSearchConfigFailedMessageText: '{26}', " +
            "updateSuccessMessageText: '{27}', updateSuccessNcMessageText: '{28}', updateFailedMessageText: '{29}', mapSearchConfig: {30}" +
            ", serviceConfig: {31}" +
            ", mapName: '{32}',showAttributesDialogCheckboxId: '{33}',returnFirstAttributeOnlyCheckboxId: '{34}'",
                base.GetConfig(),
                Utilities.GetJsonString(String.Format("MainContent_{0}_{1}", ID, m_textContainerId)),
                m_bodyTextContainerId,
                m_contentContainerId,
                m_buttonsContainerId,
                m_loadingContainerId,
                m_geognoSISUrlInputId,
                m_swdPathInputId,
                m_tableTemplatePathInputId,
                m_frontTemplateInputId,
                m_backTemplateInputId,
                m_rowHeightInputId,
                m_pageHeightInputId,
                m_timeoutInputId,
                m_pingIntervalInputId,
                m_masterMapPropertyInputId,
                m_minimumSearchResolutionDropdownId,
                m_saveToDbCheckboxId,
                m_databaseConnectionDropdownId,
                m_searchesTableInputId,
                m_constraintsTableInputId,
                m_constraintSearchEnabledPropertyId,
                m_naText,
                m_rm.GetString("UpdateButton_Text", CultureInfo.CurrentCulture),
                m_rm.GetString("CancelButton_Text", CultureInfo.CurrentCulture),
                m_rm.GetString("Loading_Text", CultureInfo.CurrentCulture),
                EscapeInvalidJavascriptChars(m_rm.GetString("GetSearchConfig_Failed_Message_Text", CultureInfo.CurrentCulture)),
                m_rm.GetString("Update_Successful_Message_Text", CultureInfo.CurrentCulture),
                m_rm.GetString("Update_Successful_NoChages_Message_Text", CultureInfo.CurrentCulture),
                m_rm.GetString("Update_Failed_Message_Text", CultureInfo.CurrentCulture),
                new JavaScriptSerializer().Serialize(GetMapSearchConfig()).Replace('\"', '\''),
                new JavaScriptSerializer().Serialize(GetServiceConfig()).Replace('\"', '\''),
                m_mapName,
                m_showAttributesDialogCheckboxId,
                m_returnFirstAttributeOnlyCheckboxId
                
                );
            return result;
        }

        /// <summary>
        /// Creates a manager for each call, gives it the connection string and provider from the
        /// ConstraintService entry, and loads the search settings for the current m_mapName;
        /// GetConfig serializes the result.
        /// </summary>
        private MapSearchConfig GetMapSearchConfig()
        {
            var c = new MapSearchConfigManager();
            c.ConnectionString = m_dbConnection.ConnectionString;
            c.Provider = m_dbConnection.ProviderName;
            return c.GetConfig(m_mapName);
        }
        /// <summary>
        /// Same pattern as GetMapSearchConfig but for the constraint service settings, keyed by the
        /// same map name and connection.
        /// </summary>
        private ConstraintServiceConfig GetServiceConfig()
        {
            var c = new ConstraintsServiceConfigManager();
            c.ConnectionString = m_dbConnection.ConnectionString;
            c.Provider = m_dbConnection.ProviderName;
            return c.GetConfig(m_mapName);
        }
        /// <summary>Creates the child controls.</summary>
        protected override void CreateChildControls()
        {
            // Order matters: CreateDialogBody creates m_innerBody, which the next methods add to,
            // and CreateContent needs the m_contentContainer made just before it. The children
            // render in this order, and the base call runs last.
            CreateDialogBody();
            CreateDialogDescription();
            CreateContentContainer();
            CreateContent();
            CreateButtonsContainer();
            CreateLoadingContainer();
            base.CreateChildControls();
        }

        /// <summary>Creates widget controls with associated titles in separate containers.</summary>
        private void CreateContent()
        {
            // Map-search fields are added first, so they appear above the service settings header
            // in the same content container.
            CreateMapSearchConfigControls();
            CreateServiceConfigControls();
        }
        
        private void CreateMapSearchConfigControls()
        {
            // Each setting becomes an input with the bare ID from the constructor. It is paired
            // with a localized label and a literal container name, and added to m_contentContainer
            // through AddControlWithContainer.
            TextBox GeognoSISURL = new TextBox { ID = m_geognoSISUrlInputId };
            AddControlWithContainer(GeognoSISURL, new Label { Text = m_rm.GetString("GeognoSIS_URL_Text", CultureInfo.CurrentCulture) },
            "GeognoSISURL_Container", m_contentContainer);

            TextBox SWDPath = new TextBox { ID = m_swdPathInputId };
            AddControlWithContainer(SWDPath, new Label { Text = m_rm.GetString("SWDPath_Text", CultureInfo.CurrentCulture) },
            "SWDPath_Container", m_contentContainer);

            TextBox TableTemplatePath = new TextBox { ID = m_tableTemplatePathInputId };
            AddControlWithContainer(TableTemplatePath, new Label { Text = m_rm.GetString("TableTemplatePath_Text", CultureInfo.CurrentCulture) },
            "TableTemplatePath_Container", m_contentContainer);

            TextBox FrontTemplatePath = new TextBox { ID = m_frontTemplateInputId };
            AddControlWithContainer(FrontTemplatePath, new Label { Text = m_rm.GetString("FrontTemplatePath_Text", CultureInfo.CurrentCulture) },
            "FrontTemplatePath_Container", m_contentContainer);

            TextBox BackTemplatePath = new TextBox { ID = m_backTemplateInputId };
            AddControlWithContainer(BackTemplatePath, new Label { Text = m_rm.GetString("BackTemplatePath_Text", CultureInfo.CurrentCulture) },
            "BackTemplatePath_Container", m_contentContainer);

            TextBox RowHeight = new TextBox { ID = m_rowHeightInputId };
            AddControlWithContainer(RowHeight, new Label { Text = m_rm.GetString("RowHeight_Text", CultureInfo.CurrentCulture) },
            "RowHeight_Container", m_contentContainer);

            TextBox PageHeight = new TextBox { ID = m_pageHeightInputId };
            AddControlWithContainer(PageHeight, new Label { Text = m_rm.GetString("PageHeight_Text", CultureInfo.CurrentCulture) },
            "PageHeight_Container", m_contentContainer);

            TextBox Timeout = new TextBox { ID = m_timeoutInputId };
            AddControlWithContainer(Timeout, new Label { Text = m_rm.GetString("Timeout_Text", CultureInfo.CurrentCulture) },
            "Timeout_Container", m_contentContainer);

            // The remaining three map-search settings are check boxes rather than text boxes;
            // GetConfig sends their IDs to the client with the others.
            CheckBox SaveToDbChechBox = new CheckBox { ID = m_saveToDbCheckboxId };
            AddControlWithContainer(SaveToDbChechBox, new Label { Text = m_rm.GetString("SaveToDbCheckBox_Text", CultureInfo.CurrentCulture) },
            "SaveToDbCheckBox_Container", m_contentContainer);

            CheckBox ShowAttributesDialogCheckbox = new CheckBox { ID = m_showAttributesDialogCheckboxId };
            AddControlWithContainer(ShowAttributesDialogCheckbox, new Label { Text = m_rm.GetString("ShowAttributesDialogCheckbox_Text", CultureInfo.CurrentCulture) },
            "ShowAttributesDialogCheckbox_Container", m_contentContainer);

            CheckBox ReturnFirstAttributeOnlyCheckbox = new CheckBox { ID = m_returnFirstAttributeOnlyCheckboxId };
            AddControlWithContainer(ReturnFirstAttributeOnlyCheckbox, new Label { Text = m_rm.GetString("ReturnFirstAttributeOnlyCheckbox_Text", CultureInfo.CurrentCulture) },
            "ReturnFirstAttributeOnlyCheckbox_Container", m_contentContainer);
        }


        /// <summary>Creates the service configuration controls.</summary>
        private void CreateServiceConfigControls()
        {
            // Header div that starts the service settings section inside the same content
            // container, styled by the FindITSpacerHeader class.
            HtmlGenericControl serviceConfigHeader = new HtmlGenericControl("div") 
            {
                ID = "serviceConfigHeader",
                InnerText = m_rm.GetString("ServiceConfig_Header_Text", CultureInfo.CurrentCulture)
            };
            serviceConfigHeader.Attributes.Add("class", "FindITSpacerHeader");
            m_contentContainer.Controls.Add(serviceConfigHeader);

            DropDownList connectionDropdown = new DropDownList
            {
                ID = m_databaseConnectionDropdownId
            };

            // The prompt item is added from a plain string, so its text and value are both the
            // localized prompt, unlike connection items whose value is an ID.
            var defaultOption = m_rm.GetString("SelectConnection_Text", CultureInfo.CurrentCulture);
            connectionDropdown.Items.Add(defaultOption);

            // Each configured connection becomes an item. Its text is the name passed through
            // EscapeInvalidJavascriptChars and then GetJsonString, with every single quote
            // replaced by a space. Its value is the connection ID as a string.
            DBConnectionBase[] connections = Talbenor.Configuration.ConfigurationManager.GetConnectionStrings();
            foreach (var connection in connections)
            {
                var item = new ListItem();
                item.Text = GetJsonString(EscapeInvalidJavascriptChars(connection.Name)).Replace('\'',' ');
                item.Value = connection.ID.ToString();
                connectionDropdown.Items.Add(item);
            }
            // The prompt item is always at index 0 because it is added before the loop, so this
            // holds even when no connections are configured.
            connectionDropdown.Items[0].Selected = true;
            AddControlWithContainer(connectionDropdown, new Label { Text = m_rm.GetString("ConnectionsDropDownList_Text", CultureInfo.CurrentCulture) },
                   "ConnectionsDropDownList_Container", m_contentContainer);

            TextBox searchesTable = new TextBox { ID = m_searchesTableInputId };
            AddControlWithContainer(searchesTable, new Label { Text = m_rm.GetString("SearchesTable_Text", CultureInfo.CurrentCulture) },
            "SearchesTable_Container", m_contentContainer);

            TextBox constraintsTable = new TextBox { ID = m_constraintsTableInputId };
            AddControlWithContainer(constraintsTable, new Label { Text = m_rm.GetString("ConstraintsTable_Text", CultureInfo.CurrentCulture) },
            "ConstraintsTable_Container", m_contentContainer);

            TextBox contraintsSearchEnabledProperty = new TextBox { ID = m_constraintSearchEnabledPropertyId };
            AddControlWithContainer(contraintsSearchEnabledProperty, new Label { Text = m_rm.GetString("ConstraintSearchEnabled_Text", CultureInfo.CurrentCulture) },
            "ConstraintSearchEnabledProperty_Container", m_contentContainer);

            TextBox masterMapPropertyConfig = new TextBox { ID = m_masterMapPropertyInputId };
            AddControlWithContainer(masterMapPropertyConfig, new Label { Text = m_rm.GetString("MasterMapPropertyId_Text", CultureInfo.CurrentCulture) },
            "MasterMapPropertyId_Container", m_contentContainer);

            // Stored in a field because GetConfig sends it to the client as optionNAText, letting
            // the script recognise the "not available" choice by its text.
            m_naText = m_rm.GetString("MinimumSearchResolution_NA_Text", CultureInfo.CurrentCulture);
            DropDownList minimumSearchResolutionDropdown = new DropDownList
            {
                ID = m_minimumSearchResolutionDropdownId
            };
            minimumSearchResolutionDropdown.Items.Add(m_naText);
            // One item per configured map resolution, in the order the map configuration lists
            // them; with an empty list only the not-available item remains.
            foreach(decimal resolution in m_mapConfig.Resolutions)
            {
                // Written with the invariant culture, as the client script reads the text as a number.
                var itemText = resolution.ToString(CultureInfo.InvariantCulture);
                // Text and value are the same string, so for example a resolution of 2.5 becomes
                // an item whose text and value are both "2.5".
                minimumSearchResolutionDropdown.Items.Add(itemText);
            }
            // Works because the not-available item's value equals its text, so it is the initial
            // selection.
            minimumSearchResolutionDropdown.SelectedValue = m_naText;
            AddControlWithContainer(minimumSearchResolutionDropdown, new Label { Text = m_rm.GetString("MinimumSearchResolutionDropDownList_Text", CultureInfo.CurrentCulture) },
                   "MinimumSearchResolutionDropDownList_Container", m_contentContainer);

            // The ping interval input is the last field, rendered below the resolution drop-down.
            TextBox geognoSISPing = new TextBox { ID = m_pingIntervalInputId };
            AddControlWithContainer(geognoSISPing, new Label { Text = m_rm.GetString("GeognoSISPing_Text", CultureInfo.CurrentCulture) },
            "GeognoSISPing_Container", m_contentContainer);

        }

        /// <summary>Creates the dialog body.</summary>
        private void CreateDialogBody()
        {
            // The outer container keeps the default client ID mode, so its rendered id carries the
            // naming container prefix; GetConfig assumes the form
            // MainContent_{ID}_FindItAdminTextContainer.
            m_myContainer = new HtmlGenericControl("div") { ID = m_textContainerId };
            // Static mode keeps the id as the literal "FindItAdminBodyContainer";
            // ManageFindITDialog also builds its textContainerId from this same name.
            m_innerBody = new HtmlGenericControl("div") { ID = m_bodyTextContainerId, ClientIDMode = ClientIDMode.Static };
            m_myContainer.Attributes.Add("class", "adminControlContanier");
            m_myContainer.Controls.Add(m_innerBody);
            Controls.Add(m_myContainer);
        }

        /// <summary>Creates the dialog description.</summary>
        private void CreateDialogDescription()
        {
            // Static id, so the description text can be found on the page under this fixed name.
            HtmlGenericControl dialogDescription = new HtmlGenericControl("div")
            {
                ID = "ManageFindITDialogDescriptionId",
                InnerText = m_rm.GetString("DialogDescription_Label_Text", CultureInfo.CurrentCulture),
                ClientIDMode = ClientIDMode.Static
            };
            m_innerBody.Controls.Add(dialogDescription);
        }

        /// <summary>Creates the content container.</summary>
        private void CreateContentContainer()
        {
            // Static id, so the client finds it under the bare name that GetConfig sends as
            // tableContainerId; all settings inputs are added inside it.
            m_contentContainer = new HtmlGenericControl("div")
            {
                ID = m_contentContainerId,
                ClientIDMode = ClientIDMode.Static
            };
            m_innerBody.Controls.Add(m_contentContainer);
        }

        /// <summary>Creates the buttons container.</summary>
        private void CreateButtonsContainer()
        {
            // Left empty on the server; GetConfig sends its id together with the update and cancel
            // button texts.
            HtmlGenericControl buttonsContainer = new HtmlGenericControl("div")
            {
                ID = m_buttonsContainerId,
                ClientIDMode = ClientIDMode.Static
            };
            m_innerBody.Controls.Add(buttonsContainer);
        }


        /// <summary>Creates the loading container.</summary>
        private void CreateLoadingContainer()
        {
            // Also left empty; GetConfig sends its id together with the localized loading text.
            HtmlGenericControl loadingContainer = new HtmlGenericControl("div")
            {
                ID = m_loadingContainerId,
                ClientIDMode = ClientIDMode.Static
            };
            m_innerBody.Controls.Add(loadingContainer);
        }

    }
}

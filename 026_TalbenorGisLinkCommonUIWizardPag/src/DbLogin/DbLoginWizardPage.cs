using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Talbenor.GisLink.Common.UI.DirtyTracking;
using Talbenor.GisLink.Common.UI.WizardPageControls;
using AeroWizard;
using System.Drawing;
using System.ComponentModel;
using Talbenor.GisLink.Common.Data.Db;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
    /// <summary>
    /// Login page that is both the view and the model observer for the login controller.
    /// </summary>
    [DesignerCategory("Code")]
    public class DbLoginWizardPage : GisLinkWizardPage, IDbLoginView, IDbLoginModelObserver, IWizardControlRegisterable
    {
        #region Properties
        protected IDbLoginController m_Controller { get; set; }
        private string m_ConnectionSucceededLabel;
        private string m_ConnectionFailedLabel;
        private string m_SaveDetailsLabel;
        protected DbLoginCheckBox SaveDetails_CheckBox;
        protected DbLoginPasswordTextBox Password_TextBox;
        protected DbLoginTextBox Username_TextBox;
        protected DbLoginTextBox Server_TextBox;
        protected Button ConnTest_Button;
        protected DbLoginFieldsTable LoginFields_Table;

        public string Username
        {
            set { Username_TextBox.Text = value; }
            get { return Username_TextBox.Text; }
        }
        public string Server
        {
            set { Server_TextBox.Text = value; }
            get { return Server_TextBox.Text; }
        }
        public string Password
        {
            set { Password_TextBox.Text = value; }
            get { return Password_TextBox.Text; }
        }
        public bool PersistingDetails
        {
            set { SaveDetails_CheckBox.Checked = value; }
            get { return SaveDetails_CheckBox.Checked; }
        }
        /// <summary>
        /// Filled while InitControls builds each tracked control; Commit and details-changed events
        /// walk it.
        /// </summary>
        public List<IControlDirtyTrackable> DirtyTrackedControls = new List<IControlDirtyTrackable>();
        #endregion

        public DbLoginWizardPage(string title) : base(title)
        {
            Name = "LoginWizardPage";
            Commit += DbLoginWizardPage_Commit;
            Initialize += DbLoginWizardPage_OnInit;
        }

        /// <summary>
        /// For a page that builds its own controls and commits its own details: the subclass sets
        /// its fields, then calls InitControls.
        /// </summary>
        public DbLoginWizardPage(string title, string connectionSucceededLabel, string connectionFailedLabel, string saveDetailsLabel) : base(title, false)
        {
            m_ConnectionSucceededLabel = connectionSucceededLabel;
            m_ConnectionFailedLabel = connectionFailedLabel;
            m_SaveDetailsLabel = saveDetailsLabel;
            Name = "LoginWizardPage";
            Initialize += DbLoginWizardPage_OnInit;
        }

        /// <summary>
        /// Each time the page opens, the password is cleared and Next stays blocked until a new
        /// test succeeds.
        /// </summary>
        private void DbLoginWizardPage_OnInit(object sender, WizardPageInitEventArgs e)
        {
            ConnTest_Button.Enabled = false;
            Password_TextBox.Clear();
            AllowNext = false;
            // May raise the details-changed event, which sets the field values and their clean
            // baselines.
            m_Controller.SetInitialState();
        }

        public void AttachController(IDbLoginController controller)
        {
            m_Controller = controller;
        }

        /// <summary>
        /// Saves or clears details only if some tracked field changed since its baseline; one call
        /// covers all changes.
        /// </summary>
        public void DbLoginWizardPage_Commit(object sender, WizardPageConfirmEventArgs e)
        {
            foreach (var control in DirtyTrackedControls)
            {
                if (control.CheckIsDirty())
                {
                    m_Controller.SetLoginDetails(PersistingDetails, Username, Server);
                    break;
                }
            }
        }

        protected override void InitControls()
        {            
            // InitControls runs from the base constructor, so each control registers itself in
            // DirtyTrackedControls here.
            SaveDetails_CheckBox = new DbLoginCheckBox("SaveDetails_CheckBox", this, false);
            if (m_SaveDetailsLabel != null)
            {
                SaveDetails_CheckBox.Text = m_SaveDetailsLabel;
            }
            SaveDetails_CheckBox.Margin = new Padding(3);
            SaveDetails_CheckBox.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
            SaveDetails_CheckBox.Size = new System.Drawing.Size(258, 19);
            SaveDetails_CheckBox.TabIndex = 4;
            // The password box is built with tracking suppressed, so it never counts as a change
            // and is never saved.
            Password_TextBox = new DbLoginPasswordTextBox("Password_TextBox", this, true);
            Password_TextBox.Size = new System.Drawing.Size(153, 23);
            Password_TextBox.TabIndex = 2;
            Username_TextBox = new DbLoginTextBox("Username_TextBox", this, false);
            Username_TextBox.Size = new System.Drawing.Size(153, 23);
            Username_TextBox.TabIndex = 1;
            Server_TextBox = new DbLoginTextBox("Server_TextBox", this, false);
            Server_TextBox.Size = new System.Drawing.Size(268, 23);
            Server_TextBox.TabIndex = 0;
            ConnTest_Button = new DbLoginTestButton("ConnTest_Button", this);
            ConnTest_Button.TabIndex = 3;
            LoginFields_Table = BuildLoginFieldsTable();
            Controls.Add(LoginFields_Table);
            TabIndex = 0;
        }

        /// <summary>
        /// Lays the login controls out in a table; a subclass lays out its own set.
        /// </summary>
        protected virtual DbLoginFieldsTable BuildLoginFieldsTable()
        {
            var table = new DbLoginFieldsTable("LoginFields_Table");
            table.AddServerChoiceControl(Server_TextBox);
            table.AddUsernameChoiceControl(Username_TextBox);
            table.AddPasswordChoiceControl(Password_TextBox);
            table.AddDetailPersistenceControl(SaveDetails_CheckBox);
            table.AddTestControl(ConnTest_Button);
            return table;
        }

        /// <summary>
        /// The details on screen as a connection for the given provider.
        /// </summary>
        public virtual DbConnectionInformation GetDetailsFromControls(string provider)
        {
            var connectionInformation = new DbConnectionInformation(provider);
            connectionInformation.AddToConnectionString("Data Source", Server);
            connectionInformation.AddToConnectionString("User Id", Username);
            connectionInformation.AddToConnectionString("Password", Password);
            return connectionInformation;
        }

        protected void ShowFailureMessage(string errorMessage)
        {
            MessageBox.Show(errorMessage, m_ConnectionFailedLabel);
        }

        public virtual void LoginTextChanged(object sender, EventArgs e)
        {
            // Each field needs at least two characters before a test is offered.
            ConnTest_Button.Enabled = Password_TextBox.ValidLength() && Username_TextBox.ValidLength() && Server_TextBox.ValidLength();
        }

        public void LoginPasswordKeyPress(object sender, KeyPressEventArgs e)
        {
            // Enter in the password box runs the same test as the button, even while the button is
            // disabled.
            if (e.KeyChar == '\r')
            {
                m_Controller.TestLogin(Server, Username, Password);
            }
        }

        public void OnConnectionDetailsChanged(object sender, DbLoginDetailsChangedEventArgs e)
        {
            UpdateLoginControlDetails(e);
            Refresh();
            // Only controls with no baseline yet (IsDirty null) take one, so the first loaded
            // values become the clean state.
            foreach (var control in DirtyTrackedControls)
            {
                if (control.IsDirty == null) { 
                    control.EstablishCleanValue();
                }
            }
        }

        /// <summary>
        /// Fills the fields from the details the model now holds.
        /// </summary>
        protected virtual void UpdateLoginControlDetails(DbLoginDetailsChangedEventArgs e)
        {
            Username = e.ConnectionDetails.GetValueFromKey("User Id");
            Server = e.ConnectionDetails.GetValueFromKey("Data Source");
            PersistingDetails = e.PersistConnectionDetails;
        }

        public void OnConnectionValidate(object sender, DbLoginValidityEventArgs e)
        {
            if (!e.ConnectionIsValid)
            {
                // A failed status always carries the caught exception, so Message is available
                // here.
                HandleConnectionInvalid(e.LoginException.Message);
            }
            else
            {
                HandleConnectionValid();
            }
        }

        protected virtual void HandleConnectionValid()
        {
            MessageBox.Show(m_ConnectionSucceededLabel ?? "Connection succeeded.");
            AllowNext = true;
        }

        protected virtual void HandleConnectionInvalid(string errorMessage)
        {
            MessageBox.Show(string.Format("{0}: \r\n {1}", m_ConnectionFailedLabel ?? "Connection failed", errorMessage));
            AllowNext = false;
        }

        public void ConnTest_Click(object sender, EventArgs e)
        {
            m_Controller.TestLogin(Server, Username, Password);
        }
    }
}

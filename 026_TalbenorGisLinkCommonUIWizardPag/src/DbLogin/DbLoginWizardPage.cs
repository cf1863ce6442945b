using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Talbenor.GisLink.Common.UI.DirtyTracking;
using Talbenor.GisLink.Common.UI.WizardPageControls;
using AeroWizard;
using System.Drawing;
using System.ComponentModel;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
    /// <summary>
    /// Login page that is both the view and the model observer for the login controller.
    /// </summary>
    [DesignerCategory("Code")]
    public class DbLoginWizardPage : GisLinkWizardPage, IDbLoginView, IDbLoginModelObserver, IWizardControlRegisterable
    {
        #region Properties
        private IDbLoginController Controller { get; set; }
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
            Controller.SetInitialState();
        }

        public void AttachController(IDbLoginController controller)
        {
            Controller = controller;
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
                    Controller.SetLoginDetails(PersistingDetails, Username, Server);
                    break;
                }
            }
        }

        protected override void InitControls()
        {            
            // InitControls runs from the base constructor, so each control registers itself in
            // DirtyTrackedControls here.
            SaveDetails_CheckBox = new DbLoginCheckBox("SaveDetails_CheckBox", this, false);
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
            LoginFields_Table = new DbLoginFieldsTable("LoginFields_Table");
            LoginFields_Table.AddServerChoiceControl(Server_TextBox);
            LoginFields_Table.AddUsernameChoiceControl(Username_TextBox);
            LoginFields_Table.AddPasswordChoiceControl(Password_TextBox);
            LoginFields_Table.AddDetailPersistenceControl(SaveDetails_CheckBox);
            LoginFields_Table.AddTestControl(ConnTest_Button);
            Controls.Add(LoginFields_Table);
            TabIndex = 0;
        }

        public void LoginTextChanged(object sender, EventArgs e)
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
                Controller.TestLogin(Server, Username, Password);
            }
        }

        public void OnConnectionDetailsChanged(object sender, DbLoginDetailsChangedEventArgs e)
        {
            Username = e.ConnectionDetails["Username"];
            Server = e.ConnectionDetails["Server"];
            PersistingDetails = e.PersistConnectionDetails;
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

        public void OnConnectionValidate(object sender, DbLoginValidityEventArgs e)
        {
            if (!e.ConnectionIsValid)
            {
                // A failed status always carries the caught exception, so Message is available
                // here.
                MessageBox.Show(string.Format("Connection failed: \r\n {0}", e.LoginException.Message));
                AllowNext = false;
            }
            else
            {
                MessageBox.Show("Connection succeeded.");
                AllowNext = true;
            }
        }

        public void ConnTest_Click(object sender, EventArgs e)
        {
            Controller.TestLogin(Server, Username, Password);
        }
    }
}

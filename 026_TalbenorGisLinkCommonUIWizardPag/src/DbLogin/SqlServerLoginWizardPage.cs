/*
 * A WinForms wizard page for logging in to SQL Server. Radio buttons choose Windows or SQL Server
 * authentication, and the username and password boxes are enabled only for the latter. Opening the
 * database dropdown builds connection details from the controls without a catalog, tests them
 * through the controller and, if the test succeeds, loads the server's catalogs; the model then
 * notifies this page, which rebinds the combobox. Next is allowed only when the login fields
 * suffice for the chosen mode and the catalog text is non-empty. Commit tests the full details and
 * cancels navigation when the test leaves Next disabled. Going back clears the catalogs.
 */
using System.Windows.Forms;
using System;
using System.Data.SqlClient;
using Talbenor.GisLink.Common.Data.Db;
using Talbenor.DataAccess;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
    public class SqlServerLoginWizardPage : DbLoginWizardPage, ISqlServerLoginModelObserver
    {
        #region controls
        protected RadioButton NTAuthRadioButton;
        protected RadioButton ServerAuthRadioButton;
        protected ComboBox DatabaseChoiceComboBox;
        protected Label DatabaseChoiceLabel;
        protected Label OptionalLabel;
        #endregion

        #region configs
        /// <summary>
        /// Supplies every label text on the page. It is assigned before InitControls, which reads
        /// it.
        /// </summary>
        SqlServerLoginWizardPageConfig m_Config;
        #endregion

        #region accessors

        /// <summary>
        /// The two authentication properties are set together by UpdateLoginControlDetails, one as
        /// the negation of the other.
        /// </summary>
        public bool UseNTAuthentication
        {
            get
            {
                return this.NTAuthRadioButton.Checked;
            }
            set
            {
                this.NTAuthRadioButton.Checked = value;
            }
        }

        public bool UseServerAuthentication
        {
            get
            {
                return this.ServerAuthRadioButton.Checked;
            }
            set
            {
                this.ServerAuthRadioButton.Checked = value;
            }
        }

        #endregion

        public SqlServerLoginWizardPage(string title, SqlServerLoginWizardPageConfig config,  bool rollback) : base(title, config.ConnectionSucceededLabel, config.ConnectionFailedLabel, config.SaveDetailsLabel)
        {
            this.m_Config = config;
            // The controls are built before the event handlers are wired, because the
            // CheckedChanged handler uses SaveDetails_CheckBox.
            this.InitControls();

            // A false rollback argument stops the user from going back from this page.
            this.AllowBack = rollback;

            this.Initialize += this.SqlServerLoginWizardPage_Initialize;
            this.Commit += SqlServerLoginWizardPage_Commit;
            this.Rollback += this.SqlServerLoginWizardPage_Rollback;
            this.SaveDetails_CheckBox.CheckedChanged += this.SaveDetails_CheckBox_CheckedChanged;
        }

        private void SqlServerLoginWizardPage_Initialize(object sender, AeroWizard.WizardPageInitEventArgs e)
        {
            // Entering the page re-evaluates whether the dropdown is enabled and whether Next is
            // allowed, based on what the controls already hold.
            this.ResetAllControlState();
        }

        private void ResetAllControlState()
        {
            this.LoginTextChanged(this, new EventArgs());
        }

        private void SaveDetails_CheckBox_CheckedChanged(object sender, EventArgs e)
        {
            // fired when saveDetails checkbox is changed.  If dirty, will pass this value to the persistence setting
            // in the model. if clean, do nothing.

            if (this.SaveDetails_CheckBox.IsDirty == null || !this.SaveDetails_CheckBox.CheckIsDirty())
            {
                return;
            }

            // Enabling save pushes the current catalog and connection details out before the
            // controller is told to persist them. Disabling save only turns persistence off.
            bool checkValue = this.SaveDetails_CheckBox.Checked;

            if (checkValue)
            {
                this.UpdateConnectionInformation();
            }

            this.m_Controller.SetPersisting(checkValue);

            // The current value becomes the new baseline, so the next toggle counts as dirty
            // again.
            this.SaveDetails_CheckBox.EstablishCleanValue();
        }

        private void SqlServerLoginWizardPage_Rollback(object sender, AeroWizard.WizardPageConfirmEventArgs e)
        {
            (this.m_Controller as SqlServerLoginController).ClearCatalogs();

            // The DataSource must be cleared before Items.Clear, because WinForms throws when
            // Items is modified while a data source is bound.
            this.DatabaseChoiceComboBox.DataSource = null;
            this.DatabaseChoiceComboBox.Items.Clear();
            this.DatabaseChoiceComboBox.Text = string.Empty;
        }

        private void SqlServerLoginWizardPage_Commit(object sender, AeroWizard.WizardPageConfirmEventArgs e)
        {
            Talbenor.GisLink.Common.Data.Db.DbConnectionInformation connectionInformation = GetDetailsFromControls(this.m_Controller.GetProvider());
            // No result is returned. The outcome arrives through HandleConnectionValid or
            // HandleConnectionInvalid, which set AllowNext for the cancel check below.
            TestConnectionCommit(connectionInformation);
            // A failed test has just blocked Next: the wizard stays on this page.
            e.Cancel = !this.AllowNext;
        }

        /// <summary>
        /// The catalog must be set first, so that "initial catalog" is already in the model's
        /// connection details when they are copied to the shared source. Both calls assume the
        /// controller is a SqlServerLoginController.
        /// </summary>
        private void UpdateConnectionInformation()
        {
            (this.m_Controller as SqlServerLoginController).SetSelectedCatalog(this.DatabaseChoiceComboBox.Text);

            (this.m_Controller as SqlServerLoginController).UpdateConnectionInformation();
        }

        #region generic control actions

        private void InitControls()
        {
            // The combobox and both radio buttons are created before base.InitControls runs.
            CreateDatabaseChoiceComboBox();

            this.NTAuthRadioButton = new DbLoginRadioButton("NTAuthRadioButton", this);
            this.NTAuthRadioButton.Text = this.m_Config.NtAuthChoiceLabel;
            this.NTAuthRadioButton.CheckedChanged += this.RadioButtonValueChanged;

            this.ServerAuthRadioButton = new DbLoginRadioButton("ServerAuthRadioButton", this);
            this.ServerAuthRadioButton.Text = this.m_Config.SqlServerAuthChoiceLabel;
            this.ServerAuthRadioButton.CheckedChanged += this.RadioButtonValueChanged;

            base.InitControls();
            // This runs after base.InitControls, so the combobox takes the width Server_TextBox
            // has at that point.
            this.DatabaseChoiceComboBox.Width = this.Server_TextBox.Width;
        }

        /// <summary>
        /// The combobox starts disabled and unbound. LoginTextChanged enables it once the login
        /// fields are sufficient. DropDown style lets the user type a catalog name as well as pick
        /// one.
        /// </summary>
        private void CreateDatabaseChoiceComboBox()
        {
            this.DatabaseChoiceComboBox = new ComboBox
            {
                DropDownStyle = ComboBoxStyle.DropDown
            };
            // invoke for dynamic loading.
            this.DatabaseChoiceComboBox.DropDown += this.DatabaseChoiceComboBox_DropDown;
            // TextChanged also fires on programmatic changes, such as binding, while TextUpdate
            // fires only on user edits. Both recompute AllowNext.
            this.DatabaseChoiceComboBox.TextChanged += this.DatabaseChoiceTextChanged;
            this.DatabaseChoiceComboBox.TextUpdate += this.DatabaseChoiceUserTextUpdate;
            this.DatabaseChoiceComboBox.Enabled = false;
            this.DatabaseChoiceComboBox.DataSource = null;
            this.DatabaseChoiceComboBox.DisplayMember = null;
            this.DatabaseChoiceComboBox.ValueMember = null;
            this.DatabaseChoiceComboBox.DataBindings.Clear();
            this.DatabaseChoiceComboBox.Refresh();
        }

        private void DatabaseChoiceComboBox_DropDown(object sender, EventArgs e)
        {
            Talbenor.GisLink.Common.Data.Db.DbConnectionInformation connectionInformation = GetDetailsFromControls(this.m_Controller.GetProvider());
            // The catalog list is reloaded each time the dropdown opens, using whatever the
            // controls currently hold.
            TestConnectionDropDown(connectionInformation);
        }

        private void TestConnectionDropDown(Talbenor.GisLink.Common.Data.Db.DbConnectionInformation connectionInformation)
        {
            // clear existing catalogs, so that update is always triggered.
            connectionInformation.RemoveFromConnectionString("Initial Catalog");

            // set model.  If connection is valid (which is should be, as dropdown only active if connection string is valid), 
            // get extra information from the server (list of catalogs and possibly more in future).
            this.m_Controller.SetLoginDetails(
                this.PersistingDetails,
                connectionInformation);

            // Only TalbenorDbException is caught. If the login test fails, GetExtraInformation is
            // skipped and the existing list stays. Other exceptions propagate.
            try
            {
                this.m_Controller.TestLogin(); // throw away return :- just use to throw exceptions if invaid for error messaging
                this.m_Controller.GetExtraInformation();
            }
            catch (TalbenorDbException ex)
            {
                this.ShowFailureMessage(ex.Message);
            }
        }

        private void TestConnectionCommit(Talbenor.GisLink.Common.Data.Db.DbConnectionInformation connectionInformation)
        {
            // set model and test the connection.
            this.m_Controller.SetLoginDetails(
                this.PersistingDetails,
                connectionInformation);

            try
            {
                // Unlike the dropdown path, the details tested here keep the Initial Catalog taken
                // from the combobox.
                this.m_Controller.TestLogin(); // throw away return :- just use to throw exceptions if invaid for error messaging
            }
            catch (TalbenorDbException ex)
            {
                this.ShowFailureMessage(ex.Message);
            }
        }

        protected override void UpdateLoginControlDetails(DbLoginDetailsChangedEventArgs e)
        {
            // SqlConnectionStringBuilder throws ArgumentException on a malformed connection
            // string.
            SqlConnectionStringBuilder stringBuilder = new SqlConnectionStringBuilder(e.ConnectionDetails.ConnectionString);

            bool useNternalAuth = stringBuilder.IntegratedSecurity;
            this.UseNTAuthentication = useNternalAuth;
            this.UseServerAuthentication = !useNternalAuth;

            this.Server = stringBuilder.DataSource;

            // The username and password boxes are filled only for SQL Server authentication. With
            // integrated security their previous contents are left as they are.
            if (!useNternalAuth)
            {
                this.Username = e.ConnectionDetails.GetValueFromKey("user id");
                this.Password = e.ConnectionDetails.GetValueFromKey("password");
            }
            this.PersistingDetails = e.PersistConnectionDetails;

            //hack to stop selected Catalog not popping in since it is removed from the connection string.
            if (this.SaveDetails_CheckBox.Checked && !string.IsNullOrEmpty(stringBuilder.InitialCatalog) && this.DatabaseChoiceComboBox.DataSource == null)
            {
                // A persisted catalog is shown only when saving is on, the string names a catalog
                // and the combobox is unbound. For example, a saved string with Initial Catalog=X
                // puts X at index 0 and selects it.
                this.DatabaseChoiceComboBox.Items.Insert(0, stringBuilder.InitialCatalog);
                this.DatabaseChoiceComboBox.SelectedIndex = 0;
            }

            this.AllowNext = this.SufficientLoginInfoAndDatabaseChoiceExists();
        }

        public override Talbenor.GisLink.Common.Data.Db.DbConnectionInformation GetDetailsFromControls(string provider)
        {
            // Integrated Security becomes "True" or "False" through bool.ToString. The user id and
            // password are added only for SQL Server authentication. Data Source and Initial
            // Catalog are always added, even when their text is empty.
            DbConnectionInformation connectionInformation = new DbConnectionInformation(provider);

            connectionInformation.AddToConnectionString("Integrated Security", this.UseNTAuthentication.ToString());

            if (!this.UseNTAuthentication)
            {
                connectionInformation.AddToConnectionString("user id", this.Username_TextBox.Text);
                connectionInformation.AddToConnectionString("password", this.Password_TextBox.Text);
            }

            connectionInformation.AddToConnectionString("Data Source", this.Server_TextBox.Text);
            connectionInformation.AddToConnectionString("Initial Catalog", this.DatabaseChoiceComboBox.Text);

            return connectionInformation;
        }

        public void DatabaseChoiceTextChanged(object sender, EventArgs e)
        {
            this.AllowNext = this.SufficientLoginInfoAndDatabaseChoiceExists();
        }

        public void DatabaseChoiceUserTextUpdate(object sender, EventArgs e)
        {
            this.AllowNext = this.SufficientLoginInfoAndDatabaseChoiceExists();
        }

        public override void LoginTextChanged(object sender, EventArgs e)
        {
            // For Windows authentication a valid server is enough to enable the dropdown. SQL
            // Server authentication also needs a username and password. Next additionally needs
            // catalog text.
            bool enableDbDropdown = (this.NtAuthSufficientInfoCheck() || this.SqlServerAuthSufficientInfoCheck());

            this.DatabaseChoiceComboBox.Enabled = enableDbDropdown;
            this.DatabaseChoiceComboBox.Refresh();

            this.AllowNext = this.SufficientLoginInfoAndDatabaseChoiceExists();
        }

        protected override DbLoginFieldsTable BuildLoginFieldsTable()
        {
            SqlServerLoginFieldsTable Table = new SqlServerLoginFieldsTable(
                "SqlServerLogin_Table",
                this.m_Config.CatalogChoiceLabel,
                this.m_Config.ServerNameLabel,
                this.m_Config.LoginNameInputLabel,
                this.m_Config.PasswordInputLabel,
                this.m_Config.OptionalInfoLabel);
            // These five rows are added to the base table's existing count before any controls are
            // placed.
            Table.AddRows(5);

            // The layout is: row 0 server, 1 and 2 the radio buttons, 3 username, 4 password and 6
            // database, with row 5 left empty.
            Table.Controls.Add(Table.serverLabel, 0, 0);
            Table.Controls.Add(this.Server_TextBox, 1, 0);

            Table.Controls.Add(Table.userLabel, 0, 3);
            Table.Controls.Add(this.Username_TextBox, 1, 3);

            Table.Controls.Add(Table.passwordLabel, 0, 4);
            Table.Controls.Add(this.Password_TextBox, 1, 4);

            Table.Controls.Add(Table.DatabaseLabel, 0, 6);
            Table.Controls.Add(this.DatabaseChoiceComboBox, 1, 6);

            // The optional info label goes in row RowCount - 1 and the save checkbox at RowCount,
            // one past it.
            Table.Controls.Add(Table.OptionalInfoLabel, 1, Table.RowCount - 1);

            Table.Controls.Add(this.SaveDetails_CheckBox, 1, Table.RowCount);

            Table.Controls.Add(this.NTAuthRadioButton, 1, 1);
            Table.Controls.Add(this.ServerAuthRadioButton, 1, 2);


            return Table;
        }

        /// <summary>
        /// Runs on each CatalogsUpdate, including the null list that ClearCatalogs sends.
        /// </summary>
        public void OnCatalogListChange(object sender, CatalogsUpdateEventArgs e)
        {
            // Clears the combobox
            this.DatabaseChoiceComboBox.DataSource = null;
            // The unbinding happens before Items.Clear, which WinForms rejects while a data source
            // is set.
            this.DatabaseChoiceComboBox.DataBindings.Clear();
            this.DatabaseChoiceComboBox.Items.Clear();
            // binds to the data source.
            this.DatabaseChoiceComboBox.DataSource = e.Catalogs;
            this.DatabaseChoiceComboBox.Refresh();

            // Binding can change Text, so AllowNext is recomputed after the rebind.
            this.AllowNext = this.SufficientLoginInfoAndDatabaseChoiceExists();
        }

        private bool SufficientLoginInfoAndDatabaseChoiceExists()
        {
            // The two checks exclude each other by authentication mode, so at most one of them can
            // pass.
            bool connectionDetailsOK = this.NtAuthSufficientInfoCheck() || this.SqlServerAuthSufficientInfoCheck();
            bool dbChoiceOK = !string.IsNullOrEmpty(this.DatabaseChoiceComboBox.Text);

            if (!dbChoiceOK)
            {
                dbChoiceOK = !string.IsNullOrEmpty(this.DatabaseChoiceComboBox.Text);
            }

            // The non-short-circuit & gives the same result as && here because both operands are
            // already-computed bools.
            return connectionDetailsOK & dbChoiceOK;
        }
        #endregion

        #region Radio Button Functions
        public void RadioButtonValueChanged(object sender, EventArgs e)
        {
            // Only the enabled state of the username and password boxes changes here. AllowNext is
            // not recomputed.
            this.SetAuthenticationInfoControlState();
        }

        private void SetAuthenticationInfoControlState()
        {
            bool enableInput = this.UseSqlServerAuthCheck();

            this.Username_TextBox.Enabled = enableInput;
            this.Password_TextBox.Enabled = enableInput;
        }
        #endregion

        // updating sufficient login info
        #region login info stuff
        private bool UseSqlServerAuthCheck()
        {
            // SQL Server authentication counts as chosen only when the server radio is checked and
            // the NT radio is not. Every other combination is treated as Windows authentication.
            return (!this.NTAuthRadioButton.Checked && this.ServerAuthRadioButton.Checked);
        }

        private bool SqlServerAuthSufficientInfoCheck()
        {
            // SQL Server authentication needs the server, username and password to pass
            // ValidLength.
            return UseSqlServerAuthCheck() &&
                this.Server_TextBox.ValidLength() &&
                this.Username_TextBox.ValidLength() &&
                this.Password_TextBox.ValidLength();
        }

        private bool NtAuthSufficientInfoCheck()
        {
            // Windows authentication needs only the server to pass ValidLength. The username and
            // password are ignored.
            return !UseSqlServerAuthCheck() &&
                this.Server_TextBox.ValidLength();
        }
        #endregion


        protected override void HandleConnectionValid()
        {
            // Commit reads the AllowNext value set here and in HandleConnectionInvalid to decide
            // whether to cancel.
            this.AllowNext = true;
        }

        protected override void HandleConnectionInvalid(string errorMessage)
        {
            this.AllowNext = false;
        }
    }
}

/*
 * Builds the archive manager wizard and wires its pages together. Two shared connection sources,
 * one for the data owner and one for the management user, are created first. They are handed to
 * the login pages and to the table-choice and progress pages that use the logins. The progress
 * page observes the table-choice model, so pages must be built in dependency order. The pages are
 * then added to a wizard form in the order the user sees them.
 */
using System.ComponentModel;
using System.Windows.Forms;
using Talbenor.GisLink.Common.UI;
using Talbenor.GisLink.Common.UI.WizardPageControls;
using Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin;
using Talbenor.GisLink.Common.Data.Db;
using Talbenor.GisLink.Common.Data.Db.Repository;
using Talbenor.GisLink.Common.Data.Db.Archiving;

using Talbenor.SqlServerArchiveManager.Properties;

namespace Talbenor.SqlServerArchiveManager
{
    /// <summary>
    /// Not a Form itself. It owns the WizardControlForm in Form, which Program passes to
    /// Application.Run.
    /// </summary>
    [DesignerCategory("Code")]
    public class MainForm
    {
        /// <summary>
        /// Created only in SetupWizardForm, so it is null until the constructor finishes.
        /// </summary>
        public WizardControlForm Form { get; set; }

        /// <summary>
        /// The same objects are given to the login pages and to the later pages, which is how a
        /// login entered on one page reaches the others.
        /// </summary>
        public IDbConnectionInformationSource ManagementUserLogin { get; set; }
        public IDbConnectionInformationSource DataOwnerLogin { get; set; }

        #region screens

        private SqlServerLoginControl m_DataOwnerLogin;
 
        private SqlServerLoginControl m_ManagementUserLogin;
        private SqlServerLoginWizardPageConfig m_ManagementUserLabelResource;
        private SqlServerLoginWizardPageConfig m_DataOwnerLabelResource;

        private ArchiveTableChoiceControl m_TableChoice;
        private ArchivingProgressPageControl m_Progress;

        private IntroductionWizardPage m_IntroductionPage;

        #endregion
        /// <summary>
        /// Order matters: the sources and label configs must exist before the pages take them, and
        /// the pages must exist before the form adds their views.
        /// </summary>
        public MainForm(string mainTitle, string provider)
        {
            SetNonWizardPageMemberVars(provider);
            SetupWizardPages();
            SetupWizardForm(mainTitle);
        } 

        #region Setup methods
        private void SetupWizardForm(string formTitleText)
        {
            Form = new ArchiveManagerWizardForm();

            Form.Text = formTitleText;

            // Add the wizard pages
            Form.AddWizardPage(m_IntroductionPage);
            // Page order seen by the user: introduction, data owner login, management user login,
            // table choice, then progress.
            Form.AddWizardPage(m_DataOwnerLogin.View);
            Form.AddWizardPage(m_ManagementUserLogin.View);
            Form.AddWizardPage(m_TableChoice.View);
            Form.AddWizardPage(m_Progress.View);

            // Finish off setting up
            Form.FinaliseComponentInit();
        }

        private void SetupWizardPages()
        {
            SetupIntroductionPage();
            // The login pages may be built in any order, but the table choice must come before
            // progress, whose constructor needs m_TableChoice.Model.
            SetupManagementOwnerLoginPage();
            SetupDataOwnerLoginPage();
            SetupTableChoicePage();
            SetupProgressPage();
        }

        private void SetupIntroductionPage()
        {
            m_IntroductionPage = new IntroductionWizardPage(FormText.IntroPageTitle, FormText.IntroPageText);
        }

        private void SetupProgressPage()
        {
            // Only the management-user source goes to the progress page; the data owner source
            // reaches archiving through the table-choice repository.
            m_Progress = new ArchivingProgressPageControl(m_TableChoice.Model, ManagementUserLogin);
        }

        private void SetupTableChoicePage()
        {
            m_TableChoice = new ArchiveTableChoiceControl(FormText.TableChoiceTitle, ManagementUserLogin, DataOwnerLogin);
        }

        private void SetupManagementOwnerLoginPage()
        {
            IDbLoginPersistence receiverPersistence = new ManagementUserLoginPersistence();

            m_ManagementUserLogin = new SqlServerLoginControl(FormText.ManagementUserTitle, m_ManagementUserLabelResource, receiverPersistence, ManagementUserLogin, false);
        }

        private void SetupDataOwnerLoginPage()
        {
            IDbLoginPersistence senderPersistence = new DataOwnerLoginPersistence();

            m_DataOwnerLogin = new SqlServerLoginControl(FormText.DataOwnerTitle, m_DataOwnerLabelResource, senderPersistence, DataOwnerLogin, false);
        }
        #endregion


        /// <summary>
        /// Also sets the label configs, which differ only in their optional info text for the
        /// required permissions.
        /// </summary>
        private void SetNonWizardPageMemberVars(string provider)
        {
            m_ManagementUserLabelResource = GetSqlLoginLabels(SqlServerLoginUI.ManagementUserPermissionsReqInfo);
            m_DataOwnerLabelResource = GetSqlLoginLabels(SqlServerLoginUI.DataOwnerInfoPermissionsReqInfo);

            //These are the objects that will contain the management user and data owner login.
            ManagementUserLogin = new UserInformationSource(new DbConnectionInformation(provider));
            // Both sources start with the same provider string and no connection string yet.
            DataOwnerLogin= new UserInformationSource(new DbConnectionInformation(provider));
        }

        private SqlServerLoginWizardPageConfig GetSqlLoginLabels(string OptionalInfoText)
        {
            // Every login page shares these labels; only OptionalInfoLabel varies per caller.
            return new SqlServerLoginWizardPageConfig
            {
                CatalogChoiceLabel = SqlServerLoginUI.CatalogChoiceLabel,
                LoginNameInputLabel = SqlServerLoginUI.LoginNameInputLabel,
                NtAuthChoiceLabel = SqlServerLoginUI.NtAuthChoiceLabel,
                PasswordInputLabel = SqlServerLoginUI.PasswordInputLabel,
                SaveDetailsLabel = SqlServerLoginUI.SaveDetailsLabel,
                ServerNameLabel = SqlServerLoginUI.ServerNameLabel,
                SqlServerAuthChoiceLabel = SqlServerLoginUI.SqlServerLoginChoiceLabel,
                ConnectionFailedLabel = SqlServerLoginUI.ConnectionFailedLabel,
                ConnectionSucceededLabel = SqlServerLoginUI.ConnectionSuccessLabel,
                OptionalInfoLabel = OptionalInfoText
            };
        }
    }
}

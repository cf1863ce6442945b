/*
 * Carries the display texts for the SQL Server login page. The save-details label and the
 * connection success and failure labels go to the base page constructor, and the rest label the
 * controls that the page itself creates.
 */
namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
    public class SqlServerLoginWizardPageConfig
    {
        public string NtAuthChoiceLabel { get; set; }

        public string SqlServerAuthChoiceLabel { get; set; }

        public string CatalogChoiceLabel { get; set; }

        public string LoginNameInputLabel { get; set; }

        public string PasswordInputLabel { get; set; }

        public string SaveDetailsLabel { get; set; }

        public string ServerNameLabel { get; set; }

        public string ConnectionSucceededLabel { get; set; }

        public string ConnectionFailedLabel { get; set; }

        public string OptionalInfoLabel { get; set; }
    }
}

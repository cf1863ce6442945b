/*
 * Builds the table-choice wizard page as a view, model and controller. The controller gets the
 * view, the model, the management-user connection and an archive table repository built from both
 * logins, so listing tables depends on both connections being filled in.
 */
using Talbenor.GisLink.Common.UI.WizardPageControls.ArchiveTableChoice;
using Talbenor.GisLink.Common.Data.Db;
using Talbenor.GisLink.Common.Data.Db.Repository;
using Talbenor.GisLink.Common.Data.Db.Archiving;

namespace Talbenor.SqlServerArchiveManager
{
    public class ArchiveTableChoiceControl
    {
        public IArchiveTableChoiceView View { get; set; }
        public IArchiveTableChoiceModel Model { get; set; }
        public IArchiveTableChoiceController Controller { get; set; }

        public ArchiveTableChoiceControl(string title, IDbConnectionInformationSource managementUserConnection, IDbConnectionInformationSource dataOwnerConnection)
        {
            View = new ArchiveTableChoiceWizardPage(title);

            Model = new ArchiveTableChoiceModel();

            // The repository takes both connections, while the controller itself gets only the
            // management-user source.
            IRepository<ArchiveTable> archiveTableRepo = new SqlServerArchiveTableRepository(managementUserConnection, dataOwnerConnection);

            Controller = new ArchiveTableChoiceController(View, Model, managementUserConnection, archiveTableRepo);
        }
    }
}

/*
 * Assembles the archiving progress page from a generic progress wizard page, a generic progress
 * model and an ArchivingProgressController. The controller attaches itself as an observer of the
 * table-choice model, so the tables chosen on the earlier page become the tables it syncs. It
 * reads the connection from the given source when its initial state is set.
 */
using Talbenor.GisLink.Common.Utility.Misc;
using Talbenor.GisLink.Common.UI;
using Talbenor.GisLink.Common.UI.WizardPageControls;
using Talbenor.GisLink.Common.UI.WizardPageControls.ArchiveTableChoice;
using Talbenor.GisLink.Common.UI.WizardPageControls.GenericProgress;
using Talbenor.GisLink.Common.Data.Db;
using Talbenor.GisLink.Common.Data.Db.Repository;
using Talbenor.GisLink.Common.Data.Db.Archiving;

using Talbenor.SqlServerArchiveManager.Properties;

namespace Talbenor.SqlServerArchiveManager
{
    public class ArchivingProgressPageControl
    {
        public IGenericProgressView View { get; set; }
        public IGenericProgressModel Model { get; set; }
        public IGenericProgressController Controller { get; set; }

        public ArchivingProgressPageControl(IArchiveTableChoiceModel observedModel, IDbConnectionInformationSource connectionInfoSource)
        {
            this.View = new GenericProgressWizardPage(FormText.ArchivingInProgress, FormText.ArchivingComplete, true);
            this.Model = new GenericProgressModel();
            // View and Model must already be assigned here, because the controller is built from
            // both.
            this.Controller = new ArchivingProgressController(this.View, this.Model, connectionInfoSource, observedModel);
        }
    }
}

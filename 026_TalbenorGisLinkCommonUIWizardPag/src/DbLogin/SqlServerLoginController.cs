/*
 * Extends the generic login controller with SQL Server specifics: the initial choice between
 * persisted and default details, a default connection string, and loading and clearing the catalog
 * list. Catalogs are written to the SQL Server model, whose setter raises an event that the view
 * handles by rebinding its catalog dropdown. The page calls SetSelectedCatalog before
 * UpdateConnectionInformation, so the catalog is already in the model's connection details when
 * they are pushed to the shared connection information source.
 */
using Talbenor.GisLink.Common.Data.Db;
using System.Collections.Generic;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
    public class SqlServerLoginController : DbLoginController
    {
        // Model that contains Catalog and selectedCatalog - necessary to allow for observer pattern on change.
        private ISqlServerLoginModel m_SqlServerModel;

        public SqlServerLoginController(IDbLoginView View, ISqlServerLoginModel sqlModel, IDbLoginModel dbModel, IDbLoginPersistence Persistence, IDbConnectionInformationSource connectionInfoSource) : base(View, dbModel, Persistence, connectionInfoSource)
        {
            this.m_SqlServerModel = sqlModel;
            // The view is cast to the SQL Server observer interface, so a view that does not
            // implement ISqlServerLoginModelObserver makes construction throw
            // InvalidCastException.
            this.m_SqlServerModel.AttachSqlServerObserver((ISqlServerLoginModelObserver)this.m_View);
        }

        public override void SetInitialState()
        {
            bool wasPersisted = this.m_Persistence.PersistingConnectionString;
            // The persistence flag is copied into the model first, so the model's persistence
            // state matches the source whichever branch loads the details.
            m_Model.PersistConnectionDetails = wasPersisted;
            if (wasPersisted)
            {
                GetLoginDetails();
            }
            else
            {
                GetLoginDefaults();
            }
        }

        public override void GetLoginDefaults()
        {
            // Defaults to SQL Server authentication (Integrated Security=False), with the timeout
            // taken from ConnectionTimeout and no server or catalog set yet.
            string connectionInfoString = $"Integrated Security=False; Connection Timeout={ConnectionTimeout.ToString()}";
            m_Model.ConnectionDetails = new DbConnectionInformation(connectionInfoString, GetProvider());
        }

        public override void GetExtraInformation()
        {
            // Queries the server described by the current model details. Assigning the result to
            // Catalogs fires CatalogsUpdate, which repopulates the page's dropdown.
            List<string> catalogs = new SqlServerMetadata(m_Model.ConnectionDetails).GetUserCatalogs(15);

            // set extra information :- read catalogs, sites, maybe srid into SqlServerModel.
            this.m_SqlServerModel.Catalogs = catalogs;
        }

        public void SetSelectedCatalog(string catalog)
        {
            this.m_SqlServerModel.SelectedCatalog = catalog;
        }

        public void UpdateConnectionInformation()
        {
            // Copies the model's connection details to the shared source that other pages read.
            m_ConnectionInformationParent.ConnectionInformation = this.m_Model.ConnectionDetails;
        }

        public void ClearCatalogs()
        {
            // Setting null still raises CatalogsUpdate, so the page's combobox is unbound along
            // with the model.
            m_SqlServerModel.Catalogs = null;
        }
    }
}

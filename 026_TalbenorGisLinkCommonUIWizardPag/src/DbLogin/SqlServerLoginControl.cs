/*
 * Builds and wires the SQL Server login page, its model and its controller as one unit. The view,
 * model and controller are exposed as fields for the caller to use.
 */
using Talbenor.GisLink.Common.Data.Db;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
    public class SqlServerLoginControl
    {
        public IDbLoginView View;

        public IDbLoginController Controller;

        public ISqlServerLoginModel SqlServerLoginModel;

        public SqlServerLoginControl(string title, SqlServerLoginWizardPageConfig config,
            IDbLoginPersistence persistence, IDbConnectionInformationSource connectionInfoSource, bool rollback = true)
        {
            this.View = new SqlServerLoginWizardPage(title, config, rollback);
            this.SqlServerLoginModel = new SqlServerLoginModel();
            // The same model object is passed as both the SQL Server model and the generic login
            // model, so catalog state and connection details live in one shared instance.
            this.Controller = new SqlServerLoginController(this.View, this.SqlServerLoginModel, this.SqlServerLoginModel, persistence, connectionInfoSource);
        }
    }
}

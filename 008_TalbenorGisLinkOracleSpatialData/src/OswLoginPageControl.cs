/*
 * Assembles the Oracle connection wizard page from a view, a model, a persistence object and an
 * Oracle login controller. Saved connection details go through the host's options under the given
 * profile location. The controller is handed the shared database container that the later pages
 * read.
 */
using Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin;
using Talbenor.GisLink.Common.Data.Db;
using Talbenor.SIS.GisLink.Library;

namespace Talbenor.GisLink.OracleSpatialDataWarehouse
{
  internal class OswLoginPageControl
  {
    public IDbLoginView View;
    public IDbLoginController Controller;
    public IDbLoginModel Model;
    public IDbLoginPersistence Persistence;

    public OswLoginPageControl(IModeller Sis, string PersistenceProfileLocation, ISpatialDbContainer dbContainer)
    {
      View = new DbLoginWizardPage("Select Oracle connection:");
      Model = new DbLoginModel();
      Persistence = new SisOptionsLoginPersistence(Sis, PersistenceProfileLocation);
      Controller = new OracleLoginController(View, Model, Persistence, dbContainer);
    }
  }
}

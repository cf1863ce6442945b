/*
 * Makes the shared database login controller open an Oracle spatial database from the data source,
 * user name and password, passing every other dependency unchanged to the base constructor.
 */
using Talbenor.GisLink.Common.Data.Db;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
	public class OracleLoginController : DbLoginController
	{
		public OracleLoginController(IDbLoginView View, IDbLoginModel Model, IDbLoginPersistence Persistence, ISpatialDbContainer dbContainer)
			: base(View, Model, Persistence, dbContainer)
		{}

		protected override Database GetDbConn(string dataSource, string userName, string password)
		{
			return new OracleSpatialDatabase(dataSource, userName, password);
		}
	}
}

using System.Collections.Generic;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
    /// <summary>
    /// Stores the save flag and the details under the keys "Username" and "Server".
    /// </summary>
    public abstract class DbLoginPersistence : IDbLoginPersistence
    {
        public abstract bool PersistingConnectionDetails { get; set; }
        public abstract Dictionary<string, string> ConnectionDetails { get; set; }
    }
}

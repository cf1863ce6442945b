using System;
using System.Collections.Generic;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
    /// <summary>
    /// Defines the fields for persisting the <see cref="DbLoginModel.ConnectionDetails"/>
    /// </summary>
    public interface IDbLoginPersistence
    {
        /// <summary>
        /// A flag for if the model is persisting the
        /// <see cref="DbLoginModel.ConnectionDetails"/> or not.
        /// </summary>
        Boolean PersistingConnectionDetails { get; set; }

        /// <summary>
        /// Maintains the database connection details.
        /// </summary>
        Dictionary<String, String> ConnectionDetails { get; set; }
    }
}

using System;
using Talbenor.GisLink.Common.Data.Db;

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
        Boolean PersistingConnectionString { get; set; }

        /// <summary>
        /// Maintains the database connection details.
        /// </summary>
        DbConnectionInformation ConnectionString { get; set; }

        /// <summary>
        /// Removes the stored connection details.
        /// </summary>
        void ClearConnectionString();
    }
}

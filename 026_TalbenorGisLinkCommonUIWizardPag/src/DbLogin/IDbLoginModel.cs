using System;
using Talbenor.GisLink.Common.Data.Db;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
    /// <summary>
    /// Model for the login page. Observers attach through AttachObserver to its two events.
    /// </summary>
    public interface IDbLoginModel
    {
        /// <summary>
        /// Stores the connection details.
        /// </summary>
        DbConnectionInformation ConnectionDetails { get; set; }

        /// <summary>
        /// Flag for whether to save the connection 
        /// details to a persistence store for recall later.
        /// </summary>
        bool PersistConnectionDetails { get; set; }

        /// <summary>
        /// The status of the connection as established by a
        /// test connection.
        /// </summary>
        DbConnectionStatus ConnectionStatus { get; set; }

        /// <summary>
        /// Attaches the given Observer to this model
        /// </summary>
        /// <param name="Observer"> The observer to attach </param>
        void AttachObserver(IDbLoginModelObserver Observer);

        /// <summary>
        /// Occurs when the model has tested connection given connection
        /// information from the controlling class.
        /// </summary>
        event EventHandler<DbLoginValidityEventArgs> Connection_Validate;

        /// <summary>
        /// Occurs when the <see cref="ConnectionDetails">connection details</see> have changed.
        /// <para>
        /// This event is subscribed to by classes implementing <see cref="IDbLoginModelObserver"/>.
        /// </para>
        /// </summary>
        event EventHandler<DbLoginDetailsChangedEventArgs> Connection_DetailsChanged;
    }
}

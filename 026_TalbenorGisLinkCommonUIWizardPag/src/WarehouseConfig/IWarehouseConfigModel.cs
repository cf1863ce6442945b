using System;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.WarehouseConfig
{
    /// <summary>
    /// Defines a shared interface for the <see cref="WarehouseConfigModel"/> to implement.
    /// </summary>
    public interface IWarehouseConfigModel
    {
        /// <summary>
        /// Event fired when the configuration commands have changed.
        /// <para>
        /// This event is subscribed to by <see cref="IWarehouseConfigModelObserver"/> methods.
        /// </para>
        /// </summary>
        event EventHandler<WarehouseConfigModelChangeEventArgs> ConfigCommands_Changed;

        /// <summary>
        /// Subscribes the observer to ConfigCommands_Changed.
        /// </summary>
        void AttachObserver(IWarehouseConfigModelObserver observer);

        /// <summary>
        /// The configuration commands for this model instance.
        /// </summary>
        WarehouseConfigTableCommands ConfigCommands { get; set; }
    }
}

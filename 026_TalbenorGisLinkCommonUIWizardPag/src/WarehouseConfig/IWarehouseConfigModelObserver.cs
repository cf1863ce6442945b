namespace Talbenor.GisLink.Common.UI.WizardPageControls.WarehouseConfig
{
    /// <summary>
    /// Defines a common interface for observers of the <see cref="WarehouseConfigModel"/> to implement.
    /// </summary>
    public interface IWarehouseConfigModelObserver
    {
        /// <summary>
        /// Event handler, called when the configuration commands have changed.
        /// </summary>
        /// <param name="sender"> The object that raised this event. </param>
        /// <param name="e"> Contains data about the new configuration commands. </param>
        void OnConfigCommandsChanged(object sender, WarehouseConfigModelChangeEventArgs e);
    }
}

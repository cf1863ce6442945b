namespace Talbenor.GisLink.Common.UI.WizardPageControls.WarehouseConfig
{
    /// <summary>
    /// Defines an abstraction of the properties necessary for generating the warehouse progress configuration.
    /// </summary>
    public interface IWarehouseProgressConfig
    {
        /// <summary>
        /// The name of the table that the commands apply to.
        /// </summary>
        string Table { get; set; }
        /// <summary>
        /// A flag set, so several commands can be combined.
        /// </summary>
        WarehouseConfigTableCommands ConfigCommands { get; set; }
    }
}

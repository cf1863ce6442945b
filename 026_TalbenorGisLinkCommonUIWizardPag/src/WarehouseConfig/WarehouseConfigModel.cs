/*
 * Holds the table commands chosen on the warehouse configuration page and tells an attached
 * observer whenever they are set. The value starts as None. Each assignment to ConfigCommands,
 * even of the same value, raises ConfigCommands_Changed with args built from the new value.
 */
using Talbenor.GisLink.Common.Utility.Misc;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.WarehouseConfig
{
    #region -Model-

    /// <summary>
    /// Specific implementation of the Configuration Model.
    /// </summary>
    public class WarehouseConfigModel : IWarehouseConfigModel
    {
        #region -Fields-

        private WarehouseConfigTableCommands _cfgCommands;

        #endregion

        #region -Constructors-

        public WarehouseConfigModel()
        { 
            _cfgCommands = WarehouseConfigTableCommands.None;
        }

        #endregion

        #region -Public Methods-

        public void AttachObserver(IWarehouseConfigModelObserver Observer)
        {
            // Adds a subscription per call, so attaching the same observer again repeats delivery.
            ConfigCommands_Changed += new System.EventHandler<WarehouseConfigModelChangeEventArgs>(Observer.OnConfigCommandsChanged);
        }

        #endregion

        #region -Properties-

        public WarehouseConfigTableCommands ConfigCommands
        {
            get
            {
                return _cfgCommands;
            }
            set
            {
                _cfgCommands = value;
                // The args are built from the value just stored; the page reads its sub-option
                // enabled flags from them.
                ConfigCommands_Changed.SafeInvoke(this, new WarehouseConfigModelChangeEventArgs(value));
            }
        }

        #endregion

        #region -Events-

        public event System.EventHandler<WarehouseConfigModelChangeEventArgs> ConfigCommands_Changed;

        #endregion

    }

    #endregion
}

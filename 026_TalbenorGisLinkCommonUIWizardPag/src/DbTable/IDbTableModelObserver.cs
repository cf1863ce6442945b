namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbTable
{
    using System;

    /// <summary>
    /// Contains methods that react to changes in the IDbTableModel
    /// </summary>
    public interface IDbTableModelObserver
    {
        /// <summary>
        /// React to a change in the table list.
        /// </summary>
        /// <param name="sender">Object calling this method</param>
        /// <param name="e">Event arguments (includes metadata about tables)</param>
        void OnTableListChanged(object sender, TableModelChangeEventArgs e);

        /// <summary>
        /// React to a change in the selected table.
        /// </summary>
        /// <param name="sender">Object calling this method</param>
        /// <param name="e">Event arguments (includes metadata about tables)</param>
        void OnSelectedTableChanged(object sender, TableModelChangeEventArgs e);
    }
}

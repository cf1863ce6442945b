namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbTable
{
    using System;

    /// <summary>
    /// Contains methods that react to changes in the IDbSpatialTableModel
    /// </summary>
    public interface IDbSpatialTableModelObserver
    {
        /// <summary>
        /// React to a change in the table list.
        /// </summary>
        /// <param name="sender">Object calling this method</param>
        /// <param name="e">Event arguments (includes spatial table metadata)</param>
        void OnTableListChanged(object sender, SpatialTableModelChangeEventArgs e);

        /// <summary>
        /// React to a change in the selected table.
        /// </summary>
        /// <param name="sender">Object calling this method</param>
        /// <param name="e">Event arguments (includes spatial table metadata)</param>
        void OnSelectedTableChanged(object sender, SpatialTableModelChangeEventArgs e);
    }
}

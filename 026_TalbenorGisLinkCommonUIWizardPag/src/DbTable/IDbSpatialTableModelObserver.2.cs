namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbTable
{
    /// <summary>
    /// For classes implement this model observer interface
    /// </summary>
    public interface IDbSpatialTableModelObserver
    {
        /// <summary>
        /// Called when the table list is updated
        /// </summary>
        /// <param name="sender"> The object that raised this event. In this case, the model </param>
        /// <param name="e"> The event data containing the new list of tables </param>
        void OnTableListChanged(object sender, SpatialTableModelChangeEventArgs e);

        /// <summary>
        /// Called when the selected table is changed
        /// </summary>
        /// <param name="sender"> The object that raised this event. In this case, the model </param>
        /// <param name="e"> The event data contained the new selected table </param>
        void OnSelectedTableChanged(object sender, SpatialTableModelChangeEventArgs e);
    }
}

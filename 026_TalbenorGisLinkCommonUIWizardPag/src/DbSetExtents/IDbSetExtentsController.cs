namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbSetExtents
{
    /// <summary>
    /// Defines the methods that a <see cref="IDbSetExtentsController"/> must implement.
    /// </summary>
    public interface IDbSetExtentsController
    {
        /// <summary>
        /// Gets the spatial meta data for the selected spatial table in the <see cref="DbSetExtentsModel"/>.
        /// </summary>
        void GetSelectedTableSpatialMetadata();

        /// <summary>
        /// Removes the spatial meta data for the selected spatial table from the <see cref="DbSetExtentsModel"/>
        /// </summary>
        void RemoveSelectedTableFromMetadata();

        /// <summary>
        /// Calculates the spatial extents for the selected spatial metadata in the <see cref="DbSetExtentsModel"/>
        /// </summary>
        void CalculateSpatialExtents();

        /// <summary>
        /// Saves the spatial extents for the selected spatial metadata in the <see cref="DbSetExtentsModel"/>
        /// </summary>
        /// <param name="lowerX"> The lower, left-x coordinate</param>
        /// <param name="lowerY"> The lower, left-y coordinate</param>
        /// <param name="upperX"> The upper, right-x coordinate</param>
        /// <param name="upperY"> The upper, right-y coordinate</param>
        void SaveExtents(double lowerX, double lowerY, double upperX, double upperY);

        /// <summary>
        /// Resets the controller back to its initial state.
        /// </summary>
        void SetInitialState();

        /// <summary>
        /// Called to stop the page's current work, such as an extents calculation that has not
        /// finished.
        /// </summary>
        void Cancel();
    }
}

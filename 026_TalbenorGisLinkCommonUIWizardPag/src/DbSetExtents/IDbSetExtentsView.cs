namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbSetExtents
{
    using System;

    /// <summary>
    /// Exposes the all the required methods for the DbSetExtentView
    /// </summary>
    public interface IDbSetExtentsView
    {
        /// <summary>
        /// This attaches the required controller to the view. For this view, it's the DbSetExtentsController
        /// </summary>
        /// <param name="controller">The controller to be used via this view</param>
        void AttachController(DbSetExtentsController controller);

        /// <summary>
        /// This opens the start extent calculation event
        /// </summary>
        /// <param name="sender">The sender that invokes this method</param>
        /// <param name="e">The arguments that are required for this method</param>
        void OnCalculateExtentsBegin(object sender, EventArgs e);

        /// <summary>
        /// Sets the views when a calculate extent fails.
        /// </summary>
        /// <param name="sender">The sender that invokes this method.</param>
        /// <param name="e">The arguments that are required for this method</param>
        void OnCalculateExtentsFailure(object sender, EventArgs e);

        /// <summary>
        /// Sets the views when a calculate extent passes.
        /// </summary>
        /// <param name="sender">The sender that invokes this method.</param>
        /// <param name="e">The arguments that are required for this method.</param>
        void OnCalculateExtentsSuccess(object sender, EventArgs e);

        /// <summary>
        /// Sets the views when the spatial extents has been validated against the spatial data.
        /// </summary>
        /// <param name="sender">The sender that invokes this method</param>
        /// <param name="e">The arguments that are required for this method.</param>
        void OnValidateExtentsSuccess(object sender, EventArgs e);

        /// <summary>
        /// Sets the views when the spatial extents have failed to validate against the spatial data.
        /// </summary>
        /// <param name="sender">The sender that invokes this method.</param>
        /// <param name="e">The arguments that are required for this method.</param>
        void OnValidateExtentsFailure(object sender, EventArgs e);
    }
}

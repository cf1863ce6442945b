using System;
using Talbenor.GisLink.Common.Utility.Misc;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbSetExtents
{
    /// <summary>
    /// Defines the interface of the <see cref="DbSetExtentsModel"/>
    /// </summary>
    public interface IDbSetExtentsModel
    {
        /// <summary>
        /// Attaches the given observer to this model.
        /// </summary>
        /// <param name="Observer"></param>
        void AttachObserver(IDbSetExtentsModelObserver Observer);

        /// <summary>
        /// The progress of the running extents calculation.
        /// </summary>
        ProgressStatus CalculateExtentsProgress { get; set; }

        /// <summary>
        /// The message of the last failed calculation; null when its table is missing.
        /// </summary>
        string CalculateExtentsError { get; set; }

        /// <summary>
        /// Whether the saved or calculated extents passed validation. The ValidateExtents events
        /// report the outcome.
        /// </summary>
        bool ExtentsValid { get; set; }

        #region Events

        /// <summary>
        /// Raised before the calculation starts, so that observers can show that work is under way.
        /// </summary>
        event EventHandler CalculateExtents_Begin;

        /// <summary>
        /// Success and failure are separate events, so observers must handle both to leave the busy
        /// state.
        /// </summary>
        event EventHandler CalculateExtents_Success;
        event EventHandler CalculateExtents_Failure;

        event EventHandler ValidateExtents_Success;

        event EventHandler ValidateExtents_Failure;

        #endregion
    }
}

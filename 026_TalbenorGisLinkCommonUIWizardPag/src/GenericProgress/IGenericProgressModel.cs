using System;
using Talbenor.GisLink.Common.Utility.Misc;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.GenericProgress
{
    /// <summary>
    /// Provides a common interface for <see cref="GenericProgressModel"/> to implement.
    /// </summary>
    /// Useful for testing
    public interface IGenericProgressModel
    {
        /// <summary>
        /// Maintains the progress step
        /// </summary>
        ProgressStatus ProgressStatus { get; set; }

        /// <summary>
        /// For maintaining the progress output as written by the progress process
        /// </summary>
        EventedList<String> ProgressOutput { get; set; }

        #region Events

        /// <summary>
        /// Called when there is more output text from the progress process
        /// </summary>
        event EventHandler<GenericProgressModelChangeEventArgs> ProgressOutput_Add;

        /// <summary>
        /// Called when the progress process has finished
        /// </summary>
        event EventHandler ProgressStatus_Finish;

        /// <summary>
        /// Called when the progress process has begun
        /// </summary>
        event EventHandler ProgressStatus_Begin;

        #endregion

        /// <summary>
        /// Attaches the given observer to this model
        /// </summary>
        /// <param name="Observer"> The observer to attach </param>
        void AttachObserver(IGenericProgressModelObserver Observer);

        /// <summary>
        /// Maintains the total number of steps the progress will report
        /// </summary>
        int Steps { get; set; }
    }
}

using System;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.GenericProgress
{
    /// <summary>
    /// To be implemented by the view that will observe the <see cref="GenericProgressModel"/>
    /// to update the user interface with the output as written by the progress process.
    /// </summary>
    public interface IGenericProgressModelObserver
    {
        /// <summary>
        /// Called when the steps this progress will report has changed
        /// </summary>
        /// <param name="sender"> The object that raised this event. In this case, the model </param>
        /// <param name="e"> The event data containing the new step total </param>
        void OnStepsChanged(object sender, GenericProgressModelChangeEventArgs e);

        /// <summary>
        /// Called when more progress output is written
        /// </summary>
        /// <param name="sender"> The object that raised this event, in this case, the model </param>
        /// <param name="e"> The event data containing the new progress output text </param>
        void OnProgressOutputAdded(object sender, GenericProgressModelChangeEventArgs e);

        /// <summary>
        /// Called when the progress process has begun
        /// </summary>
        /// <param name="sender"> The object that raised this event, in this case, the model </param>
        /// <param name="e"> no event data is passed in this instance </param>
        void OnProgressStatusBegin(object sender, EventArgs e);

        /// <summary>
        /// Called when the progress process finishes
        /// </summary>
        /// <param name="sender"> The object that raised this event, in this case, the model </param>
        /// <param name="e"> no event data is passed in this instance </param>
        void OnProgressStatusFinish(object sender, EventArgs e);
    }
}

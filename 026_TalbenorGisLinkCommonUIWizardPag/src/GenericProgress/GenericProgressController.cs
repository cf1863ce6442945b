/*
 * Base controller for a progress wizard page. The constructor attaches itself to the view and the
 * view to the model. It also builds a progress reporter whose every report appends a line to the
 * model's output list, which the model turns into an event for the view. Subclasses put the work
 * in DoProgress, report lines through the reporter and set the status, and BeginProgress runs the
 * work and records whether it threw.
 */
using System;
using System.Windows.Forms;
using Talbenor.GisLink.Common.Utility.Misc;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.GenericProgress
{
    public abstract class GenericProgressController : IGenericProgressController
    {
        #region -Fields-

        public IGenericProgressModel Model;
        public IGenericProgressView View;
        /// <summary>
        /// True after the last BeginProgress call threw, false after it returned normally, and
        /// false before any run.
        /// </summary>
        protected bool _progressFailure;
        protected IProgress<string> _progress;
        /// <summary>
        /// Read-only aliases of the two fields above, for subclasses to read.
        /// </summary>
        protected bool m_progressFailure => _progressFailure;
        protected IProgress<string> m_progress => _progress;

        #endregion

        #region -Constructors-

        public GenericProgressController(IGenericProgressView view, IGenericProgressModel model)
        {
            View = view;
            Model = model;
            View.AttachController(this);
            Model.AttachObserver(View);

            // Progress<T> posts this callback to the synchronization context current when the
            // controller is constructed, or to the thread pool if there is none, so the thread
            // that builds the controller decides where list additions run.
            Action<string> action = (s => Model.ProgressOutput.Add(s));
            _progress = new Progress<string>(action);
        }

        #endregion

        #region -Abstracts-

        public abstract void SetInitialState();
        protected abstract void DoProgress();

        #endregion

        #region -Public Methods-

        /// <summary>
        /// Any exception from DoProgress is recorded in _progressFailure and the status is set to
        /// Failed.
        /// </summary>
        public virtual void BeginProgress()
        {
            try
            {
                // A normal return leaves the status unchanged, so to raise the model's finish
                // event on success DoProgress must set Succeeded itself through SetStatus.
                DoProgress();
                _progressFailure = false;
            }
            catch
            {
                // The exception is neither rethrown nor kept; only this flag and the Failed status
                // record it, and Failed makes the model raise its finish event.
                _progressFailure = true;
                SetStatus(ProgressStatus.Failed);
            }
        }

        #endregion

        #region -Protected Methods-

        protected void SetStatus(ProgressStatus status)
        {
            Model.ProgressStatus = status;
        }

        #endregion
    }
}

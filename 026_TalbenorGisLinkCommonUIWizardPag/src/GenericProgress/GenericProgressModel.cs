/*
 * Holds the state of a running progress task and turns each change into an event for an attached
 * observer. Adding a line to ProgressOutput, setting a step count and setting certain status
 * values each raise an event. The change events carry a snapshot of the newest output line, the
 * status and the step count taken when they are raised. The controller adds output lines through
 * its progress reporter, and AttachObserver subscribes one observer's four handlers.
 */
using System;
using Talbenor.GisLink.Common.Utility.Misc;
using System.Linq;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.GenericProgress
{
    public class GenericProgressModelChangeEventArgs : EventArgs
    {
        /// <summary>
        /// Snapshot taken at construction: Output is the list's last line, or stays null when the
        /// list is empty, while Status and Steps are copied as they stand then.
        /// </summary>
        public GenericProgressModelChangeEventArgs(IGenericProgressModel progressModel)
        {
            if (progressModel.ProgressOutput.Any()) 
            {
                Output = progressModel.ProgressOutput.Last();
            }
            Status = progressModel.ProgressStatus;
            Steps = progressModel.Steps;
        }

        public string Output;
        public ProgressStatus Status;
        public int Steps;
    }

    public class GenericProgressModel : IGenericProgressModel
    {
        #region -Constructors-

        public GenericProgressModel()
        {
            // The handler hooks only the list created here, so a different list assigned to
            // ProgressOutput later raises no ProgressOutput_Add when items are added to it.
            ProgressOutput = new EventedList<string>();
            ProgressOutput.ItemAdded += ProgressOutput_ItemAdded;
        }

        #endregion

        #region -Properties-

        private int _steps;

        private ProgressStatus _status;

        public int Steps
        {
            get { return _steps; }
            set
            {
                // Raised on every set, even when the value is unchanged, on the thread of the
                // caller.
                _steps = value;
                Steps_Changed.SafeInvoke(this
                    , new GenericProgressModelChangeEventArgs(this));
            }
        }

        public ProgressStatus ProgressStatus
        {
            get { return _status; }
            set 
            {
                _status = value;
                // Beginning raises Begin, and Failed and Succeeded both raise Finish, so an
                // observer must read ProgressStatus to tell them apart; any other value raises
                // nothing.
                switch (value)
                {
                    case ProgressStatus.Beginning:
                        ProgressStatus_Begin.SafeInvoke(this);
                        break;
                    case ProgressStatus.Failed:
                        ProgressStatus_Finish.SafeInvoke(this);
                        break;
                    case ProgressStatus.Succeeded:
                        ProgressStatus_Finish.SafeInvoke(this);
                        break;
                    default:
                        break;
                }
            }
        }

        public EventedList<string> ProgressOutput
        {
            get;
            set;
        }

        #endregion

        /// <summary>
        /// Relays each list addition as ProgressOutput_Add, with args holding the list's last line
        /// at that moment.
        /// </summary>
        void ProgressOutput_ItemAdded(object sender, EventedList<string>.ListChangedEventArgs<string> e)
        {
            ProgressOutput_Add.SafeInvoke(this
                    , new GenericProgressModelChangeEventArgs(this));
        }

        #region -Events-

        public event System.EventHandler<GenericProgressModelChangeEventArgs> Steps_Changed;

        public event System.EventHandler<GenericProgressModelChangeEventArgs> ProgressOutput_Add;

        public event System.EventHandler ProgressStatus_Finish;

        public event System.EventHandler ProgressStatus_Begin;

        #endregion

        #region IGenericProgressModel Members

        public void AttachObserver(IGenericProgressModelObserver Observer)
        {
            // Each call adds another set of subscriptions, so attaching the same observer twice
            // makes every event reach it twice.
            this.Steps_Changed += new System.EventHandler<GenericProgressModelChangeEventArgs>(Observer.OnStepsChanged);
            this.ProgressOutput_Add += new EventHandler<GenericProgressModelChangeEventArgs>(Observer.OnProgressOutputAdded);
            this.ProgressStatus_Begin += new System.EventHandler(Observer.OnProgressStatusBegin);
            this.ProgressStatus_Finish += new System.EventHandler(Observer.OnProgressStatusFinish);
        }

        #endregion

    }
}

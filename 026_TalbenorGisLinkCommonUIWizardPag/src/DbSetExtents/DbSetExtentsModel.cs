/*
 * Holds the state of an extents step on top of the spatial table selection it inherits: the
 * progress of the extents calculation, any error text, and whether the extents are valid. Setting
 * the progress or the validity flag stores the value first and then raises a matching event. A
 * worker sets the progress as the calculation moves along, and observers registered through
 * AttachObserver react to each change. One AttachObserver call wires an observer to both the
 * inherited table events and the five extents events.
 */
using Talbenor.GisLink.Common.Utility.Misc;
using Talbenor.GisLink.Common.UI.WizardPageControls.DbTable;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbSetExtents
{
    public class DbSetExtentsModel : SpatialTableModel, IDbSetExtentsModel
    {
        #region Constructor
        /// <summary>
        /// Writes the fields directly rather than through the properties, so a new model starts as
        /// NotStarted and invalid without raising any event.
        /// </summary>
        public DbSetExtentsModel()
        {
            this._extentsValid = false;
            this._calculateExtentsProgress = Utility.Misc.ProgressStatus.NotStarted;
        }
        #endregion Constructor

        #region Public Methods
        /// <summary>
        /// Attach a db set extent model for group of observer.
        /// </summary>
        /// <param name="Observer">Observer.</param>
        public void AttachObserver(IDbSetExtentsModelObserver Observer)
        {
            // Registers the inherited table-list and selection handlers before the extents ones;
            // no matching detach is shown, and attaching the same observer twice makes each of its
            // handlers run twice per event.
            base.AttachObserver(Observer);
            this.CalculateExtents_Begin += Observer.OnCalculateExtentsBegin;
            this.CalculateExtents_Success += Observer.OnCalculateExtentsSuccess;
            this.CalculateExtents_Failure += Observer.OnCalculateExtentsFailure;
            this.ValidateExtents_Success += Observer.OnValidateExtentsSuccess;
            this.ValidateExtents_Failure += Observer.OnValidateExtentsFailure;
        }
        #endregion Public Methods

        #region Public Properties
        public Utility.Misc.ProgressStatus CalculateExtentsProgress
        {
            get
            {
                return _calculateExtentsProgress;
            }
            set
            {
                // The field is stored before the event so handlers that read
                // CalculateExtentsProgress see the new state; only InProgress, Completed and
                // Failed raise an event, and any other value such as NotStarted is stored
                // silently.
                _calculateExtentsProgress = value;
                switch (value)
                {
                    case Utility.Misc.ProgressStatus.Completed:
                        CalculateExtents_Success.SafeInvoke(this);
                        break;
                    case Utility.Misc.ProgressStatus.Failed:
                        CalculateExtents_Failure.SafeInvoke(this);
                        break;
                    case Utility.Misc.ProgressStatus.InProgress:
                        CalculateExtents_Begin.SafeInvoke(this);
                        break;
                }
            }
        }

        /// <summary>
        /// Plain storage with no event, so failure handlers only see an error text that was set
        /// before the progress became Failed.
        /// </summary>
        public string CalculateExtentsError { get; set; }

        public bool ExtentsValid
        {
            get
            {
                return _extentsValid;
            }
            set
            {
                // Every assignment raises exactly one event, even when the value is unchanged:
                // false raises ValidateExtents_Failure and true raises ValidateExtents_Success.
                _extentsValid = value;
                if (!value)
                    ValidateExtents_Failure.SafeInvoke(this);
                else if (value == true)
                    ValidateExtents_Success.SafeInvoke(this);
            }
        }

        #endregion Public Properties

        #region Public Events
        public event System.EventHandler CalculateExtents_Begin;
        public event System.EventHandler CalculateExtents_Success;
        public event System.EventHandler CalculateExtents_Failure;
        public event System.EventHandler ValidateExtents_Success;
        public event System.EventHandler ValidateExtents_Failure;
        #endregion Public Events

        #region Private Variables
        /// <summary>
        /// Tracks the progression of the extents calculation.
        /// </summary>
        private Utility.Misc.ProgressStatus _calculateExtentsProgress;
        /// <summary>
        /// True if the extent specified is valid.
        /// </summary>
        private bool _extentsValid;
        #endregion Private Variables
    }
}

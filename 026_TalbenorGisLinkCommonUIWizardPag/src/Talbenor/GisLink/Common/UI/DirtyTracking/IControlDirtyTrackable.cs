using System;
using System.Collections.Generic;

namespace Talbenor.GisLink.Common.UI.DirtyTracking
{
    /// <summary>
    /// Defines an interface for a user interface control that can be tracked for dirty state,
    /// by comparing its live value to that which was stored at the last clean point in time.
    /// </summary>
    public interface IControlDirtyTrackable
    {
        /// <summary>
        /// Tests to see if the state of this control has changed
        /// since the last clean point (establish point)
        /// </summary>
        Boolean CheckIsDirty();

        /// <summary>
        /// Property for containing the dirty state of this control
        /// </summary>
        Boolean? IsDirty { get; set; }

        /// <summary>
        /// Saves the current state of this control as the clean (start) point.
        /// </summary>
        void EstablishCleanValue();

        /// <summary>
        /// Registers this control with the given tracker collection
        /// </summary>
        void Register(ICollection<IControlDirtyTrackable> Collection);
    }

    /// <summary>
    /// Adds the Clean Value Property to <see cref="IControlDirtyTrackable"/>.
    /// </summary>
    /// <typeparam name="T"> The type of the clean value </typeparam>
    public interface IControlDirtyTrackable<T> : IControlDirtyTrackable
    {
        /// <summary>
        /// Stores the clean (start) value by which to track a change in state
        /// </summary>
        T CleanValue
        {
            // The value saved by EstablishCleanValue, which CheckIsDirty compares against the live
            // value.
            get;
            // Assigning this directly moves the clean point without reading the control.
            set;
        }
    }
}

using System;

namespace Selvolio.Common.Settings.Events
{
    /// <summary>
    /// Provides information concerning whether a value has changed.
    /// </summary>
    public class ChangedEventArgs : EventArgs
    {
        /// <summary>
        /// This is the most essential point within the ChangedEventArgs. It returns value describing, whether
        /// the value has changed.
        /// </summary>
        public bool HasChanged { get; }

        /// <summary>
        /// Constructor for the custom Event
        /// </summary>
        /// <param name="hasChanged">Containing information about whether the value has changed.</param>
        public ChangedEventArgs(bool hasChanged)
        {
            // A raise with HasChanged false is still handled as a change by IOContainer, which
            // ignores this flag.
            HasChanged = hasChanged;
        }
    }
}

using System;
using System.Collections;
using Selvolio.Common.Settings;
using Selvolio.Common.Settings.Events;

namespace Selvolio.Common.Settings
{
    /// <summary>
    /// Should be implemented by a setting whose inner value is a collection.
    /// </summary>
    public interface IHasItems
    {
        /// <summary>
        /// Should fire if the items of the setting change.
        /// </summary>
        event EventHandler<ChangedEventArgs> ItemsChanged;

        /// <summary>
        /// The collection the setting contains.
        /// </summary>
        IEnumerable Items { get; }

        /// <summary>
        /// Converts an item from this setting to a display string.
        /// </summary>
        Func<object, string> ItemToStringConverter { get; }
    }
}

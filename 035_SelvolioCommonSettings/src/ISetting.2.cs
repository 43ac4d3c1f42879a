using Selvolio.Common.Settings.Events;

namespace Selvolio.Common.Settings
{
    /// <summary>
    /// Interface for general Settings with an ini store.
    /// </summary>
    /// <typeparam name="T">The type of values that will be transferred to and from the ini store.</typeparam>
    public interface ISetting<T> : ISetting
    {
        /// <summary>
        /// Event that lets the subscriber react whenever the value of a setting is about to change.
        /// </summary>
        event System.EventHandler<ChangingEventArgs<T>> ValueChanging;

        /// <summary>
        /// Value of the setting.
        /// </summary>
        T Value { get; set; }
    }
}

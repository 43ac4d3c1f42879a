using System;
using Selvolio.Common.Settings.Events;

namespace Selvolio.Common.Settings {
	/// <summary>
	/// General members of a setting, independent of its value.
	/// </summary>
	public interface ISettingBase : IMemento {
		/// <summary>
		/// Raised when the setting's value changes.
		/// </summary>
		event EventHandler<ChangedEventArgs> ValueChanged;

		/// <summary>
		/// Raised when a value was rejected by the setting.
		/// </summary>
		event EventHandler<ValueRejectedEventArgs> ValueRejected;

		/// <summary>
		/// Description of the setting.
		/// </summary>
		string Description { get; }

		/// <summary>
		/// Caption of the setting.
		/// </summary>
		string Label { get; }
	}
}

/*
 * Non-generic part of IToggleable<T>, so callers can toggle activity and watch changes without
 * knowing T.
 */
using System;
using Selvolio.Common.Settings.Events;

namespace Selvolio.Common.Settings {
	public interface IToggleableBase : ISetting {
		bool IsActive { get; set; }

		event EventHandler<ChangedEventArgs> InnerValueChanged;

		event EventHandler<ChangedEventArgs> ActiveChanged;
	}
}

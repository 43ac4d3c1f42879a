using System;

namespace Selvolio.Common.Settings.Events {
	/// <summary>
	/// Gives you on the <see cref="ISetting{T}.ValueChanging"/> the chance to react on a setting's value changing.
	/// </summary>
	/// <typeparam name="T"></typeparam>
	public class ChangingEventArgs<T> : EventArgs {

		/// <summary>
		/// Determines whether the caller is supposed to cancel the value from being changed.
		/// </summary>
		public bool Cancel { get; private set; }

		/// <summary>
		/// Reason why the value changing was cancelled.
		/// </summary>
		public string CancellationReason { get; private set; }

		/// <summary>
		/// Value as the setting will change it to in case it don't get cancelled.
		/// </summary>
		public T NewValue { get; set; }

		/// <summary>
		/// Constructor of the value changing event arguments.
		/// </summary>
		/// <param name="newValue"></param>
		public ChangingEventArgs(T newValue) {
			// NewValue is settable, so a handler can replace the value that will be applied.
			NewValue = newValue;
			Cancel = false;
		}

		/// <summary>
		/// Tells the setting that the value should be cancelled
		/// and specifies the cancel reason. Should be a technical message concerning the cause of the cancellation.
		/// </summary>
		/// <param name="message"></param>
		public void SetCancelled(string message) {
			// Cancel can only be set, never reset, so once any handler cancels, the change stays
			// cancelled.
			CancellationReason = message;
			Cancel = true;
		}
	}
}

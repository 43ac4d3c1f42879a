/*
 * Carries whether a dialog was cancelled; the parameterless constructor means not cancelled.
 */
using System;

namespace talrevik.common.dropbox.View.Events.Args
{
	public class DialogResultEventArgs : EventArgs
	{
		public bool IsCancel { get; set; }

		public DialogResultEventArgs(bool canceled)
		{
			IsCancel = canceled;
		}

		public DialogResultEventArgs() : this(false) { }
	}
}

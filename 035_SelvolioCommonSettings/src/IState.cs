namespace Selvolio.Common.Settings {
	/// <summary>
	/// Is returned by <see cref="IMemento.GetState"/> and reapplied by <see cref="IMemento.ApplyState(IState)"/>.
	/// </summary>
	public interface IState {
		/// <summary>
		/// The <see cref="IMemento"/> that this state was retrieved from.
		/// </summary>
		object Origin { get; }
	}
}

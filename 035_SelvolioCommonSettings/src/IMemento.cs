namespace Selvolio.Common.Settings
{
	/// <summary>
	/// Implements the ability to get its state or apply one.
	/// </summary>
	public interface IMemento
	{
		/// <summary>
		/// Applies a state to this object.
		/// </summary>
		/// <param name="state"></param>
		void ApplyState(IState state);

		/// <summary>
		/// Gets the state of this object.
		/// </summary>
		/// <returns></returns>
		IState GetState();
	}
}

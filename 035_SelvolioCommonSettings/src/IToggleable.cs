namespace Selvolio.Common.Settings {
	/// <summary>
	/// A setting with an inner value that can be switched active or inactive.
	/// </summary>
	public interface IToggleable<T> : ISetting<ISetting<T>>, IToggleableBase {
		/// <summary>
		/// Gets+Sets the inner value of the setting.
		/// </summary>
		T InnerValue { get; set; }
	}
}

namespace Selvolio.Common.Settings {
	/// <summary>
	/// Has a value but does not specify the type of the value.
	/// </summary>
	public interface ISetting : ISettingBase, IMemento {
		/// <summary>
		/// Value of the setting represented as an object.
		/// </summary>
		object Value { get; set; }
	}
}

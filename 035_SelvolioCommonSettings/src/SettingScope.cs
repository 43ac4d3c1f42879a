namespace Selvolio.Common.Settings {
	/// <summary>
	/// The scope of a setting defines a subset of settings and/or containers.
	/// </summary>
	public enum SettingScope {
		/// <summary>
		/// None is the default value of the enum.
		/// </summary>
		None = 0,

		Local = 1,

		Global = 2
	}
}

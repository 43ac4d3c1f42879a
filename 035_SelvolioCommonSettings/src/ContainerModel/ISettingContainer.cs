using System.Collections.Generic;
using System.Linq;

namespace Selvolio.Common.Settings.ContainerModel {
	/// <summary>
	/// Represents a container for settings.
	/// Supported contained objects are "<see cref="ISetting"/>".
	/// </summary>
	public interface ISettingContainer : IContainerBase, IMemento {
		/// <summary>
		/// The contained settings objects.
		/// </summary>
		IEnumerable<ISetting> Settings { get; }

		/// <summary>
		/// Adds a setting to this container..
		/// </summary>
		/// <param name="setting"></param>
		/// <param name="scope">The visibility depth of this setting.</param>
		void AddSetting(ISetting setting, SettingScope scope);

		/// <summary>
		/// Removes a setting from this container.
		/// </summary>
		/// <param name="setting"></param>
		void RemoveSetting(ISetting setting);

		/// <summary>
		/// Gets the bundled meta data of a setting.
		/// </summary>
		/// <param name="setting"></param>
		/// <returns></returns>
		IMetaData GetSettingMetaData(ISetting setting);
	}
}

using System;

namespace Selvolio.Common.Settings {
	/// <summary>
	/// The bundled meta data of a setting or container.
	/// </summary>
	public interface IMetaData : IMemento {

		/// <summary>
		/// True if hidden.
		/// </summary>
		bool IsHidden { get; set; }

		/// <summary>
		/// True if read only.
		/// </summary>
		bool IsReadOnly { get; set; }

		/// <summary>
		/// The view mask of this setting or container.
		/// </summary>
		SettingScope Scope { get; }

		/// <summary>
		/// Is invoked when the <see cref="IMetaData.IsHidden"/> property changes.
		/// </summary>
		event EventHandler HiddenChanged;

		/// <summary>
		/// Is invoked when the <see cref="IMetaData.IsReadOnly"/> property changes.
		/// </summary>
		event EventHandler ReadOnlyChanged;
	}

}

using Selvolio.Common.Settings;
using Selvolio.Common.Settings.Events;

namespace Selvolio.Common.Settings.ContainerModel {
	/// <summary>
	/// Base implementation of a container inside the settings container model.
	/// Provides an in-memory caption and a bundled meta data property and memento implementation.
	/// </summary>
	public interface IContainerBase : IMemento {
		/// <summary>
		/// The bundled meta data of his container. Use it for container level meta data.
		/// </summary>
        IMetaData MetaData { get; }

		/// <summary>
		/// The caption of this container.
		/// </summary>
		string Label { get; }
    }
}

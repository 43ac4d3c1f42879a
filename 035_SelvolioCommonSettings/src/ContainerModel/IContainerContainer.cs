using System.Collections.Generic;
using System.Linq;
using Selvolio.Common.Settings;

namespace Selvolio.Common.Settings.ContainerModel {
	/// <summary>
	/// Contains other objects inside the settings container model.
	/// Supported contained objects are "<see cref="IContainerContainer"/>" and "<see cref="ISettingContainer"/>".
	/// </summary>
	public interface IContainerContainer : IContainerBase, IMemento {
		/// <summary>
		/// The child containers (may contain "<see cref="IContainerContainer"/>" and "<see cref="ISettingContainer"/>".
		/// </summary>
		IEnumerable<IContainerBase> Items { get; }

		/// <summary>
		/// Adds a container as child to this container.
		/// </summary>
		void AddContainer(IContainerBase container);

		/// <summary>
		/// Removes a container as child from this container.
		/// </summary>
		void RemoveContainer(IContainerBase container);
	}
}

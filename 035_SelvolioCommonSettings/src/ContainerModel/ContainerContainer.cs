using System.Collections.Generic;
using System.Linq;

namespace Selvolio.Common.Settings.ContainerModel {
	/// <summary>
	/// Container of other containers (<see cref="ContainerContainer"/> and <see cref="SettingContainer"/>).
	/// </summary>
	public class ContainerContainer : IContainerContainer {
		private List<IContainerBase> _items = new List<IContainerBase>();

		public ContainerContainer(string label) {
			Label = label;
		}

		public IMetaData MetaData { get; } = new MetaData();

		public string Label { get; }

		public IEnumerable<IContainerBase> Items => _items.Select(x => x);

		public void AddContainer(IContainerBase container) {
			if (!_items.Contains(container)) {
				_items.Add(container);
			}
		}

		public void RemoveContainer(IContainerBase container) {
			_items.Remove(container);
		}

		public virtual IState GetState() {
			// The children's own states are kept, so applying this state brings the whole tree back.
			return new MementoState(_items.ToList(), _items.Select(x => x.GetState()).ToList(), MetaData.GetState(), this);
		}

		public virtual void ApplyState(IState state) {
			this.ValidateStateOrigin(state);
			var memento = (MementoState)state;
			_items = memento.Items.ToList();
			for (int i = 0; i < _items.Count; i++) {
				_items[i].ApplyState(memento.ItemStates[i]);
			}
			MetaData.ApplyState(memento.MetaDataState);
		}

		private class MementoState : IState {
			public MementoState(List<IContainerBase> items, List<IState> itemStates, IState metaDataState, object origin) {
				Items = items;
				ItemStates = itemStates;
				MetaDataState = metaDataState;
				Origin = origin;
			}

			public List<IContainerBase> Items { get; }
			public List<IState> ItemStates { get; }
			public IState MetaDataState { get; }
			public object Origin { get; }
		}
	}
}

using System.Collections.Generic;
using System.Linq;

namespace Selvolio.Common.Settings.ContainerModel {
	/// <summary>
	/// Container of settings, each with its own meta data.
	/// </summary>
	public class SettingContainer : ISettingContainer {
		private List<KeyValuePair<ISetting, IMetaData>> _settings = new List<KeyValuePair<ISetting, IMetaData>>();

		public SettingContainer(string label) {
			Label = label;
		}

		public IMetaData MetaData { get; } = new MetaData();

		public string Label { get; }

		public IEnumerable<ISetting> Settings => _settings.Select(x => x.Key);

		public void AddSetting(ISetting setting, SettingScope scope) {
			if (!_settings.Any(x => x.Key == setting)) {
				_settings.Add(new KeyValuePair<ISetting, IMetaData>(setting, new MetaData(scope: scope)));
			}
		}

		public void RemoveSetting(ISetting setting) {
			_settings.RemoveAll(x => x.Key == setting);
		}

		public IMetaData GetSettingMetaData(ISetting setting) {
			return _settings.FirstOrDefault(x => x.Key == setting).Value;
		}

		public StringSetting AddString(string label, string initialValue = null, string description = "", SettingScope scope = SettingScope.None) {
			return Add(new StringSetting(label, initialValue, description), scope);
		}

		public PathSetting AddPath(string label, string initialValue = null, string description = "", SettingScope scope = SettingScope.None) {
			return Add(new PathSetting(label, initialValue, description), scope);
		}

		public BooleanSetting AddBoolean(string label, bool initialValue = false, string description = "", SettingScope scope = SettingScope.None) {
			return Add(new BooleanSetting(label, initialValue, description), scope);
		}

		public IntSetting AddInt(string label, int? initialValue = 0, string description = "", SettingScope scope = SettingScope.None) {
			return Add(new IntSetting(label, initialValue, description), scope);
		}

		public DecimalSetting AddDecimal(string label, decimal? initialValue = 0m, string description = "", SettingScope scope = SettingScope.None) {
			return Add(new DecimalSetting(label, initialValue, description), scope);
		}

		private T Add<T>(T setting, SettingScope scope) where T : ISetting {
			AddSetting(setting, scope);
			return setting;
		}

		public virtual IState GetState() {
			return new MementoState(_settings.ToList(), _settings.Select(x => x.Key.GetState()).ToList(),
				_settings.Select(x => x.Value.GetState()).ToList(), MetaData.GetState(), this);
		}

		public virtual void ApplyState(IState state) {
			this.ValidateStateOrigin(state);
			var memento = (MementoState)state;
			_settings = memento.Settings.ToList();
			for (int i = 0; i < _settings.Count; i++) {
				_settings[i].Key.ApplyState(memento.SettingStates[i]);
				_settings[i].Value.ApplyState(memento.MetaDataStates[i]);
			}
			MetaData.ApplyState(memento.MetaDataState);
		}

		private class MementoState : IState {
			public MementoState(List<KeyValuePair<ISetting, IMetaData>> settings, List<IState> settingStates,
				List<IState> metaDataStates, IState metaDataState, object origin) {
				Settings = settings;
				SettingStates = settingStates;
				MetaDataStates = metaDataStates;
				MetaDataState = metaDataState;
				Origin = origin;
			}

			public List<KeyValuePair<ISetting, IMetaData>> Settings { get; }
			public List<IState> SettingStates { get; }
			public List<IState> MetaDataStates { get; }
			public IState MetaDataState { get; }
			public object Origin { get; }
		}
	}
}

using System.Collections.Generic;
using System.Linq;
using Selvolio.Common.Settings.ContainerModel;
using Selvolio.Common.Settings.Events;

namespace Selvolio.Common.Settings.IO {
	/// <summary>
	/// acts as an meta container: 
	/// aggregates dependent setting IO's and loads/saves them when asked to.
	/// </summary>
	public abstract class IOContainer : ContainerContainer {
		/// <summary>
		/// A setting absent from this map has never been loaded or changed. InitialLoadSetting
		/// relies on that absence to trigger the first load.
		/// </summary>
		private Dictionary<ISetting, bool> _settingDirtyState = new Dictionary<ISetting, bool>();
		private List<SettingIO> _settingIOs { get; } = new List<SettingIO>();
		public IOContainer(string label) : base(label) { }

		public bool IsAutoLoadingEnabled { get; set; }



		public void Load() {
			foreach (var s in _settingIOs) {
				var loadResult = s.Load();
				//needed for checking if initial load is due 
				foreach (var affectedSetting in s.AffectedSettings) {
					// A failed load leaves the setting dirty, so the next non-forced Save writes
					// the default back to the store.
					SetDirtyFlag(affectedSetting, !loadResult);
				}
			}
		}




		/// <summary>
		/// checks if settings initial loading is due (not attached <see cref="SettingIO"/> or not attached setting) and performs it.
		/// This method is supposed to be called in any getter of a setting.
		/// </summary>
		protected void InitialLoadSetting(ISetting setting) {
			// The load runs only once per setting, because any load or value change adds the key.
			if (IsAutoLoadingEnabled && !_settingDirtyState.ContainsKey(setting)) {
				LoadSetting(setting);
			}
		}

		/// <summary>
		/// Loads only the settings specified.
		/// </summary>
		/// <param name="settings"></param>
		public void LoadSetting(params ISetting[] settings) {
			var affectedSettingsIOs = new List<SettingIO>();
			foreach (var setting in settings) {
				// Only the first SettingIO covering a setting is loaded. If several cover it, the
				// others are skipped.
				var affectedSettingsIO = _settingIOs.FirstOrDefault(x => x.AffectedSettings.Contains(setting));
				if (affectedSettingsIO != null) {
					affectedSettingsIOs.Add(affectedSettingsIO);
				}
			}
			// Distinct keeps a SettingIO that covers several requested settings from loading more
			// than once.
			foreach (var affectedSettingsIO in affectedSettingsIOs.Distinct()) {
				var loadResult = affectedSettingsIO.Load();
				//needed for checking if initial load is due 
				foreach (var affectedSetting in affectedSettingsIO.AffectedSettings) {
					SetDirtyFlag(affectedSetting, !loadResult);
				}
			}
		}
		




		public void Save() {
			Save(force: false);
		}




		public void Save(bool force) {
			foreach (var s in _settingIOs) {
				// Without force, a SettingIO saves only if at least one of its settings is dirty.
				// Its whole group is then written, clean settings included.
				if ((force || s.AffectedSettings.Any(x => IsDirty(x)))) {
					var success = s.Save();
					// A failed save keeps the settings dirty so the next Save retries them.
					if (success) {
						foreach (var affectedSetting in s.AffectedSettings) {
							SetDirtyFlag(affectedSetting, false);
						}
					}
				}
			}
		}





		public void AddSettingIO(SettingIO io) {
			_settingIOs.Add(io);
			foreach (var setting in io.AffectedSettings) {
				// Adding the same SettingIO twice subscribes twice. No unsubscription exists here.
				setting.ValueChanged += SettingValueChanged;
			}
		}

		private void SettingValueChanged(object sender, ChangedEventArgs e) {
			// Any ValueChanged raise marks the sender dirty, including changes made by a load.
			// Load then overwrites that flag through SetDirtyFlag.
			_settingDirtyState[sender as ISetting] = true;
		}






		private bool IsDirty(ISetting setting) {
			if (!_settingDirtyState.ContainsKey(setting)) {
				return false;
			} else {
				return _settingDirtyState[setting];
			}
		}

		private void SetDirtyFlag(ISetting setting, bool isDirty) {
			_settingDirtyState[setting] = isDirty;
		}

		public override IState GetState() {
			// The dirty map is copied into a list, so later flag changes do not alter the
			// snapshot.
			return new MementoState(_settingDirtyState, base.GetState(), this);
		}

		public override void ApplyState(IState state) {
			Extensions.ValidateStateOrigin(this, state);
			var memento = (MementoState)state;
			// The map is replaced completely, so settings first seen after the snapshot count as
			// never loaded again.
			_settingDirtyState.Clear();
			foreach (var dirtyState in memento.SettingDirtyState) {
				_settingDirtyState.Add(dirtyState.Key, dirtyState.Value);
			}
			base.ApplyState(memento.ContainerContainerState);
		}

		private class MementoState : IState {
			public MementoState(
				Dictionary<ISetting, bool> settingDirtyState,
				IState containerContainerState,
				object origin) {
				SettingDirtyState = settingDirtyState.ToList();
				ContainerContainerState = containerContainerState;
				Origin = origin;
			}

			public List<KeyValuePair<ISetting, bool>> SettingDirtyState { get; }
			public IState ContainerContainerState { get; }
			public object Origin { get; }
		}
	}
}

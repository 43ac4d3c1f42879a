using System;
using System.Collections.Generic;
using Selvolio.Common.Settings;
using Selvolio.CommonLib;

namespace Selvolio.Common.Settings.IO
{
    /// <summary>
    /// Helper Class that represents a pair of loading/saving methods.
    /// If the <see cref="Load"/>/<see cref="Save"/> methods is called, the corresponding method on the given setting is called.
    /// Invokes a handler if no load or save method is given.
    /// </summary>
    public sealed class SettingIO
    {
        private readonly Func<bool> _load;
        private readonly Func<bool> _save;
        public IEnumerable<ISetting> AffectedSettings { get; }

        /// <summary>
        /// Constructor of the setting io.
        /// </summary>
        /// <param name="loadHandler"></param>
        /// <param name="saveHandler"></param>
        /// <param name="affectedSettings"></param>
        public SettingIO(Func<bool> loadHandler, Func<bool> saveHandler, IEnumerable<ISetting> affectedSettings)
        {
            _load = loadHandler;
            _save = saveHandler;
            AffectedSettings = affectedSettings;
        }

        /// <summary>
        /// Constructor of the setting io with onle a single affected setting
        /// </summary>
        /// <param name="affectedSetting"></param>
        /// <param name="loadHandler"></param>
        /// <param name="saveHandler"></param>
        public SettingIO(ISetting affectedSetting, Func<bool> loadHandler, Func<bool> saveHandler)
            : this(loadHandler, saveHandler, new ISetting[] { affectedSetting })
        { }


        /// <summary>
        /// Calls the method to execute when the setting should load it's value.
        /// Invokes a handler if no load method is given
        /// </summary>
        /// <returns>true if the load operation was successful</returns>
        public bool Load()
        {
            // A missing handler counts as success, so a SettingIO without a loader never marks its
            // settings dirty.
            return _load?.Invoke() ?? true;
        }


        /// <summary>
        /// Calls the method to execute when the setting should save it's value.
        /// Invokes a handler if no safe method is given
        /// </summary>
        /// <returns>true if the save operation was successful</returns>
        public bool Save()
        {
            // A missing save handler counts as success, so dirty flags are cleared even though
            // nothing was written.
            return _save?.Invoke() ?? true;
        }
    }
}

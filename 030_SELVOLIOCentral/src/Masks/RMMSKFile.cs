using System;
using System.Collections;

namespace SELVOLIO.Central.Masks
{
    /// <summary>
    /// File containing information on a given MSK.
    /// </summary>
    public class RMMSKFile
    {
        #region Variables
        /// <summary>MSK configuration string on which the object was created.</summary>
        private RMMSKFileDefinition _mskDefinition = null;

        /// <summary>Enables/disables the auto dropdown option.</summary>
        private bool _autoDropDown = false;

        /// <summary>Default file index.</summary>
        private int _defaultIndex = -1;

        /// <summary>MSK file name.</summary>
        private string _file = "";

        /// <summary>MSK file name (without extension).</summary>
        private string _fileNameWOE = "";

        /// <summary>Items list (only for type "List").</summary>
        private ArrayList _items = null;

        /// <summary>Path to masken.ini (with masks default settings).</summary>
        private string _mskIniFile_Defaults = "";

        /// <summary>Path to user's masken.ini (with user defined masks settings).</summary>
        private string _mskIniFile_User = "";

        /// <summary>MSK type.</summary>
        private RMMSKType _mskType = RMMSKType.None;

        /// <summary>Enables/disables the numeric selection option.</summary>
        private bool _numSelection = false;
        #endregion

        #region Properties
        /// <summary>
        /// Enables/disables the auto dropdown option.
        /// </summary>
        public bool AutoDropDown
        {
            get
            {
                return _autoDropDown;
            }  //getter
            set
            {
                _autoDropDown = value;
            } //setter
        } //property AutoDropDown


        /// <summary>
        /// Default file index.
        /// </summary>
        public int DefaultIndex
        {
            get
            {
                return _defaultIndex;
            }  //getter
            set
            {
                _defaultIndex = value;
            } //setter
        } //property DefaultIndex


        /// <summary>
        /// MSK file name.
        /// </summary>
        public string File
        {
            get
            {
                return _file;
            }  //getter
            set
            {
                _file = value;
            } //setter
        } //property File


        /// <summary>
        /// Items list (only for type "List").
        /// </summary>
        public ArrayList Items
        {
            get
            {
                return _items;
            }  //getter
            set
            {
                _items = value;
            } //setter
        } //property Items


        /// <summary>
        /// MSK infos loaded from MSK.def file.
        /// </summary>
        public RMMSKFileDefinition MSKDefinition
        {
            get
            {
                return _mskDefinition;
            }  //getter
            set
            {
                _mskDefinition = value;
            } //setter
        } //property MSKDefinition


        /// <summary>
        /// MSK type.
        /// </summary>
        public RMMSKType MSKType
        {
            get
            {
                return _mskType;
            }  //getter
            set
            {
                _mskType = value;
            } //setter
        } //property MSKType


        /// <summary>
        /// Enables/disables the numeric selection option.
        /// </summary>
        public bool NumSelection
        {
            get
            {
                return _numSelection;
            }  //getter
            set
            {
                _numSelection = value;
            } //setter
        } //property NumSelection
        #endregion

        #region Constructor
        /// <summary>
        /// Constructor.
        /// </summary>
        public RMMSKFile() : this(RMMSKType.None, "", "") {}


        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="mskType">MSK type.</param>
        /// <param name="file">MSK file.</param>
        /// <param name="mskDefinitionString">MSK definition.</param>
        /// <exception cref="System.ArgumentNullException" />
        public RMMSKFile(RMMSKType mskType, string file, string mskDefinitionString)
        {
            // An empty name is rejected too, although the exception type says null; the
            // parameterless constructor therefore always throws, because it passes an empty file
            // name.
            if (String.IsNullOrEmpty(file))
                throw new ArgumentNullException("file");

            // The list starts empty rather than null, so callers may add items without checking;
            // the setter can still replace it with null.
            _items = new ArrayList();
            // Initialize reads settings through the definition, so it must run after the argument
            // check and never for an empty file name.
            this.Initialize(mskType, file, mskDefinitionString);
        } //constructor
        #endregion

        #region Initialization
        /// <summary>
        /// Initialize
        /// </summary>
        /// <param name="mskType">MSK type.</param>
        /// <param name="file">MSK file name.</param>
        /// <param name="mskDefinitionString">MSK configuration string.</param>
        private void Initialize(RMMSKType mskType, string file, string mskDefinitionString)
        {
            // Get global masken.ini for default values
            string usersDir = RMHelper.GetRMFolderPath(RMSpecialFolder.UsersRoot);

            // Init internals
            this._mskType = mskType;
            // The full name is kept as given; only the extension-less form below serves as the ini
            // section name.
            this._file = file;
            // This extension-less name is the section looked up in both masken.ini files, so two
            // masks with the same base name share one section.
            this._fileNameWOE = SELVOLIO.SA.Core.Util.ExtractFileName(file, false);
            this._mskIniFile_Defaults = usersDir + "0\\masken.ini";
            // The per-user file lies beside the shared one in the folder named by the current user
            // number, e.g. user 12 gives "<root>12\\masken.ini".
            this._mskIniFile_User = String.Format("{0}{1}\\masken.ini", usersDir, RMHelper.GetRMCurrentUserNumber());

            // Set msk configuration string with a object instance of RMMSKFileDefinition
            this._mskDefinition = new RMMSKFileDefinition(mskDefinitionString);

            // Get settings
            this._autoDropDown = this.GetSetting("AutoAuf", "AutomatischAufklappen", false);
            // With an empty ini key, only the definition is asked; neither masken.ini is read for
            // this setting.
            this._numSelection  = this.GetSetting("ZWahl", "", false);
            // -1 stays the value when no source supplies "Default", so callers must treat a
            // negative index as "no default".
            this._defaultIndex = this.GetSetting("Default", "", -1);
        } //method Initialize
        #endregion

        #region Methods
        /// <summary>
        /// Get setting for a given key. If the setting doesn't exist in the .msk file, value for the ini key will be used; if this doesn't exist either, default value will be returned.
        /// </summary>
        /// <param name="mskKey">msk key</param>
        /// <param name="iniKey">ini key</param>
        /// <param name="defaultValue">default value</param>
        /// <returns>Setting for a given key.</returns>
        private bool GetSetting(string mskKey, string iniKey, bool defaultValue)
        {
            // An empty string marks "not found" at every level, so a key present but empty counts
            // as missing and falls through to the default.
            string value = this.GetSetting(mskKey, iniKey, "");
            // Any non-empty text goes to the converter; text it cannot read as true still replaces
            // the default rather than falling back to it.
            return (!String.IsNullOrEmpty(value)) ? SELVOLIO.SA.Core.Util.ToBoolean(value) : defaultValue;
        } //method GetSetting


        /// <summary>
        /// Get setting for a given key. If the setting doesn't exist in the .msk file, value for the ini key will be used; if this doesn't exist either, default value will be returned.
        /// </summary>
        /// <param name="mskKey">msk key</param>
        /// <param name="iniKey">ini key</param>
        /// <param name="defaultValue">default value</param>
        /// <returns>Setting for a given key.</returns>
        private int GetSetting(string mskKey, string iniKey, int defaultValue)
        {
            // As with the bool overload, "not found" and "empty" are the same here.
            string value = this.GetSetting(mskKey, iniKey, "");
            // A non-numeric value is handed to the converter instead of keeping the default, so
            // its result for bad text decides the setting.
            return (!String.IsNullOrEmpty(value)) ? SELVOLIO.SA.Core.Util.ToInt(value) : defaultValue;
        } //method GetSetting


        /// <summary>
        /// Get setting for a given key. If the setting doesn't exist in the .msk file, value for the ini key will be used; if this doesn't exist either, default value will be returned.
        /// </summary>
        /// <param name="mskKey">msk key</param>
        /// <param name="iniKey">ini key</param>
        /// <param name="defaultValue">default value</param>
        /// <returns>Setting for a given key.</returns>
        private string GetSetting(string mskKey, string iniKey, string defaultValue)
        {
            // The default is only a starting value; any non-empty result from a later source
            // replaces it.
            string value = defaultValue;

            // Lookup order is user ini, then definition, then shared ini, so a user entry
            // overrides the definition itself. User-defined masks skip the user ini and let their
            // definition win.
            if (_mskType != RMMSKType.Userdefiniert && !String.IsNullOrEmpty(iniKey))
            {
                // First, try to get the setting from the user's masken.ini, if it's not a user masken
                value = SELVOLIO.SA.Core.CachedINIReader.Read(_fileNameWOE, iniKey, "", _mskIniFile_User);
            } //endif

            // The definition is only asked when the user ini gave nothing or was skipped, and only
            // when an msk key is given.
            if (String.IsNullOrEmpty(value) && !String.IsNullOrEmpty(mskKey))
            {
                // Key not found, try to get the setting from the .msk file
                value = _mskDefinition.Settings.GetValue(mskKey);
            } //endif

            // The shared defaults come last, so they can never override the definition or the user
            // file.
            if (String.IsNullOrEmpty(value) && !String.IsNullOrEmpty(iniKey))
            {
                // Key not found, try to get the setting again from the defaults masken.ini, if the masken.ini couldn't be found in the user's folder
                value = SELVOLIO.SA.Core.CachedINIReader.Read(_fileNameWOE, iniKey, "", _mskIniFile_Defaults);
            } //endif


            // Return
            return value;
        } //method GetSetting
        #endregion
    } //class RMMSKFile
} //namespace

/*
 * Saves and loads data objects as files: the obsolete SaveableData<T> goes through
 * SerializerHelper, and SerializableData goes through SerializerHelper_Json. Every instance Load
 * and Save overload fills missing arguments from the stored File and Encrypt values and ends in
 * one static method per class. When encryption is requested, the helper receives the full name of
 * the type argument, otherwise an empty string, so loading must use the same type and flag to pass
 * the same value. Saving checks its inputs, creates the target directory, serializes, and then
 * records the path on the object.
 */
using System;
using System.Security;
using System.Security.Cryptography;
using System.IO;
using System.Xml.Serialization;

namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// The true flag turns every use of this type into a compile error rather than a warning.
    /// </summary>
    [Obsolete("Klasse wurde durch SerializableData<T> ersetzt", true)]
    public abstract class SaveableData<T>
    {
        #region private fields
        /// <summary>
        /// These bookkeeping values stay out of the stored data: NonSerialized covers binary
        /// formatting, and XmlIgnore on the matching properties covers XML.
        /// </summary>
        [NonSerialized()]
        private string _file = "";
        [NonSerialized()]
        private string _loadedFile = "";
        [NonSerialized()]
        private bool _encrypt = false;
        #endregion

        #region constructor
        public SaveableData(string file, bool encrypt)
        {
            this._file = file;
            this._encrypt = encrypt;
        }
        #endregion

        #region properties
        [XmlIgnore]
        public bool Encrypt
        {
            get { return _encrypt; }
            set { _encrypt = value; }
        }

        [XmlIgnore]
        public string File
        {
            get { return _file; }
            set { _file = value; }
        }

        [XmlIgnore]
        public string LoadedFile
        {
            get { return _loadedFile; }
            set { _loadedFile = value; }
        }
        #endregion

        #region methods
        /// <summary>
        /// Returns a new deserialized object and leaves this instance untouched, so callers must
        /// use the result.
        /// </summary>
        public SaveableData<T> Load()
        {
            return SaveableData<T>.Load(_file, _encrypt);
        }

        public SaveableData<T> Load(string file)
        {
            return SaveableData<T>.Load(file, _encrypt);
        }

        public SaveableData<T> Load(bool decrypt)
        {
            return SaveableData<T>.Load(_file, decrypt);
        }

        public static SaveableData<T> Load(string file, bool decrypt)
        {
            SaveableData<T> d = SerializerHelper.Deserialize<SaveableData<T>>(file, decrypt ? typeof(T).FullName : "");
            if (d != null)
            {
                // LoadedFile is set only when deserialization produced an object.
                d.LoadedFile = file;
            }
            return d;
        }

        public bool Save()
        {
            return SaveableData<T>.Save(this, _file, _encrypt);
        }

        public bool Save(string file)
        {
            return SaveableData<T>.Save(this, file, _encrypt);
        }

        public bool Save(bool encrypt)
        {
            return SaveableData<T>.Save(this, _file, encrypt);
        }

        public bool Save(string file, bool encrypt)
        {
            return SaveableData<T>.Save(this, file, encrypt);
        }

        public static bool Save(SaveableData<T> data, string file, bool encrypt)
        {
            if (string.IsNullOrEmpty(file)) // Exemption for experts
                throw new InvalidOperationException("Save failed. No file specified.");
            if (data == null) // Exemption for experts
                throw new InvalidOperationException("Save failed. No data specified.");
            if (Util.CreateDirectory(Util.ExtractPath(file)) == false) // Exemption for experts
                throw new Exception("Create directory failed: " + Util.ExtractPath(file));
            SerializerHelper.Serialize(data, file, encrypt ? typeof(T).FullName : "");
            // Only LoadedFile changes here and File keeps its value, so a later parameterless Save
            // still writes to the original path.
            data.LoadedFile = file;
            return true;
        }
        #endregion
    }

    [Serializable()]
    public abstract class SerializableData
    {
        #region private fields
        [NonSerialized()]
        private string _file = "";
        [NonSerialized()]
        private bool _encrypt = false;
        #endregion

        #region constructor
        public SerializableData()
            : this("", false)
        {
        }

        public SerializableData(string file, bool encrypt)
        {
            this._file = file;
            this._encrypt = encrypt;
        }
        #endregion

        #region properties
        [XmlIgnore]
        public bool Encrypt
        {
            get { return _encrypt; }
            set { _encrypt = value; }
        }

        [XmlIgnore]
        public string File
        {
            get { return _file; }
            set { _file = value; }
        }
        #endregion

        #region methods
        /// <summary>
        /// The caller picks T, usually the derived class, and the result is a new object rather
        /// than this one refilled.
        /// </summary>
        public T Load<T>()
        {
            return Load<T>(_file, _encrypt);
        }

        public T Load<T>(string file)
        {
            return Load<T>(file, _encrypt);
        }

        public T Load<T>(bool decrypt)
        {
            return Load<T>(_file, decrypt);
        }

        public static T Load<T>(string file, bool decrypt)
        {
            Type type = typeof(T);
            T d = SerializerHelper_Json<T>.DeserializeFromFile(file, decrypt ? type.FullName : "", default(T));
            // Only SerializableData results get their File set, so a later Save() on the loaded
            // object writes back to the file it came from.
            if (d != null && d is SerializableData)
            {
                (d as SerializableData).File = file;
            }
            return d;
        }

        public bool Save()
        {
            return Save<SerializableData>(this, _file, _encrypt);
        }

        public bool Save(string file)
        {
            return Save<SerializableData>(this, file, _encrypt);
        }

        public bool Save(bool encrypt)
        {
            return Save<SerializableData>(this, _file, encrypt);
        }

        public bool Save(string file, bool encrypt)
        {
            return Save<SerializableData>(this, file, encrypt);
        }

        private static bool Save<T>(T data, string file, bool encrypt)
        {
            // The checks run in this order, so an empty path is reported before a null object, and
            // nothing is written if any check fails.
            if (string.IsNullOrEmpty(file)) // Exemption for experts
                throw new InvalidOperationException("Save failed. No file specified.");
            if (data == null) // Exemption for experts
                throw new InvalidOperationException("Save failed. No data specified.");
            if (Util.CreateDirectory(Util.ExtractPath(file)) == false) // Exemption for experts
                throw new Exception("Create directory failed: " + Util.ExtractPath(file));
            Type type = typeof(T);
            SerializerHelper_Json<T>.SerializeToFile(data, file, encrypt ? type.FullName : "");
            // Unlike SaveableData<T>, File follows the last saved path: after Save("b.json"), a
            // parameterless Save also writes b.json.
            if (data is SerializableData)
            {
                (data as SerializableData).File = file;
            }
            return true;
        }
        #endregion
    }
}

/*
 * Holds the state and lifecycle shared by archive wrappers. The constructor loads the file if it
 * exists or creates it otherwise, then sets the password and asks the subclass for the archive's
 * compression and encryption. IsNew, IsClosed and IsReadOnly are set by Create, Load, Save and
 * Close, and the compression and encryption setters accept changes only while IsNew holds.
 * Subclasses raise the four zip events through the protected On methods.
 */
using System;
using System.ComponentModel;
using System.IO;
using talrevik.central.Core;

namespace galvolin.common.razip.SharpZip
{
    public abstract class FileZipperBase
    {
        public event EventHandler<ZipEventArgs> UnZipBegin;
        public event EventHandler<ZipEventArgs> UnZipCompleted;
        public event EventHandler<ZipEventArgs> ZipBegin;
        public event EventHandler<ZipEventArgs> ZipCompleted;


        /// <summary>
        /// Deflate is only the starting value; the constructor overwrites it with what
        /// GetCompressionMethod reports.
        /// </summary>
        private eCompressionMethod _compressionMethod = eCompressionMethod.Deflate;
        private eEncryptionMethod _encryptionMethod;

        [DefaultValue(eCompressionMethod.Deflate)]
        public virtual eCompressionMethod CompressionMethod
        {
            get { return _compressionMethod; }
            set
            {
                // A loaded or saved archive refuses any change. The constructor writes the field
                // directly, so it is not stopped by this check.
                if (IsNew == false)
                    throw new NotSupportedException("Changing CompressionMethod on an existing zip file is not allowed.");
                _compressionMethod = value;
            }
        }
        public FileInfo CurrentZipFile { get; private set; }
        [DefaultValue(eEncryptionMethod.None)]
        public virtual eEncryptionMethod EncryptionMethod
        {
            get { return _encryptionMethod; }
            set
            {
                if (IsNew == false)
                    throw new NotSupportedException("Changing EncryptionMethod on an existing zip file is not allowed.");
                _encryptionMethod = value;
            }
        }
        [DefaultValue(null)]
        public abstract string Password { get; set; }
        [DefaultValue(false)]
        public virtual bool IsClosed { get; protected set; }
        [DefaultValue(true)]
        public virtual bool IsNew { get; protected set; }
        [DefaultValue(false)]
        public virtual bool IsReadOnly { get; protected set; }

        public FileZipperBase(string zipFile)
            : this(zipFile, null)
        { }
        public FileZipperBase(string zipFile, string password)
            : this(zipFile, password, false)
        { }
        public FileZipperBase(string zipFile, bool readOnly)
            : this(zipFile, null, readOnly)
        { }
        /// <summary>
        /// Load and Create are virtual and run here before any subclass constructor body, so their
        /// overrides may only rely on state they set themselves.
        /// </summary>
        public FileZipperBase(string zipFile, string password, bool readOnly)
        {
            if (File.Exists(zipFile))
                Load(zipFile, readOnly);
            else
            {
                // A missing file can only be opened writable, because a read-only archive cannot
                // be created.
                if (readOnly == true)
                    throw new InvalidOperationException("Can not create new zipFile in readOnly mode.");
                Create(zipFile);
            }
                

            CurrentZipFile = new FileInfo(zipFile);
            // Password and the two method queries come after Load or Create, because subclasses
            // implement them on the archive opened there.
            Password = password;
            _compressionMethod = GetCompressionMethod();
            _encryptionMethod = GetEncryptionMethod();
        }


        public abstract void Add(FileInfo file);
        public abstract void Add(string file);
        public abstract void Add(FileInfo file, string entryName);
        public abstract void Add(string file, string entryName);
        
        public abstract string Extract(string entry, string destinationPath);
        public abstract string[] Extract(string destinationPath);
        public abstract string[] Extract(string[] entrys, string destinationPath);
        public abstract MemoryStream GetEntryMemoryStream(string entry);

        public abstract void Remove(string entry);

        public abstract string[] GetEntrys();


        /// <summary>
        /// This only sets the flag; FileSharpZipper closes its archive before calling it.
        /// </summary>
        public virtual void Close()
        {
            IsClosed = true;
        }

        protected virtual void Create(string zipFile)
        {
            IsNew = true;
            IsClosed = false;
        }
        protected virtual void Load(string zipFile)
        {
            Load(zipFile, false);
        }
        /// <summary>
        /// These flags gate writes: IsReadOnly blocks Add, Remove and Save in FileSharpZipper, and
        /// IsNew being false locks compression and encryption.
        /// </summary>
        protected virtual void Load(string zipFile, bool readOnly)
        {
            IsNew = false;
            IsClosed = false;
            IsReadOnly = readOnly;
        }
        /// <summary>
        /// After the first save the archive counts as existing, so compression and encryption can
        /// no longer be changed.
        /// </summary>
        public virtual void Save()
        {
            IsNew = false;
        }

        protected abstract eCompressionMethod GetCompressionMethod();
        protected abstract eEncryptionMethod GetEncryptionMethod();

        /// <summary>
        /// Each On method passes its event and a sender/args pair to EventHelper.FireEvent; the
        /// methods are virtual, so subclasses can override them.
        /// </summary>
        protected virtual void OnUnZipBegin(ZipEventArgs zipEventArgs)
        {
            EventHelper.FireEvent(UnZipBegin, new object[] { this, zipEventArgs });
        }
        protected virtual void OnUnZipCompleted(ZipEventArgs zipEventArgs)
        {
            EventHelper.FireEvent(UnZipCompleted, new object[] { this, zipEventArgs });
        }
        protected virtual void OnZipBegin(ZipEventArgs zipEventArgs)
        {
            EventHelper.FireEvent(ZipBegin, new object[] { this, zipEventArgs });
        }
        protected virtual void OnZipCompleted(ZipEventArgs zipEventArgs)
        {
            EventHelper.FireEvent(ZipCompleted, new object[] { this, zipEventArgs });
        }
    }
}

/*
 * Wraps a SharpZipLib ZipFile to add, remove, list and extract the entries of one archive on disk.
 * The base constructor calls Create or Load here, which open the ZipFile and, for writable
 * archives, start an update session. Add and Remove queue changes in that session, and Save
 * commits them and opens a new one. Read-only archives are first copied wholly into memory, so no
 * update session is started and the file is not held open. Extraction resolves each entry name
 * against the destination folder and refuses names that would land outside it, and the archive's
 * compression and encryption are read from its first entry.
 */
using ICSharpCode.SharpZipLib.Zip;
using System;
using System.Collections.Generic;
using System.IO;
using ICSharpCode.SharpZipLib.Core;
using ICSharpCode.SharpZipLib.Encryption;
using ICSharpCode.SharpZipLib;
using SharpZipCompressionMethod = ICSharpCode.SharpZipLib.Zip.CompressionMethod;

namespace galvolin.common.razip.SharpZip
{
    public class FileSharpZipper : FileZipperBase, IDisposable
    {
        /// <summary>
        /// Read buffer for CopyStream when a read-only archive is copied into memory; extraction
        /// uses the ZipFile's own BufferSize instead.
        /// </summary>
        private const int BUFFER_SIZE = 1024 * 64;

        /// <summary>
        /// Set by Create or Load while the base constructor runs, before any constructor body here,
        /// so every member below can assume it exists.
        /// </summary>
        private ZipFile _zipFile;
        private bool _disposed;
        private string _password;


        /// <summary>
        /// These checks run before the base setter, which also refuses any change once the archive
        /// is no longer new, that is, after it was loaded or saved.
        /// </summary>
        public override eCompressionMethod CompressionMethod
        {
            get { return base.CompressionMethod; }
            set
            {
                if (value == eCompressionMethod.WinZipAES)
                    throw new NotSupportedException("CompressionMethod WinZipAES is not supported for creating zip file.");
                if (IsNew == true && _zipFile.Count > 0)
                    throw new NotSupportedException("CompressionMethod can not be changed if items are already added to the archive.");
                base.CompressionMethod = value;
            }
        }
        public override eEncryptionMethod EncryptionMethod
        {
            get { return base.EncryptionMethod; }
            set
            {
                if(value == eEncryptionMethod.AES256)
                    throw new NotSupportedException("EncryptionMethod AES-256 is currently not implemented by SharpZipLib."); 
                if (IsNew == true && _zipFile.Count > 0)
                    throw new NotSupportedException("EncryptionMethod can not be changed if items are already added to the archive.");
                base.EncryptionMethod = value;
            }
        }
        /// <summary>
        /// Kept locally and also pushed to the ZipFile so encrypted entries are read and written
        /// with it; the base constructor assigns it only after Create or Load, when _zipFile
        /// already exists.
        /// </summary>
        public override string Password
        {
            get { return _password; }
            set
            {
                _password = value;
                _zipFile.Password = value;
            }
        }

        public FileSharpZipper(string zipFile)
            : this(zipFile, null)
        { }
        public FileSharpZipper(string zipFile, string password)
            : this(zipFile, password, false)
        { }
        public FileSharpZipper(string zipFile, bool readOnly)
            : this(zipFile, null, readOnly)
        { }
        /// <summary>
        /// The base constructor has already opened the archive by now, so this buffer size applies
        /// to later reads and extractions.
        /// </summary>
        public FileSharpZipper(string zipFile, string password, bool readOnly)
            : base(zipFile, password, readOnly)
        {
            _zipFile.BufferSize = 16 * 1024;
        }

        public override void Add(FileInfo file)
        {
            Add(file.FullName);
        }
        public override void Add(string file)
        {
            // The entry name is produced by the name transform of the ZipFile's entry factory,
            // applied to the file path.
            string entryName = _zipFile.EntryFactory.NameTransform.TransformFile(file);
            Add(file, entryName);
        }
        public override void Add(FileInfo file, string entryName)
        {
            Add(file.FullName, entryName);
        }
        public override void Add(string file, string entryName)
        {
            if (IsReadOnly)
                throw new InvalidOperationException("Can not add file if zipFile is in readOnly mode.");

            // This only registers a pending update; the file's contents are read from disk when
            // Save commits, so the file must still exist then. Compression values without a
            // mapping fall back to Deflated through GetSharpZipLibCompressionMethod.
            _zipFile.Add(new StaticDiskDataSource(file), entryName, GetSharpZipLibCompressionMethod(CompressionMethod), true);
        }

        /// <summary>
        /// fireEvents lets the batch overload raise one begin/completed pair around many entries
        /// instead of one pair per entry.
        /// </summary>
        protected virtual string Extract(string entry, string destinationPath, bool fireEvents)
        {
            if (fireEvents)
                OnUnZipBegin(new ZipEventArgs(_zipFile.Name));

            ZipEntry zipEntry = _zipFile.GetEntry(entry);
            // Forward slashes become backslashes and characters invalid in a Windows file name are
            // replaced with '_' before the name is combined with the destination.
            string destinationFileName = Path.Combine(destinationPath, WindowsNameTransform.MakeValidName(zipEntry.Name.Replace('/', '\\'), '_'));
            // Example: destination C:\out and entry ../x.txt give C:\out\..\x.txt, which resolves
            // to C:\x.txt, so the entry is rejected before anything is written.
            if (!IsInsideFolder(destinationPath, destinationFileName))
                throw new ZipException("Entry '" + zipEntry.Name + "' would be extracted outside of the destination folder.");
            // The variable is reused to hold the entry's own parent folder, so nested entries get
            // their subfolders created.
            destinationPath = Path.GetDirectoryName(destinationFileName);

            if (!Directory.Exists(destinationPath))
                Directory.CreateDirectory(destinationPath);

            // For non-file entries only the folder is created and no data is copied, but the
            // combined path is still returned.
            if (zipEntry.IsFile)
            {
                using (FileStream writer = File.Create(destinationFileName))
                {
                    using (Stream reader = _zipFile.GetInputStream(zipEntry))
                    {
                        StreamUtils.Copy(reader, writer, new byte[_zipFile.BufferSize]);
                    }
                }
            }

            if (fireEvents)
                OnUnZipCompleted(new ZipEventArgs(_zipFile.Name));

            return destinationFileName;
        }
        public override string Extract(string entry, string destinationPath)
        {
            return Extract(entry, destinationPath, true);
        }
        public override string[] Extract(string destinationPath)
        {
            return Extract(GetEntrys(), destinationPath);
        }
        /// <summary>
        /// Entries are extracted in the given order. An exception stops the loop, so files already
        /// written stay on disk and UnZipCompleted is not raised.
        /// </summary>
        public override string[] Extract(string[] entrys, string destinationPath)
        {
            List<string> files = new List<string>();

            OnUnZipBegin(new ZipEventArgs(_zipFile.Name));
            foreach (var item in entrys)
            {
                var extractFile = Extract(item, destinationPath, false);
                files.Add(extractFile);
            }
            OnUnZipCompleted(new ZipEventArgs(_zipFile.Name));

            return files.ToArray();
        }
        /// <summary>
        /// Copies the whole entry into memory and rewinds it so the caller reads from the start;
        /// the caller owns and disposes the returned stream.
        /// </summary>
        public override MemoryStream GetEntryMemoryStream(string entry)
        {
            OnUnZipBegin(new ZipEventArgs(_zipFile.Name));

            ZipEntry zipEntry = _zipFile.GetEntry(entry);
            MemoryStream memoryStream = new MemoryStream();

            using (Stream reader = _zipFile.GetInputStream(zipEntry))
            {
                StreamUtils.Copy(reader, memoryStream, new byte[_zipFile.BufferSize]);
            }
            memoryStream.Seek(0, SeekOrigin.Begin);

            OnUnZipCompleted(new ZipEventArgs(_zipFile.Name));

            return memoryStream;
        }
        public override void Remove(string entry)
        {
            if (IsReadOnly)
                throw new InvalidOperationException("Can not remove zipEntry if zipFile is in readOnly mode.");

            // Like Add, this is queued in the update session and takes effect on Save.
            _zipFile.Delete(entry);
        }
        public override string[] GetEntrys()
        {
            List<string> entrys = new List<string>();

            // Folder entries are listed too, so Extract(destinationPath) also visits them.
            foreach (ZipEntry item in _zipFile)
            {
                entrys.Add(item.Name);
            }

            return entrys.ToArray();
        }

        /// <summary>
        /// The IsClosed guard keeps the ZipFile from being closed twice, so Close and Dispose may
        /// both be called.
        /// </summary>
        public override void Close()
        {
            if (!IsClosed)
            {
                _zipFile.Close();
                base.Close();
            }
        }

        protected override void Create(string zipFile)
        {
            // ZipFile.Create makes the new archive, base.Create marks it new, and BeginUpdate
            // opens the session that Add and Remove rely on.
            _zipFile = ZipFile.Create(zipFile);
            base.Create(zipFile);
            _zipFile.BeginUpdate();
        }
        protected override void Load(string zipFile, bool readOnly)
        {
            if(readOnly == false)
            {
                _zipFile = new ZipFile(zipFile);
            }
            else
            {
                // Read-only mode copies the file into memory and builds the ZipFile on that copy,
                // so the file handle is released when this block ends.
                using (FileStream zipFileStream = File.Open(zipFile, FileMode.Open, FileAccess.Read, FileShare.Read))
                {
                    // Blocks, forcing a full collection and sleeping 10 ms per try, until the
                    // managed heap plus the file length fits under Int32.MaxValue, the largest
                    // capacity a MemoryStream takes.
                    while (GC.GetTotalMemory(true) + zipFileStream.Length > Int32.MaxValue)
                        System.Threading.Thread.Sleep(10);
                    MemoryStream memoryStream = new MemoryStream((int)zipFileStream.Length);
                   
                    CopyStream(zipFileStream, memoryStream);
                    _zipFile = new ZipFile(memoryStream);

                    zipFileStream.Close();
                }
            }

            // base.Load sets IsReadOnly and clears IsNew. Only writable archives get an update
            // session, and on read-only ones Add, Remove and Save are stopped by the IsReadOnly
            // check first.
            base.Load(zipFile, readOnly);
            if (readOnly == false)
            {
                _zipFile.BeginUpdate();
            }
        }
        /// <summary>
        /// CommitUpdate writes the queued changes and BeginUpdate reopens a session so more Add or
        /// Remove calls can follow. base.Save clears IsNew, so compression and encryption are fixed
        /// from then on.
        /// </summary>
        public override void Save()
        {
            if (IsReadOnly)
                throw new InvalidOperationException("Can not save zipFile in readOnly mode.");

            OnZipBegin(new ZipEventArgs(_zipFile.Name));
            _zipFile.CommitUpdate();
            _zipFile.BeginUpdate();
            base.Save();
            OnZipCompleted(new ZipEventArgs(_zipFile.Name));
        }

        /// <summary>
        /// The base constructor calls this once. Only the first entry is checked, so an archive
        /// whose first entry is Stored reports Store even if later entries are deflated, and an
        /// empty existing archive reports Unknown.
        /// </summary>
        protected override eCompressionMethod GetCompressionMethod()
        {
            eCompressionMethod compressionMethod = eCompressionMethod.Unknown;

            if (IsNew == true)
                return eCompressionMethod.Deflate;

            if (_zipFile.Count > 0)
            {
                ZipEntry zipEntry = _zipFile[0];
                switch (zipEntry.CompressionMethod)
                {
                    case SharpZipCompressionMethod.BZip2: compressionMethod = eCompressionMethod.BZip2; break;
                    case SharpZipCompressionMethod.Deflated: compressionMethod = eCompressionMethod.Deflate; break;
                    case SharpZipCompressionMethod.Deflate64: compressionMethod = eCompressionMethod.Deflate64; break;
                    case SharpZipCompressionMethod.Stored: compressionMethod = eCompressionMethod.Store; break;
                    case SharpZipCompressionMethod.WinZipAES: compressionMethod = eCompressionMethod.WinZipAES; break;
                    default: compressionMethod = eCompressionMethod.Unknown; break;
                }
            }

            return compressionMethod;
        }
        /// <summary>
        /// Decided by the first entry alone: unencrypted gives None, AES key size 256 gives AES256,
        /// 0 gives ZipCrypto, and any other size, such as 128, gives Unknown. An empty existing
        /// archive also gives Unknown.
        /// </summary>
        protected override eEncryptionMethod GetEncryptionMethod()
        {
            eEncryptionMethod encryptionMethod = eEncryptionMethod.Unknown;

            if (IsNew == true)
                return eEncryptionMethod.None;

            if (_zipFile.Count > 0)
            {
                ZipEntry zipEntry = _zipFile[0];

                if (zipEntry.IsCrypted == false)
                    encryptionMethod = eEncryptionMethod.None;
                else if (zipEntry.AESKeySize == 256)
                    encryptionMethod = eEncryptionMethod.AES256;
                else if (zipEntry.AESKeySize == 0)
                    encryptionMethod = eEncryptionMethod.ZipCrypto;
                else
                    encryptionMethod = eEncryptionMethod.Unknown;
            }

            return encryptionMethod;
        }

        #region IDisposable part
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);           
        }
        /// <summary>
        /// Close runs only on an explicit Dispose. From the finalizer the ZipFile is left alone and
        /// the object is only marked disposed.
        /// </summary>
        private void Dispose(bool disposing)
        {
            if (!_disposed)
            {
                if (disposing)
                {
                    Close();
                }

                _disposed = true;
            }
        }
        ~FileSharpZipper()
        {
            Dispose(false);
        }
        #endregion

        /// <summary>
        /// Builds a ZipEntry that carries the current encryption and compression settings; for
        /// WinZipAES and Unknown the entry keeps its default compression method.
        /// </summary>
        protected ZipEntry CreateEmptyZipEntry(string entryName)
        {
            ZipEntry entry = null;
            entry = new ZipEntry(entryName);

            if (EncryptionMethod == eEncryptionMethod.AES256)
            {
                entry.AESKeySize = 256;
                entry.Flags = 64;   // Flags & 64 => archive sets a strong encryption
            }
            else if (EncryptionMethod == eEncryptionMethod.ZipCrypto)
            {
                entry.IsCrypted = true;
            }


            switch (CompressionMethod)
            {
                case eCompressionMethod.BZip2: entry.CompressionMethod = SharpZipCompressionMethod.BZip2; break;
                case eCompressionMethod.Deflate: entry.CompressionMethod = SharpZipCompressionMethod.Deflated; break;
                case eCompressionMethod.Deflate64: entry.CompressionMethod = SharpZipCompressionMethod.Deflate64; break;
                case eCompressionMethod.Store: entry.CompressionMethod = SharpZipCompressionMethod.Stored; break;
            }

            return entry;
        }

        /// <summary>
        /// Maps this library's enum to SharpZipLib's, and Unknown or any unlisted value falls back
        /// to Deflated.
        /// </summary>
        protected virtual SharpZipCompressionMethod GetSharpZipLibCompressionMethod(eCompressionMethod compressionMethod)
        {
            SharpZipCompressionMethod sharpZipCompressionMethod = SharpZipCompressionMethod.Deflated;
            switch (compressionMethod)
            {
                case eCompressionMethod.BZip2: sharpZipCompressionMethod = SharpZipCompressionMethod.BZip2; break;
                case eCompressionMethod.Deflate: sharpZipCompressionMethod = SharpZipCompressionMethod.Deflated; break;
                case eCompressionMethod.Deflate64: sharpZipCompressionMethod = SharpZipCompressionMethod.Deflate64; break;
                case eCompressionMethod.Store: sharpZipCompressionMethod = SharpZipCompressionMethod.Stored; break;
                case eCompressionMethod.WinZipAES: sharpZipCompressionMethod = SharpZipCompressionMethod.WinZipAES; break;
                default: sharpZipCompressionMethod = SharpZipCompressionMethod.Deflated; break;
            }

            return sharpZipCompressionMethod;
        }
        /// <summary>
        /// Appending the separator keeps C:\outside from matching C:\out, and the second test
        /// accepts the folder itself. The comparison ignores case, and an empty folder means the
        /// current directory.
        /// </summary>
        private static bool IsInsideFolder(string folder, string path)
        {
            string basePath = Path.GetFullPath(string.IsNullOrEmpty(folder) ? "." : folder);
            string fullPath = Path.GetFullPath(path);
            string separator = Path.DirectorySeparatorChar.ToString();
            string basePrefix = basePath.EndsWith(separator) ? basePath : basePath + separator;
            return fullPath.StartsWith(basePrefix, StringComparison.OrdinalIgnoreCase)
                || string.Equals(fullPath.TrimEnd(Path.DirectorySeparatorChar), basePath.TrimEnd(Path.DirectorySeparatorChar), StringComparison.OrdinalIgnoreCase);
        }
        /// <summary>
        /// Reads until Read returns 0. That last Write then writes nothing, and the flush pushes
        /// the copy out.
        /// </summary>
        private static void CopyStream(Stream inputStream, Stream outputStream)
        {
            byte[] data = new byte[BUFFER_SIZE];
            int counter = -1;

            do
            {
                counter = inputStream.Read(data, 0, data.Length);
                outputStream.Write(data, 0, counter);
            } while (counter != 0);

            outputStream.Flush();
        }
    } 
}

/*
 * Implements the zipper base class on SharpZipLib: it lists, removes, extracts and creates zip
 * archives from file paths, FileInfo objects or in-memory items. The public overloads fill in
 * defaults (an empty password, no pattern, ordinal case-insensitive matching) and forward to one
 * private worker per operation. Before zipping, inputs become ZipItem objects, and each one's
 * ZipDataSource opens its stream only when the writer asks for it. Extraction and creation copy
 * data in 16 KB chunks. They raise ProgressChanged for the whole archive and FileProgressChanged
 * for the current entry, then Completed once all entries are done.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using ICSharpCode.SharpZipLib.Core;
using ICSharpCode.SharpZipLib.Zip;
using ICSharpCode.SharpZipLib.Zip.Compression.Streams;
using talrevik.central.Core;

namespace galvolin.common.razip.SharpZip
{
	public partial class SharpZipper : AbstractZipper
	{
		/// <summary>
		/// Carries overall progress: Name is the archive path, and Processed/Total are byte counts
		/// across all selected entries.
		/// </summary>
		public event EventHandler<ZipProgressEventArgs> ProgressChanged;
		/// <summary>
		/// Carries per-entry progress, raised once before each entry and again after every chunk
		/// copied.
		/// </summary>
		public event EventHandler<ZipProgressEventArgs> FileProgressChanged;
		/// <summary>
		/// Raised only after a whole extraction or archive creation ran to the end; a failed
		/// extraction returns false without raising it.
		/// </summary>
		public event EventHandler<ZipEventArgs> Completed;
		
		/// <summary>
		/// Chunk size for the copy buffers and for the extracted file's FileStream buffer; a 40 KB
		/// entry needs at least three reads (16 + 16 + 8 KB).
		/// </summary>
		private const int BUFFER_SIZE = 16 * 1024;

		/// <summary>
		/// Uniform description of one item to archive: a lazily opened source, the entry name, the
		/// byte count the copy loop in ZipEx reads, and the timestamp stored on the entry.
		/// </summary>
		private class ZipItem
		{
			public IStaticDataSource DataStream { get; set; }
			public string FileName { get; set; }
			public long FileSize { get; set; }
			public DateTime LastWriteTime { get; set; }

			public ZipItem() {}

			/// <summary>
			/// In-memory items take the stream length as their size and the current local time as
			/// the entry timestamp.
			/// </summary>
			public ZipItem(RAZipItem item)
			{
				this.DataStream = new ZipDataSource(item.MemoryStream);
				this.FileName = item.FileName;
				this.FileSize = item.MemoryStream.Length;
				this.LastWriteTime = DateTime.Now;
			}

			/// <summary>
			/// Only the bare file name becomes the entry name; the folder part of the path is
			/// dropped.
			/// </summary>
			public ZipItem(FileInfo fi)
			{
				this.DataStream = new ZipDataSource(fi.FullName);
				this.FileName = fi.Name;
				this.FileSize = fi.Length;
				this.LastWriteTime = fi.LastWriteTime;
			}

			/// <summary>
			/// Metadata is read through FileInfo, so reading Length throws if the file does not
			/// exist.
			/// </summary>
			public ZipItem(string file) : this(new FileInfo(file))
			{
			}
		}
		
		/// <summary>
		/// Hands SharpZipLib a source stream, either one supplied up front or a file opened for
		/// reading on the first GetSource call.
		/// </summary>
		private class ZipDataSource : IStaticDataSource
		{
			private Stream _stream = null;
			private string _file = "";
			
			public ZipDataSource(Stream stream)
			{
				_stream = stream;
			}
			
			public ZipDataSource(string file)
			{
				_file = file;
			}
			
			/// <summary>
			/// Opens the file at most once; later calls return the same stream object.
			/// </summary>
			public Stream GetSource()
			{
				if (_stream == null && !string.IsNullOrEmpty(_file))
				{
					_stream = File.OpenRead(_file);
				}
				
				return _stream;
			}
		}
		
		/// <inheritdoc/>
		public override List<FileInfo> GetFileInfoList(string zipFile, string password, string pattern, StringComparison comparisonType)
		{
			return GetFileInfoListEx(zipFile, password, pattern, comparisonType);
		}
		
		/// <inheritdoc/>
		public override List<FileInfo> GetFileInfoList(string zipFile, string pattern, StringComparison comparisonType)
		{
			return GetFileInfoListEx(zipFile, "", pattern, comparisonType);
		}
		
		/// <inheritdoc/>
		public override List<FileInfo> GetFileInfoList(string zipFile, string password)
		{
			return GetFileInfoListEx(zipFile, password, "", StringComparison.OrdinalIgnoreCase);
		}
		
		/// <inheritdoc/>
		public override List<FileInfo> GetFileInfoList(string zipFile)
		{
			return GetFileInfoListEx(zipFile, "", "", StringComparison.OrdinalIgnoreCase);
		}

		/// <inheritdoc/>
		public override List<string> GetFileList(string zipFile, string password, string pattern, StringComparison comparisonType)
		{
			return GetFileListEx(zipFile, password, pattern, comparisonType);
		}
		
		/// <inheritdoc/>
		public override List<string> GetFileList(string zipFile, string pattern, StringComparison comparisonType)
		{
			return GetFileListEx(zipFile, "", pattern, comparisonType);
		}
		
		/// <inheritdoc/>
		public override List<string> GetFileList(string zipFile, string password)
		{
			return GetFileListEx(zipFile, password, "", StringComparison.OrdinalIgnoreCase);
		}
		
		/// <inheritdoc/>
		public override List<string> GetFileList(string zipFile)
		{
			return GetFileListEx(zipFile, "", "", StringComparison.OrdinalIgnoreCase);
		}
		
		/// <inheritdoc/>
		public override bool Remove(List<string> fileNames, string zipFile, string password)
		{
			return RemoveEx(fileNames, zipFile, password);
		}
		
		/// <inheritdoc/>
		public override bool Remove(List<string> fileNames, string zipFile)
		{
			return RemoveEx(fileNames, zipFile, "");
		}
		
		/// <inheritdoc/>
		public override bool UnZip(List<string> fileNames, string zipFile, string targetDirectory, string password)
		{
			return UnZipEx(fileNames, zipFile, targetDirectory, password);
		}
		
		/// <inheritdoc/>
		public override bool UnZip(List<string> fileNames, string zipFile, string targetDirectory)
		{
			return UnZipEx(fileNames, zipFile, targetDirectory, "");
		}
		
		/// <inheritdoc/>
		public override bool Zip(RAZipItem[] zipItems, string targetZipFile, string password)
		{
			ZipItem[] files = Array.ConvertAll(zipItems, new Converter<RAZipItem, ZipItem>(ConvertRAZipItemToZipItem));
			return ZipEx(files, targetZipFile, password, false);
		}
		
		/// <inheritdoc/>
		public override bool Zip(RAZipItem[] zipItems, string targetZipFile)
		{
			ZipItem[] files = Array.ConvertAll(zipItems, new Converter<RAZipItem, ZipItem>(ConvertRAZipItemToZipItem));
			return ZipEx(files, targetZipFile, "", false);
		}
		
		/// <inheritdoc/>
		public override bool Zip(FileInfo[] fileNames, string targetZipFile, string password, bool preserveSubFolders)
		{
			// Subfolder preservation is rejected up front, before any input is converted or the
			// target archive is created.
			if (preserveSubFolders) { throw new NotImplementedException("preserveSubFolders - currently not implemented"); }
			
			ZipItem[] files = Array.ConvertAll(fileNames, new Converter<FileInfo, ZipItem>(ConvertFileInfoToZipItem));
			return ZipEx(files, targetZipFile, password, preserveSubFolders);
		}
		
		/// <inheritdoc/>
		public override bool Zip(FileInfo[] fileNames, string targetZipFile, bool preserveSubFolders)
		{
			if (preserveSubFolders) { throw new NotImplementedException("preserveSubFolders - currently not implemented"); }
			
			ZipItem[] files = Array.ConvertAll(fileNames, new Converter<FileInfo, ZipItem>(ConvertFileInfoToZipItem));
			return ZipEx(files, targetZipFile, "", preserveSubFolders);
		}
		
		/// <inheritdoc/>
		public override bool Zip(FileInfo[] fileNames, string targetZipFile, string password)
		{
			ZipItem[] files = Array.ConvertAll(fileNames, new Converter<FileInfo, ZipItem>(ConvertFileInfoToZipItem));
			return ZipEx(files, targetZipFile, password, false);
		}
		
		/// <inheritdoc/>
		public override bool Zip(FileInfo[] fileNames, string targetZipFile)
		{
			ZipItem[] files = Array.ConvertAll(fileNames, new Converter<FileInfo, ZipItem>(ConvertFileInfoToZipItem));
			return ZipEx(files, targetZipFile, "", false);
		}
		
		/// <inheritdoc/>
		public override bool Zip(List<string> fileNames, string targetZipFile, string password, bool preserveSubFolders)
		{
			if (preserveSubFolders) { throw new NotImplementedException("preserveSubFolders - currently not implemented"); }
				
			ZipItem[] files = Array.ConvertAll(fileNames.ToArray(), new Converter<string, ZipItem>(ConvertPathToZipItem));
			return ZipEx(files, targetZipFile, password, preserveSubFolders);
		}
		
		/// <inheritdoc/>
		public override bool Zip(List<string> fileNames, string targetZipFile, bool preserveSubFolders)
		{
			if (preserveSubFolders) { throw new NotImplementedException("preserveSubFolders - currently not implemented"); }
			
			ZipItem[] files = Array.ConvertAll(fileNames.ToArray(), new Converter<string, ZipItem>(ConvertPathToZipItem));
			return ZipEx(files, targetZipFile, "", preserveSubFolders);
		}
		
		/// <inheritdoc/>
		public override bool Zip(List<string> fileNames, string targetZipFile, string password)
		{
			ZipItem[] files = Array.ConvertAll(fileNames.ToArray(), new Converter<string, ZipItem>(ConvertPathToZipItem));
			return ZipEx(files, targetZipFile, password, false);
		}
		
		/// <inheritdoc/>
		public override bool Zip(List<string> fileNames, string targetZipFile)
		{
			ZipItem[] files = Array.ConvertAll(fileNames.ToArray(), new Converter<string, ZipItem>(ConvertPathToZipItem));
			return ZipEx(files, targetZipFile, "", false);
		}
		
		/// <summary>
		/// Opens the archive, collects the entry names (directory entries included) that match the
		/// optional wildcard pattern, then narrows them with a substring test. Example: pattern
		/// "*.TXT" with OrdinalIgnoreCase keeps "docs/a.txt" only if NameFilter matches it and
		/// ".TXT" occurs in it ignoring case.
		/// </summary>
		private List<string> GetFileListEx(string zipFilePath, string password, string pattern, StringComparison comparisonType)
		{
			List<string> files = new List<string>();
			
			NameFilter oFilter = null;
			
			// An empty pattern or "*.*" means no filtering at all, and the substring step below is
			// skipped too.
			if (!string.IsNullOrEmpty(pattern) && pattern != "*.*")
			{
				oFilter = new NameFilter(pattern);
			}
			
			ZipFile zf = new ZipFile(zipFilePath);
			zf.Password = password;
			
			foreach (ZipEntry zipEntry in zf)
			{
				if (oFilter == null || oFilter.IsMatch(zipEntry.Name))
				{
					files.Add(zipEntry.Name);
				}
			}
			
			if (oFilter != null)
			{
				// Keeps the literal part of the pattern with the wildcards removed: "*report?.csv"
				// becomes "report.csv", which must then appear unbroken in the name under
				// comparisonType.
				pattern = pattern.Replace("*", "").Replace("?", "");
				files = files.Where(file => file.IndexOf(pattern, comparisonType) > -1).ToList();
			}
			
			zf.Close();
			
			return files;
		}
		
		/// <summary>
		/// Deletes the named entries in one update; the archive is rewritten when CommitUpdate
		/// runs, and exceptions from the library reach the caller instead of turning into false.
		/// </summary>
		private bool RemoveEx(List<string> fileNames, string zipFilePath, string password)
		{
			ZipFile zf = new ZipFile(zipFilePath);
			zf.Password = password;
			zf.BeginUpdate();
			
			foreach (string name in fileNames)
			{
				zf.Delete(name);
			}
			
			zf.CommitUpdate();
			zf.Close();
			
			return true;
		}
		
		/// <summary>
		/// Extracts the named entries under targetDirectory, keeping their archive paths as
		/// relative paths. All names are resolved first, so a missing name returns false before
		/// anything is written. Totals come from the entries' uncompressed sizes. Any exception
		/// after that deletes the files created so far and returns false.
		/// </summary>
		private bool UnZipEx(List<string> fileNames, string zipFilePath, string targetDirectory, string password)
		{
			ZipFile zf = new ZipFile(zipFilePath);
			zf.Password = password;
			
			List<string> unzipped = new List<string>();
			
			try
			{
				byte[] writeData = new byte[BUFFER_SIZE];
				long totalSize = 0;
				long unzippedSize = 0;
				long entrySize = 0;
				long entryUnzippedSize = 0;
				
				List<ZipEntry> entries = new List<ZipEntry>();
				
				foreach (string name in fileNames)
				{
					ZipEntry entry = zf.GetEntry(name);
					
					if (entry == null)
					{
						// Returning inside try still runs finally, so the archive is closed;
						// Completed is not raised.
						return false;
					}
					
					entries.Add(entry);
					
					totalSize += entry.Size;
				}
				
				foreach (ZipEntry entry in entries)
				{
					// Entry names may contain folders and "..", so the combined path is checked
					// before anything is created.
					string outEntryPath = Path.Combine(targetDirectory, entry.Name);
					
					// Example: target "C:\out" with entry "..\x.txt" resolves to "C:\x.txt", which
					// lies outside "C:\out\", so the throw aborts the run and the catch removes
					// the earlier files.
					if (!IsInsideDirectory(targetDirectory, outEntryPath))
					{
						throw new InvalidDataException("Entry '" + entry.Name + "' resolves outside the target directory.");
					}
					
					string folder = Path.GetDirectoryName(outEntryPath);
					
					// CreateDirectory also creates any missing parent folders of the entry path.
					if (!Directory.Exists(folder))
					{
						Directory.CreateDirectory(folder);
					}
					
					entrySize = entry.Size;
					entryUnzippedSize = 0;
					
					EventHelper.FireEvent(ProgressChanged, this, new ZipProgressEventArgs(zf.Name, unzippedSize, totalSize));
					EventHelper.FireEvent(FileProgressChanged, this, new ZipProgressEventArgs(entry.Name, entryUnzippedSize, entrySize));
					
					// Recorded before the file is created, so a failure while writing still lets
					// the catch delete the partly written file.
					unzipped.Add(outEntryPath);
					using (FileStream destination = File.Create(outEntryPath, BUFFER_SIZE))
					{
						using (Stream source = zf.GetInputStream(entry))
						{
							// Copies entry.Size bytes as counted by the reads; a short read just
							// means another pass through the loop.
							while(entryUnzippedSize < entrySize)
							{
								int read = source.Read(writeData, 0, BUFFER_SIZE);
								destination.Write(writeData, 0, read);
								
								entryUnzippedSize += read;
								unzippedSize += read;
								
								EventHelper.FireEvent(FileProgressChanged, this, new ZipProgressEventArgs(entry.Name, entryUnzippedSize, entrySize));
							}
						}
							
						destination.Flush();
						destination.Close();
					}
					
					EventHelper.FireEvent(ProgressChanged, this, new ZipProgressEventArgs(zf.Name, unzippedSize, totalSize));
				}
			}
			catch
			{
				// Removes every file started in this call, best effort; folders created along the
				// way are left in place.
				DeleteFiles(unzipped);
				
				return false;
			}
			finally
			{
				zf.Close();
			}

			// Reached only when every entry was written, because the catch returns before this
			// point.
			EventHelper.FireEvent(Completed, this, new ZipEventArgs(zf.Name));
			
			return true;
		}
		
		/// <summary>
		/// Creates the archive at targetZipFile, overwriting any existing file, with one entry per
		/// item in array order. Sizes summed up front give the overall total. Each entry is
		/// declared with its size and timestamp, then filled from the item's source in chunks.
		/// </summary>
		private bool ZipEx(ZipItem[] zipItems, string targetZipFile, string password, bool preserveSubFolders)
		{
			using (ZipOutputStream zipOutputStream = new ZipOutputStream(File.Create(targetZipFile)))
			{
				// With an empty password the output is written unencrypted.
				if (!string.IsNullOrEmpty(password))
				{
					zipOutputStream.Password = password;
				}

				// Holds the sum of all item sizes, the denominator for ProgressChanged; items of
				// 10 and 30 bytes give 40.
				long totalProcessed = 0;
				
				foreach (ZipItem item in zipItems)
				{
					totalProcessed += item.FileSize;
				}
				
				ZipEntry entry = null;
				long totalEntryProcessed = 0;
				long entrySize = 0;
				long entryProcessed = 0;
				byte[] writeData = new byte[BUFFER_SIZE];
				
				foreach (ZipItem item in zipItems)
				{
					entrySize = item.FileSize;
					entryProcessed = 0;
					entry = new ZipEntry(item.FileName);
					entry.DateTime = item.LastWriteTime;
					// The size is set before PutNextEntry so the library has it when the entry
					// header is written.
					entry.Size = item.FileSize;
				
					zipOutputStream.PutNextEntry(entry);

					EventHelper.FireEvent(ProgressChanged, this, new ZipProgressEventArgs(targetZipFile, totalEntryProcessed, totalProcessed));
					EventHelper.FireEvent(FileProgressChanged, this, new ZipProgressEventArgs(item.FileName, entryProcessed, entrySize));
					
					// The using disposes each item's source once its data has been copied.
					using (Stream sourceStream = item.DataStream.GetSource())
					{
						while(entryProcessed < entrySize)
						{
							int read = sourceStream.Read(writeData, 0, BUFFER_SIZE);
							zipOutputStream.Write(writeData, 0, read);
							
							entryProcessed += read;
							totalEntryProcessed += read;
							
							EventHelper.FireEvent(FileProgressChanged, this, new ZipProgressEventArgs(item.FileName, entryProcessed, entrySize));
						}
						
						sourceStream.Close();
					}
					
					EventHelper.FireEvent(ProgressChanged, this, new ZipProgressEventArgs(targetZipFile, totalEntryProcessed, totalProcessed));
				}
				
				// Finish writes the central directory, without which the archive cannot be read.
				zipOutputStream.Finish();
				zipOutputStream.Close();
			}
			
			EventHelper.FireEvent(Completed, this, new ZipEventArgs(targetZipFile));
			
			return true;
		}
		
		private void ErrorHandler(Exception ex)
		{
			// do not do any logging at this stage
		}
		
		private ZipItem ConvertRAZipItemToZipItem(RAZipItem item)
		{
			return new ZipItem(item);
		}
		
		private ZipItem ConvertFileInfoToZipItem(FileInfo fi)
		{
			return new ZipItem(fi);
		}

		private ZipItem ConvertPathToZipItem(string filePath)
		{
			return new ZipItem(filePath);
		}

		/// <summary>
		/// Resolves both paths to absolute form and checks that the entry lies under the base
		/// folder. The base gets exactly one trailing separator, so "C:\out2\a" is not accepted for
		/// base "C:\out". An empty base means the current directory, and the comparison ignores
		/// case.
		/// </summary>
		private static bool IsInsideDirectory(string baseDirectory, string path)
		{
			string basePath = Path.GetFullPath(string.IsNullOrEmpty(baseDirectory) ? "." : baseDirectory)
				.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
			string fullPath = Path.GetFullPath(path);
			
			return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase);
		}

		/// <summary>
		/// Deletes each listed file that still exists, swallowing errors per file so one locked
		/// file does not stop the rest; null or empty lists are ignored.
		/// </summary>
		private void DeleteFiles(List<string> files)
		{
			if (files == null || files.Count == 0) { return; }
			
			foreach (string file in files)
			{
				try
				{
					if (File.Exists(file))
					{
						File.Delete(file);
					}
				} catch {}
			}
		}
		
		/// <summary>
		/// Maps a disk path to an archive entry name: either the path minus its root or just the
		/// file name, passed through ZipNameTransform. Example: with preserveSubFolders false,
		/// "C:\data\a.txt" becomes "a.txt".
		/// </summary>
		private string FilePathToZipPath(string filePath, bool preserveSubFolders)
		{
			string relPath = "";
			ZipNameTransform nameTransform = new ZipNameTransform();
			
			if (preserveSubFolders)
			{
				relPath = WindowsPathUtils.DropPathRoot(filePath);
			}
			else
			{
				relPath = Path.GetFileName(filePath);
			}
			
			return nameTransform.TransformFile(relPath);
		}
	}
}

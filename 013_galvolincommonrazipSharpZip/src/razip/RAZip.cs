/*
 * Implements AbstractZipper over DotNetZip's ZipFile. Listing skips directory entries and filters
 * by a wildcard. Removing works on the archive in memory and saves only if every name is found.
 * Extracting checks each entry's target path before writing it. The writing overloads end in Save,
 * which deletes the target, applies Level and the password, adds the entries and writes the file.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Ionic.Zip;

namespace galvolin.common.razip
{
	/// <summary>
	/// The suite's general zipper over DotNetZip: flat archives (entry = file name), ZipCrypto
	/// passwords. Each call reports success as a bool, as AbstractZipper's callers expect.
	/// </summary>
	public class RAZip : AbstractZipper
	{
		/// <summary>
		/// Builds on GetFileList, so the same filtering applies. Each FileInfo wraps an entry name,
		/// which resolves against the current directory, not against the archive.
		/// </summary>
		public override List<FileInfo> GetFileInfoList(string zipFile, string password, string pattern, StringComparison comparisonType)
		{
			return GetFileList(zipFile, password, pattern, comparisonType).Select(n => new FileInfo(n)).ToList();
		}

		public override List<FileInfo> GetFileInfoList(string zipFile, string pattern, StringComparison comparisonType) { return GetFileInfoList(zipFile, null, pattern, comparisonType); }
		public override List<FileInfo> GetFileInfoList(string zipFile, string password) { return GetFileInfoList(zipFile, password, "", StringComparison.OrdinalIgnoreCase); }
		public override List<FileInfo> GetFileInfoList(string zipFile) { return GetFileInfoList(zipFile, null, "", StringComparison.OrdinalIgnoreCase); }

		/// <summary>
		/// Opens the archive on each call. ToList runs inside the using block, so the returned list
		/// stays valid after the archive is disposed.
		/// </summary>
		public override List<string> GetFileList(string zipFile, string password, string pattern, StringComparison comparisonType)
		{
			using (var zip = ZipFile.Read(zipFile))
			{
				// Only the last path part is matched: pattern "*.pdf" returns entry "sub/a.pdf"
				// under its full name "sub/a.pdf".
				return zip.Entries.Where(e => !e.IsDirectory && Matches(e.FileName, pattern, comparisonType)).Select(e => e.FileName).ToList();
			}
		}

		public override List<string> GetFileList(string zipFile, string pattern, StringComparison comparisonType) { return GetFileList(zipFile, null, pattern, comparisonType); }
		public override List<string> GetFileList(string zipFile, string password) { return GetFileList(zipFile, password, "", StringComparison.OrdinalIgnoreCase); }
		public override List<string> GetFileList(string zipFile) { return GetFileList(zipFile, null, "", StringComparison.OrdinalIgnoreCase); }

		/// <summary>
		/// Entries are removed in memory and written by one Save at the end. A name that is not
		/// found returns false before Save, so the file on disk stays unchanged.
		/// </summary>
		public override bool Remove(List<string> fileNames, string zipFile, string password)
		{
			using (var zip = ZipFile.Read(zipFile))
			{
				foreach (var name in fileNames)
				{
					if (zip[name] == null)
						return false;
					zip.RemoveEntry(name);
				}
				zip.Save();
			}
			return true;
		}

		public override bool Remove(List<string> fileNames, string zipFile) { return Remove(fileNames, zipFile, null); }

		/// <summary>
		/// Returns false for an unknown name, for an entry resolving outside targetDirectory, or on
		/// a ZipException or ZlibException. Other exceptions, such as I/O errors, reach the caller.
		/// </summary>
		public override bool UnZip(List<string> fileNames, string zipFile, string targetDirectory, string password)
		{
			try
			{
				using (var zip = ZipFile.Read(zipFile))
				{
					// A null or empty list selects every entry, directory entries included.
					// Otherwise a name that is not found yields null, and the check below rejects
					// it before anything is extracted.
					var entries = fileNames == null || fileNames.Count == 0 ? zip.Entries.ToList() : fileNames.Select(n => zip[n]).ToList();
					if (entries.Any(e => e == null))
						return false;
					foreach (var entry in entries)
					{
						// Example: targetDirectory C:\out and entry ../x.txt resolve to C:\x.txt,
						// which lacks the prefix C:\out\ and ends the call with false. Entries
						// extracted before that one stay on disk.
						var target = Path.GetFullPath(Path.Combine(targetDirectory, entry.FileName));
						if (!target.StartsWith(Path.GetFullPath(targetDirectory).TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar))
							return false;
						// Existing files are overwritten without prompt, and an empty password
						// counts as none.
						if (string.IsNullOrEmpty(password))
							entry.Extract(targetDirectory, ExtractExistingFileAction.OverwriteSilently);
						else
							entry.ExtractWithPassword(targetDirectory, ExtractExistingFileAction.OverwriteSilently, password);
					}
				}
				return true;
			}
			catch (Exception ex) when (ex is ZipException || ex is Ionic.Zlib.ZlibException)
			{
				// A wrong password passes ZipCrypto's one-byte check now and then; inflating then fails.
				return false;
			}
		}

		public override bool UnZip(List<string> fileNames, string zipFile, string targetDirectory) { return UnZip(fileNames, zipFile, targetDirectory, null); }

		/// <summary>
		/// The entry name is FileName, and the bytes are the stream's whole content from ToArray,
		/// regardless of its Position.
		/// </summary>
		public override bool Zip(RAZipItem[] zipItems, string targetZipFile, string password)
		{
			return Save(targetZipFile, password, zip =>
			{
				foreach (var item in zipItems)
					zip.AddEntry(item.FileName, item.MemoryStream.ToArray());
			});
		}

		public override bool Zip(RAZipItem[] zipItems, string targetZipFile) { return Zip(zipItems, targetZipFile, null); }

		public override bool Zip(FileInfo[] fileNames, string targetZipFile, string password, bool preserveSubFolders)
		{
			return Zip(fileNames.Select(f => f.FullName).ToList(), targetZipFile, password, preserveSubFolders);
		}

		public override bool Zip(FileInfo[] fileNames, string targetZipFile, bool preserveSubFolders) { return Zip(fileNames, targetZipFile, null, preserveSubFolders); }
		public override bool Zip(FileInfo[] fileNames, string targetZipFile, string password) { return Zip(fileNames, targetZipFile, password, false); }
		public override bool Zip(FileInfo[] fileNames, string targetZipFile) { return Zip(fileNames, targetZipFile, null, false); }

		public override bool Zip(List<string> fileNames, string targetZipFile, string password, bool preserveSubFolders)
		{
			return Save(targetZipFile, password, zip =>
			{
				// With preserveSubFolders the file's directory path becomes its folder in the
				// archive. Otherwise the entry sits at the root under its bare file name.
				foreach (var file in fileNames)
					zip.AddFile(file, preserveSubFolders ? Path.GetDirectoryName(file) : "");
			});
		}

		public override bool Zip(List<string> fileNames, string targetZipFile, bool preserveSubFolders) { return Zip(fileNames, targetZipFile, null, preserveSubFolders); }
		public override bool Zip(List<string> fileNames, string targetZipFile, string password) { return Zip(fileNames, targetZipFile, password, false); }
		public override bool Zip(List<string> fileNames, string targetZipFile) { return Zip(fileNames, targetZipFile, null, false); }

		/// <summary>The compression of the archives this zipper writes.</summary>
		protected Ionic.Zlib.CompressionLevel Level = Ionic.Zlib.CompressionLevel.Default;

		/// <summary>
		/// Returns true or throws. The existing target is deleted first, so a failure while filling
		/// or saving leaves no archive at that path.
		/// </summary>
		private bool Save(string targetZipFile, string password, Action<ZipFile> fill)
		{
			if (File.Exists(targetZipFile))
				File.Delete(targetZipFile);
			using (var zip = new ZipFile { CompressionLevel = Level })
			{
				// The password is set before fill runs, because DotNetZip applies ZipFile.Password
				// only to entries added after it is set.
				if (!string.IsNullOrEmpty(password))
					zip.Password = password;
				fill(zip);
				zip.Save(targetZipFile);
			}
			return true;
		}

		private static bool Matches(string name, string pattern, StringComparison comparisonType)
		{
			// These shortcuts accept every name, so "*.*" also matches names without a dot, which
			// the regex "^.*\..*$" would reject.
			if (string.IsNullOrEmpty(pattern) || pattern == "*.*" || pattern == "*")
				return true;
			// Escape turns * into \* and ? into \?, which are then replaced: "a?.pdf" becomes
			// "^a.\.pdf$".
			var regex = "^" + System.Text.RegularExpressions.Regex.Escape(pattern).Replace("\\*", ".*").Replace("\\?", ".") + "$";
			// Ordinal, CurrentCulture and InvariantCulture match case-sensitively, and the
			// IgnoreCase variants add RegexOptions.IgnoreCase.
			var options = comparisonType == StringComparison.Ordinal || comparisonType == StringComparison.CurrentCulture || comparisonType == StringComparison.InvariantCulture
				? System.Text.RegularExpressions.RegexOptions.None : System.Text.RegularExpressions.RegexOptions.IgnoreCase;
			return System.Text.RegularExpressions.Regex.IsMatch(Path.GetFileName(name), regex, options);
		}
	}
}

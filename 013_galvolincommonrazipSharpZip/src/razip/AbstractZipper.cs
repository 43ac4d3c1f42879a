/*
 * Declares the operations every zipper derived from this class must implement: listing an
 * archive's entries as names or FileInfo, removing entries, extracting them and writing new
 * archives. Each operation has a full signature plus shorter overloads that leave out the
 * password, the file-name pattern or the subfolder flag. RAZip fills those gaps with a null
 * password, an empty pattern, OrdinalIgnoreCase and false. Remove, UnZip and Zip report success as
 * a bool.
 */
using System;
using System.Collections.Generic;
using System.IO;

namespace galvolin.common.razip
{
	/// <summary>
	/// Common shape of the suite's zippers (RAZip, SharpZipper), so that callers such as
	/// CollectLostFiles can try one after the other.
	/// </summary>
	public abstract class AbstractZipper
	{
		/// <summary>
		/// In RAZip the pattern is a wildcard on the entry's file-name part, and comparisonType
		/// only chooses whether case matters.
		/// </summary>
		public abstract List<FileInfo> GetFileInfoList(string zipFile, string password, string pattern, StringComparison comparisonType);
		public abstract List<FileInfo> GetFileInfoList(string zipFile, string pattern, StringComparison comparisonType);
		public abstract List<FileInfo> GetFileInfoList(string zipFile, string password);
		public abstract List<FileInfo> GetFileInfoList(string zipFile);
		public abstract List<string> GetFileList(string zipFile, string password, string pattern, StringComparison comparisonType);
		public abstract List<string> GetFileList(string zipFile, string pattern, StringComparison comparisonType);
		public abstract List<string> GetFileList(string zipFile, string password);
		public abstract List<string> GetFileList(string zipFile);
		public abstract bool Remove(List<string> fileNames, string zipFile, string password);
		public abstract bool Remove(List<string> fileNames, string zipFile);
		/// <summary>
		/// In RAZip a null or empty fileNames list extracts every entry.
		/// </summary>
		public abstract bool UnZip(List<string> fileNames, string zipFile, string targetDirectory, string password);
		public abstract bool UnZip(List<string> fileNames, string zipFile, string targetDirectory);
		/// <summary>
		/// RAZipItem pairs an entry name with a MemoryStream, so an archive can be built from data
		/// that never touched disk.
		/// </summary>
		public abstract bool Zip(RAZipItem[] zipItems, string targetZipFile, string password);
		public abstract bool Zip(RAZipItem[] zipItems, string targetZipFile);
		public abstract bool Zip(FileInfo[] fileNames, string targetZipFile, string password, bool preserveSubFolders);
		public abstract bool Zip(FileInfo[] fileNames, string targetZipFile, bool preserveSubFolders);
		public abstract bool Zip(FileInfo[] fileNames, string targetZipFile, string password);
		public abstract bool Zip(FileInfo[] fileNames, string targetZipFile);
		public abstract bool Zip(List<string> fileNames, string targetZipFile, string password, bool preserveSubFolders);
		public abstract bool Zip(List<string> fileNames, string targetZipFile, bool preserveSubFolders);
		public abstract bool Zip(List<string> fileNames, string targetZipFile, string password);
		public abstract bool Zip(List<string> fileNames, string targetZipFile);
	}
}

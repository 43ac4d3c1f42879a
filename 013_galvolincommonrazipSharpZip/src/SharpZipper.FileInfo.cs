/*
 * Turns each name that GetFileListEx returns into a FileInfo, keeping the order of the names.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace galvolin.common.razip.SharpZip
{
	public partial class SharpZipper
	{
		private List<FileInfo> GetFileInfoListEx(string zipFilePath, string password, string pattern, StringComparison comparisonType)
		{
			// The FileInfo constructor only builds a path object, and a relative entry name
			// resolves against the current directory.
			return GetFileListEx(zipFilePath, password, pattern, comparisonType).Select(name => new FileInfo(name)).ToList();
		}
	}
}

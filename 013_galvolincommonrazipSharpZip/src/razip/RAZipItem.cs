using System.IO;

namespace galvolin.common.razip
{
	/// <summary>An in-memory file to zip: the entry name and its content.</summary>
	public class RAZipItem
	{
		public string FileName { get; set; }
		public MemoryStream MemoryStream { get; set; }

		public RAZipItem() { }

		public RAZipItem(string fileName, MemoryStream memoryStream)
		{
			FileName = fileName;
			MemoryStream = memoryStream;
		}
	}
}

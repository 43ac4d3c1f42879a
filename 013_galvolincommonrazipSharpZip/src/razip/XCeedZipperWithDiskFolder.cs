using galvolin.common.ramain;

namespace galvolin.common.razip
{
	/// <summary>
	/// The zipper for archives of several files (e.g. the WebAkte attachments): RAZip with a
	/// settable compression level on the 0 to 9 scale of ZipCompressionLevel.
	/// </summary>
	public class XCeedZipperWithDiskFolder : RAZip
	{
		private ZipCompressionLevel _compressionLevel = ZipCompressionLevel.Normal;

		public ZipCompressionLevel CompressionLevel
		{
			get { return _compressionLevel; }
			set
			{
				_compressionLevel = value;
				// Compress_Level_High lies past Highest on the scale and means the best compression.
				Level = (Ionic.Zlib.CompressionLevel)System.Math.Min((int)value, (int)ZipCompressionLevel.Highest);
			}
		}
	}
}

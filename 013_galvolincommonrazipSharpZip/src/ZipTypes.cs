/*
 * Two enumerations naming zip compression and encryption methods; zero means Unknown or None.
 */
namespace galvolin.common.razip.SharpZip
{
	public enum eCompressionMethod
	{
		Unknown = 0,
		Store = 1,
		BZip2 = 2,
		Deflate = 3,
		Deflate64 = 4,
		WinZipAES = 5,
	}
	
	public enum eEncryptionMethod
	{
		None = 0,
		Unknown = 1,
		AES256 = 2,
		ZipCrypto = 3,
	}
}

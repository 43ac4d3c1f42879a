/*
 * Recognises signature files by extension. A static, replaceable list of signature extensions is
 * built once, and a file name's extracted extension is lowercased and looked up in that list.
 */
using System.Collections.Generic;

namespace SELVOLIO.SA.Core
{
    public class SignatureHelper
    {

		public const string SMIME_FILENAME = "smime.p7s";
	        
		static private List<string> _signatureExtensions = null;
        
        static SignatureHelper()
		{
            _signatureExtensions = new List<string>();
			_signatureExtensions.Add(".pkcs7");
			_signatureExtensions.Add(".p7s");
			_signatureExtensions.Add(".p7m");
			_signatureExtensions.Add(".p7");
			_signatureExtensions.Add(".pk7");
		}

		static public List<string> SignatureExtensions
		{
			get { return _signatureExtensions; }
			set { _signatureExtensions = value; }
		}

		static public bool IsSignaturFile(string fileName)
		{
			// A null name is treated as empty. Only the extension is lowercased, so list entries
			// must be lowercase to match.
			string extension = Util.ExtractExtension(fileName ?? "").ToLower();
            return IsSignaturExtension(extension);
		}
		static public bool IsSignaturExtension(string extension)
		{
			return _signatureExtensions.Contains(extension);
		}
	}
}

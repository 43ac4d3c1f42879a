/*
 * Contract that CryptorHelper implements: encrypt and decrypt strings as Base64 text or files,
 * with Encoding choosing the text bytes.
 */
using System.Text;

namespace talrevik.business.datenexport.crypt
{
    public interface ICryptorHelper
    {
        Encoding Encoding { get; set; }

        string EncryptToBase64(string text, string key);

        string DecryptFromBase64(string base64Text, string key);

        void EncryptToFile(string text, string key, string destination);

        string DecryptFromFile(string path, string key);
    }
}

using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace SELVOLIO.SA.Central.Crypto
{
    /// <summary>
    /// Text encryption under a pass phrase (AES, key and IV from the phrase's SHA-384), the
    /// successor that SELVOLIO.SA.Core.SimpleCryptor's obsolete note names.
    /// </summary>
    public class SimpleCryptor
    {
        private readonly byte[] _key = new byte[24];
        private readonly byte[] _iv = new byte[16];

        public SimpleCryptor(string passPhrase)
        {
            using (SHA384 sha = SHA384.Create())
            {
                byte[] hash = sha.ComputeHash(Encoding.ASCII.GetBytes(passPhrase ?? ""));
                Array.Copy(hash, 0, _key, 0, 24);
                Array.Copy(hash, 24, _iv, 0, 16);
            }
        }

        /// <summary>"" for an empty value, else the Base64 text of its encrypted UTF-8 bytes.</summary>
        public string EncryptToBase64(string value)
        {
            return string.IsNullOrEmpty(value) ? "" : Convert.ToBase64String(Transform(Encoding.UTF8.GetBytes(value), true));
        }

        /// <summary>"" for an empty value; throws CryptographicException when the phrase does not fit.</summary>
        public string DecryptFromBase64(string value)
        {
            return string.IsNullOrEmpty(value) ? "" : Encoding.UTF8.GetString(Transform(Convert.FromBase64String(value), false));
        }

        private byte[] Transform(byte[] input, bool encrypt)
        {
            using (Aes aes = Aes.Create())
            using (ICryptoTransform transform = encrypt ? aes.CreateEncryptor(_key, _iv) : aes.CreateDecryptor(_key, _iv))
            using (MemoryStream output = new MemoryStream())
            {
                using (CryptoStream stream = new CryptoStream(output, transform, CryptoStreamMode.Write))
                    stream.Write(input, 0, input.Length);
                return output.ToArray();
            }
        }
    }
}

/*
 * Wraps Cryptor for whole strings. Text becomes bytes through the Encoding property, is encrypted
 * to Base64 or a file, and decrypted bytes are turned back into text with the same Encoding.
 * Errors that Cryptor returns through its out parameter are rethrown. The static helpers derive
 * the AES-256 key from a password for Cryptor and the XML serializer extension.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace talrevik.business.datenexport.crypt
{
    public class CryptorHelper : ICryptorHelper
    {
        /// <summary>
        /// This setting covers only the payload text, since the marker is always UTF-8. Encrypting
        /// and decrypting must use the same Encoding to get the text back.
        /// </summary>
        private Encoding encoding = Encoding.UTF8;

        public Encoding Encoding
        {
            get { return encoding; }
            set { encoding = value; }
        }

        public string EncryptToBase64(string text, string key)
        {
            var cryptor = new Cryptor();

            using (var stream = new MemoryStream())
            {
                using (var textStream = GenerateStreamFromString(text))
                {
                    Exception exception;
                    cryptor.EncryptUnclosedStream(textStream, stream, key, out exception);

                    if (exception != null)
                        throw exception;
                }

                return Convert.ToBase64String(stream.ToArray());
            }
        }

        public string DecryptFromBase64(string base64Text, string key)
        {
            var bytes = Convert.FromBase64String(base64Text);
            var cryptor = new Cryptor();

            using (var stream = new MemoryStream())
            using (var memoryStream = new MemoryStream(bytes))
            {
                Exception exception;
                cryptor.DecryptUnclosedStream(memoryStream, stream, key, out exception);

                if (exception != null)
                    throw exception;

                return Encoding.GetString(stream.ToArray());
            }
        }

        public void EncryptToFile(string text, string key, string destination)
        {
            var cryptor = new Cryptor();

            using (var stream = GenerateStreamFromString(text))
            using (var fileStream = File.Open(destination, FileMode.Create))
            {
                Exception exception;
                cryptor.Encrypt(stream, fileStream, key, out exception);

                if (exception != null)
                    throw exception;
            }
        }

        public string DecryptFromFile(string path, string key)
        {
            var cryptor = new Cryptor();

            // Decrypts into memory rather than back into the file, because the marker check must
            // seek and truncate the plaintext.
            using (var stream = new MemoryStream())
            using (var fileStream = new FileStream(path, FileMode.Open))
            {
                Exception exception;
                cryptor.DecryptUnclosedStream(fileStream, stream, key, out exception);

                if (exception != null)
                    throw exception;

                return Encoding.GetString(stream.ToArray());
            }
        }

        private Stream GenerateStreamFromString(string value)
        {
            // Null text is encrypted as empty, giving data that holds only the marker and decrypts
            // to an empty string.
            return new MemoryStream(Encoding.GetBytes(value ?? ""));
        }

        internal static byte[] GetKey(byte[] suggestedKey, SymmetricAlgorithm p)
        {
            byte[] sKey = suggestedKey;

            byte[] key;

            List<byte> list = new List<byte>();

            //KeySize is in bits, /8 = bytes
            for (int i = 0; i < p.LegalKeySizes[0].MaxSize; i += 8)
            {
                // Fills MaxSize / 8 bytes, which is 32 for AES, by cycling through suggestedKey. A
                // 32-byte input is copied as is, and a longer multibyte UTF-8 one keeps its first
                // 32 bytes.
                list.Add(sKey[(i / 8) % sKey.Length]);
            }

            key = list.ToArray();

            return key;
        }

        internal static AesManaged GetAesManaged(string password)
        {
            var aesManaged = new AesManaged()
            {
                BlockSize = 128,
                KeySize = 256,
                Mode = CipherMode.CBC,
                Padding = PaddingMode.PKCS7,
            };

            aesManaged.GenerateIV();
            // Every call sets the same IV, so an encryptor and a decryptor built by separate calls
            // with one password match, and no IV is stored with the data.
            aesManaged.IV = new byte[16];

            // Cut or padded with '0' to exactly 32 characters; "secret" becomes "secret" plus 26
            // zeros. A null password throws here, which Cryptor avoids by passing a space.
            if (password.Length > 32)
                password = password.Remove(32);

            while (password.Length < 32)
                password += "0";

            aesManaged.Key = GetKey(Encoding.UTF8.GetBytes(password), aesManaged);

            return aesManaged;
        }
    }
}

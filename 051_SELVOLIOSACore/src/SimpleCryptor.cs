/*
 * Encrypts and decrypts strings and files with Rijndael, using a key and IV derived from a pass
 * phrase. Both the constructor and the Phrase setter run GenerateKey, so the key follows the
 * current phrase. The string methods hand their bytes to Transform and return the result as text.
 * The file methods first store paths in fields and then call Transform with null input, which
 * makes it stream from file to file. The class is marked obsolete as an error, so any code
 * referring to it fails to compile.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace SELVOLIO.SA.Core
{
    [Obsolete("Bitte gleichnamige Klasse aus 'SELVOLIO.SA.Central.Crypto' verenden", true)]
    public class SimpleCryptor
    {

        private byte[] _IV;
        private byte[] _key;
        private string _phrase = "";
        /// <summary>
        /// These paths persist between calls; Transform takes the file branch only when both are
        /// non-empty.
        /// </summary>
        private string _inputFile = "";
        private string _outputFile = "";

        public SimpleCryptor(string passPhrase)
        {
            _phrase = passPhrase;
            GenerateKey(_phrase);
        }

        public string Phrase
        {
            get
            {
                return _phrase;
            }
            set
            {
                _phrase = value;
                GenerateKey(_phrase);
            }
        }

        /// <summary>
        /// Null or empty input returns an empty string without encrypting. With toBase64 the cipher
        /// bytes are Base64-encoded; otherwise they are read back as UTF-8 text.
        /// </summary>
        public string Encrypt(string value, bool toBase64)
        {
            if (!string.IsNullOrEmpty(value))
            {
                byte[] buffer = Encoding.UTF8.GetBytes(value);

                if (toBase64)
                {
                    return Convert.ToBase64String(Transform(buffer, TransformType.ENCRYPT));
                }
                else
                {
                    return Encoding.UTF8.GetString(Transform(buffer, TransformType.ENCRYPT));
                }
            }
            else
            {
                return "";
            }
        }

        public string Decrypt(string value, bool fromBase64)
        {
            if (!string.IsNullOrEmpty(value))
            {
                // A malformed Base64 string makes Convert.FromBase64String throw, and that
                // exception is not caught here.
                byte[] buffer = fromBase64 == true ? Convert.FromBase64String(value) : Encoding.UTF8.GetBytes(value);

                return Encoding.UTF8.GetString(Transform(buffer, TransformType.DECRYPT));
            }
            else
            {
                return "";
            }
        }

        public void Encrypt(string inputFile, string outputFile)
        {
            // A path replaces the stored one only if the input exists, or only if the output does
            // not exist yet. Otherwise the path from an earlier call stays in effect, and if none
            // was ever stored, Transform does nothing.
            if (File.Exists(inputFile))
            {
                _inputFile = inputFile;
            }
            if (!File.Exists(outputFile))
            {
                _outputFile = outputFile;
            }

            Transform(null, TransformType.ENCRYPT);
        }

        public void Decrypt(string inputFile, string outputFile)
        {
            if (File.Exists(inputFile))
            {
                _inputFile = inputFile;
            }
            if (!File.Exists(outputFile))
            {
                _outputFile = outputFile;
            }

            Transform(null, TransformType.DECRYPT);
        }

        private void GenerateKey(string passPhrase)
        {
            // SHA-384 yields 48 bytes. Bytes 0 to 23 become the 24-byte key (192 bits for
            // Rijndael) and bytes 24 to 39 the 16-byte IV for the 128-bit block; the last 8 bytes
            // are unused. ASCII encoding maps non-ASCII characters to '?', so phrases differing
            // only in such characters give the same key.
            _key = new byte[24];
            _IV = new byte[16];

            byte[] passPhraseBuffer = System.Text.Encoding.ASCII.GetBytes(passPhrase);

            SHA384Managed hash = new SHA384Managed();
            hash.ComputeHash(passPhraseBuffer);
            byte[] buffer = hash.Hash;

            for (int i = 0; i < 24; i++)
                _key[i] = buffer[i];
            for (int i = 24; i < 40; i++)
                _IV[i - 24] = buffer[i];
        }

        /// <summary>
        /// Returns the transformed bytes when input holds data. Returns null after the file branch,
        /// or when there is neither data nor a stored pair of paths.
        /// </summary>
        private byte[] Transform(byte[] input, TransformType transformType)
        {
            CryptoStream cryptoStream = null;
            RijndaelManaged aesCryptoProvider = null;
            ICryptoTransform cryptoTransform = null;
            FileStream inputFileStream = null;
            FileStream outputFileStream = null;
            MemoryStream memoryStream = null;

            try
            {
                aesCryptoProvider = new RijndaelManaged();
                aesCryptoProvider.Key = _key;
                aesCryptoProvider.IV = _IV;
                if (transformType == TransformType.ENCRYPT)
                {
                    cryptoTransform = aesCryptoProvider.CreateEncryptor();
                }
                else
                {
                    cryptoTransform = aesCryptoProvider.CreateDecryptor();
                }

                // Daten sind uebergeben worden
                if (input != null && input.Length != 0)
                {
                    memoryStream = new MemoryStream();
                    cryptoStream = new CryptoStream(memoryStream, cryptoTransform, CryptoStreamMode.Write);
                    cryptoStream.Write(input, 0, input.Length);
                    // FlushFinalBlock writes the last, padded block; without it the final partial
                    // block would be missing from memoryStream.
                    cryptoStream.FlushFinalBlock();
                    return memoryStream.ToArray();
                } // Eingabe-/AusgabeFile
                else if (_inputFile.Length > 0 && _outputFile.Length > 0)
                {
                    inputFileStream = new FileStream(_inputFile, FileMode.Open, FileAccess.Read);
                    outputFileStream = new FileStream(_outputFile, FileMode.OpenOrCreate, FileAccess.Write);
                    cryptoStream = new CryptoStream(outputFileStream, cryptoTransform, CryptoStreamMode.Write);

                    int bufferSize = 1024 * 4; // 4 KB Buffer: 4096
                    byte[] buffer = new byte[bufferSize];
                    int read;

                    // Reads 4096-byte chunks; the last pass writes zero bytes after Read returns
                    // 0, and FlushFinalBlock then adds the padding.
                    do
                    {
                        read = inputFileStream.Read(buffer, 0, bufferSize);
                        cryptoStream.Write(buffer, 0, read);
                    } while (read != 0);

                    cryptoStream.FlushFinalBlock();
                }
                return null;
            }
            catch (CryptographicException)
            {
                // Any cryptographic failure, on encrypt as well as decrypt, is replaced by a new
                // exception with a fixed message, and the original is not attached as inner
                // exception.
                throw new CryptographicException("Daten können nicht entschlüsselt werden (ungültiges Passwort)");
            }
            finally
            {
                // Releases the provider, transform and streams in turn, ignoring any exception
                // during cleanup so it cannot replace the result or the exception from the try
                // block.
                try
                {
                    if (aesCryptoProvider != null) aesCryptoProvider.Clear();
                    if (cryptoTransform != null) cryptoTransform.Dispose();
                    if (cryptoStream != null) cryptoStream.Close();
                    if (memoryStream != null) memoryStream.Close();
                    if (outputFileStream != null) outputFileStream.Close();
                    if (inputFileStream != null) inputFileStream.Close();
                }
                catch
                {
                }
            }
        }

        private enum TransformType
        {
            ENCRYPT = 0,
            DECRYPT = 1,
        }
    }
}

/*
 * Streams data through AES using a key from CryptorHelper.GetAesManaged. Before encryption a
 * plaintext marker is appended, and decryption requires that marker at the end of the output as
 * proof the key was right. The four instance methods copy input in BUFFER_SIZE chunks into a
 * CryptoStream that writes to the output stream. They report failure through a false return and
 * the out exception rather than throwing, and release the AES object in finally. The static
 * factories return an IdentifierCryptoStream that does the marker work at its own final flush.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace talrevik.business.datenexport.crypt
{
    public class Cryptor
    {
        public const int BUFFER_SIZE = 8192;
        public const string CRYPT_IDENTIFIER_OLD = "Encrypted by Jaldelia";
        /// <summary>
        /// Encryption writes the UTF-8 bytes of this text after the payload; decryption looks for
        /// them at the very end of the plaintext and cuts them off.
        /// </summary>
        public const string CRYPT_IDENTIFIER = "encrypted by selvolio";

        /// <summary>
        /// Returns true only if the decrypted output ends with either marker. outputStream must
        /// allow seeking, reading and SetLength, because the marker is checked and removed there. A
        /// CryptographicException, such as a padding failure, is reported as BadPasswordException,
        /// and so is a clean run without the marker.
        /// </summary>
        public bool Decrypt(Stream inputStream, Stream outputStream, string key, out Exception exception)
        {
            bool result = false;
            AesManaged lockAES = null;
            exception = null;

            // A null or empty key becomes one space, which GetAesManaged pads to 32 characters, so
            // data encrypted with an empty key decrypts with an empty key.
            if (string.IsNullOrEmpty(key))
            {
                key = " ";
            }

            try
            {
                lockAES = CryptorHelper.GetAesManaged(key);

                // Disposing this CryptoStream at the end of the block also closes outputStream.
                using (CryptoStream cryptoStream = new CryptoStream(outputStream, lockAES.CreateDecryptor(), CryptoStreamMode.Write))
                {
                    byte[] buffer = new byte[BUFFER_SIZE];
                    int lastRead = 0;

                    do
                    {
                        lastRead = inputStream.Read(buffer, 0, buffer.Length);
                        cryptoStream.Write(buffer, 0, lastRead);
                    }
                    while (lastRead > 0);

                    cryptoStream.Flush();
                    cryptoStream.FlushFinalBlock();

                    // A failed first check moves Position but truncates nothing, so the check for
                    // the older marker seeks afresh.
                    if (!MatchIdentifier(outputStream, CRYPT_IDENTIFIER) && !MatchIdentifier(outputStream, CRYPT_IDENTIFIER_OLD))
                        throw new BadPasswordException();

                }

                result = true;
            }
            catch (CryptographicException)
            {
                // The BadPasswordException thrown above is not a CryptographicException, so it
                // lands in the general catch; either way the caller gets the same type.
                exception = new BadPasswordException();
            }
            catch (Exception ex)
            {
                exception = ex;
            }
            finally
            {
                if (lockAES != null)
                {
                    lockAES.Clear();
                }
            }

            return result;
        }

        /// <summary>
        /// Same steps as Decrypt, but the CryptoStream is never disposed, so outputStream is still
        /// open on return.
        /// </summary>
        public bool DecryptUnclosedStream(Stream inputStream, Stream outputStream, string key, out Exception exception)
        {
            bool result = false;
            AesManaged lockAES = null;
            exception = null;

            if (string.IsNullOrEmpty(key))
            {
                key = " ";
            }

            try
            {
                lockAES = CryptorHelper.GetAesManaged(key);

                var cryptoStream = new CryptoStream(outputStream, lockAES.CreateDecryptor(), CryptoStreamMode.Write);
                byte[] buffer = new byte[BUFFER_SIZE];
                int lastRead = 0;

                do
                {
                    lastRead = inputStream.Read(buffer, 0, buffer.Length);
                    cryptoStream.Write(buffer, 0, lastRead);
                }
                while (lastRead > 0);

                cryptoStream.Flush();
                cryptoStream.FlushFinalBlock();

                if (MatchIdentifier(outputStream, CRYPT_IDENTIFIER) || MatchIdentifier(outputStream, CRYPT_IDENTIFIER_OLD))
                    result = true;
                else
                    throw new BadPasswordException();

            }
            catch (CryptographicException)
            {
                exception = new BadPasswordException();
            }
            catch (Exception ex)
            {
                exception = ex;
            }
            finally
            {
                if (lockAES != null)
                {
                    lockAES.Clear();
                }
            }

            return result;
        }

        /// <summary>
        /// Unlike decryption, every failure is passed out unchanged, with no mapping to
        /// BadPasswordException.
        /// </summary>
        public bool Encrypt(Stream inputStream, Stream outputStream, string key, out Exception exception)
        {
            bool result = false;
            AesManaged lockAES = null;
            exception = null;

            if (string.IsNullOrEmpty(key))
            {
                key = " ";
            }

            try
            {
                lockAES = CryptorHelper.GetAesManaged(key);

                using (CryptoStream cryptoStream = new CryptoStream(outputStream, lockAES.CreateEncryptor(), CryptoStreamMode.Write))
                {
                    byte[] buffer = new byte[BUFFER_SIZE];
                    int lastRead = 0;

                    do
                    {
                        lastRead = inputStream.Read(buffer, 0, buffer.Length);
                        cryptoStream.Write(buffer, 0, lastRead);
                    }
                    while (lastRead > 0);

                    // The marker is encrypted as part of the plaintext, after the payload. Even
                    // empty input therefore yields cipher blocks holding just the marker.
                    buffer = Encoding.UTF8.GetBytes(CRYPT_IDENTIFIER);
                    cryptoStream.Write(buffer, 0, buffer.Length);
                    cryptoStream.Flush();
                    cryptoStream.FlushFinalBlock();
                }

                result = true;

            }
            catch (Exception ex)
            {
                exception = ex;
            }
            finally
            {
                if (lockAES != null)
                {
                    lockAES.Clear();
                }
            }

            return result;
        }

        public bool EncryptUnclosedStream(Stream inputStream, Stream outputStream, string key, out Exception exception)
        {
            bool result = false;
            AesManaged lockAES = null;
            exception = null;

            if (string.IsNullOrEmpty(key))
            {
                key = " ";
            }

            try
            {
                lockAES = CryptorHelper.GetAesManaged(key);

                var cryptoStream = new CryptoStream(outputStream, lockAES.CreateEncryptor(), CryptoStreamMode.Write);
                byte[] buffer = new byte[BUFFER_SIZE];
                int lastRead = 0;

                do
                {
                    lastRead = inputStream.Read(buffer, 0, buffer.Length);
                    cryptoStream.Write(buffer, 0, lastRead);
                }
                while (lastRead > 0);

                buffer = Encoding.UTF8.GetBytes(CRYPT_IDENTIFIER);
                cryptoStream.Write(buffer, 0, buffer.Length);
                cryptoStream.Flush();
                cryptoStream.FlushFinalBlock();

                result = true;

            }
            catch (Exception ex)
            {
                exception = ex;
            }
            finally
            {
                if (lockAES != null)
                {
                    lockAES.Clear();
                }
            }

            return result;
        }

        /// <summary>
        /// The caller writes plaintext into the returned stream. The marker and final block are
        /// written when it calls FlushFinalBlock or disposes the stream. Errors here throw instead
        /// of being returned.
        /// </summary>
        public static IdentifierCryptoStream GetEncryptionStream(Stream outputStream, string key)
        {
            if (string.IsNullOrEmpty(key))
            {
                key = " ";
            }

            var lockAES = CryptorHelper.GetAesManaged(key);
            var encryptionStream = new IdentifierCryptoStream(outputStream, lockAES.CreateEncryptor(), CryptoStreamMode.Write, true);
            lockAES.Clear();
            return encryptionStream;
        }

        /// <summary>
        /// Ciphertext written to the returned stream becomes plaintext in outputStream. That stream
        /// must be seekable, because the final flush checks and strips the marker there or throws
        /// BadPasswordException.
        /// </summary>
        public static IdentifierCryptoStream GetDecryptionStream(Stream outputStream, string key)
        {
            if (string.IsNullOrEmpty(key))
            {
                key = " ";
            }

            var lockAES = CryptorHelper.GetAesManaged(key);
            var encryptionStream = new IdentifierCryptoStream(outputStream, lockAES.CreateDecryptor(), CryptoStreamMode.Write, false);
            lockAES.Clear();
            return encryptionStream;
        }

        /// <summary>
        /// Reads as many trailing bytes as identifier encodes to in UTF-8, and on a match shortens
        /// the stream by that count. The stream must seek, read, support SetLength and be at least
        /// that long.
        /// </summary>
        internal static bool MatchIdentifier(Stream stream, string identifier)
        {
            var buffer = new byte[BUFFER_SIZE];
            var identifierBytesCount = GetUTF8BytesCount(identifier);
            stream.Position = stream.Length - identifierBytesCount;
            stream.Read(buffer, 0, identifierBytesCount);
            var result = MatchIdentifier(buffer, identifier);
            if (result)
                stream.SetLength(stream.Length - identifierBytesCount);
            return result;

        }

        /// <summary>
        /// Decodes the first identifierBytesCount bytes as UTF-8 and compares them ordinally, so
        /// the characters must match exactly.
        /// </summary>
        internal static bool MatchIdentifier(byte[] buffer, string identifier)
        {
            var identifierBytesCount = GetUTF8BytesCount(identifier);
            return Encoding.UTF8.GetString(buffer, 0, identifierBytesCount).Equals(identifier, StringComparison.Ordinal);
        }

        private static int GetUTF8BytesCount(string value)
        {
            return Encoding.UTF8.GetByteCount(value);
        }

        public class BadPasswordException : Exception
        {
            public BadPasswordException()
                : base("Bad password.")
            {

            }
        }

    }
}

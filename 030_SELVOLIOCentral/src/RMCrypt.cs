/*
 * Static helpers that encrypt and decrypt files and streams with Cryptor, each first turning the
 * password string into a key through PasswordHelper.GetNewKey.
 */
using talrevik.business.datenexport.crypt;
using System;
using System.IO;

namespace SELVOLIO.Central
{
    public class RMCrypt
    {
        /// <summary>
        /// Any failure, including a missing input file, is rethrown wrapped with the original as
        /// inner exception; otherwise returns true. File.Create creates or truncates the output
        /// before decrypting, so it exists even after a failure.
        /// </summary>
        public static bool DecryptFile(string encryptedFile, string decryptedFile, string pw)
        {
            Exception exception = null;
            Cryptor crypt = null;
            bool result = false;
            try
            {
                if (!File.Exists(encryptedFile)) throw new FileNotFoundException("File not found: " + encryptedFile); // not localized - internal logging
                using (var inputStream = File.OpenRead(encryptedFile))
                using (var outputStream = File.Create(decryptedFile))
                {
                    crypt = new Cryptor();
                    result = crypt.DecryptUnclosedStream(inputStream, outputStream, PasswordHelper.GetNewKey(pw), out exception);
                    if (!result && exception != null) throw exception;
                }
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("Error decrypting file: {0}. Details are in inner exception.", ex.Message), ex); // not localized - internal logging
            }
            return true;
        }

        /// <summary>
        /// Reads from the input's current position, since unlike Encrypt it does not rewind.
        /// </summary>
        public static bool Decrypt(Stream inputStream, Stream outputStream, string pw, out Exception exception)
        {
            Cryptor crypt = new Cryptor();
            string pwKey = PasswordHelper.GetNewKey(pw);
            return crypt.DecryptUnclosedStream(inputStream, outputStream, pwKey, out exception);
        }

        public static bool Encrypt(Stream inputStream, Stream outputStream, string pw, out Exception exception)
        {
            Cryptor crypt = new Cryptor();
            string pwKey = PasswordHelper.GetNewKey(pw);
            // Rewinds so the whole input is encrypted even after earlier reads; this needs a
            // seekable stream.
            if(inputStream != null) inputStream.Position = 0;
            return crypt.EncryptUnclosedStream(inputStream, outputStream, pwKey, out exception);
        }
    }
}

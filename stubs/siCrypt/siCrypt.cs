// Stand-in for the siCrypt library (not served by any registry), written from its callers in 010:
// AES file encryption with a key derived from a pass phrase (PBKDF2, salt and IV stored in front of the data).
using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace siCrypt
{
    public class siCrypt
    {
        private const int SaltSize = 16;

        public bool FileEncryptAESCryptRFC3565(string inputFile, string outputFile, string key)
        {
            try
            {
                byte[] salt = new byte[SaltSize];
                using (var rng = RandomNumberGenerator.Create()) rng.GetBytes(salt);
                using (var aes = CreateAes(key, salt))
                {
                    aes.GenerateIV();
                    using (var output = File.Create(outputFile))
                    {
                        output.Write(salt, 0, salt.Length);
                        output.Write(aes.IV, 0, aes.IV.Length);
                        using (var cs = new CryptoStream(output, aes.CreateEncryptor(), CryptoStreamMode.Write))
                        using (var input = File.OpenRead(inputFile))
                            input.CopyTo(cs);
                    }
                }
                return true;
            }
            catch (Exception) { return false; }
        }

        public bool FileDecryptAESCryptRFC3565(string inputFile, string outputFile, string key)
        {
            try
            {
                using (var input = File.OpenRead(inputFile))
                {
                    byte[] salt = ReadBlock(input, SaltSize);
                    using (var aes = CreateAes(key, salt))
                    {
                        aes.IV = ReadBlock(input, aes.BlockSize / 8);
                        using (var cs = new CryptoStream(input, aes.CreateDecryptor(), CryptoStreamMode.Read))
                        using (var output = File.Create(outputFile))
                            cs.CopyTo(output);
                    }
                }
                return true;
            }
            catch (Exception)
            {
                if (File.Exists(outputFile)) File.Delete(outputFile);
                return false;
            }
        }

        private static Aes CreateAes(string key, byte[] salt)
        {
            var aes = Aes.Create();
            using (var kdf = new Rfc2898DeriveBytes(key ?? "", salt, 10000)) aes.Key = kdf.GetBytes(32);
            return aes;
        }

        private static byte[] ReadBlock(Stream s, int n)
        {
            byte[] b = new byte[n];
            if (s.Read(b, 0, n) != n) throw new CryptographicException("file too short");
            return b;
        }
    }

    /// <summary>The text encoding the caller converts its strings with.</summary>
    public class encodingType
    {
        private readonly Encoding _encoding;
        private encodingType(Encoding encoding) { _encoding = encoding; }
        public static readonly encodingType UTF8 = new encodingType(Encoding.UTF8);
        public static readonly encodingType ASCII = new encodingType(Encoding.ASCII);
        public byte[] GetBytes(string s) { return _encoding.GetBytes(s); }
        public string GetString(byte[] b) { return _encoding.GetString(b); }
    }

    public static class Constants
    {
        /// <summary>Marker of an escaped decimal character code ("%" + marker + code).</summary>
        public const string SICRYPT_DEC_VAL = "#";
    }

    public static class StrExtension
    {
        /// <summary>Hex pairs separated by "-", the form GetBytesFromString reads back.</summary>
        public static string GetStringFromBytes(byte[] bytes) { return BitConverter.ToString(bytes); }
    }
}

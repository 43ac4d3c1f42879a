using System;
using System.IO;
using System.Security.Cryptography;
using System.Xml.Serialization;

namespace talrevik.business.datenexport.crypt
{
    /// <summary>
    /// Provides functions to encrypt or decrypt xml-files.
    /// </summary>
    public class CryptorXmlSerializerExtension
    {
        /// <summary>
        /// Encrypts and serializes given object. 
        /// </summary>
        /// <param name="t">Object to serialize</param>
        /// <param name="filename">Path to save</param>
        /// <param name="key">Encryption key</param>
        public static void EncryptAndSerialize<T>(T t, string filename, string key)
        {
            var lockAES = CryptorHelper.GetAesManaged(key);
            using (var fileStream = File.Open(filename, FileMode.Create))
            using (var cryptoStream = new CryptoStream(fileStream, lockAES.CreateEncryptor(), CryptoStreamMode.Write))
            {
                var xs = new XmlSerializer(t.GetType());
                xs.Serialize(cryptoStream, t);
            }
        }

        /// <summary>
        /// decrypts and deserializes given xml file
        /// </summary>
        /// <param name="filename">the path of a serialized xml file</param>
        /// <param name="key">the encryption key</param>
        public static T DecryptAndDeserialize<T>(string filename, string key)
        {
            var lockAES = CryptorHelper.GetAesManaged(key);
            using (var fileStream = File.Open(filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            using (var cryptoStream = new CryptoStream(fileStream, lockAES.CreateDecryptor(), CryptoStreamMode.Read))
            {
                var xs = new XmlSerializer(typeof(T));
                return (T)xs.Deserialize(cryptoStream);
            }
        }
    }
}

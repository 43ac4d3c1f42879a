/*
 * Serializes values of T to JSON in files or streams, optionally encrypted with a Rijndael key
 * derived from a password, and reads them back. A contract resolver lets XML serialization
 * attributes control JSON names and exclusions. One settings object, built in the static
 * constructor, is shared by every call for the same T. Writes run SerializeToFile or
 * SerializeToStream, then SerializeInternal, then SerializeInternalCore, and encrypt through
 * SerializerStreamCryptor when a password is given. Reads go through DeserializeInternal, which
 * tries decryption first and falls back to plain JSON.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Serialization;
using System;
using System.IO;
using System.Reflection;
using System.Security.Cryptography;
using System.Text;
using System.Xml.Serialization;

namespace SELVOLIO.SA.Core
{
    public class SerializerHelper_Json<T>
    {
        /// <summary>
        /// Lets classes annotated for XmlSerializer serialize to matching JSON: members with
        /// XmlIgnore or NonSerialized are dropped, and an XmlElement with a non-empty ElementName
        /// renames the property.
        /// </summary>
        public class SimpleXmlSerializableInterfaceContractResolver : DefaultContractResolver
        {
            protected override JsonProperty CreateProperty(MemberInfo member, MemberSerialization memberSerialization)
            {
                var prop = base.CreateProperty(member, memberSerialization);

                ConfigureProperty(member, prop);

                return prop;
            }

            private void ConfigureProperty(MemberInfo member, JsonProperty property)
            {

                string newJsonPropertyName = "";

                // The ignore check runs first, so a member with both XmlIgnore and XmlElement is
                // skipped and never renamed.
                if (IsIgnored(member, property))
                {
                    // Both ShouldSerialize and Ignored are set, so the member is neither written
                    // nor read.
                    property.ShouldSerialize = i => false;
                    property.Ignored = true;
                }
                else if (IsRenamed(member, property, out newJsonPropertyName))
                {
                    property.PropertyName = newJsonPropertyName;
                }
            }

            private bool IsIgnored(MemberInfo member, JsonProperty property)
            {
                bool result = false;

                result = (Attribute.IsDefined(member, typeof(XmlIgnoreAttribute), true) || Attribute.IsDefined(member, typeof(NonSerializedAttribute), true));

                return result;
            }

            private bool IsRenamed(MemberInfo member, JsonProperty property, out string newJsonPropertyName)
            {
                bool result = false;
                XmlElementAttribute att = null;
                newJsonPropertyName = "";

                // An XmlElement without an ElementName leaves the default property name in place.
                if (Attribute.IsDefined(member, typeof(XmlElementAttribute), true))
                {
                    att = Attribute.GetCustomAttribute(member, typeof(XmlElementAttribute)) as XmlElementAttribute;
                    newJsonPropertyName = att?.ElementName ?? "";
                    result = !string.IsNullOrEmpty(newJsonPropertyName);
                }

                return result;
            }
        }

        private class SerializerStreamCryptor
        {
            public enum SerializerStreamCryptorTransformType
            {
                ENCRYPT = 0,
                DECRYPT = 1
            }

            public static bool Encrypt(Stream inputStream, Stream outputStream, string password, out Exception exception)
            {
                return SerializerStreamCryptor.Transform(inputStream, outputStream,
                    SerializerStreamCryptor.SerializerStreamCryptorTransformType.ENCRYPT, password, out exception);
            }

            public static bool Decrypt(Stream inputStream, Stream outputStream, string password, out Exception exception)
            {
                return SerializerStreamCryptor.Transform(inputStream, outputStream,
                    SerializerStreamCryptor.SerializerStreamCryptorTransformType.DECRYPT, password, out exception);
            }

            /// <summary>
            /// Hashes the ASCII bytes of password with SHA-384 into 48 bytes. Bytes 0–31 become the
            /// 256-bit key and bytes 32–47 the 128-bit IV, so the same password always gives the
            /// same key and IV.
            /// </summary>
            private static void GenerateKey(string password, out byte[] key, out byte[] iv)
            {
                int key_LENGTH = 32; //256bit key
                int iv_LENGTH = 16;  //128bit iv

                key = new byte[key_LENGTH];
                iv = new byte[iv_LENGTH];

                byte[] keyBytes = Encoding.ASCII.GetBytes(password);
                SHA384Managed sha = new SHA384Managed();
                sha.ComputeHash(keyBytes);
                byte[] hashBytes = sha.Hash;
                //384bit key can be split 256 and 128 bits for AES encrypti
                //on
                for (int h = 0; h < key_LENGTH; h++) { key[h] = hashBytes[h]; }
                for (int h = key_LENGTH; h < key_LENGTH + iv_LENGTH; h++) { iv[h - key_LENGTH] = hashBytes[h]; }
            }

            /// <summary>
            /// Pipes inputStream, from its current position, through a CryptoStream into
            /// outputStream in 4096-byte chunks until Read returns 0. Only CryptographicException
            /// is caught; it becomes a new exception with a fixed message and a false result, and
            /// other exceptions propagate. cs is not disposed, so outputStream stays open for the
            /// caller.
            /// </summary>
            private static bool Transform(Stream inputStream, Stream outputStream, SerializerStreamCryptorTransformType transformType, string password, out Exception exception)
            {
                bool retVal = false;

                CryptoStream cs;
                ICryptoTransform ict = null;

                byte[] buffer = new byte[4096];
                byte[] iv = null;
                byte[] key = null;

                exception = null;
                
                try
                {
                    SerializerStreamCryptor.GenerateKey(password, out key, out iv);

                    int read;
                    using (RijndaelManaged rMng = new RijndaelManaged())
                    {
                        rMng.Key = key;
                        rMng.IV = iv;

                        ict = transformType == SerializerStreamCryptorTransformType.ENCRYPT
                              ? rMng.CreateEncryptor()
                              : rMng.CreateDecryptor();

                        cs = new CryptoStream(outputStream, ict, CryptoStreamMode.Write);

                        do
                        {
                            read = inputStream.Read(buffer, 0, 4096);
                            cs.Write(buffer, 0, read);
                        } while (read != 0);

                        // FlushFinalBlock writes the padded last block when encrypting and checks
                        // the padding when decrypting, which is where a wrong password usually
                        // shows up as a CryptographicException.
                        cs.FlushFinalBlock();
                        retVal = true;
                    } 
                }
                catch (CryptographicException)
                {
                    exception = new CryptographicException("Decryption failed (invalid password)!");
                }
                
                return retVal;
            }
        }

        /// <summary>
        /// Set once per closed type T in the static constructor and read by every serialize and
        /// deserialize call.
        /// </summary>
        private static JsonSerializerSettings _serializerSettings = null;
        private static JsonSerializer _serializer = null;

        /// <summary>
        /// Builds settings with indented output, null members omitted and reference loops skipped,
        /// and with metadata properties such as $type given no special handling when reading.
        /// </summary>
        static SerializerHelper_Json()
        {
            SerializerHelper_Json<T>._serializerSettings = null;
            SerializerHelper_Json<T>._serializer = null;

            SerializerHelper_Json<T>._serializerSettings = new JsonSerializerSettings()
            {
                ContractResolver = new SimpleXmlSerializableInterfaceContractResolver()
                {
                    IgnoreSerializableInterface = false,
                    IgnoreShouldSerializeMembers = false,
                    IgnoreSerializableAttribute = false,
                },
                Formatting = Formatting.Indented,
                MetadataPropertyHandling = MetadataPropertyHandling.Ignore,
                NullValueHandling = NullValueHandling.Ignore,
                ReferenceLoopHandling = ReferenceLoopHandling.Ignore
            };

            SerializerHelper_Json<T>._serializer = JsonSerializer.Create(SerializerHelper_Json<T>._serializerSettings);

        }

        #region  SERIALIZE - DESERIALIZE STRING

        /// <summary>
        /// Obsolete with error set to true, so any call to this member, or to the others marked the
        /// same way, fails to compile.
        /// </summary>
        [Obsolete("ALT", true)]
        public static void SerializeToFile(T data, string file)
        {
            string json = SerializeToString(data);

            File.WriteAllText(file, json);

        }

        [Obsolete("ALT", true)]
        public static T DeserializeFromFile(string file)
        {
            T retVal = default(T);

            if (File.Exists(file))
            {
                string json = File.ReadAllText(file);

                retVal = DeserializeFromString(json);
            }

            return retVal;
        }

        [Obsolete("ALT", true)]
        public static string SerializeToString(T data)
        {
            // Null data gives "", and an empty string deserializes to default(T).
            return data != null
                    ? JsonConvert.SerializeObject(data, SerializerHelper_Json<T>._serializerSettings)
                    : "";
        }

        [Obsolete("ALT", true)]
        public static T DeserializeFromString(string value)
        {
            return string.IsNullOrEmpty(value)
                   ? default(T)
                   : JsonConvert.DeserializeObject<T>(value, SerializerHelper_Json<T>._serializerSettings);
        }

        #endregion

        #region  SERIALIZE - DESERIALIZE STREAM & COMPRESS & ECRYPT


        [Obsolete("ALT", true)]
        public static void Serialize(T data, string file, string password)
        {
            if (string.IsNullOrEmpty(file))
                throw new ArgumentNullException("file");

            var direPath = Path.GetDirectoryName(file);
            if (!Directory.Exists(direPath))
                Directory.CreateDirectory(direPath);

            using (FileStream fs = new FileStream(file, FileMode.Create, FileAccess.Write, FileShare.None, 0x4000, FileOptions.None))
            {
                SerializeInternal(data, fs, password);
            }

        }

        [Obsolete("ALT", true)]
        public static T Deserialize(string file, string password)
        {
            T retVal = default(T);

            if (File.Exists(file))
            {
                using (FileStream fs = File.OpenRead(file))
                {
                    retVal = DeserializeInternal(fs, password, retVal);
                }
            }

            return retVal;
        }

        /// <summary>
        /// Creates the target's directory when it is missing, then creates or truncates the file
        /// with no sharing; a null or empty file name throws ArgumentNullException.
        /// </summary>
        public static void SerializeToFile(T data, string file, string password)
        {
            if (string.IsNullOrEmpty(file))
                throw new ArgumentNullException("file");

            var direPath = Path.GetDirectoryName(file);
            if (!Directory.Exists(direPath))
                Directory.CreateDirectory(direPath);

            using (FileStream fs = new FileStream(file, FileMode.Create, FileAccess.Write, FileShare.None, 0x4000, FileOptions.None))
            {
                SerializeInternal(data, fs, password);
            }
        }

        public static void SerializeToStream(T data, Stream targetStream, string password)
        {
            SerializeInternal(data, targetStream, password);
        }

        /// <summary>
        /// Returns defaultValue when the file does not exist, and DeserializeInternal also returns
        /// it for an empty stream.
        /// </summary>
        public static T DeserializeFromFile(string file, string password, T defaultValue)
        {
            T retVal = defaultValue;

            if (File.Exists(file))
            {
                using (FileStream fs = File.OpenRead(file))
                {
                    retVal = DeserializeInternal(fs, password, defaultValue);
                }
            }

            return retVal;
        }

        public static T DeserializeFromStream(Stream sourceStream, string password, T defaultValue)
        {
            return DeserializeInternal(sourceStream, password, defaultValue);
        }

        /// <summary>
        /// Needs a seekable stream, since it reads Length and Position. With a password, it
        /// decrypts into a buffer and parses that buffer. If no password is given or decryption
        /// reports failure, it rewinds to the saved position and parses the source as plain JSON.
        /// If that parse throws, the decryption exception is rethrown when there was one, otherwise
        /// the parse exception. A null or empty stream returns defaultValue.
        /// </summary>
        private static T DeserializeInternal(Stream sourceStream, string password, T defaultValue)
        {
            T retVal = defaultValue;
            Exception ex = null;

            // The temp name is computed on every call, but the file is only created when bByFile
            // is true.
            string fileTEMP = Util.GetTempFileName(Util.GetTempDirectory("", false));
            // Sources up to 512,000,000 bytes decrypt into a MemoryStream sized to the source
            // length; larger ones go to the temp file, which the finally block deletes.
            int MAX_MemoryStream_SIZE = 512000000;
            long position = 0;
            bool bByFile = false;

            if (sourceStream != null && sourceStream.Length > 0)
            {
                position = sourceStream.Position;

                try
                {
                    bByFile = (sourceStream.Length > MAX_MemoryStream_SIZE);
                    using (Stream memoryStream = !bByFile
                                                 ? (Stream)new MemoryStream((int)sourceStream.Length)
                                                 : (Stream)new FileStream(fileTEMP, FileMode.Create))
                    {
                        if (!string.IsNullOrEmpty(password)
                            && SerializerStreamCryptor.Decrypt(sourceStream, memoryStream, password, out ex))
                        {
                            memoryStream.Position = 0;
                            retVal = DeserializeInternalCore(memoryStream);
                        }
                        else
                        {
                            try
                            {
                                // Decryption may have consumed part of the source, so the position
                                // saved on entry is restored before the source is read as plain
                                // JSON.
                                sourceStream.Position = position;
                                retVal = DeserializeInternalCore(sourceStream);
                            }
                            catch (Exception ex2)
                            {
                                throw ex ?? ex2;
                            }
                        }
                    } 
                }
                finally
                {
                    // Delete temp file...
                    if (bByFile && File.Exists(fileTEMP))
                    {
                        Util.DeleteFile(fileTEMP);
                    }
                }
            }
             
            return retVal;
        }

        /// <summary>
        /// Disposing the StreamReader also closes sourceStream, so the stream cannot be read again
        /// after this call.
        /// </summary>
        private static T DeserializeInternalCore(Stream sourceStream)
        {
            JsonSerializerSettings settings = SerializerHelper_Json<T>._serializerSettings;

            JsonSerializer sr = JsonSerializer.Create(settings);

            using (StreamReader reader = new StreamReader(sourceStream))
            {
                using (JsonTextReader jsonTextReader = new JsonTextReader(reader))
                {
                    return sr.Deserialize<T>(jsonTextReader);
                }
            }
        }

        /// <summary>
        /// With a password, the JSON goes to memory first and is then encrypted into targetStream;
        /// without one, it is written straight to targetStream. A null targetStream throws before
        /// anything is written.
        /// </summary>
        private static void SerializeInternal(T data, Stream targetStream, string password)
        {
            Exception ex;
            bool bMemory = !string.IsNullOrEmpty(password);

            if (targetStream == null)
                throw new ArgumentNullException("targetStream");

            if (bMemory)
            {
                using (MemoryStream memoryStream = new MemoryStream())
                {
                    SerializeInternalCore(data, memoryStream);

                    // Disposing the writer in SerializeInternalCore has closed memoryStream, but
                    // ToArray still returns its bytes, so a fresh readable stream is built from
                    // them for Encrypt.
                    using (MemoryStream plainStream = new MemoryStream(memoryStream.ToArray()))
                    {
                        if (!SerializerStreamCryptor.Encrypt(plainStream, targetStream, password, out ex))
                        {
                            throw ex;
                        }
                    }
                }
            }
            else
            {
                SerializeInternalCore(data, targetStream);
            }

            // Flush failures are swallowed, including when the unencrypted path has already closed
            // targetStream by disposing its writer.
            try
            {
                targetStream.Flush();
            }
            catch { }
        }

        /// <summary>
        /// Writes through StreamWriter's default UTF-8 encoding, and disposing the writer closes
        /// targetStream.
        /// </summary>
        private static void SerializeInternalCore(T data, Stream targetStream)
        {
            JsonSerializerSettings settings = SerializerHelper_Json<T>._serializerSettings;

            JsonSerializer js = JsonSerializer.Create(settings);

            using (StreamWriter sw = new StreamWriter(targetStream))
            {
                using (JsonTextWriter jsonWriter = new JsonTextWriter(sw))
                {
                    js.Serialize(jsonWriter, data);
                    jsonWriter.Flush();
                }
            }
        }

        #endregion

    }
}

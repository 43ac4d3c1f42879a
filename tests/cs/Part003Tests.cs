/*
 * Runs each data export encryption path as a round trip: text through CryptorHelper's Base64 pair,
 * files through Cryptor's stream pair and CryptorHelper's file pair, raw bytes through the
 * encryption and decryption streams, and a list through the XML serializer extension. Every key
 * comes from PasswordHelper.GetNewKey. The wrong-password cases expect
 * Cryptor.BadPasswordException, which the Base64 pair throws and Decrypt hands out through its out
 * parameter.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using talrevik.business.datenexport.crypt;
using Xunit;

namespace Tests.Cs
{
    public class Part003Tests
    {
        [Fact]
        public void TextRoundTripsAndWrongPasswordIsReported()
        {
            ICryptorHelper helper = new CryptorHelper();
            var key = PasswordHelper.GetNewKey("geheim123");
            var cipher = helper.EncryptToBase64("Akte 12/26", key);
            Assert.Equal("Akte 12/26", helper.DecryptFromBase64(cipher, key));
            // A wrong password throws rather than returning garbled text.
            Assert.Throws<Cryptor.BadPasswordException>(() => helper.DecryptFromBase64(cipher, PasswordHelper.GetNewKey("falsch123")));
        }

        [Fact]
        public void FileRoundTripsAndWrongPasswordFails()
        {
            var plain = Path.GetTempFileName();
            var cipher = Path.GetTempFileName();
            // GetTempFileName creates each file empty, and File.Create below truncates it again
            // before each write.
            var back = Path.GetTempFileName();
            File.WriteAllText(plain, "Mandant Müller, Az. 7/26");
            var key = PasswordHelper.GetNewKey("geheim123");
            var cryptor = new Cryptor();
            Exception ex;
            using (var i = File.OpenRead(plain)) using (var o = File.Create(cipher))
                Assert.True(cryptor.Encrypt(i, o, key, out ex));
            using (var i = File.OpenRead(cipher)) using (var o = File.Create(back))
                Assert.True(cryptor.Decrypt(i, o, key, out ex));
            Assert.Equal("Mandant Müller, Az. 7/26", File.ReadAllText(back));
            using (var i = File.OpenRead(cipher)) using (var o = File.Create(back))
                Assert.False(cryptor.Decrypt(i, o, PasswordHelper.GetNewKey("falsch123"), out ex));
            Assert.IsType<Cryptor.BadPasswordException>(ex);
            // CryptorHelper's file pair reads what it wrote.
            new CryptorHelper().EncryptToFile("Notiz", key, cipher);
            Assert.Equal("Notiz", new CryptorHelper().DecryptFromFile(cipher, key));
        }

        [Fact]
        public void IdentifierStreamWritesAndChecksMarkerWhenDisposed()
        {
            var key = PasswordHelper.GetNewKey("geheim123");
            var cipher = new MemoryStream();
            using (var s = Cryptor.GetEncryptionStream(cipher, key))
            {
                var bytes = Encoding.UTF8.GetBytes("Akte");
                s.Write(bytes, 0, bytes.Length);
            }
            var plain = new MemoryStream();
            Exception ex;
            // ToArray works even on a closed MemoryStream, so the cipher can be read whether or
            // not disposing the encryption stream closed it, and the copy starts at position 0.
            Assert.True(new Cryptor().DecryptUnclosedStream(new MemoryStream(cipher.ToArray()), plain, key, out ex));
            Assert.Equal("Akte", Encoding.UTF8.GetString(plain.ToArray()));

            // The decryption stream checks and strips the marker when it is disposed.
            plain = new MemoryStream();
            using (var s = Cryptor.GetDecryptionStream(plain, key))
                s.Write(cipher.ToArray(), 0, cipher.ToArray().Length);
            Assert.Equal("Akte", Encoding.UTF8.GetString(plain.ToArray()));
        }

        [Fact]
        public void XmlSavesAndLoadsEncrypted()
        {
            var file = Path.GetTempFileName();
            var key = PasswordHelper.GetNewKey("geheim123");
            CryptorXmlSerializerExtension.EncryptAndSerialize(new List<string> { "Akte", "Frist" }, file, key);
            // The file holds none of the element text, so the list was encrypted before it reached
            // the file.
            Assert.DoesNotContain("Akte", File.ReadAllText(file));
            Assert.Equal(new[] { "Akte", "Frist" }, CryptorXmlSerializerExtension.DecryptAndDeserialize<List<string>>(file, key));
        }

        [Fact]
        public void ShortPasswordIsRejectedAndEmptyTextRoundTrips()
        {
            // Four characters are refused while "geheim" with six is accepted below, so the
            // minimum length is five or six.
            Assert.Throws<ArgumentException>(() => PasswordHelper.GetNewKey("kurz"));
            Assert.Throws<ArgumentException>(() => PasswordHelper.GetNewKey(""));
            ICryptorHelper helper = new CryptorHelper();
            var key = PasswordHelper.GetNewKey("geheim");
            // Null text encrypts without error and decrypts to the empty string.
            Assert.Equal("", helper.DecryptFromBase64(helper.EncryptToBase64(null, key), key));
        }
    }
}

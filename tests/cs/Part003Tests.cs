using System;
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
            Assert.Throws<Cryptor.BadPasswordException>(() => helper.DecryptFromBase64(cipher, PasswordHelper.GetNewKey("falsch123")));
        }
    }
}

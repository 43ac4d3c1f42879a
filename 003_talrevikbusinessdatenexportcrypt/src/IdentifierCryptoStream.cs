/*
 * Cryptor's static factories return this CryptoStream so callers can stream data while the marker
 * logic runs at the final flush. In encrypt mode it appends CRYPT_IDENTIFIER before the last
 * block; in decrypt mode it checks for and strips either marker from the wrapped stream.
 */
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace talrevik.business.datenexport.crypt
{
    public class IdentifierCryptoStream : CryptoStream
    {
        protected bool _encrpyt;
        protected Stream _stream;

        internal IdentifierCryptoStream(Stream stream, ICryptoTransform transform, CryptoStreamMode mode, bool encrypt)
            : base(stream, transform, mode)
        {
            _encrpyt = encrypt;
            _stream = stream;
        }

        public virtual void FlushFinalBlock()
        {
            if (_encrpyt)
            {
                var bytes = Encoding.UTF8.GetBytes(Cryptor.CRYPT_IDENTIFIER);
                Write(bytes, 0, bytes.Length);
                Flush();
            }

            base.FlushFinalBlock();

            // In decrypt mode _stream must be seekable and writable. A missing marker throws from
            // here, and Dispose still runs the base disposal.
            if (!(_encrpyt || (Cryptor.MatchIdentifier(_stream, Cryptor.CRYPT_IDENTIFIER) || Cryptor.MatchIdentifier(_stream, Cryptor.CRYPT_IDENTIFIER_OLD))))
            {
                throw new Cryptor.BadPasswordException();
            }

        }

        // CryptoStream.FlushFinalBlock is not virtual, so the base Dispose would flush past the
        // marker; disposing therefore flushes through the method above.
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && !HasFlushedFinalBlock)
                    FlushFinalBlock();
            }
            finally
            {
                base.Dispose(disposing);
            }
        }
    }
}

/*
 * Enumerations for authentication types and for the outcome of reading a reply.
 */
namespace talrevik.central.net.Ftp
{
    public enum AuthType { Plain, APOP, LOGIN, CRAM_MD5 };
    public enum ReadReplyCode { Ok, TimeOut, LengthExceeded, UnKnownError }
}

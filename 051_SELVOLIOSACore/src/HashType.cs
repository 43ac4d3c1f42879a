namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// Hash algorithms of Util.CalculateHash / CalculateFileHash.
    /// </summary>
    public enum HashType
    {
        SHA256,
        SHA384,
        SHA512,
        MD5,
        RIPEMD160
    }
}

namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// Direction of a stream transform of SerializerHelper / SimpleStreamCryptor.
    /// </summary>
    public enum CryptorTransformType
    {
        ENCRYPT,
        DECRYPT
    }
}

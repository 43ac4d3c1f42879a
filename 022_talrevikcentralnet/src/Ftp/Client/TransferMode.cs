namespace talrevik.central.net.Ftp.Client
{
    using System.Text;

    /// <summary>
    /// Spezifiziert den Transfermodus.
    /// </summary>
    internal enum TransferMode
    {
        /// <summary>
        /// Spezifiziert den ASCII-Transfermode
        /// </summary>
        Ascii,

        /// <summary>
        /// Spezifiziert den Binary-Transfermode(eine statische Datei wird übertragen)
        /// </summary>
        Binary
    }

}

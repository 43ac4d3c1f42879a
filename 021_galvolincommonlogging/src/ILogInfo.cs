namespace galvolin.common.logging
{
    /// <summary>
    /// Konfiguration der Logging-Komponenten.
    /// </summary>
    public interface ILogInfo
    {
        /// <summary>
        /// Basisverzeichnis für die Logausgabe.
        /// </summary>
        /// <value>Das Verzeichnis.</value>
        string LogPath { get; }

        /// <summary>
        /// Basisverzeichnis für die Logausgabe im Serverfall.
        /// </summary>
        /// <value>Das Verzeichnis.</value>
        string LogPathCentral { get; }
    }
}

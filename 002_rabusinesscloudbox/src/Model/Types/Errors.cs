namespace ra.business.cloudbox.Model.Types
{
    /// <summary>
    ///     Aufzählung aller definierten Errors.
    /// </summary>
    public enum Errors
    {
        /// <summary>
        ///     Kein Fehler definiert (Fehler nicht dem System benannt)
        /// </summary>
        None = 0,
        /// <summary>
        ///     Es ist kein freies Mapping-Laufwerk verfügbar (enstpricht Win32-Error 0x25)
        /// </summary>
        Mapping_NoFreeDrive = 1,

        /// <summary>
        ///     Es befindet sich kein prozess "boxcryptor.exe" auf dem Rechner.
        /// </summary>
        Mapping_NoBoxCryptorRunning = 2,
    }
}

namespace talrevik.central.net.Ftp.Server
{
    using System.Net.Sockets;
    using talrevik.central.net.Ftp.Client;

    /// <summary>
    /// Deklariert das Prozedurformat zum Empfang von Client Authentifizierungs Ereignissen.
    /// </summary>
    public delegate void AuthUserEventHandler(object sender, AuthUser_EventArgs e);

    /// <summary>
    /// Deklariert das Prozedurformat zum Empfang von Directoryerkennungs Ereignissen.
    /// </summary>
    public delegate void FileSysEntryEventHandler(object sender, FileSysEntry_EventArgs e);
}

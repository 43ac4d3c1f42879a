namespace talrevik.central.net.Ftp.Server
{
    using System.Net.Sockets;

    /// <summary>
    /// Parameters of a client authentication event (AuthUserEventHandler); no FTP server here raises it.
    /// </summary>
    public class AuthUser_EventArgs
    {
    }

    /// <summary>
    /// Parameters of a directory entry event (FileSysEntryEventHandler); no FTP server here raises it.
    /// </summary>
    public class FileSysEntry_EventArgs
    {
    }
}

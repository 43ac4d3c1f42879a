namespace talrevik.central.net.Ftp.Server
{
    using System.Net.Sockets;
}

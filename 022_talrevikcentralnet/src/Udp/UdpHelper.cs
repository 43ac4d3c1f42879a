/*
 * Static helpers that turn strings into bytes with Encoding.Default and send or receive them as
 * single UDP datagrams. Both ends must use the same default encoding to get the same text back.
 */
using System;
using System.Text;
using System.Net;
using System.Net.Sockets;


namespace talrevik.central.net.Udp
{
    public static class UdpHelper
    {
        private static Encoding ENCODING_DEFAULT = Encoding.Default;

        /// <summary>
        /// Sends without an endpoint, so the client must already be connected to a remote host.
        /// </summary>
        public static void SendUdp(UdpClient client, string value)
        {
            Byte[] sendBytes = StringToBytes(value);
            client.Send(sendBytes, sendBytes.Length);
        }
        public static void SendUdpIPEndPoint(UdpClient client, string value, IPEndPoint ipEndPoint)
        {
            Byte[] sendBytes = StringToBytes(value);
            client.Send(sendBytes, sendBytes.Length, ipEndPoint);
        }
        public static void SendUdpBroadcast(UdpClient client, string value, int port)
        {
            Byte[] sendBytes = StringToBytes(value);
            client.Send(sendBytes, sendBytes.Length, new IPEndPoint(IPAddress.Broadcast, port));
        }
        /// <summary>
        /// Blocks until one datagram arrives, then replaces ipEndPoint with its sender.
        /// </summary>
        public static string ReceiveUdp(UdpClient client, ref IPEndPoint ipEndPoint)
        {
            Byte[] receiveBytes = client.Receive(ref ipEndPoint);
            return BytesToString(receiveBytes);
        }



        public static byte[] StringToBytes(string value)
        {
            return ENCODING_DEFAULT.GetBytes(value);
        }
        public static string BytesToString(byte[] value)
        {
            return ENCODING_DEFAULT.GetString(value);
        }
    }
}

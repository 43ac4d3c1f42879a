/*
 * Event arguments for MessageReceived, carrying the single UdpMessage delivered to a subscriber;
 * it can be read but is set only by the constructor.
 */
using System;

namespace talrevik.central.net.Udp
{
    public class UdpMessageReceivedEventArgs : EventArgs
    {
        #region "唯讀屬性"
        public UdpMessage UdpMessage
        {
            get;
            private set;
        }
        #endregion

        #region "公共方法"
        public UdpMessageReceivedEventArgs(UdpMessage udpMessage)
        {
            UdpMessage = udpMessage;
        }
        #endregion
    }
}

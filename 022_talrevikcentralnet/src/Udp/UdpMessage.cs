/*
 * Immutable pairing of a text with the remote endpoint it came from or goes to.
 */
using System.Net;
using System.Text;

namespace talrevik.central.net.Udp
{
    public class UdpMessage
    {
        #region "唯讀屬性"

        public string Message { get; private set; }
        public IPEndPoint ClientIP { get; private set; }

        #endregion


        #region "公用方法"

        public UdpMessage(string message, IPEndPoint ipEndPoint)
        {

            this.Message = message;
            this.ClientIP = ipEndPoint;

        }

        /// <summary>
        /// An endpoint, when present, comes first and is followed by a space; then come "Message =
        /// " and the text.
        /// </summary>
        public override string ToString()
        {
            StringBuilder sb = new StringBuilder();
            if (this.ClientIP!=null)
            {
                sb.Append(this.ClientIP.ToString());
                sb.Append(" ");
            }
            sb.Append("Message = ");
            sb.Append(this.Message);

            return sb.ToString();
        }

        #endregion
    }
}

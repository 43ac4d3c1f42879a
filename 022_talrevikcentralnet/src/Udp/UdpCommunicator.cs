/*
 * Shares one UDP socket per port among every instance made for that port. The first instance on a
 * port opens the UdpClient and starts one receive thread and one send thread; later instances only
 * join the port's instance list. Outgoing text waits in a per-port queue that the send thread
 * drains about every 10 ms. Each incoming datagram goes to every instance on the port, which
 * raises MessageReceived through its SynchronizeInvoke. Dispose leaves the list, and the last
 * instance to leave closes the socket and ends both threads.
 */
using System;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Collections;
using System.Collections.Generic;

using talrevik.central.Core;

namespace talrevik.central.net.Udp
{
    public class UdpCommunicator : IDisposable
    {
        #region "類別成員"

        /// <summary>
        /// Maps a port number to its shared UdpCommunicatorData; because it is static, the whole
        /// process has one entry per port.
        /// </summary>
        private static Hashtable _udpData;

        #endregion


        #region "私用物件實例"

        private SynchronizeInvoke _synchronizeInvoke;
        /// <summary>
        /// Shared per-port state; every instance on this port holds the same object, which also
        /// serves as the lock for its instance list.
        /// </summary>
        private UdpCommunicatorData _data;

        #endregion


        #region "公用屬性與事件宣告"

        public event EventHandler<UdpMessageReceivedEventArgs> MessageReceived;

        #endregion


        #region "公用方法"

        public UdpCommunicator(int port)
        {
            _synchronizeInvoke = new SynchronizeInvoke();

            if (_udpData == null)
            {
                _udpData= new Hashtable();
            }

            // If port 5000 is already open, a second instance gets the existing entry and reuses
            // its socket instead of binding the port again.
            UdpCommunicatorData data = _udpData[port] as UdpCommunicatorData;
            if (data==null)
            {
                data = new UdpCommunicatorData();
                data.SendMessageQueue = new Queue<UdpMessage>();
                data.Port = port;
                data.UdpClient = new UdpClient(port);
                data.UdpCommunicatorInstances = new List<UdpCommunicator>();
                _udpData.Add(port, data);
            }
            lock (data)
            {
                data.UdpCommunicatorInstances.Add(this);
            }
            _data = data;

            // Both start calls check for an existing thread, so only the first instance on a port
            // starts them.
            StartReceiveThread();
            StartSendThread();
        }

        ~UdpCommunicator()
        {
            Dispose(false);
        }

        /// <summary>
        /// Only enqueues the message; the per-port send thread transmits it on its next pass,
        /// roughly every 10 ms.
        /// </summary>
        public void SendMessage(string message, IPEndPoint ipEndPoint)
        {
            lock (_data.SendMessageQueue)
            {
                _data.SendMessageQueue.Enqueue(new UdpMessage(message, ipEndPoint));
            }
        }

        #endregion


        #region "私用方法"

        private void StartReceiveThread()
        {
            if (_data.ReceiveThread == null)
            {
                _data.ReceiveThread = new Thread(ReceiveThread);
                _data.ReceiveThread.IsBackground = true;
                _data.ReceiveThread.Name = "ReceiveThread Port:" + _data.Port.ToString();
                _data.ReceiveThread.Start();
            }
        }
        private void ReceiveThread()
        {
            UdpClient udpClient = _data.UdpClient;
            if (udpClient == null) return;

            while (true)
            {
                try
                {
                    // Polls Available instead of blocking in Receive, so the loop can notice an
                    // empty instance list and exit.
                    if (udpClient.Available > 0)
                    {
                        // Receive replaces this endpoint with the sender's address and port.
                        IPEndPoint ipEndPoint = new IPEndPoint(IPAddress.Any, _data.Port);
                        string message = UdpHelper.ReceiveUdp(udpClient, ref ipEndPoint);
                        // Holding the list lock keeps Dispose from removing an instance
                        // mid-iteration; each instance gets its own UdpMessage object.
                        lock (_data)
                        {
                            foreach(UdpCommunicator c in _data.UdpCommunicatorInstances)
                            {
                                c.OnMessageReceived(new UdpMessage(message, ipEndPoint));
                            }
                        }
                    }
                    Thread.Sleep(10);

                    // Ends the thread once every instance has disposed; the next instance on this
                    // port then creates a fresh entry with new threads.
                    if (_data.UdpCommunicatorInstances.Count == 0)
                    {
                        break;
                    }
                }
                catch (System.Net.Sockets.SocketException)
                {
                }
            }
        }

        private void StartSendThread()
        {
            if (_data.SendThread == null)
            {
                _data.SendThread = new Thread(SendThread);
                _data.SendThread.IsBackground = true;
                _data.SendThread.Name = "SendThread Port:" + _data.Port.ToString();
                _data.SendThread.Start();
            }
        }
        private void SendThread()
        {
            UdpClient udpClient = _data.UdpClient;
            if (udpClient == null) return;

            do {
                // Holds the queue lock for the whole drain, so SendMessage callers wait until
                // every queued datagram is sent.
                lock (_data.SendMessageQueue)
                {
                    while ( _data.SendMessageQueue.Count > 0)
                    {
                        UdpMessage msg = _data.SendMessageQueue.Dequeue();
                        UdpHelper.SendUdpIPEndPoint(udpClient, msg.Message, msg.ClientIP);
                    }
                }
                Thread.Sleep(10);
            } while (_data.UdpCommunicatorInstances.Count != 0);
        }

        /// <summary>
        /// After Dispose, _synchronizeInvoke is null, so messages that arrive for a disposed
        /// instance are dropped.
        /// </summary>
        protected virtual void OnMessageReceived(UdpMessage udpMessage)
        {
            if (_synchronizeInvoke != null)
            {
                // Passes the handler and its arguments (this instance, new event args) to
                // SynchronizeInvoke.BeginInvoke rather than calling the handler directly.
                _synchronizeInvoke.BeginInvoke(MessageReceived, new object[] { this, new UdpMessageReceivedEventArgs(udpMessage) });
            }
        }

        #endregion


        #region "IDisposable 成員"

        public void Dispose()
        {
            Dispose(true);
        }

        private void Dispose(bool disposing)
        {
            if (disposing)
            {
                lock (_data)
                {
                    _data.UdpCommunicatorInstances.Remove(this);
                }
                // The last instance out removes the port entry and closes the socket; both threads
                // then see the empty list and stop.
                if (_data.UdpCommunicatorInstances.Count==0)
                {
                    _udpData.Remove(_data.Port);
                    _data.UdpClient.Close();
                }
                _synchronizeInvoke.Dispose();
                _synchronizeInvoke = null;

                GC.SuppressFinalize(this);
            }
        }

        #endregion



        #region "私用類別"

        /// <summary>
        /// Per-port state stored in _udpData: the socket, the outgoing queue, both threads and the
        /// instances that receive each datagram.
        /// </summary>
        private class UdpCommunicatorData
        {
            public System.Threading.Thread ReceiveThread { get; set; }
            public System.Threading.Thread SendThread { get; set; }
            public int Port { get; set; }
            public System.Net.Sockets.UdpClient UdpClient { get; set; }
            public Queue<UdpMessage> SendMessageQueue { get; set; }
            public List<UdpCommunicator> UdpCommunicatorInstances { get; set; }
        }

        #endregion
    }
}

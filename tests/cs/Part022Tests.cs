/*
 * Tests the networking helpers against the loopback address only. An in-process HttpListener
 * server answers each request with text computed from it, and ports taken from a briefly opened
 * listener serve either for such servers or as closed targets. HTTP tests echo the request back;
 * UDP tests send between communicators and through raw UdpClient instances. The online checks are
 * pointed at servers answering "1" or "1 " and at a closed port, and the SOAP client tests aim
 * their factories at a closed HTTPS port, so the calls fail at connection time and show which
 * input is rejected before that.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.NetworkInformation;
using System.Net.Sockets;
using System.ServiceModel;
using System.Text;
using System.Threading;
using talrevik.central.net.common;
using talrevik.central.net.Http;
using talrevik.central.net.selvolio;
using talrevik.central.net.selvolio.abo_funcs;
using talrevik.central.net.selvolio.Data;
using talrevik.central.net.selvolio.rarckdnr;
using talrevik.central.net.Udp;
using Xunit;

namespace Tests.Cs
{
    /// <summary>Only 127.0.0.1: a loopback HTTP server the test starts, or a closed loopback port.</summary>
    public class Part022Tests
    {
        private static int FreePort()
        {
            // Port 0 lets the system choose a free port, which is read back and released at once.
            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            int port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            return port;
        }

        /// <summary>Serves every request with answer(request) until the process ends; returns the base URL.</summary>
        private static string Serve(Func<HttpListenerRequest, string> answer)
        {
            // HttpListener prefixes must end with a slash.
            string url = "http://127.0.0.1:" + FreePort() + "/";
            var listener = new HttpListener();
            listener.Prefixes.Add(url);
            listener.Start();
            // A background thread, so the loop blocked in GetContext does not keep the test
            // process alive.
            new Thread(() =>
            {
                while (listener.IsListening)
                {
                    var ctx = listener.GetContext();
                    var bytes = Encoding.UTF8.GetBytes(answer(ctx.Request));
                    ctx.Response.OutputStream.Write(bytes, 0, bytes.Length);
                    // Closing the response sends it; the loop then waits for the next request.
                    ctx.Response.Close();
                }
            }) { IsBackground = true }.Start();
            return url;
        }

        private static string Echo(HttpListenerRequest r)
        {
            // Fields are joined with single spaces, so a missing header shows as an empty field
            // between two spaces, as in the async expectation. The body is decoded with the
            // request's own encoding.
            return r.HttpMethod + " " + r.Url.PathAndQuery + " " + r.Headers["X-Akte"] + " " + r.ContentType + " " + new StreamReader(r.InputStream, r.ContentEncoding).ReadToEnd();
        }

        [Fact]
        public void HttpNavigatePostAndAsync()
        {
            string url = Serve(Echo);
            // The posted body contains an umlaut, so the echo also checks that the UTF-8 request
            // encoding is carried through.
            var p = new NavigateParams { RequestURL = url + "akte?nr=12", RequestMethod = "POST", RequestEncoding = Encoding.UTF8 };
            p.RequestData = "Klage=Müller";
            p.RequestHeaders.Add("X-Akte", "12/26");
            // The expected content type shows that the handler sends form-urlencoded data by
            // default.
            Assert.Equal("POST /akte?nr=12 12/26 application/x-www-form-urlencoded Klage=Müller", new HttpHandler().Navigate(p));

            var handler = new HttpHandler();
            NavigationCompletedEventArgs done = null;
            var ev = new ManualResetEvent(false);
            // Inside the event, the handler checks that the sender is the handler itself, then
            // signals the test thread.
            handler.NavigateAsyncCompleted += (s, e) => { Assert.Same(handler, s); done = e; ev.Set(); };
            // An empty method goes out as GET, and the form content type is still sent with no
            // body.
            handler.NavigateAsync(new NavigateParams { RequestURL = url + "liste", RequestMethod = "" });
            // Waits up to ten seconds, so a missing event fails the test instead of hanging it.
            Assert.True(ev.WaitOne(10000));
            Assert.True(done.Success);
            Assert.Equal("GET /liste  application/x-www-form-urlencoded ", done.Response);
        }

        [Fact]
        public void HttpFailureThrowsOnNavigateAndIsReportedByNavigateAsync()
        {
            string url = "http://127.0.0.1:" + FreePort() + "/";
            // Navigate lets the WebException from the closed port reach the caller.
            Assert.Throws<WebException>(() => new HttpHandler().Navigate(new NavigateParams { RequestURL = url, Timeout = 5000 }));

            var handler = new HttpHandler();
            NavigationCompletedEventArgs done = null;
            var ev = new ManualResetEvent(false);
            handler.NavigateAsyncCompleted += (s, e) => { done = e; ev.Set(); };
            // The async call reports the same failure through the event: Success is false,
            // Response is null, and the exception is in Error.
            handler.NavigateAsync(new NavigateParams { RequestURL = url, Timeout = 5000 });
            Assert.True(ev.WaitOne(10000));
            Assert.False(done.Success);
            Assert.Null(done.Response);
            Assert.IsType<WebException>(done.Error);
        }

        [Fact]
        public void UdpCommunicatorAndHelperDeliverText()
        {
            int port = FreePort(), port2 = FreePort();
            UdpMessage received = null;
            var ev = new ManualResetEvent(false);
            // A second communicator on the receiving port shows how many listeners a single
            // message reaches.
            using (var receiver = new UdpCommunicator(port))
            using (var second = new UdpCommunicator(port))
            using (var sender = new UdpCommunicator(port2))
            {
                int count = 0;
                receiver.MessageReceived += (s, e) => { received = e.UdpMessage; ev.Set(); };
                second.MessageReceived += (s, e) => Interlocked.Increment(ref count);
                sender.SendMessage("Grüße 12/26", new IPEndPoint(IPAddress.Loopback, port));
                Assert.True(ev.WaitOne(5000));
                Assert.Equal("Grüße 12/26", received.Message);
                // The sender's own port appears in the message's client endpoint.
                Assert.Equal(port2, received.ClientIP.Port);
                // A short pause gives the second instance time to receive before its count is
                // read.
                Thread.Sleep(200);
                Assert.Equal(1, count); // both instances on one port hear the message
            }

            using (var server = new UdpClient(new IPEndPoint(IPAddress.Loopback, port)))
            using (var client = new UdpClient())
            {
                // Connect fixes the remote endpoint, so SendUdp needs no address.
                client.Connect(IPAddress.Loopback, port);
                UdpHelper.SendUdp(client, "Akte");
                // ReceiveUdp fills this in with the sender's endpoint.
                var from = new IPEndPoint(IPAddress.Any, 0);
                Assert.Equal("Akte", UdpHelper.ReceiveUdp(server, ref from));
                Assert.Equal(((IPEndPoint)client.Client.LocalEndPoint).Port, from.Port);
                // StringToBytes matches the system default encoding, as the comparison with
                // Encoding.Default shows.
                Assert.Equal(Encoding.Default.GetBytes("Grüße"), UdpHelper.StringToBytes("Grüße"));
            }
        }

        [Fact]
        public void OnlineStateOnlyForBodyOneAndOfflineWithoutServer()
        {
            // Two servers: one answers exactly "1", the other "1 " with a trailing space.
            string one = Serve(r => "1"), other = Serve(r => "1 ");
            OnlineState.IsOnlineUrl = one + "scripts/isonline.asp";
            OnlineState.WebRequestUrl = one;
            OnlineState.TcpHost = "127.0.0.1";
            OnlineState.TcpPort = new Uri(one).Port;
            // All three checks succeed against the first server and its port.
            Assert.True(OnlineState.Is_Online());
            Assert.True(OnlineState.IsOnlineTcpConnect());
            Assert.True(OnlineState.IsOnlineWebRequest());
            OnlineState.IsOnlineUrl = other;
            // The trailing space makes the body differ from "1", and the check fails, so the
            // answer is not trimmed.
            Assert.False(OnlineState.Is_Online());

            string closed = "http://127.0.0.1:" + FreePort() + "/";
            OnlineState.IsOnlineUrl = OnlineState.WebRequestUrl = closed;
            OnlineState.TcpPort = new Uri(closed).Port;
            // With nothing listening, Is_Online throws WebException while the two other checks
            // return false.
            Assert.Throws<WebException>(() => OnlineState.Is_Online());
            Assert.False(OnlineState.IsOnlineTcpConnect());
            Assert.False(OnlineState.IsOnlineWebRequest());
        }

        [Fact]
        public void MacAddressOfFirstEthernetOrWifiAdapterUp()
        {
            // The expected result is computed the same way, as any Ethernet or Wi-Fi adapter that
            // is up, so the test holds on machines with or without one.
            bool any = NetworkInterface.GetAllNetworkInterfaces().Any(n => (n.NetworkInterfaceType == NetworkInterfaceType.Ethernet || n.NetworkInterfaceType == NetworkInterfaceType.Wireless80211) && n.OperationalStatus == OperationalStatus.Up);
            PhysicalAddress mac = NetworkInterfaceUtil.GetMacAddress();
            Assert.Equal(any, mac != null);
        }

        [Fact]
        public void SubscriptionCheckRunsUpToTheSoapCall()
        {
            abo_funcs_ClientFactory.EndpointUrl = "https://127.0.0.1:" + FreePort() + "/abo_funcs.asmx";
            // A customer number containing a letter fails with FormatException rather than a
            // connection error, so the number is parsed before any call.
            Assert.Throws<FormatException>(() => AboFuncsAdapter.IstProduktAbonniert("P", "12a", "pw"));
            // A numeric customer number reaches the SOAP call, which fails on the closed port.
            Assert.Throws<EndpointNotFoundException>(() => AboFuncsAdapter.IstProduktAbonniert("P", "1234", "pw"));
            Assert.Throws<EndpointNotFoundException>(() => AboFuncsAdapter.LeseNutzerInfosMitKdNr("1234", "55"));
            using (var client = abo_funcs_ClientFactory.CreateClient())
            {
                var binding = (BasicHttpBinding)client.Endpoint.Binding;
                Assert.Equal(BasicHttpSecurityMode.Transport, binding.Security.Mode);
                // 104857600 bytes is 100 × 1024 × 1024, that is 100 MiB.
                Assert.Equal(104857600, binding.MaxReceivedMessageSize);
                // The client takes the address held in EndpointUrl when it is created.
                Assert.Equal(abo_funcs_ClientFactory.EndpointUrl, client.Endpoint.Address.Uri.ToString());
            }
        }

        [Fact]
        public void RarcFailuresComeBackInErrorText()
        {
            rarckdnr_ClientFactory.EndpointUrl = "https://127.0.0.1:" + FreePort() + "/rarckdnr.asmx";
            string error;
            // Failures are not thrown: the result is an empty string, and the exception type name
            // appears in the error text.
            Assert.Equal("", RARC.GetRARCKundennummer("s", "1234", "pw", out error));
            Assert.Contains("EndpointNotFoundException", error);
            Assert.Equal("", RARC.GetRARCKundennummer("s", "12a", "pw", out error));
            Assert.Contains("FormatException", error);

            // The status comes back with Unknown state but keeps the number passed in.
            RARCStatus status = RARC.GetRARCStatus("s", "1234", "pw", out error);
            Assert.Equal(RARCStatus.eMitgliedStatus.Unknown, status.UserState);
            Assert.Equal("1234", status.RaeNummer);
            Assert.Contains("EndpointNotFoundException", error);
        }
    }
}

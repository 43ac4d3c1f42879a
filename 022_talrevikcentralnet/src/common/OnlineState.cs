/*
 * Three independent checks decide whether the machine has network access, each against a host read
 * from app settings when the class is first used. Is_Online fetches a page through HttpHandler and
 * expects the body "1", IsOnlineTcpConnect tries a TCP connect with a one-second wait, and
 * IsOnlineWebRequest requires HTTP status 200. Only Is_Online lets exceptions reach the caller;
 * the other two report failure as false.
 */
namespace talrevik.central.net.common
{
    using System;
    using System.Configuration;
    using System.Net;
    using System.Net.Sockets;

    using talrevik.central.net.Http;

    public class OnlineState
    {
        // The hosts the checks ask: app settings "online.Url", "online.TcpHost", "online.TcpPort" and
        // "online.WebUrl", else the named ones (the start and the tests point them at this machine).
        public static string IsOnlineUrl = ConfigurationManager.AppSettings["online.Url"] ?? "http://www.online-service.example/scripts/isonline.asp";
        public static string TcpHost = ConfigurationManager.AppSettings["online.TcpHost"] ?? "google.com";
        /// <summary>
        /// A non-numeric online.TcpPort makes int.Parse throw during static initialization, so the
        /// first use of the class fails.
        /// </summary>
        public static int TcpPort = int.Parse(ConfigurationManager.AppSettings["online.TcpPort"] ?? "80");
        public static string WebRequestUrl = ConfigurationManager.AppSettings["online.WebUrl"] ?? "http://www.google.de";

        public static bool Is_Online()
        {
            HttpHandler handler = new HttpHandler();
            NavigateParams @params = new NavigateParams();
            @params.RequestURL = IsOnlineUrl;

            bool result = false;
            try
            {
                string testresult = handler.Navigate(@params);
                // The returned text must equal "1" exactly; anything else yields false.
                if (testresult == "1")
                {
                    result = true;
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }

            return result;
        }

        public static bool IsOnlineTcpConnect()
        {
            bool is_online = false;
            try
            {
                using (TcpClient _tcpclient = new TcpClient())
                {
                    var result = _tcpclient.BeginConnect(TcpHost, TcpPort, null, null);
                    // Waits at most one second and ignores the wait's result, so Connected alone
                    // decides and a slower connect counts as offline.
                    result.AsyncWaitHandle.WaitOne(TimeSpan.FromSeconds(1));


                    is_online = _tcpclient.Connected;
                    if (is_online == true)
                    {
                        // EndConnect is called only after a successful connect.
                        _tcpclient.EndConnect(result);
                    }

                    _tcpclient.Close();
                }
            }
            catch
            {
                // Any exception, such as an unresolvable host, means offline.
                is_online = false;
            }

            return is_online;
        }


        public static bool IsOnlineWebRequest()
        {

            try
            {
                bool is_online = false;

                var _request = (HttpWebRequest)WebRequest.Create(new Uri(WebRequestUrl));
                // Both timeouts are in milliseconds: 20000 means 20 seconds.
                _request.Timeout = 20000;
                _request.ReadWriteTimeout = 20000;

                using (HttpWebResponse response = (HttpWebResponse)_request.GetResponse())
                {
                    // GetResponse throws on statuses such as 404, and that ends in the catch
                    // below, so any of these returns false.
                    is_online = response.StatusCode == HttpStatusCode.OK;

                }


                return is_online;

            }
            catch
            {
            }

            return false;
        }
    }
}

using System.Configuration;
using System.Net;
using System.ServiceModel;

namespace talrevik.central.net.selvolio.abo_funcs
{
    public class abo_funcs_ClientFactory
    {
        /// <summary>
        /// The service's address: app setting "abo_funcs.Url", else the vendor's (the start and the tests point it at this machine).
        /// </summary>
        public static string EndpointUrl = ConfigurationManager.AppSettings["abo_funcs.Url"] ?? "https://www.store-service.example/rae_net/store/ws/abo_funcs.asmx";

        public static abo_funcsSoapClient CreateClient()
        {
            // This replaces the process-wide protocol setting on every call and affects all
            // ServicePointManager connections, not only this client.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;

            // 104857600 bytes is 100 MiB, the limit for both the whole message and a single
            // string.
            return new abo_funcsSoapClient(
                new BasicHttpBinding(BasicHttpSecurityMode.Transport)
                {
                    MaxReceivedMessageSize = 104857600,
                    ReaderQuotas = {MaxStringContentLength = 104857600}
                }, 
                new EndpointAddress(EndpointUrl)
            );
        }
    }
}

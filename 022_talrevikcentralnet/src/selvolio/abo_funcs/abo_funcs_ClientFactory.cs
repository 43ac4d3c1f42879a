using System.Net;
using System.ServiceModel;

namespace talrevik.central.net.selvolio.abo_funcs
{
    public class abo_funcs_ClientFactory
    {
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
                new EndpointAddress("https://www.store-service.example/rae_net/store/ws/abo_funcs.asmx")
            );
        }
    }
}

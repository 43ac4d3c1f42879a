using System.ServiceModel;
using System.ServiceModel.Channels;
using System.ServiceModel.Configuration;
using talrevik.central.net.selvolio;
using talrevik.central.net.selvolio.rarckdnr;

namespace talrevik.central.net.selvolio.rarckdnr
{
    /// <summary>
    /// Builds clients in code, so no WCF configuration section is needed.
    /// </summary>
    public class rarckdnr_ClientFactory
    {
        public static rarckdnrSoapClient CreateClient()
        {
            // Add some binding and address.

            var binding = new BasicHttpBinding(BasicHttpSecurityMode.Transport);

            // Transport security requires this address to use https, or the binding rejects it.
            var endpointAddress = new EndpointAddress(@"https://www.kanzlei-portal.example/WS/rarckdnr/rarckdnr.asmx");

            var myClient = new rarckdnrSoapClient(binding, endpointAddress);



            return myClient;
        }
    }
}

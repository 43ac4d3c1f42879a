using System.Configuration;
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
        /// <summary>
        /// The service's address: app setting "rarckdnr.Url", else the vendor's (the start and the tests point it at this machine).
        /// </summary>
        public static string EndpointUrl = ConfigurationManager.AppSettings["rarckdnr.Url"] ?? @"https://www.kanzlei-portal.example/WS/rarckdnr/rarckdnr.asmx";

        public static rarckdnrSoapClient CreateClient()
        {
            // Add some binding and address.

            var binding = new BasicHttpBinding(BasicHttpSecurityMode.Transport);

            // Transport security requires this address to use https, or the binding rejects it.
            var endpointAddress = new EndpointAddress(EndpointUrl);

            var myClient = new rarckdnrSoapClient(binding, endpointAddress);



            return myClient;
        }
    }
}

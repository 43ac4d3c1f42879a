/*
 * Calls the abo_funcs SOAP service and turns its XML string replies into model objects with
 * XmlSerializer. Each call gets its own client from abo_funcs_ClientFactory and disposes it when
 * the call returns.
 */
using System.IO;
using System.Text;
using System.Xml.Serialization;
using talrevik.central.net.selvolio.abo_funcs.Model;

namespace talrevik.central.net.selvolio.abo_funcs
{
    public static class AboFuncsAdapter
    {
        /// <summary>
        /// Sent as the password for LeseNutzerInfosMitKdNr, which takes no password from its
        /// caller.
        /// </summary>
        private const string DEFAULT_PW = "<DEFAULT_PASSWORD>";

        /// <summary>
        /// Gibt Nutzerinfos anhand der RMO-Nr und einer Kundennummer
        /// </summary>
        public static LeseNutzerInfosMitKdNr LeseNutzerInfosMitKdNr(string rmoNumber, string rmoCustomerNumber)
        {
            string result;
            using (var client = abo_funcs_ClientFactory.CreateClient())
            {
                result = client.LeseNutzerInfosMitKdNr(rmoNumber, DEFAULT_PW, rmoCustomerNumber);
            }

            var dezerialized = TryXmlDeserialize<LeseNutzerInfosMitKdNr>(result);
            return dezerialized;
        }

        public static ProductInfo IstProduktAbonniert(string productId, string rmoNumber, string rmoPassword)
        {
            using (var client = abo_funcs_ClientFactory.CreateClient())
            {
                // int.Parse throws on a non-numeric or too-large rmoNumber, e.g. "12345" becomes
                // 12345 but "12a" throws before any request.
                var xmlResult = client.IstProduktAbonniert(productId, int.Parse(rmoNumber), rmoPassword);
                return TryXmlDeserialize<ProductInfo>(xmlResult);
            }
        }

        private static T TryXmlDeserialize<T>(string xmlContent)
            where T : class
        {
            var serializer = new XmlSerializer(typeof(T));

            // A null reply makes GetBytes throw; the XML is read as UTF-8 bytes.
            using (var xmlReader = new MemoryStream(Encoding.UTF8.GetBytes(xmlContent)))
            {
                // Malformed XML throws InvalidOperationException, and the "as" cast yields null
                // instead of throwing.
                var deserialized = serializer.Deserialize(xmlReader) as T;
                return deserialized;
            }
        }
    }
}

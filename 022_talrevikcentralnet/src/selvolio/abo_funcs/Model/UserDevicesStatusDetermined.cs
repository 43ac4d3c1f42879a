/*
 * Maps ERMITTELTFUER, which names the device id, device type and product that a status was
 * determined for, all as plain strings.
 */
using System.Xml.Serialization;

namespace talrevik.central.net.selvolio.abo_funcs.Model
{
	[XmlRoot("ERMITTELTFUER")]
	public class UserDevicesStatusDetermined
	{
		[XmlElement("GERAETEID")]
		public string DeviceId { get; set; }

		[XmlElement("GERAETETYP")]
		public string DeviceType { get; set; }

		[XmlElement("PRODUKT")]
		public string Product { get; set; }
	}
}

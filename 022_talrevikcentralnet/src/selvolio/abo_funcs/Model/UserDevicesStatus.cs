/*
 * Maps the STATUS element of a device list. It holds a numeric code kept as text with a nullable
 * view, a message text, the device and product the status was determined for, and a device id
 * code.
 */
using System;
using System.Xml.Serialization;

namespace talrevik.central.net.selvolio.abo_funcs.Model
{
	[XmlRoot("STATUS")]
	public class UserDevicesStatus
	{
		[XmlElement("CODE")]
		public string CodeSerialized { get; set; }

		/// <summary>
		/// Returns null when CODE is missing or not an integer; setting null stores "".
		/// </summary>
		[XmlIgnore]
		public Int32? Code
		{
			get
			{
				Int32 val;
				if (Int32.TryParse(CodeSerialized, out val) == false)
					return null;
				return val;
			}
			set
			{
				CodeSerialized = value.ToString();
			}
		}

		[XmlElement("TEXT")]
		public string Text { get; set; }

		[XmlElement("ERMITTELTFUER")]
		public UserDevicesStatusDetermined DeterminedBy { get; set; }

		[XmlElement("GERAETEIDCODE")]
		public string DeviceIdCode { get; set; }
	}
}

/*
 * Maps the GERAETE block: four device counts stored as raw text with nullable int views, the list
 * of devices and a status. Each count view parses on every read and returns null when the element
 * is absent or not an integer. For example, "3" gives 3 and "x" gives null.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace talrevik.central.net.selvolio.abo_funcs.Model
{
	[XmlRoot("GERAETE")]
	public class UserDevices
	{
		[XmlElement("ANZAHLSONSTIGE")]
		public string DeviceCountOtherTypesSerialized { get; set; }

		/// <summary>
		/// Setting null writes "", which reads back as null; the other three counts behave the same
		/// way.
		/// </summary>
		[XmlIgnore]
		public Int32? DeviceCountOtherTypes
		{
			get
			{
				Int32 val;
				if (Int32.TryParse(DeviceCountOtherTypesSerialized, out val) == false)
					return null;
				return val;
			}
			set
			{
				DeviceCountOtherTypesSerialized = value.ToString();
			}
		}

		[XmlElement("ANZAHLIPAD")]
		public string DeviceCountIPadSerialized { get; set; }

		[XmlIgnore]
		public Int32? DeviceCountIPad
		{
			get
			{
				Int32 val;
				if (Int32.TryParse(DeviceCountIPadSerialized, out val) == false)
					return null;
				return val;
			}
			set
			{
				DeviceCountIPadSerialized = value.ToString();
			}
		}

		[XmlElement("ANZAHLIPHONE")]
		public string DeviceCountIPhoneSerialized { get; set; }

		[XmlIgnore]
		public Int32? DeviceCountIPhone
		{
			get
			{
				Int32 val;
				if (Int32.TryParse(DeviceCountIPhoneSerialized, out val) == false)
					return null;
				return val;
			}
			set
			{
				DeviceCountIPhoneSerialized = value.ToString();
			}
		}

		/// <summary>
		/// The total is read from its own element. Nothing here checks it against the per-type
		/// counts or against the length of Devices.
		/// </summary>
		[XmlElement("ANZAHL")]
		public string DeviceCountTotalSerialized { get; set; }

		[XmlIgnore]
		public Int32? DeviceCountTotal
		{
			get
			{
				Int32 val;
				if (Int32.TryParse(DeviceCountTotalSerialized, out val) == false)
					return null;
				return val;
			}
			set
			{
				DeviceCountTotalSerialized = value.ToString();
			}
		}

		/// <summary>
		/// XmlElement on a list makes each GERAET appear directly inside GERAETE, with no wrapper
		/// element around the list.
		/// </summary>
		[XmlElement("GERAET")]
		public List<UserDevice> Devices { get; set; }

		/// <summary>
		/// Nested STATUS element describing how the device state was determined.
		/// </summary>
		[XmlElement("STATUS")]
		public UserDevicesStatus Status { get; set; }
	}
}

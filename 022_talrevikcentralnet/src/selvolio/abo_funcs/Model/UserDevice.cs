/*
 * Maps one GERAET device entry, keeping the registration time as raw text behind a nullable
 * DateTime view.
 */
using System;
using System.Xml.Serialization;

namespace talrevik.central.net.selvolio.abo_funcs.Model
{
	[XmlRoot("GERAET")]
	public class UserDevice
	{
		[XmlElement("GERAETEID")]
		public string Id { get; set; }

		[XmlElement("GERAETENAME")]
		public string Name { get; set; }

		[XmlElement("REGZEITPUNKT")]
		public string RegistrationDateSerialized { get; set; }

		/// <summary>
		/// REGZEITPUNKT is parsed and written using the current culture's date format. Text in
		/// another format may read as null, and a value set here round-trips only under the same
		/// culture.
		/// </summary>
		[XmlIgnore]
		public DateTime? RegistrationDate
		{
			get
			{
				DateTime val;
				if (DateTime.TryParse(RegistrationDateSerialized, out val) == false)
					return null;
				return val;
			}
			set
			{
				RegistrationDateSerialized = value.ToString();
			}
		}

		[XmlElement("GERAETETYP")]
		public string DeviceType { get; set; }
	}
}

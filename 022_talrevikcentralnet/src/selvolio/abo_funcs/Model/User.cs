/*
 * Maps the BENUTZER element for XmlSerializer. Numeric fields are kept as raw strings that the
 * serializer fills. Each has an ignored nullable int view that parses the string on every read and
 * returns null when the text is missing or is not an integer.
 */
using System;
using System.Xml.Serialization;

namespace talrevik.central.net.selvolio.abo_funcs.Model
{
	[XmlRoot("BENUTZER")]
	public class User
	{
		[XmlElement("BENUTZERNR")]
		public string RmoIdSerialized { get; set; }

		/// <summary>
		/// Setting null stores an empty string, because Nullable.ToString returns "" when there is
		/// no value, and that reads back as null. Setting 42 stores "42".
		/// </summary>
		[XmlIgnore]
		public int? RmoId
		{
			get
			{
				int val;
				return int.TryParse(RmoIdSerialized, out val) ? val : (int?)null;
			}
			set
			{
				RmoIdSerialized = value.ToString();
			}
		}

		[XmlElement("KDNR")]
		public string RmoCustomerId { get; set; }

		[XmlElement("RAMBENUTZERNR")]
		public string SelvolioUserIdSerialized { get; set; }

		[XmlIgnore]
		public int? SelvolioUserId
		{
			get
			{
				int val;
				return int.TryParse(SelvolioUserIdSerialized, out val) ? val : (int?)null;
			}
			set
			{
				SelvolioUserIdSerialized = value.ToString();
			}
		}

		[XmlElement("RECHTSANWALT")]
		public string LawyerSerialized { get; set; }

		/// <summary>
		/// Parsed the same way as RmoId; for example "x" or an empty element reads as null.
		/// </summary>
		[XmlIgnore]
		public int? Lawyer
		{
			get
			{
				int val;
				if (Int32.TryParse(LawyerSerialized, out val) == false)
					return null;
				return val;
			}
			set
			{
				LawyerSerialized = value.ToString();
			}
		}

		[XmlElement("GESCHLECHT")]
		public string Gender { get; set; }

		[XmlElement("VORNAME")]
		public string FirstName { get; set; }

		[XmlElement("NACHNAME")]
		public string LastName { get; set; }

		[XmlElement("BENUTZERNAME")]
		public string UserName { get; set; }

		/// <summary>
		/// Nested GERAETE block holding device counts, device entries and a status.
		/// </summary>
		[XmlElement("GERAETE")]
		public UserDevices DevicesInfo { get; set; }

		[XmlElement("HINWEIS")]
		public string Hint { get; set; }
	}
}

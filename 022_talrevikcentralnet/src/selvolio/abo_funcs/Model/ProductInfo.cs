/*
 * Maps an ANTWORT reply about one product for XmlSerializer, keeping the subscription flag as raw
 * text.
 */
using System;
using System.Xml.Serialization;

namespace talrevik.central.net.selvolio.abo_funcs.Model
{
	[XmlRoot("ANTWORT")]
	public class ProductInfo
	{
		[XmlElement("FEHLER_CODE")]
		public int ErrorCode { get; set; }

		[XmlElement("FEHLER_TEXT")]
		public string ErrorText { get; set; }

		[XmlElement("PRODUKT_KUERZEL")]
		public string ProductKey { get; set; }

		[XmlElement("PRODUKT_ABONNIERT")]
		public string IsSubscribedSerialized { get; set; }

		/// <summary>
		/// Parses PRODUKT_ABONNIERT leniently: only "true" or "false" text, in any case, is
		/// accepted. "1", an empty element or a missing element all give false. The setter stores
		/// "True" or "False".
		/// </summary>
		[XmlIgnore]
		public bool IsSubscribed
		{
			get
			{
				bool val;
				if (Boolean.TryParse(IsSubscribedSerialized, out val) == false)
					return false;
				return val;
			}
			set
			{
				IsSubscribedSerialized = value.ToString();
			}
		}
	}
}

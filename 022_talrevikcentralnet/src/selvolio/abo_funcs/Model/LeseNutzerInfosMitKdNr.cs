/*
 * Maps an ANTWORT reply for XmlSerializer: error fields, an image path, a nested BENUTZER user and
 * a customer string. FEHLER_CODE must be an integer, otherwise deserialization fails.
 */
using System.Xml.Serialization;

namespace talrevik.central.net.selvolio.abo_funcs.Model
{
	[XmlRoot("ANTWORT")]
	public class LeseNutzerInfosMitKdNr
	{
		[XmlElement("FEHLER_CODE")]
		public int ErrorCode { get; set; }

		[XmlElement("FEHLER_TEXT")]
		public string ErrorText { get; set; }

		[XmlElement("IMAGE_PATH")]
		public string ImagePath { get; set; }

		[XmlElement("BENUTZER")]
		public User User { get; set; }

		[XmlElement("KUNDE")]
		public string Customer { get; set; }
	}
}

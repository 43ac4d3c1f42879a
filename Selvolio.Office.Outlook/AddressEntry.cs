using System.Linq;
using galvolin.stm;

namespace Selvolio.Office.Outlook
{
    /// <summary>
    /// A recipient offered to the Outlook add-in: an address or a contact person with a mail address, the salutation
    /// for the letter, and the subject lines and code of the party it stands for in the case.
    /// </summary>
    public class AddressEntry
    {
        public string Name { get; set; }
        public string EMail { get; set; }
        public string Briefanrede { get; set; }
        /// <summary>The party's subject lines, joined by '\u0001'.</summary>
        public string Betreff { get; set; }
        public string Kennzeichen { get; set; }
        public string Zustellcode { get; set; }

        /// <summary>What the recipient list shows; entries with the same text count as one.</summary>
        public string Anzeigetext
        {
            get
            {
                string text = string.IsNullOrEmpty(Kennzeichen) ? Name : Kennzeichen + " " + Name;
                return text + " <" + EMail + ">";
            }
        }

        public AddressEntry(Adresse adresse)
        {
            Name = adresse.Vor_Nachname;
            EMail = adresse.MAIL;
            Briefanrede = adresse.IAnr;
        }

        public AddressEntry(clsAnsprechpartner ansprechpartner)
        {
            Name = (ansprechpartner.sTitel + " " + ansprechpartner.sVorname + " " + ansprechpartner.sNachname).Trim();
            EMail = ansprechpartner.E_Mail;
            Briefanrede = ansprechpartner.sBriefanrede;
        }

        /// <summary>Keeps the subject lines that are set, joined by '\u0001'.</summary>
        public void SetBetreff(string zeile1, string zeile2, string zeile3)
        {
            Betreff = string.Join("\u0001", new[] { zeile1, zeile2, zeile3 }.Where(x => !string.IsNullOrEmpty(x)));
        }

        /// <summary>Takes the marker the case party carries.</summary>
        public void SetKennzeichen(clsAktenbeteiligter beteiligter)
        {
            Kennzeichen = beteiligter.sKennzeichen;
        }

        /// <summary>A contact person is served the way the address it belongs to is.</summary>
        public void SetZustellcode(ref Adresse adresse)
        {
            Zustellcode = adresse == null ? string.Empty : ((int)adresse.Zustellung).ToString();
        }

        public override string ToString()
        {
            return Anzeigetext;
        }
    }
}

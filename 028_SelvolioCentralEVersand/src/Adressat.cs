/*
 * Builds one recipient row for electronic dispatch from an address number and the participant data
 * passed in. Every constructor funnels into getAdressat. getAdressat copies the values and asks
 * CommunicationChannel for the stored delivery kind of the address. It turns that kind into a
 * Versandweg label plus a set of boolean route flags. Participant codes and a beA id can then
 * override the route to beA, and the computed IsEnabled decides whether the row may stay selected.
 * The properties are plain get/set accessors, so callers may change any value after construction.
 */
using galvolin;
using galvolin.stm;
using System;

namespace Selvolio.Central.EVersand
{
    public class Adressat
    {
        /// <summary>
        /// Address number. 0 stands for no stored address, which getAdressat shows as "..." in
        /// LinkField.
        /// </summary>
        private int adressnummer;
        private string beteiligtenkuerzel;
        private string anzeigename;
        private string anrede;
        private string anredeSchluessel;
        private string zusatz;
        /// <summary>
        /// Text shown for the address link: the address number as digits, or "..." when the number
        /// is 0.
        /// </summary>
        private string linkField;
        private string eMailAdresse;
        /// <summary>
        /// Route flags. getAdressat sets only the flags that the matching channel case names, plus
        /// bea when a beA override applies. All others keep their default false.
        /// </summary>
        private bool eMail;
        private bool eMailOriginal;
        private bool eMailPDF;
        private bool eBrief;
        private bool eBriefOriginal;
        private bool eBriefPDF;
        private bool kurzbrief;
        private bool grussformel;
        /// <summary>
        /// True for the Standard, Password and Adobe variants of E-Brief, E-Mail and Mein Recht
        /// App. False for their NoEncryption variants, and left false for every other route.
        /// </summary>
        private bool encrypted;
        private bool compressed;
        private bool mandantenpost;
        private int parentID;
        /// <summary>
        /// Display label of the chosen route. "nicht zugeordnet" marks an address whose channel has
        /// no case below. Together with an empty e-mail address and an empty beA id, it leaves the
        /// row disabled.
        /// </summary>
        private string versandweg;
        private string betreff;
        private bool bea;
        private bool egvp;
        private bool webakte;
        private bool raApp;
        private bool mandantenApp;
        private bool eMandantenAkte;
        private bool officeApp;
        private bool omaApp;
        private bool meinRechtApp;
        private string beaId;
        private bool isSelected;
        /// <summary>
        /// Computed once in getAdressat. When it is false, the row is forced to unselected.
        /// </summary>
        private bool isEnabled;
        private string ansprechpartnerID;
        /// <summary>
        /// Channel type exactly as the address lookup returned it, kept even when a beA override
        /// later changes Versandweg.
        /// </summary>
        private CommunicationChannel.ChannelType channel;

        #region properties

        public int Adressnummer
        {
            get { return this.adressnummer; }
            set { this.adressnummer = value; }
        }

        public string Beteiligtenkuerzel
        {
            get { return this.beteiligtenkuerzel; }
            set { this.beteiligtenkuerzel = value; }
        }

        public string Anzeigename
        {
            get { return this.anzeigename; }
            set { this.anzeigename = value; }
        }

        public string Anrede
        {
            get { return this.anrede; }
            set { this.anrede = value; }
        }

        public string AnredeSchluessel
        {
            get { return this.anredeSchluessel; }
            set { this.anredeSchluessel = value; }
        }

        public string Zusatz
        {
            get { return this.zusatz; }
            set { this.zusatz = value; }
        }

        public string LinkField
        {
            get { return this.linkField; }
            set { this.linkField = value; }
        }

        public string EMailAdresse
        {
            get { return this.eMailAdresse; }
            set { this.eMailAdresse = value; }
        }

        public bool EMail
        {
            get { return this.eMail; }
            set { this.eMail = value; }
        }

        public bool EMailOriginal
        {
            get { return this.eMailOriginal; }
            set { this.eMailOriginal = value; }
        }

        public bool EMailPDF
        {
            get { return this.eMailPDF; }
            set { this.eMailPDF = value; }
        }

        public bool EBrief
        {
            get { return this.eBrief; }
            set { this.eBrief = value; }
        }

        public bool EBriefOriginal
        {
            get { return this.eBriefOriginal; }
            set { this.eBriefOriginal = value; }
        }

        public bool EBriefPDF
        {
            get { return this.eBriefPDF; }
            set { this.eBriefPDF = value; }
        }

        public string EBriefAbsender { get; set; }

        public bool Kurzbrief
        {
            get { return this.kurzbrief; }
            set { this.kurzbrief = value; }
        }

        public bool Grussformel
        {
            get { return this.grussformel; }
            set { this.grussformel = value; }
        }

        public bool Encrypted
        {
            get { return this.encrypted; }
            set { this.encrypted = value; }
        }

        public bool Compressed
        {
            get { return this.compressed; }
            set { this.compressed = value; }
        }

        public bool Mandantenpost
        {
            get { return this.mandantenpost; }
            set { this.mandantenpost = value; }
        }

        public int ParentID
        {
            get { return this.parentID; }
            set { this.parentID = value; }
        }

        public string Versandweg
        {
            get { return this.versandweg; }
            set { this.versandweg = value; }
        }

        public string Betreff
        {
            get { return this.betreff; }
            set { this.betreff = value; }
        }

        public bool Bea
        {
            get { return this.bea; }
            set { this.bea = value; }
        }

        public bool EGVP
        {
            get { return this.egvp; }
            set { this.egvp = value; }
        }

        public bool Webakte
        {
            get { return this.webakte; }
            set { this.webakte = value; }
        }

        public bool RaApp
        {
            get { return this.raApp; }
            set { this.raApp = value; }
        }

        /// <summary>
        /// Wird derzeit nicht mehr unterstützt.
        /// </summary>
        [Obsolete("nicht mehr unterstützt")]
        public bool MandantenApp
        {
            get { return this.mandantenApp; }
            set { this.mandantenApp = value; }
        }

        public bool EMandantenAkte
        {
            get { return this.eMandantenAkte; }
            set { this.eMandantenAkte = value; }
        }

        public bool OfficeApp
        {
            get { return this.officeApp; }
            set { this.officeApp = value; }
        }

        public bool OMAApp
        {
            get { return this.omaApp; }
            set { this.omaApp = value; }
        }

        public bool MeinRechtApp
        {
            get { return this.meinRechtApp; }
            set { this.meinRechtApp = value; }
        }

        public string BeaId
        {
            get { return this.beaId; }
            set { this.beaId = value; }
        }

        public bool IsSelected
        {
            get { return this.isSelected; }
            set { this.isSelected = value; }
        }

        public bool IsEnabled
        {
            get { return this.isEnabled; }
            set { this.isEnabled = value; }
        }

        public string AnsprechpartnerID
        {
            get { return this.ansprechpartnerID; }
            set { this.ansprechpartnerID = value; }
        }

        public CommunicationChannel.ChannelType Channel
        {
            get { return this.channel; }
            set { this.channel = value; }
        }
        #endregion

        /// <summary>
        /// Full form. Every overload ends in getAdressat, so all derived fields are computed the
        /// same way whichever constructor is used.
        /// </summary>
        public Adressat(int adressnummer, string anzeigename, string anrede, string beteiligtenkuerzel, string zusatz, string eMailAdresse, string aktennummer, string beaId, bool isSelected, string ansprechpartnerID, string betreff, string anredeschluessel)
        {
            this.getAdressat(adressnummer, anzeigename, anrede, beteiligtenkuerzel, zusatz, eMailAdresse, aktennummer, beaId, isSelected, ansprechpartnerID, betreff, anredeschluessel);
        }

        /// <summary>
        /// Same as the full form, with an empty Anrede key.
        /// </summary>
        public Adressat(int adressnummer, string anzeigename, string anrede, string beteiligtenkuerzel, string zusatz, string eMailAdresse, string aktennummer, string beaId, bool isSelected, string ansprechpartnerID, string betreff)
        {
            this.getAdressat(adressnummer, anzeigename, anrede, beteiligtenkuerzel, zusatz, eMailAdresse, aktennummer, beaId, isSelected, ansprechpartnerID, betreff, "");
        }

        /// <summary>
        /// Form without salutation and subject: Anrede and Betreff both become empty strings.
        /// </summary>
        public Adressat(int adressnummer, string anzeigename, string beteiligtenkuerzel, string zusatz, string eMailAdresse, string aktennummer, string beaId, bool isSelected, string ansprechpartnerID, string anredeschluessel)
        {
            this.getAdressat(adressnummer, anzeigename, "", beteiligtenkuerzel, zusatz, eMailAdresse, aktennummer, beaId, isSelected, ansprechpartnerID, "", anredeschluessel);
        }

        /// <summary>
        /// Shared initialisation for all constructors. It copies the arguments, derives LinkField,
        /// queries the delivery channel, sets Versandweg and the route flags, and then applies the
        /// beA overrides and the enabled/selected rule, in that order. beteiligtenkuerzel must not
        /// be null, because it is tested with StartsWith below.
        /// </summary>
        private void getAdressat(int adressnummer, string anzeigename, string anrede, string beteiligtenkuerzel, string zusatz, string eMailAdresse, string aktennummer, string beaId, bool isSelected, string ansprechpartnerID, string betreff, string anredeschluessel)
        {
            this.adressnummer = adressnummer;
            this.beteiligtenkuerzel = beteiligtenkuerzel;
            this.anzeigename = anzeigename;
            this.anrede = anrede;
            this.AnredeSchluessel = anredeschluessel;
            this.zusatz = "";
            this.eMailAdresse = eMailAdresse;
            this.beaId = beaId;
            this.isSelected = isSelected;
            this.ansprechpartnerID = ansprechpartnerID;
            this.betreff = betreff;

            // Example: adressnummer 4711 gives "4711", and adressnummer 0 gives "...".
            if (adressnummer == 0)
                linkField = "...";
            else
                linkField = adressnummer.ToString();

            // Creating the channel reads the stored address for this number and derives its
            // delivery type. This is the only place the route is chosen before the overrides
            // below.
            CommunicationChannel channel = new CommunicationChannel(adressnummer);

            this.channel = channel.Type;
            // The encryption levels of one route share the same label and PDF flag; only encrypted
            // differs between them. Types without a case here, such as None, GoApp, OMAApp or
            // EGVP, fall to default.
            switch (channel.Type)
            {
                case CommunicationChannel.ChannelType.EBriefNoEncryption:
                    versandweg = "E-Brief";
                    eBrief = true;
                    eBriefPDF = true;
                    encrypted = false;
                    break;

                case CommunicationChannel.ChannelType.EBriefStandardEncryption:
                case CommunicationChannel.ChannelType.EBriefPasswordEncryption:
                case CommunicationChannel.ChannelType.EBriefAdobeEncryption:
                    versandweg = "E-Brief";
                    eBrief = true;
                    eBriefPDF = true;
                    encrypted = true;
                    break;

                case CommunicationChannel.ChannelType.EMailNoEncryption:
                    versandweg = "E-Mail";
                    eMail = true;
                    eMailPDF = true;
                    encrypted = false;
                    break;

                case CommunicationChannel.ChannelType.EMailStandardEncryption:
                case CommunicationChannel.ChannelType.EMailPasswordEncryption:
                case CommunicationChannel.ChannelType.EMailAdobeEncryption:
                    versandweg = "E-Mail";
                    eMail = true;
                    eMailPDF = true;
                    encrypted = true;
                    break;

                // beA, WebAkte, OfficeApp and Online Mandantenkonto set only their own flag and
                // leave encrypted false.
                case CommunicationChannel.ChannelType.beA:
                    versandweg = "beA";
                    bea = true;
                    break;

                case CommunicationChannel.ChannelType.WebAkte:
                    versandweg = "WebAkte";
                    webakte = true;
                    break;

                case CommunicationChannel.ChannelType.OfficeApp:
                    versandweg = "OfA";
                    officeApp = true;
                    break;

                // Mein Recht App sets eMailPDF as its PDF flag and sets its own flag through the
                // MeinRechtApp property.
                case CommunicationChannel.ChannelType.MeinRechtAppNoEncryption:
                    versandweg = "Mein Recht App";
                    MeinRechtApp = true;
                    eMailPDF = true;
                    encrypted = false;
                    break;

                case CommunicationChannel.ChannelType.MeinRechtAppStandardEncryption:
                case CommunicationChannel.ChannelType.MeinRechtAppPasswordEncryption:
                case CommunicationChannel.ChannelType.MeinRechtAppAdobeEncryption:
                    versandweg = "Mein Recht App";
                    MeinRechtApp = true;
                    eMailPDF = true;
                    encrypted = true;
                    break;

                case CommunicationChannel.ChannelType.EMandantenAkte:
                    versandweg = "Online Mandantenkonto";
                    eMandantenAkte = true;
                    break;

                default:
                    versandweg = "nicht zugeordnet";
                    break;
            }

            // A row counts as usable if any route exists: an e-mail address, a beA id or a mapped
            // channel. Only the empty string is compared here, so a null e-mail address or null
            // beA id also counts as present.
            if (eMailAdresse != string.Empty || beaId != string.Empty || versandweg != "nicht zugeordnet")
                isEnabled = true;
            // With a beA id, some participant codes override the channel: "I" followed by a digit
            // (e.g. "I2", but not "IX"), or any code starting with "GE" or "VG". Example: code
            // "I2" with a beA id ends with Versandweg "beA" even if the channel was E-Mail. The
            // E-Mail flags stay set alongside bea.
            if (!string.IsNullOrEmpty(beaId))
            {
                if ((beteiligtenkuerzel.StartsWith("I") && beteiligtenkuerzel.Length > 1 && Char.IsNumber(beteiligtenkuerzel, 1)) ||
                   beteiligtenkuerzel.StartsWith("GE") || beteiligtenkuerzel.StartsWith("VG"))
                {
                    versandweg = "beA";
                    bea = true;
                }
            }

            // Codes starting with "ZUSATZGERICHT" are blanked in the stored Beteiligtenkuerzel. If
            // a beA id is present, the route also switches to beA.
            if (beteiligtenkuerzel.StartsWith("ZUSATZGERICHT"))
            {
                this.beteiligtenkuerzel = "";
                if (!string.IsNullOrEmpty(beaId))
                {
                    versandweg = "beA";
                    bea = true;
                }
            }
            // This step runs last so it sees the final enabled state. An unusable row never stays
            // selected, whatever isSelected was passed. Example: an empty e-mail address, an empty
            // beA id and channel None give a row that is disabled and unselected.
            if (!isEnabled)
                IsSelected = false;
        }
    }
}

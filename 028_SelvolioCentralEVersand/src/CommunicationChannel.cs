/*
 * Looks up the stored address for an address number and reduces its delivery settings to one
 * ChannelType, plus the credentials and contact data that type needs. The work happens once, in
 * the constructor, via getChannelSettings. That method reads the address through AdressenClass and
 * tests the Zustellung bit flags in a fixed order, taking the first route that matches. For
 * E-Mail, E-Brief and Mein Recht App, it then picks the encryption level from
 * Zustellungsverschluesselung. After that the object is a plain holder; Adressat reads Type to
 * choose its route label and flags.
 */
using galvolin.stm;
using SELVOLIO.Central.UI.Dialogs.Services;
using System;

namespace Selvolio.Central.EVersand
{
    public class CommunicationChannel
    {
        /// <summary>
        /// Delivery kinds. getChannelSettings only ever picks None, the E-Mail, E-Brief and Mein
        /// Recht App variants, GoApp, OfficeApp, EMandantenAkte, beA, WebAkte or OMAApp. The
        /// remaining values are never chosen by the lookup here.
        /// </summary>
        public enum ChannelType
        {
            None,
            EMailNoEncryption,
            EMailStandardEncryption,
            EMailPasswordEncryption,
            EBriefNoEncryption,
            EBriefStandardEncryption,
            EBriefPasswordEncryption,
            beA,
            MandantenApp,   // wird derzeit nicht mehr unterstützt
            GoApp,
            WebAkte,
            Undefined,
            EMailAdobeEncryption,
            EBriefAdobeEncryption,
            EGVP,
            OfficeApp,
            EMandantenAkte,
            OMAApp,
            MeinRechtAppNoEncryption,
            MeinRechtAppStandardEncryption,
            MeinRechtAppPasswordEncryption,
            MeinRechtAppAdobeEncryption,
            // Further kinds the E-Versand window of 044 tells apart (route offers, lock picture).
            Client,
            Signatur,
            Karteikasten,
            Kastengruppe,
            UserGroups,
            EComAkten,
            EComAnderer,
            EComMandanten,
            EComSachbearbeiter,
            TelefaxServer,
            Telefax
        }
        /// <summary>
        /// Stays None when no branch matches. It also stays None when a route matches but its
        /// encryption bits fit none of the tested levels.
        /// </summary>
        private ChannelType type;
        /// <summary>
        /// Filled only by the E-Brief flag branch, the Password and Adobe encryption branches and
        /// the OMAApp branch. Otherwise it keeps the empty string set at the start of the lookup.
        /// </summary>
        private string password;
        private string eMail;
        /// <summary>
        /// The GoApp fields are set only when the GoApp branch accepts the salutation key;
        /// otherwise they stay null.
        /// </summary>
        private string rmoKundennummer;
        private string rmoBenutzernummer;
        private string goAppEMail;
        private string rmoBenutzerVornameNachname;
        private string omaAppEMail;
        private bool meinRechtApp;

        public ChannelType Type
        {
            get { return this.type; }
            set { this.type = value; }
        }

        public string Password
        {
            get { return this.password; }
            set { this.password = value; }
        }

        public string EMail
        {
            get { return this.eMail; }
            set { this.eMail = value; }
        }

        public string RMOKundennummer
        {
            get { return this.rmoKundennummer; }
            set { this.rmoKundennummer = value; }
        }

        public string RMOBenutzernummer
        {
            get { return this.rmoBenutzernummer; }
            set { this.rmoBenutzernummer = value; }
        }

        public string GoAppEMail
        {
            get { return this.goAppEMail; }
            set { this.goAppEMail = value; }
        }

        public string RMOBenutzerVornameNachname
        {
            get { return this.rmoBenutzerVornameNachname; }
            set { this.rmoBenutzerVornameNachname = value; }
        }

        public string OmaAppEMail
        {
            get { return this.omaAppEMail; }
            set { this.omaAppEMail = value; }
        }
        public bool MeinTechtApp
        {
            get { return this.meinRechtApp; }
            set { this.meinRechtApp = value; }
        }
        /// <summary>
        /// The lookup runs immediately, so each instance reflects the address settings as they were
        /// when it was constructed.
        /// </summary>
        public CommunicationChannel(int adressnummer)
        {
            getChannelSettings(adressnummer);
        }

        /// <summary>
        /// Resets type, password and eMail first, so that an address with no matching route yields
        /// None with empty strings.
        /// </summary>
        private void getChannelSettings(int adressnummer)
        {
            type = ChannelType.None;
            password = string.Empty;
            eMail = string.Empty;

            if (!string.IsNullOrEmpty(adressnummer.ToString()))
            {
                // The address is requested with the number as text. eMail is taken from its MAIL
                // field, whatever route is found.
                AdressenClass adressesDll = new AdressenClass();
                Adresse address = new Adresse();
                adressesDll.GetAdresse(adressnummer.ToString(), ref address, "", "", false, true);
                this.eMail = address.MAIL;

                // Priority order: E-Brief flag, E-Brief id, E-Mail, GoApp, OfficeApp,
                // EMandantenAkte, beA, WebAkte, OMAApp, Mein Recht App. The first matching branch
                // wins and the rest are skipped. For example, an address with both the EBRIEF and
                // BEA bits becomes EBriefPasswordEncryption.
                if ((address.Zustellung & galvolin.stm.RMADRZUSTELLUNG.RMAZ_EBRIEF) == RMADRZUSTELLUNG.RMAZ_EBRIEF)
                {
                    type = ChannelType.EBriefPasswordEncryption;
                    password = ((string)address.GetProperty("sEBriefPasswort"));
                }
                else if ((address.Zustellung & RMADRZUSTELLUNG.RMAZ_EBRIEF_ID) == RMADRZUSTELLUNG.RMAZ_EBRIEF_ID)
                {
                    // Encryption levels are tested as NONE by equality, then the RMOK2, USERPASS
                    // and QRC bits in that order. Example: a value with both the RMOK2 and
                    // USERPASS bits gives StandardEncryption and no password.
                    if (address.Zustellungsverschluesselung == AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RMAVSZ_NONE)   //#5689
                        type = ChannelType.EBriefNoEncryption;
                    else if ((address.Zustellungsverschluesselung & AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RMAVSZ_RMOK2) == AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RMAVSZ_RMOK2)
                        type = ChannelType.EBriefStandardEncryption;
                    else if ((address.Zustellungsverschluesselung & AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RMAVSZ_USERPASS) == AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RMAVSZ_USERPASS)
                    {
                        type = ChannelType.EBriefPasswordEncryption;
                        password = address.sZustellungspasswort;
                    }
                    else if ((address.Zustellungsverschluesselung & AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RMAVSZ_QRC) == AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RMAVSZ_QRC)
                    {
                        type = ChannelType.EBriefAdobeEncryption;
                        password = address.sZustellungspasswort;
                    }
                }
                else if (((address.Zustellung & galvolin.stm.RMADRZUSTELLUNG.RMAZ_MAIL) == RMADRZUSTELLUNG.RMAZ_MAIL || (address.Zustellung & galvolin.stm.RMADRZUSTELLUNG.RMAZ_EBRIEF_ID) == galvolin.stm.RMADRZUSTELLUNG.RMAZ_EBRIEF_ID) &
                    ((address.Zustellung & galvolin.stm.RMADRZUSTELLUNG.RMAZ_GOAPP) == 0))
                {   // RMAZ_EBRIEF_ID -> RICHTFILTER #5689
                    // This branch needs the GOAPP bit clear. An address with both the MAIL and
                    // GOAPP bits is therefore handled by the GoApp branch below instead.
                    if (address.Zustellungsverschluesselung == AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RMAVSZ_NONE)
                        type = ChannelType.EMailNoEncryption;
                    else if ((address.Zustellungsverschluesselung & AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RMAVSZ_RMOK2) == AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RMAVSZ_RMOK2)
                        type = ChannelType.EMailStandardEncryption;
                    else if ((address.Zustellungsverschluesselung & AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RMAVSZ_USERPASS) == AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RMAVSZ_USERPASS)
                    {
                        type = ChannelType.EMailPasswordEncryption;
                        password = address.sZustellungspasswort;
                    }
                    else if ((address.Zustellungsverschluesselung & AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RMAVSZ_QRC) == AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RMAVSZ_QRC)
                    {
                        type = ChannelType.EMailAdobeEncryption;
                        password = address.sZustellungspasswort;
                    }
                }
                else if (((address.Zustellung & galvolin.stm.RMADRZUSTELLUNG.RMAZ_GOAPP) == RMADRZUSTELLUNG.RMAZ_GOAPP))
                {
                    // GoApp is only taken for salutation keys "5", "6" and "7". For any other key
                    // the type stays None, and later branches such as beA are not tried, because
                    // this else-if has already matched.
                    if (address.AnrSchl == "5" || address.AnrSchl == "6" || address.AnrSchl == "7")
                    {
                        type = ChannelType.GoApp;
                        this.rmoKundennummer = ((string)address.GetProperty("sRMOKundenNummer"));
                        this.rmoBenutzernummer = (string)address.GetProperty("sRMOBenutzerNummer");
                        this.goAppEMail = (string)address.GetProperty("sGoAppEMail");
                        this.rmoBenutzerVornameNachname = (string)address.GetProperty("sRMOBenutzerVornameNachname");
                    }
                }
                else if ((address.Zustellung & galvolin.stm.RMADRZUSTELLUNG.RMAZ_OFFICEAPP) == galvolin.stm.RMADRZUSTELLUNG.RMAZ_OFFICEAPP)
                {
                    type = ChannelType.OfficeApp;
                }
                else if ((address.Zustellung & galvolin.stm.RMADRZUSTELLUNG.RMAZ_EMANDANTENAKTE) == galvolin.stm.RMADRZUSTELLUNG.RMAZ_EMANDANTENAKTE)
                {
                    type = ChannelType.EMandantenAkte;
                }
                else if ((address.Zustellung & galvolin.stm.RMADRZUSTELLUNG.RMAZ_BEA) == galvolin.stm.RMADRZUSTELLUNG.RMAZ_BEA && (!string.IsNullOrEmpty(address.BeaId)))
                {
                    // beA is only chosen when the address also has a non-empty beA id; otherwise
                    // the chain goes on to WebAkte.
                    type = ChannelType.beA;
                }
                else if ((address.Zustellung & galvolin.stm.RMADRZUSTELLUNG.RMAZ_WEBAKTE) == galvolin.stm.RMADRZUSTELLUNG.RMAZ_WEBAKTE && (address.Sel == "M"))
                {
                    // WebAkte, like Mein Recht App below, additionally requires Sel to be "M".
                    type = ChannelType.WebAkte;
                }
                else if ((address.Zustellung & galvolin.stm.RMADRZUSTELLUNG.RMAZ_OEMANDANTENAPP) == galvolin.stm.RMADRZUSTELLUNG.RMAZ_OEMANDANTENAPP)
                {
                    // OMAApp takes its e-mail address and password from named address properties,
                    // not from the delivery password.
                    type = ChannelType.OMAApp;
                    this.omaAppEMail = ((string)address.GetProperty("sAppAkteEMailAdresse"));
                    this.password = ((string)address.GetProperty("sAppAktePasswort"));
                }
                else if ((address.Zustellung & galvolin.stm.RMADRZUSTELLUNG.RMAZ_MEINRECHTAPP) == galvolin.stm.RMADRZUSTELLUNG.RMAZ_MEINRECHTAPP && (address.Sel == "M"))
                {
                    // Same encryption order as for E-Brief and E-Mail: NONE by equality, then
                    // RMOK2, USERPASS and QRC.
                    if (address.Zustellungsverschluesselung == AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RMAVSZ_NONE)
                        type = ChannelType.MeinRechtAppNoEncryption;
                    else if ((address.Zustellungsverschluesselung & AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RMAVSZ_RMOK2) == AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RMAVSZ_RMOK2)
                        type = ChannelType.MeinRechtAppStandardEncryption;
                    else if ((address.Zustellungsverschluesselung & AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RMAVSZ_USERPASS) == AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RMAVSZ_USERPASS)
                    {
                        type = ChannelType.MeinRechtAppPasswordEncryption;
                        password = address.sZustellungspasswort;
                    }
                    else if ((address.Zustellungsverschluesselung & AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RMAVSZ_QRC) == AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RMAVSZ_QRC)
                    {
                        type = ChannelType.MeinRechtAppAdobeEncryption;
                        password = address.sZustellungspasswort;
                    }
                }
            }
        }
    }
}

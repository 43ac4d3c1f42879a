using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using galvolin.common.ramain;
using galvolin.stm;
using galvolin.tvp;
using galvolin.tvp.printword;
using Selvolio.beA.Export;
// galvolin.tvp declares an Absender and an Empfaenger of its own (xdomea); the beA ones are meant here.
using Absender = Selvolio.beA.Export.Absender;
using Empfaenger = Selvolio.beA.Export.Empfaenger;
using Selvolio.Central.EVersand;
using Selvolio.Office.Controls.Classes;

namespace Selvolio.Office.Controls
{
    /// <summary>
    /// View model of the E-Versand window and its attachment dialog: the beA senders, the recipients of the case with
    /// the channel stored for each address, the attachments, printers and print files. The lists are filled once, at
    /// construction, the way the E-Versand program's own dispatch window fills them.
    /// </summary>
    public class EVersandViewModel : ViewModelBase
    {
        private bool useSortFunction;
        private bool startWithZero;

        /// <summary>The first, empty entry stands for no dispatch channel chosen.</summary>
        public List<string> VersandwegList = new List<string>
        {
            "",
            "E-Brief",
            "E-Mail",
            "beA",
            "WebAkte",
            "EGVP",
            "Mein Recht App"
        };

        /// <summary>What happens with the attachments besides the dispatch; the window drops the print entries where it cannot print.</summary>
        public ObservableCollection<string> DruckTypeList { get; set; } = new ObservableCollection<string> { "E-Akte", "E-Akte/Drucken", "Drucken" };

        public ObservableCollection<EGVPDocumentsItem> Anlageliste { get; set; } = new ObservableCollection<EGVPDocumentsItem>();
        public List<Absender> Absenderliste { get; set; } = new List<Absender>();
        public List<Adressat> AdressatenListe { get; set; } = new List<Adressat>();
        public string Aktennummer { get; set; }
        public int Adressnummer { get; set; }
        public clsAkte Akte { get; set; }
        public Druckparameter2017 Druckparameter { get; set; }
        public Dictionary<string, PrinterInfo> PrinterList { get; set; } = new Dictionary<string, PrinterInfo>();
        /// <summary>Print file name and its format (RTF, DOC, DOCX).</summary>
        public Dictionary<string, string> DruckdateiList { get; set; } = new Dictionary<string, string>();
        public List<int> AnsprechpartnerList { get; set; } = new List<int>();
        public FileFormat SelectedDDFileFormat { get; set; }
        public int SelectedPrinterIndex { get; set; } = -1;
        public int SelectedAbsenderIndex { get; set; } = -1;
        public int SelectedEmpfaengerIndex { get; set; } = -1;
        public string SelectedBeteiligtenkurzel { get; set; }

        public bool UseSortFunction { get => useSortFunction; set => SetProperty(ref useSortFunction, value); }
        public bool StartWithZero { get => startWithZero; set => SetProperty(ref startWithZero, value); }

        public EVersandViewModel()
        {
        }

        public EVersandViewModel(string aktennummer, int adressnummer, Druckparameter2017 druckparameter, Dictionary<string, PrinterInfo> printerList, Dictionary<string, string> druckdateiList, List<int> ansprechpartnerList)
        {
            Aktennummer = aktennummer;
            Adressnummer = adressnummer;
            Druckparameter = druckparameter;
            PrinterList = printerList ?? new Dictionary<string, PrinterInfo>();
            DruckdateiList = druckdateiList ?? new Dictionary<string, string>();
            AnsprechpartnerList = ansprechpartnerList ?? new List<int>();
            GetData();
        }

        /// <summary>
        /// Senders first (the logged-in user preselected), then one recipient per party of the case with its address,
        /// the contact persons named in AnsprechpartnerList, and last the passed address if no party holds it.
        /// </summary>
        private void GetData()
        {
            int index = -1;
            foreach (UserInfo user in ((IBeaUtil)new BeaUtil()).GetLawyersWithBea())
            {
                index++;
                Absenderliste.Add(new Absender(user.User.Benutzernummer, user.User.SName, user.User.Nachname, user.User.EMail, user.Address.BeaId));
                if (user.User.Benutzernummer == RARuntime.Instance.RABenutzer.lNummer)
                    SelectedAbsenderIndex = index;
            }

            AdressenClass adressen = new AdressenClass();
            if (!string.IsNullOrEmpty(Aktennummer))
            {
                Akte = new clsAktenroutinen().getakte_net(Aktennummer, clsAktenroutinen.raEnumlleseart.ohnedateisystem_open);
                foreach (clsAktenbeteiligter beteiligter in Akte.colAktenbeteiligte)
                {
                    Adresse a = new Adresse();
                    adressen.GetAdresse(beteiligter.lAdressnummer.ToString(), ref a, "", "", false, true);
                    string betreff = !string.IsNullOrEmpty(beteiligter.sBetreffzeile1) && beteiligter.sBetreffzeile1.StartsWith("*") ? beteiligter.sBetreffzeile2 : beteiligter.sBetreffzeile1;
                    if (beteiligter.lAdressnummer == Adressnummer)
                        SelectedBeteiligtenkurzel = beteiligter.sKennzeichen;
                    AdressatenListe.Add(new Adressat(beteiligter.lAdressnummer, a.Vor_Nachname, a.IAnr, beteiligter.sKennzeichen ?? "", "", (a.MAIL ?? "").Trim(), Aktennummer, GetSaveID(a.BeaId, a.sGovelloID), beteiligter.lAdressnummer == Adressnummer, "", betreff, a.AnrSchl));
                    foreach (clsAnsprechpartner ansprechpartner in a.colAnsprechpartner)
                    {
                        if (ansprechpartner != null && AnsprechpartnerList.Contains(ansprechpartner.lAnsprechpartnerNr))
                            AdressatenListe.Add(new Adressat(ansprechpartner.lAdressnummer, "ANSP " + (ansprechpartner.sTitel + " " + ansprechpartner.sVorname + " " + ansprechpartner.sNachname).Trim(), ansprechpartner.sBriefanrede, "", "", (ansprechpartner.E_Mail ?? "").Trim(), Aktennummer, ansprechpartner.BeaId, true, ansprechpartner.lAnsprechpartnerZurAdresse + "/" + ansprechpartner.lAnsprechpartnerNr, betreff, a.AnrSchl));
                    }
                }
            }

            if (Adressnummer != 0 && !AdressatenListe.Any(x => x.Adressnummer == Adressnummer))
            {
                Adresse a = new Adresse();
                adressen.GetAdresse(Adressnummer.ToString(), ref a, "", "", false, true);
                AdressatenListe.Add(new Adressat(Adressnummer, a.Vor_Nachname, a.IAnr, "", "", (a.MAIL ?? "").Trim(), Aktennummer, GetSaveID(a.BeaId, a.sGovelloID), true, "", "", a.AnrSchl));
            }

            if (AdressatenListe.Any(x => x.IsSelected))
                SelectedEmpfaengerIndex = 0;
        }

        /// <summary>The beA id if set, else the Govello id, else empty.</summary>
        private static string GetSaveID(string beaID, string govelloID)
        {
            if (!string.IsNullOrEmpty(beaID))
                return beaID;
            return govelloID ?? string.Empty;
        }
    }
}

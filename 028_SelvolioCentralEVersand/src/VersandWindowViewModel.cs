/*
 * Builds the lists behind a sending dialog for one case file. These are the senders returned by
 * GetLawyersWithBea, the internal users from Helper.GetUsersWithAnAddress, and the recipients
 * (Empfaengerliste) and addressees (AdressatenListe) drawn from the file's active participants,
 * their representatives and their contact persons. The five-argument constructor stores the file
 * number, preselected address number, court reference, attachments and contact numbers, then calls
 * GetData, which fills every list and selection index in one pass. Each entry's ID is the beA ID
 * if set, otherwise the Govello ID. Flags mark whether the entry is checked and whether it counts
 * as the preselected one. Only two properties raise PropertyChanged, so callers that change other
 * state must call RefreshProperty themselves.
 */
using Selvolio.beA.Export;
using System;
using System.Collections.Generic;
using System.Linq;
using galvolin.common;
using galvolin.common.ramain;
using galvolin.common.contracts;
using galvolin.stm;
using talrevik.stm;
using galvolin.stm.Sachbearbeiter;
using System.ComponentModel;
using galvolin.stm.eakte;
using galvolin.common.xptrace;

namespace Selvolio.Central.EVersand
{
    /// <summary>
    /// Loading happens once, in the constructor. Setting Aktennummer, Adressennummer or
    /// Gerichtskennzeichen afterwards changes only the stored value and does not rebuild any list.
    /// </summary>
    class VersandWindowViewModel : INotifyPropertyChanged
    {
        /// <summary>
        /// Number of the file whose participants are read. When it is null or empty, GetData skips
        /// the whole participant section and only fills senders, users and the extra-address step.
        /// </summary>
        private string aktennummer;
        /// <summary>
        /// Address number to preselect. GetData compares it with participants, representatives and
        /// contacts to set selection and validID flags. A value of 0 also skips the extra-address
        /// step at the end of GetData.
        /// </summary>
        private int adressennummer;
        /// <summary>
        /// Contact-person numbers to preselect. GetData calls Contains on this list for every
        /// contact that passes its filter, so a null list makes that call throw and ends loading
        /// through the catch block.
        /// </summary>
        private List<int> ansprechpartnerList;
        /// <summary>
        /// Sender, user and recipient indices use -1 for "nothing chosen". GetData resets the
        /// sender and recipient indices to -1 before searching, but not the user index.
        /// </summary>
        private int selectedAbsenderIndex;
        private int selectedBenutzerIndex;
        /// <summary>
        /// Participant code of the preselected address. When several participants reach one of the
        /// assignments in GetData, the last one processed wins.
        /// </summary>
        private string selectedBeteiligtenkurzel;
        private int selectedEmpfaengerIndex;
        private string aktenbezeichnung;
        /// <summary>
        /// Court reference passed in by the caller. GetData compares it with sBetreffzeile1 of each
        /// court-type participant to decide which court entry is preselected.
        /// </summary>
        private string gerichtskennzeichen;
        private List<Absender> absenderliste;
        private List<Empfaenger> benutzerliste;
        private List<Empfaenger> empfaengerliste;
        private List<Adressat> adressatenListe;
        private clsAkte akte;
        private List<Anlage> anlagenliste;
        /// <summary>
        /// Only UseSortFunkction and Anlagenstempel raise PropertyChanged in their setters;
        /// DeleteFiles and the other properties are silent.
        /// </summary>
        private bool useSortFunkction;
        private bool anlagenstempel;
        private bool deleteFiles;

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Trace output for this class; every Monitor call below is guarded by RADebugFlag, so
        /// nothing is written unless debugging is switched on.
        /// </summary>
        XPTrace xpTrace = new XPTrace("VersandWindowViewModel", XPtraceAssemblyDebug.EVersand);
        /// <summary>
        /// Fixed set of nine transport options offered for choice. It is a public field rather than
        /// a property, and it is created anew for each instance.
        /// </summary>
        public List<string> VersandwegList = new List<string>
        {
            "",
            "E-Brief",
            "E-Mail",
            "beA",
            "WebAkte",
            "EGVP",
            "OfA",
            "Online Mandantenkonto",
            "Mein Recht App"
        };

        /// <summary>
        /// Leaves every list null and every index 0; nothing is loaded, so callers must fill the
        /// properties themselves.
        /// </summary>
        public VersandWindowViewModel()
        {
        }

        /// <summary>
        /// The fields are assigned before GetData runs because GetData reads aktennummer,
        /// adressennummer, gerichtskennzeichen and ansprechpartnerList while building the lists.
        /// </summary>
        public VersandWindowViewModel(string aktennummer, int adressennummer, string gerichtskennzeichen, List<Anlage> anlagenliste, List<int> ansprechpartnerList)
        {
            this.aktennummer = aktennummer;
            this.adressennummer = adressennummer;
            this.anlagenliste = anlagenliste;
            this.gerichtskennzeichen = gerichtskennzeichen;
            this.ansprechpartnerList = ansprechpartnerList;
            // Any failure inside GetData is caught there, so the constructor always returns,
            // possibly with partly filled lists.
            GetData();
        }

        /// <summary>
        /// Plain wrappers without change notification; replacing a list through these setters does
        /// not update a bound view unless RefreshProperty is called.
        /// </summary>
        public String Aktennummer { get => aktennummer; set => aktennummer = value; }
        public int Adressennummer { get => adressennummer; set => adressennummer = value; }
        public List<int> AnsprechpartnerList { get => ansprechpartnerList; set => ansprechpartnerList = value; }
        public int SelectedAbsenderIndex { get => selectedAbsenderIndex; set => selectedAbsenderIndex = value; }
        public int SelectedBenutzerIndex { get => selectedBenutzerIndex; set => selectedBenutzerIndex = value; }
        public String SelectedBeteiligtenkurzel { get => selectedBeteiligtenkurzel; set => selectedBeteiligtenkurzel = value; }
        public int SelectedEmpfaengerIndex { get => selectedEmpfaengerIndex; set => selectedEmpfaengerIndex = value; }
        public string Aktenbezeichnung { get => aktenbezeichnung; set => aktenbezeichnung = value; }
        public string Gerichtskennzeichen { get => gerichtskennzeichen; set => gerichtskennzeichen = value; }
        public List<Absender> Absenderliste { get => absenderliste; set => absenderliste = value; }
        public List<Empfaenger> Benutzerliste { get => benutzerliste; set => benutzerliste = value; }
        public List<Empfaenger> Empfaengerliste { get => empfaengerliste; set => empfaengerliste = value; }
        public List<Adressat> AdressatenListe { get => adressatenListe; set => adressatenListe = value; }
        public clsAkte Akte { get => akte; set => akte = value; }
        public List<Anlage> Anlagenliste { get => anlagenliste; set => anlagenliste = value; }

        /// <summary>
        /// Setting these two flags notifies listeners right away, so a bound check box reflects the
        /// change without an explicit refresh.
        /// </summary>
        public bool UseSortFunkction { get => useSortFunkction; set { useSortFunkction = value; OnPropertyChanged("UseSortFunction"); } }
        public bool Anlagenstempel { get => anlagenstempel; set { anlagenstempel = value; OnPropertyChanged("Anlagenstempel"); } }

        public bool DeleteFiles { get => deleteFiles; set => deleteFiles = value; }
        /// <summary>
        /// Read-only pass-through to Global.PriorityList; every read returns whatever that global
        /// holds at that moment.
        /// </summary>
        public Dictionary<string, string> Prioritaetenliste { get => Global.PriorityList; }

        /// <summary>
        /// The null check covers the case where no view has subscribed yet; raising with no
        /// subscribers then does nothing.
        /// </summary>
        protected void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Lets a caller force a bound view to re-read a property, for example after filling or
        /// editing a list in place, since most setters here raise no event.
        /// </summary>
        public void RefreshProperty(string propertyName)
        {
            NotifyPropertyChanged(propertyName);
        }

        /// <summary>
        /// Runs in a fixed order: senders first, then internal users, then the file's participants
        /// (only with a file number), then the extra address for Adressennummer, and finally the
        /// recipient index. Later steps depend on the indices and flags left by earlier ones.
        /// </summary>
        private void GetData()
        {
            // Any exception aborts the rest of the method; the lists keep the entries added so
            // far, and the message is traced only when debugging is on.
            try
            {
                if (xpTrace.RADebugFlag())
                {
                    xpTrace.Monitor("GetData", "Start");
                }
                // A new list replaces any previous one, so this method is meant to be called once
                // per instance.
                Absenderliste = new List<Absender>();
                var users = ((IBeaUtil)new BeaUtil()).GetLawyersWithBea();
                // Starting at -1 and incrementing before each add keeps count equal to the index
                // of the entry just added. If no lawyer matches, both indices stay -1.
                var count = -1;
                selectedAbsenderIndex = selectedEmpfaengerIndex = count;
                foreach (var user in users)
                {
                    count++;
                    Absenderliste.Add(new Absender(user.User.Benutzernummer, user.User.SName, user.User.Nachname, user.User.EMail, user.Address.BeaId));
                    // Preselects the logged-in user as sender. Example: three lawyers are returned
                    // and the current user is the second, so count is 1 when it matches and
                    // selectedAbsenderIndex becomes 1. If the user is not in the list, the index
                    // stays -1 and the file-based search below takes over.
                    if (user.User.Benutzernummer == RARuntime.Instance.RABenutzer.lNummer)
                    {
                        selectedAbsenderIndex = count;
                    }
                }
                Benutzerliste = new List<Empfaenger>();
                // Each user becomes a checked, valid entry. A user without an address record gets
                // address number 0 and an empty ID. A user with an address uses its number and beA
                // ID, and that number goes through Convert.ToInt32, so a non-numeric value throws
                // and ends GetData. A missing e-mail adds a note to the display name.
                var ausgangspostbearbeiter = Helper.GetUsersWithAnAddress();
                foreach (var ap in ausgangspostbearbeiter)
                {
                    if (ap.Address == null)
                    {
                        if (string.IsNullOrEmpty(ap.User.EMail))
                            Benutzerliste.Add(new Empfaenger(adressennummer: 0, empfaengerkurzel: ap.User.SName + " (keine E-Mail Adresse hinterlegt)", mail: "", id: "", anrede: "", beteiligtenart: "", isSelected: true, validID: true));
                        else Benutzerliste.Add(new Empfaenger(adressennummer: 0, empfaengerkurzel: ap.User.SName, mail: ap.User.EMail, id: "", anrede: "", beteiligtenart: "", isSelected: true, validID: true));
                    }
                    else Benutzerliste.Add(new Empfaenger(adressennummer: Convert.ToInt32(ap.Address.Nr), empfaengerkurzel: string.IsNullOrEmpty(ap.User.EMail) ? $"{ap.User.SName} (keine E-Mail Adresse hinterlegt)" : ap.User.SName, mail: ap.User.EMail, id: ap.Address.BeaId, anrede: "", beteiligtenart: ap.Address.IAnr, isSelected: true, validID: true));
                }

                // Created before the file check so AdressatenListe is an empty list rather than
                // null when no file number was given.
                AdressatenListe = new List<Adressat>();
                if (xpTrace.RADebugFlag())
                {
                    xpTrace.Monitor("GetData", "Empfänger");
                }
                Empfaengerliste = new List<Empfaenger>();
                // Reset so the extra-address and index steps later see a clean counter; the search
                // loops below reset it again before each scan.
                count = -1;
                // Everything up to the extra-address step needs a loaded file, so it is skipped
                // entirely without a file number.
                if (!string.IsNullOrEmpty(aktennummer))
                {
                    // Akte holen
                    this.akte = ((dynamic)new clsAktenroutinen()).getakte_net(aktennummer, clsAktenroutinen.raEnumlleseart.ohnedateisystem_open);
                    // The routine object is used through dynamic, so getakte_net is bound at run
                    // time and a wrong signature shows up only as an exception here.
                    Aktenbezeichnung = akte.sAktenkurzbezeichnung_1;
                    // Fallback when the logged-in user was not found among the senders: it finds
                    // the file's case handlers in the case-handler collection and picks the first
                    // sender whose user number belongs to one of them.
                    if (selectedAbsenderIndex == -1)
                    {
                        // The outer loop runs over all case handlers. With a handler list on the
                        // file, the first match in that list ends all loops through the chain of
                        // breaks. Without one, the single sAktensachbearbeiter field is compared
                        // instead.
                        foreach (galvolin.stm.Sachbearbeiter.clsSachbearbeiter sachbearbeiter in new galvolin.stm.Sachbearbeiter.colSachbearbeiter())
                        {
                            if (akte.colSBsZurAkte.Count > 0)
                            {
                                foreach (var sb in akte.colSBsZurAkte)
                                {
                                    if (sachbearbeiter.AktenSachbearbeiter == sb.sAktensachbearbeiter)
                                    {
                                        // The sender list is scanned from the start for each
                                        // candidate handler; count again equals the index of the
                                        // current user.
                                        count = -1;
                                        foreach (var user in users)
                                        {
                                            count++;
                                            if (user.User.Benutzernummer == sachbearbeiter.iBenutzerNr)
                                            {
                                                selectedAbsenderIndex = count;
                                                break;
                                            }
                                        }
                                        // This break and the one after the inner loop stop the
                                        // search as soon as an index has been found, so the first
                                        // matching handler in collection order wins.
                                        if (selectedAbsenderIndex >= 0)
                                        {
                                            break;
                                        }
                                    }
                                }
                                if (selectedAbsenderIndex >= 0)
                                {
                                    break;
                                }
                            }
                            else
                            {
                                // This branch has no break, so every matching handler and every
                                // user with that number overwrites the index, and the last match
                                // in loop order is kept.
                                if (sachbearbeiter.AktenSachbearbeiter == akte.sAktensachbearbeiter)
                                {
                                    count = -1;
                                    foreach (var user in users)
                                    {
                                        count++;
                                        if (user.User.Benutzernummer == sachbearbeiter.iBenutzerNr)
                                        {
                                            selectedAbsenderIndex = count;
                                        }
                                    }
                                }
                            }
                        }
                    }

                    // Same search as for the sender, but the index is taken from
                    // RARuntime.Instance.RABenutzer.Users, so it refers to that user collection
                    // and not to Benutzerliste.
                    if (selectedBenutzerIndex == -1)
                    {
                        foreach (galvolin.stm.Sachbearbeiter.clsSachbearbeiter sachbearbeiter in new galvolin.stm.Sachbearbeiter.colSachbearbeiter())
                        {
                            if (akte.colSBsZurAkte.Count > 0)
                            {
                                foreach (var sb in akte.colSBsZurAkte)
                                {
                                    if (sachbearbeiter.AktenSachbearbeiter == sb.sAktensachbearbeiter)
                                    {
                                        count = -1;
                                        foreach (var user in RARuntime.Instance.RABenutzer.Users)
                                        {
                                            count++;
                                            if (user.Benutzernummer == sachbearbeiter.iBenutzerNr)
                                            {
                                                selectedBenutzerIndex = count;
                                                break;
                                            }
                                        }
                                        if (selectedBenutzerIndex >= 0)
                                        {
                                            break;
                                        }
                                    }
                                }
                                if (selectedBenutzerIndex >= 0)
                                {
                                    break;
                                }
                            }
                            else
                            {
                                if (sachbearbeiter.AktenSachbearbeiter == akte.sAktensachbearbeiter)
                                {
                                    count = -1;
                                    foreach (var user in RARuntime.Instance.RABenutzer.Users)
                                    {
                                        count++;
                                        if (user.Benutzernummer == sachbearbeiter.iBenutzerNr)
                                        {
                                            selectedBenutzerIndex = count;
                                        }
                                    }
                                }
                            }
                        }
                    }

                    // These flags live across all participants. isSelected becomes true once any
                    // court's reference matched gerichtskennzeichen; gerichtIsSelected becomes
                    // true once that court also has the preselected address. Later participants
                    // read both.
                    string beteilgtenkuerzel = string.Empty;
                    bool isSelected = false;
                    bool gerichtIsSelected = false;
                    // Only participants that are not deactivated are turned into recipients and
                    // addressees.
                    foreach (var aktenbeteiligter in akte.colAktenbeteiligte.Where(ab => !ab.bDeaktiviert))
                    {
                        var adr = new AdressenClass();
                        var a = new Adresse();
                        // Fills the address record a for this participant; its beA ID, Govello ID,
                        // mail and name drive every entry built below.
                        adr.GetAdresse(aktenbeteiligter.lAdressnummer.ToString(), ref a, "", "", false);

                        // Built fresh for each participant and holds at most one entry, keyed by
                        // the address's lRechtsschutzAdrNr.
                        var ersatzIdDict = new Dictionary<int, Helper.Beteiligtengruppe>();

                        // Both start empty for each participant; they stay empty unless the
                        // participant is one of the court types checked next.
                        var gerichtskennzeichenWithBracket = string.Empty;
                        var isGerichtSelected = false;
                        // Court-type participants carry their reference in sBetreffzeile1. The
                        // bracket text built here is appended to display names and also acts as
                        // the marker that this is a court entry.
                        if (aktenbeteiligter.lBeteiligtenArt == RABeteiligtenArt.Gericht || aktenbeteiligter.lBeteiligtenArt == RABeteiligtenArt.Amtsgericht || aktenbeteiligter.lBeteiligtenArt == RABeteiligtenArt.Landgericht || aktenbeteiligter.lBeteiligtenArt == RABeteiligtenArt.Oberlandesgericht || aktenbeteiligter.lBeteiligtenArt == RABeteiligtenArt.Justizbehoerde)//GKZ
                        {
                            if (xpTrace.RADebugFlag())
                            {
                                xpTrace.Monitor("GetData", "GKZ", aktenbeteiligter.sBetreffzeile1 + "-" + gerichtskennzeichen);
                            }
                            if (!string.IsNullOrEmpty(aktenbeteiligter.sBetreffzeile1))
                            {
                                // Example: gerichtskennzeichen "5 O 1/20" and sBetreffzeile1 "5 O
                                // 1/20" give the bracket " (5 O 1/20)" and mark this court as the
                                // chosen one. A different reference only produces its own bracket
                                // text.
                                if (aktenbeteiligter.sBetreffzeile1 == gerichtskennzeichen)
                                {
                                    gerichtskennzeichenWithBracket = $" ({gerichtskennzeichen})";
                                    isGerichtSelected = true;
                                    // Records that the chosen court is also the preselected
                                    // address, which stops the court entries without bracket
                                    // further down from being preselected as well.
                                    if (aktenbeteiligter.lAdressnummer == adressennummer)
                                    {
                                        gerichtIsSelected = true;
                                    }
                                    isSelected = true;
                                }
                                else if (!string.IsNullOrEmpty(aktenbeteiligter.sBetreffzeile1))
                                {
                                    // A reference starting with "*" is not shown; the second
                                    // subject line is used in the bracket instead.
                                    if (aktenbeteiligter.sBetreffzeile1.StartsWith("*"))
                                    {
                                        gerichtskennzeichenWithBracket = $" ({aktenbeteiligter.sBetreffzeile2})";
                                    }
                                    else
                                    {
                                        gerichtskennzeichenWithBracket = $" ({aktenbeteiligter.sBetreffzeile1})";
                                    }
                                }
                            }
                        }

                        // The dictionary holds at most the one key added here. The two Contains
                        // checks below succeed only when that key equals the participant's own
                        // address number and the group matches. In that case the participant
                        // object is rewritten in memory as client or opponent with mark "RSV",
                        // which changes the code and type strings used afterwards.
                        if (a.lRechtsschutzAdrNr > 0)
                        {
                            ersatzIdDict.Add(a.lRechtsschutzAdrNr, Helper.GetBeteiligtengruppe(aktenbeteiligter.lBeteiligtenArt.ToString()));
                        }
                        if (ersatzIdDict.Contains(new KeyValuePair<int, Helper.Beteiligtengruppe>(aktenbeteiligter.lAdressnummer, Helper.Beteiligtengruppe.Mandanten)))
                        {
                            aktenbeteiligter.lBeteiligtenArt = RABeteiligtenArt.Mandant;
                            aktenbeteiligter.sKennzeichen = "RSV";
                        }
                        if (ersatzIdDict.Contains(new KeyValuePair<int, Helper.Beteiligtengruppe>(aktenbeteiligter.lAdressnummer, Helper.Beteiligtengruppe.Gegner)))
                        {
                            aktenbeteiligter.lBeteiligtenArt = RABeteiligtenArt.Gegner;
                            aktenbeteiligter.sKennzeichen = "RSV";
                        }

                        // A beA ID takes precedence over a Govello ID; the third branch handles an
                        // address with neither, and each branch builds its recipient with the ID
                        // it checked.
                        if (a.BeaId != string.Empty)
                        {
                            // For the preselected address, a court entry is valid only if its
                            // reference matched gerichtskennzeichen. Example: address 40 appears
                            // as two courts, "5 O 1/20" (matching) and "7 C 2/20". The first gets
                            // validID true, the second false. Both stay checked.
                            if (Adressennummer == aktenbeteiligter.lAdressnummer && gerichtskennzeichenWithBracket != string.Empty)
                            {
                                selectedBeteiligtenkurzel = Helper.GetBeteiligtenkuerzel(aktenbeteiligter);
                                Empfaengerliste.Add(new Empfaenger(adressennummer: aktenbeteiligter.lAdressnummer, empfaengerkurzel: Helper.GetBeteiligtenkuerzel(aktenbeteiligter) + " " + a.Vor_Nachname + gerichtskennzeichenWithBracket, mail: a.MAIL.Trim(), id: a.BeaId, anrede: !aktenbeteiligter.sBetreffzeile1.StartsWith("*") ? aktenbeteiligter.sBetreffzeile1 : aktenbeteiligter.sBetreffzeile2, beteiligtenart: aktenbeteiligter.lBeteiligtenArt.ToString(), isSelected: true, validID: isGerichtSelected));
                            }
                            else if (Adressennummer == aktenbeteiligter.lAdressnummer && !isSelected)
                            {
                                // A non-court entry for the preselected address is valid only
                                // while no matching court has been seen, since isSelected keeps
                                // that state across participants.
                                selectedBeteiligtenkurzel = Helper.GetBeteiligtenkuerzel(aktenbeteiligter);
                                Empfaengerliste.Add(new Empfaenger(adressennummer: aktenbeteiligter.lAdressnummer, empfaengerkurzel: Helper.GetBeteiligtenkuerzel(aktenbeteiligter) + " " + a.Vor_Nachname + gerichtskennzeichenWithBracket, mail: a.MAIL.Trim(), id: a.BeaId, anrede: !aktenbeteiligter.sBetreffzeile1.StartsWith("*") ? aktenbeteiligter.sBetreffzeile1 : aktenbeteiligter.sBetreffzeile2, beteiligtenart: aktenbeteiligter.lBeteiligtenArt.ToString(), isSelected: true, validID: true));
                            }
                            else
                            {
                                // Any other participant with a beA ID is listed as checked but not
                                // valid for the preselection.
                                Empfaengerliste.Add(new Empfaenger(adressennummer: aktenbeteiligter.lAdressnummer, empfaengerkurzel: Helper.GetBeteiligtenkuerzel(aktenbeteiligter) + " " + a.Vor_Nachname + gerichtskennzeichenWithBracket, mail: a.MAIL.Trim(), id: a.BeaId, anrede: !aktenbeteiligter.sBetreffzeile1.StartsWith("*") ? aktenbeteiligter.sBetreffzeile1 : aktenbeteiligter.sBetreffzeile2, beteiligtenart: aktenbeteiligter.lBeteiligtenArt.ToString(), isSelected: true, validID: false));
                            }
                        }
                        else if (a.sGovelloID != string.Empty)
                        {
                            // Same three cases as the beA branch, but the Govello ID becomes the
                            // recipient ID.
                            if (Adressennummer == aktenbeteiligter.lAdressnummer && gerichtskennzeichenWithBracket != string.Empty)
                            {
                                selectedBeteiligtenkurzel = Helper.GetBeteiligtenkuerzel(aktenbeteiligter);
                                Empfaengerliste.Add(new Empfaenger(adressennummer: aktenbeteiligter.lAdressnummer, empfaengerkurzel: Helper.GetBeteiligtenkuerzel(aktenbeteiligter) + " " + a.Vor_Nachname + gerichtskennzeichenWithBracket, mail: a.MAIL.Trim(), id: a.sGovelloID, anrede: !aktenbeteiligter.sBetreffzeile1.StartsWith("*") ? aktenbeteiligter.sBetreffzeile1 : aktenbeteiligter.sBetreffzeile2, beteiligtenart: aktenbeteiligter.lBeteiligtenArt.ToString(), isSelected: true, validID: isGerichtSelected));
                            }
                            else if (Adressennummer == aktenbeteiligter.lAdressnummer && !isSelected)
                            {
                                selectedBeteiligtenkurzel = Helper.GetBeteiligtenkuerzel(aktenbeteiligter);
                                Empfaengerliste.Add(new Empfaenger(adressennummer: aktenbeteiligter.lAdressnummer, empfaengerkurzel: Helper.GetBeteiligtenkuerzel(aktenbeteiligter) + " " + a.Vor_Nachname + gerichtskennzeichenWithBracket, mail: a.MAIL.Trim(), id: a.sGovelloID, anrede: !aktenbeteiligter.sBetreffzeile1.StartsWith("*") ? aktenbeteiligter.sBetreffzeile1 : aktenbeteiligter.sBetreffzeile2, beteiligtenart: aktenbeteiligter.lBeteiligtenArt.ToString(), isSelected: true, validID: true));
                            }
                            else
                            {
                                Empfaengerliste.Add(new Empfaenger(adressennummer: aktenbeteiligter.lAdressnummer, empfaengerkurzel: Helper.GetBeteiligtenkuerzel(aktenbeteiligter) + " " + a.Vor_Nachname + gerichtskennzeichenWithBracket, mail: a.MAIL.Trim(), id: a.sGovelloID, anrede: !aktenbeteiligter.sBetreffzeile1.StartsWith("*") ? aktenbeteiligter.sBetreffzeile1 : aktenbeteiligter.sBetreffzeile2, beteiligtenart: aktenbeteiligter.lBeteiligtenArt.ToString(), isSelected: true, validID: false));
                            }
                        }
                        else if (a.sGovelloID == string.Empty || a.BeaId == string.Empty)
                        {
                            // Reached when neither ID check above passed. The participant is
                            // listed unchecked and invalid, without court bracket, but can still
                            // set the preselected participant code.
                            if (Adressennummer == aktenbeteiligter.lAdressnummer)
                            {
                                selectedBeteiligtenkurzel = Helper.GetBeteiligtenkuerzel(aktenbeteiligter);
                            }
                            Empfaengerliste.Add(new Empfaenger(adressennummer: aktenbeteiligter.lAdressnummer, empfaengerkurzel: Helper.GetBeteiligtenkuerzel(aktenbeteiligter) + " " + a.Vor_Nachname, mail: a.MAIL.Trim(), id: a.sGovelloID, anrede: !aktenbeteiligter.sBetreffzeile1.StartsWith("*") ? aktenbeteiligter.sBetreffzeile1 : aktenbeteiligter.sBetreffzeile2, beteiligtenart: aktenbeteiligter.lBeteiligtenArt.ToString(), isSelected: false, validID: false));
                        }

                        if (xpTrace.RADebugFlag())
                        {
                            xpTrace.Monitor("GetData", "Adressatenliste");
                        }
                        // Participants with sub-participants get their code in the display name
                        // and an empty code argument, so the court and extra-court checks that
                        // read the code do not apply to them.
                        if (aktenbeteiligter.lUnterbeteiligte > 0)
                        {
                            AdressatenListe.Add(new Adressat(aktenbeteiligter.lAdressnummer, Helper.GetBeteiligtenkuerzel(aktenbeteiligter) + " " + a.Vor_Nachname, a.IAnr, "", "", a.MAIL.Trim(), aktennummer, GetSaveID(a.BeaId, a.sGovelloID), aktenbeteiligter.lAdressnummer == adressennummer ? true : false, "", Helper.GetBetreff(akte, aktenbeteiligter, aktenbeteiligter.sBetreffzeile1), a.AnrSchl));
                        }
                        else
                        {
                            beteilgtenkuerzel = Helper.GetBeteiligtenkuerzel(aktenbeteiligter);
                            // Codes starting with I, VG or GE are treated as courts when a bracket
                            // exists. Their names are shortened, and the bracket becomes a dash
                            // suffix.
                            if ((beteilgtenkuerzel.StartsWith("I") || beteilgtenkuerzel.StartsWith("VG") || beteilgtenkuerzel.StartsWith("GE")) && gerichtskennzeichenWithBracket != string.Empty)
                            {
                                if (isGerichtSelected)
                                {
                                    // Clears IsSelected on every addressee added so far, so the
                                    // chosen court becomes the only selected one; ToList forces
                                    // the lazy Select to run, without it no flag would change.
                                    AdressatenListe.Where(c => c.IsSelected).Select(c => { c.IsSelected = false; return c; }).ToList();
                                }
                                // Example: "Amtsgericht X" with bracket " (5 O 1/20)" becomes "AG
                                // X" plus "  - 5 O 1/20" (the bracket's leading space is kept). It
                                // is selected only for the preselected address and the matching
                                // reference.
                                AdressatenListe.Add(new Adressat(aktenbeteiligter.lAdressnummer, a.Vor_Nachname.Replace("Amtsgericht", "AG").Replace("Landgericht", "LG").Trim() + gerichtskennzeichenWithBracket.Replace("(", " - ").Replace(")", ""), a.IAnr, beteilgtenkuerzel, "", a.MAIL.Trim(), aktennummer, GetSaveID(a.BeaId, a.sGovelloID), aktenbeteiligter.lAdressnummer == adressennummer & isGerichtSelected ? true : false, "", Helper.GetBetreff(akte, aktenbeteiligter, aktenbeteiligter.sBetreffzeile1), a.AnrSchl));
                            }
                            else if ((beteilgtenkuerzel.StartsWith("I") || beteilgtenkuerzel.StartsWith("VG") || beteilgtenkuerzel.StartsWith("GE")) && gerichtskennzeichenWithBracket == string.Empty)
                            {
                                // A court-like code without reference is selected for the
                                // preselected address only if no matching court with that address
                                // came earlier.
                                AdressatenListe.Add(new Adressat(aktenbeteiligter.lAdressnummer, a.Vor_Nachname.Replace("Amtsgericht", "AG").Replace("Landgericht", "LG").Trim() + gerichtskennzeichenWithBracket.Replace("(", " - ").Replace(")", ""), a.IAnr, beteilgtenkuerzel, "", a.MAIL.Trim(), aktennummer, GetSaveID(a.BeaId, a.sGovelloID), aktenbeteiligter.lAdressnummer == adressennummer && !gerichtIsSelected ? true : false, "", Helper.GetBetreff(akte, aktenbeteiligter, aktenbeteiligter.sBetreffzeile1), a.AnrSchl));
                            }
                            else
                            {
                                // All other participants are selected exactly when their address
                                // is the preselected one.
                                AdressatenListe.Add(new Adressat(aktenbeteiligter.lAdressnummer, a.Vor_Nachname, a.IAnr, beteilgtenkuerzel, "", a.MAIL.Trim(), aktennummer, GetSaveID(a.BeaId, a.sGovelloID), aktenbeteiligter.lAdressnummer == adressennummer ? true : false, "", Helper.GetBetreff(akte, aktenbeteiligter, aktenbeteiligter.sBetreffzeile1), a.AnrSchl));
                            }
                        }

                        if (xpTrace.RADebugFlag())
                        {
                            xpTrace.Monitor("GetData", "Vertreter");
                        }
                        // A Ver value starting with "A" lists representative address numbers.
                        // Example: "A12,34" becomes ["12","34"], and each number is loaded and
                        // listed with a "(Vertreter)" suffix.
                        if (a.Ver != string.Empty && a.Ver.StartsWith("A"))
                        {
                            var vertreters = a.Ver.Remove(0, 1).Split(',');
                            foreach (string vertreter in vertreters)
                            {
                                var v = new Adresse();
                                adr.GetAdresse(vertreter, ref v, "");
                                // The same beA-then-Govello precedence applies to representatives.
                                // For the preselected participant, entries use the participant's
                                // address number and are valid; otherwise they use the
                                // representative's own number, or 0 when it is empty.
                                if (v.BeaId != string.Empty)
                                {
                                    if (Adressennummer == aktenbeteiligter.lAdressnummer)
                                    {
                                        Empfaengerliste.Add(new Empfaenger(adressennummer: aktenbeteiligter.lAdressnummer, empfaengerkurzel: Helper.GetBeteiligtenkuerzel(aktenbeteiligter) + " " + v.Vor_Nachname + " (Vertreter)", mail: v.MAIL.Trim(), id: v.BeaId, anrede: aktenbeteiligter.sBetreffzeile1, beteiligtenart: aktenbeteiligter.lBeteiligtenArt.ToString(), isSelected: true, validID: true));
                                        AdressatenListe.Add(new Adressat(aktenbeteiligter.lAdressnummer, Helper.GetBeteiligtenkuerzel(aktenbeteiligter) + " (Vertreter: " + v.Vor_Nachname + ")", v.IAnr, "", "Vertreter", v.MAIL.Trim(), aktennummer, GetSaveID(v.BeaId, v.sGovelloID), aktenbeteiligter.lAdressnummer == adressennummer ? true : false, "", Helper.GetBetreff(akte, aktenbeteiligter, aktenbeteiligter.sBetreffzeile1), a.AnrSchl));
                                        continue;
                                    }
                                    else
                                    {
                                        // Inside this branch the participant is not the
                                        // preselected address, so the addressee's selection
                                        // expression evaluates to false.
                                        Empfaengerliste.Add(new Empfaenger(adressennummer: string.IsNullOrEmpty(v.Nr) ? 0 : Convert.ToInt32(v.Nr), empfaengerkurzel: Helper.GetBeteiligtenkuerzel(aktenbeteiligter) + " " + v.Vor_Nachname + " (Vertreter)", mail: v.MAIL.Trim(), id: v.BeaId, anrede: aktenbeteiligter.sBetreffzeile1, beteiligtenart: aktenbeteiligter.lBeteiligtenArt.ToString(), isSelected: true, validID: false));
                                        AdressatenListe.Add(new Adressat(string.IsNullOrEmpty(v.Nr) ? 0 : Convert.ToInt32(v.Nr), Helper.GetBeteiligtenkuerzel(aktenbeteiligter) + " (Vertreter: " + v.Vor_Nachname + ")", v.IAnr, "", "Vertreter", v.MAIL.Trim(), aktennummer, GetSaveID(v.BeaId, v.sGovelloID), aktenbeteiligter.lAdressnummer == adressennummer ? true : false, "", Helper.GetBetreff(akte, aktenbeteiligter, aktenbeteiligter.sBetreffzeile1), a.AnrSchl));
                                    }
                                    continue;
                                }
                                else if (v.sGovelloID != string.Empty)
                                {
                                    if (Adressennummer == aktenbeteiligter.lAdressnummer)
                                    {
                                        Empfaengerliste.Add(new Empfaenger(adressennummer: aktenbeteiligter.lAdressnummer, empfaengerkurzel: Helper.GetBeteiligtenkuerzel(aktenbeteiligter) + " " + v.Vor_Nachname + " (Vertreter)", mail: v.MAIL.Trim(), id: v.sGovelloID, anrede: aktenbeteiligter.sBetreffzeile1, beteiligtenart: aktenbeteiligter.lBeteiligtenArt.ToString(), isSelected: true, validID: true));
                                        AdressatenListe.Add(new Adressat(aktenbeteiligter.lAdressnummer, Helper.GetBeteiligtenkuerzel(aktenbeteiligter) + " (Vertreter: " + v.Vor_Nachname + ")", v.IAnr, "", "Vertreter", v.MAIL.Trim(), aktennummer, GetSaveID(v.BeaId, v.sGovelloID), aktenbeteiligter.lAdressnummer == adressennummer ? true : false, "", Helper.GetBetreff(akte, aktenbeteiligter, aktenbeteiligter.sBetreffzeile1), a.AnrSchl));
                                    }
                                    else
                                    {
                                        Empfaengerliste.Add(new Empfaenger(adressennummer: string.IsNullOrEmpty(v.Nr) ? 0 : Convert.ToInt32(v.Nr), empfaengerkurzel: Helper.GetBeteiligtenkuerzel(aktenbeteiligter) + " " + v.Vor_Nachname + " (Vertreter)", mail: v.MAIL.Trim(), id: v.sGovelloID, anrede: aktenbeteiligter.sBetreffzeile1, beteiligtenart: aktenbeteiligter.lBeteiligtenArt.ToString(), isSelected: true, validID: false));
                                        AdressatenListe.Add(new Adressat(string.IsNullOrEmpty(v.Nr) ? 0 : Convert.ToInt32(v.Nr), Helper.GetBeteiligtenkuerzel(aktenbeteiligter) + " (Vertreter: " + v.Vor_Nachname + ")", v.IAnr, "", "Vertreter", v.MAIL.Trim(), aktennummer, GetSaveID(v.BeaId, v.sGovelloID), aktenbeteiligter.lAdressnummer == adressennummer ? true : false, "", Helper.GetBetreff(akte, aktenbeteiligter, aktenbeteiligter.sBetreffzeile1), a.AnrSchl));
                                    }
                                    continue;
                                }
                                else if (v.sGovelloID == string.Empty || v.BeaId == string.Empty)
                                {
                                    // A representative with neither ID is listed unchecked and
                                    // invalid; its addressee still follows the participant's
                                    // selection.
                                    Empfaengerliste.Add(new Empfaenger(adressennummer: string.IsNullOrEmpty(v.Nr) ? 0 : Convert.ToInt32(v.Nr), empfaengerkurzel: Helper.GetBeteiligtenkuerzel(aktenbeteiligter) + " " + v.Vor_Nachname + " (Vertreter)", mail: v.MAIL.Trim(), id: v.sGovelloID, anrede: aktenbeteiligter.sBetreffzeile1, beteiligtenart: aktenbeteiligter.lBeteiligtenArt.ToString(), isSelected: false, validID: false));
                                    AdressatenListe.Add(new Adressat(string.IsNullOrEmpty(v.Nr) ? 0 : Convert.ToInt32(v.Nr), Helper.GetBeteiligtenkuerzel(aktenbeteiligter) + " (Vertreter: " + v.Vor_Nachname + ")", v.IAnr, "", "Vertreter", v.MAIL.Trim(), aktennummer, GetSaveID(v.BeaId, v.sGovelloID), aktenbeteiligter.lAdressnummer == adressennummer ? true : false, "", Helper.GetBetreff(akte, aktenbeteiligter, aktenbeteiligter.sBetreffzeile1), a.AnrSchl));
                                    continue;
                                }
                            }
                        }
                        if (xpTrace.RADebugFlag())
                        {
                            xpTrace.Monitor("GetData", "Ansprechpartner");
                        }
                        // A contact passes when its number equals the participant's contact
                        // number, when that number is 255, or when the participant's contact list
                        // holds its number or 255. A 255 on either side lets every contact of the
                        // address through.
                        foreach (var ansprechpartner in a.colAnsprechpartner.Where(x => x.lAnsprechpartnerNr == aktenbeteiligter.lAnsprechpartnerNr || aktenbeteiligter.lAnsprechpartnerNr == 255 || aktenbeteiligter.AnsprechpartnerListe.Where(y => y.AnsprechpartnerNr == x.lAnsprechpartnerNr || y.AnsprechpartnerNr == 255).Count() > 0))
                        {
                            // A contact without its own address number takes its beA ID, mail and
                            // name from the contact record. The remark, if present, replaces the
                            // subject line as salutation text.
                            if (ansprechpartner.lAdressnummer == 0)
                            {
                                if (ansprechpartner.BeaId != string.Empty)
                                {
                                    if (Adressennummer == aktenbeteiligter.lAdressnummer)
                                    {
                                        Empfaengerliste.Add(new Empfaenger(ansprechpartner.lAdressnummer, "ANSP " + (ansprechpartner.sTitel + " " + ansprechpartner.sVorname + " " + ansprechpartner.sNachname).Trim(), ansprechpartner.E_Mail, ansprechpartner.BeaId, !string.IsNullOrEmpty(ansprechpartner.sBemerkung) ? ansprechpartner.sBemerkung : aktenbeteiligter.sBetreffzeile1, aktenbeteiligter.lBeteiligtenArt.ToString(), true, true));
                                        // The addressee is selected only if the caller passed this
                                        // contact's number and the contact belongs to the
                                        // preselected address. The extra field joins both numbers,
                                        // for example "40/3".
                                        AdressatenListe.Add(new Adressat(ansprechpartner.lAdressnummer, "ANSP " + (ansprechpartner.sTitel + " " + ansprechpartner.sVorname + " " + ansprechpartner.sNachname).Trim(), ansprechpartner.sBriefanrede, "", "", ansprechpartner.E_Mail.Trim(), aktennummer, ansprechpartner.BeaId, ansprechpartnerList.Contains(ansprechpartner.lAnsprechpartnerNr) && ansprechpartner.lAnsprechpartnerZurAdresse == Adressennummer ? true : false, ansprechpartner.lAnsprechpartnerZurAdresse + "/" + ansprechpartner.lAnsprechpartnerNr, Helper.GetBetreff(akte, aktenbeteiligter, aktenbeteiligter.sBetreffzeile1), a.AnrSchl));
                                        continue;
                                    }
                                    else
                                    {
                                        Empfaengerliste.Add(new Empfaenger(ansprechpartner.lAdressnummer, "ANSP " + (ansprechpartner.sTitel + " " + ansprechpartner.sVorname + " " + ansprechpartner.sNachname).Trim(), ansprechpartner.E_Mail, ansprechpartner.BeaId, !string.IsNullOrEmpty(ansprechpartner.sBemerkung) ? ansprechpartner.sBemerkung : aktenbeteiligter.sBetreffzeile1, aktenbeteiligter.lBeteiligtenArt.ToString(), true, false));
                                        AdressatenListe.Add(new Adressat(ansprechpartner.lAdressnummer, "ANSP " + (ansprechpartner.sTitel + " " + ansprechpartner.sVorname + " " + ansprechpartner.sNachname).Trim(), ansprechpartner.sBriefanrede, "", "", ansprechpartner.E_Mail.Trim(), aktennummer, ansprechpartner.BeaId, ansprechpartnerList.Contains(ansprechpartner.lAnsprechpartnerNr) && ansprechpartner.lAnsprechpartnerZurAdresse == Adressennummer ? true : false, ansprechpartner.lAnsprechpartnerZurAdresse + "/" + ansprechpartner.lAnsprechpartnerNr, Helper.GetBetreff(akte, aktenbeteiligter, aktenbeteiligter.sBetreffzeile1), a.AnrSchl));
                                    }
                                }
                                else
                                {
                                    Empfaengerliste.Add(new Empfaenger(ansprechpartner.lAdressnummer, "ANSP " + (ansprechpartner.sTitel + " " + ansprechpartner.sVorname + " " + ansprechpartner.sNachname).Trim(), ansprechpartner.E_Mail, ansprechpartner.BeaId, !string.IsNullOrEmpty(ansprechpartner.sBemerkung) ? ansprechpartner.sBemerkung : aktenbeteiligter.sBetreffzeile1, aktenbeteiligter.lBeteiligtenArt.ToString(), false, false));
                                    AdressatenListe.Add(new Adressat(ansprechpartner.lAdressnummer, "ANSP " + (ansprechpartner.sTitel + " " + ansprechpartner.sVorname + " " + ansprechpartner.sNachname).Trim(), ansprechpartner.sBriefanrede, "", "", ansprechpartner.E_Mail.Trim(), aktennummer, ansprechpartner.BeaId, ansprechpartnerList.Contains(ansprechpartner.lAnsprechpartnerNr) && ansprechpartner.lAnsprechpartnerZurAdresse == Adressennummer ? true : false, ansprechpartner.lAnsprechpartnerZurAdresse + "/" + ansprechpartner.lAnsprechpartnerNr, Helper.GetBetreff(akte, aktenbeteiligter, aktenbeteiligter.sBetreffzeile1), a.AnrSchl));
                                }
                            }
                            else
                            {
                                // A contact with its own address number is loaded as a full
                                // address, and that address's IDs decide which branch below builds
                                // its entries.
                                var avardresse = new Adresse();
                                adr.GetAdresse(ansprechpartner.lAdressnummer.ToString(), ref avardresse, "");
                                if (avardresse.BeaId != string.Empty)
                                {
                                    // Unlike the contact branch above, this compares the
                                    // preselected number with the contact's own address number,
                                    // not with the participant's.
                                    if (Adressennummer == ansprechpartner.lAdressnummer)
                                    {
                                        Empfaengerliste.Add(new Empfaenger(ansprechpartner.lAdressnummer, "ANSP " + avardresse.Vor_Nachname, avardresse.MAIL.Trim(), avardresse.BeaId, aktenbeteiligter.sBetreffzeile1, aktenbeteiligter.lBeteiligtenArt.ToString(), true, true));
                                        AdressatenListe.Add(new Adressat(ansprechpartner.lAdressnummer, "ANSP " + avardresse.Vor_Nachname, avardresse.IAnr, "", "", avardresse.MAIL.Trim(), aktennummer, GetSaveID(avardresse.BeaId, avardresse.sGovelloID), ansprechpartnerList.Contains(ansprechpartner.lAnsprechpartnerNr) && ansprechpartner.lAnsprechpartnerZurAdresse == Adressennummer ? true : false, "", aktenbeteiligter.sBetreffzeile1, a.AnrSchl));
                                        continue;
                                    }
                                    else
                                    {
                                        Empfaengerliste.Add(new Empfaenger(string.IsNullOrEmpty(avardresse.Nr) ? 0 : Convert.ToInt32(avardresse.Nr), "ANSP " + avardresse.Vor_Nachname, avardresse.MAIL.Trim(), avardresse.BeaId, aktenbeteiligter.sBetreffzeile1, aktenbeteiligter.lBeteiligtenArt.ToString(), true, false));
                                        AdressatenListe.Add(new Adressat(string.IsNullOrEmpty(avardresse.Nr) ? 0 : Convert.ToInt32(avardresse.Nr), "ANSP " + avardresse.Vor_Nachname, avardresse.IAnr, "", "", avardresse.MAIL.Trim(), aktennummer, GetSaveID(avardresse.BeaId, avardresse.sGovelloID), ansprechpartnerList.Contains(ansprechpartner.lAnsprechpartnerNr) && ansprechpartner.lAnsprechpartnerZurAdresse == Adressennummer ? true : false, "", Helper.GetBetreff(akte, aktenbeteiligter, aktenbeteiligter.sBetreffzeile1), a.AnrSchl));
                                    }
                                }
                                else if (avardresse.sGovelloID != string.Empty)
                                {
                                    if (Adressennummer == ansprechpartner.lAdressnummer)
                                    {
                                        Empfaengerliste.Add(new Empfaenger(ansprechpartner.lAdressnummer, "ANSP " + avardresse.Vor_Nachname, avardresse.MAIL.Trim(), avardresse.sGovelloID, aktenbeteiligter.sBetreffzeile1, aktenbeteiligter.lBeteiligtenArt.ToString(), true, true));
                                        AdressatenListe.Add(new Adressat(ansprechpartner.lAdressnummer, "ANSP " + avardresse.Vor_Nachname, avardresse.IAnr, "", "", avardresse.MAIL.Trim(), aktennummer, GetSaveID(avardresse.BeaId, avardresse.sGovelloID), ansprechpartnerList.Contains(ansprechpartner.lAnsprechpartnerNr) && ansprechpartner.lAnsprechpartnerZurAdresse == Adressennummer ? true : false, "", Helper.GetBetreff(akte, aktenbeteiligter, aktenbeteiligter.sBetreffzeile1), a.AnrSchl));
                                    }
                                    else
                                    {
                                        Empfaengerliste.Add(new Empfaenger(string.IsNullOrEmpty(avardresse.Nr) ? 0 : Convert.ToInt32(avardresse.Nr), "ANSP " + avardresse.Vor_Nachname, avardresse.MAIL.Trim(), avardresse.sGovelloID, aktenbeteiligter.sBetreffzeile1, aktenbeteiligter.lBeteiligtenArt.ToString(), true, false));
                                        AdressatenListe.Add(new Adressat(string.IsNullOrEmpty(avardresse.Nr) ? 0 : Convert.ToInt32(avardresse.Nr), "ANSP " + avardresse.Vor_Nachname, avardresse.IAnr, "", "", avardresse.MAIL.Trim(), aktennummer, GetSaveID(avardresse.BeaId, avardresse.sGovelloID), ansprechpartnerList.Contains(ansprechpartner.lAnsprechpartnerNr) && ansprechpartner.lAnsprechpartnerZurAdresse == Adressennummer ? true : false, "", Helper.GetBetreff(akte, aktenbeteiligter, aktenbeteiligter.sBetreffzeile1), a.AnrSchl));
                                    }
                                }
                                else if (avardresse.sGovelloID == string.Empty || avardresse.BeaId == string.Empty)
                                {
                                    Empfaengerliste.Add(new Empfaenger(string.IsNullOrEmpty(avardresse.Nr) ? 0 : Convert.ToInt32(avardresse.Nr), "ANSP " + avardresse.Vor_Nachname, avardresse.MAIL.Trim(), avardresse.sGovelloID, aktenbeteiligter.sBetreffzeile1, aktenbeteiligter.lBeteiligtenArt.ToString(), false, false));
                                    AdressatenListe.Add(new Adressat(string.IsNullOrEmpty(avardresse.Nr) ? 0 : Convert.ToInt32(avardresse.Nr), "ANSP " + avardresse.Vor_Nachname, avardresse.IAnr, "", "", avardresse.MAIL.Trim(), aktennummer, GetSaveID(avardresse.BeaId, avardresse.sGovelloID), ansprechpartnerList.Contains(ansprechpartner.lAnsprechpartnerNr) && ansprechpartner.lAnsprechpartnerZurAdresse == Adressennummer ? true : false, "", Helper.GetBetreff(akte, aktenbeteiligter, aktenbeteiligter.sBetreffzeile1), a.AnrSchl));
                                }
                            }
                        }
                    }
                }

                // Wenn für die Adressnummer nur schon kein Eintrag drin steht, ergänzen
                if (Adressennummer != 0)
                {
                    // Runs with or without a file. The preselected address is loaded here so it
                    // can still be offered when no participant entry was created for it.
                    var kontaktadr = new AdressenClass();
                    var a = new Adresse();
                    kontaktadr.GetAdresse(Adressennummer.ToString(), ref a, "", "", false);

                    if (a.BeaId != string.Empty)
                    {
                        // A recipient is added only if none with this address number exists yet,
                        // and only when the address has a beA or Govello ID. Otherwise no
                        // recipient is added.
                        if (Empfaengerliste.Where(x => x.Adressnummer == Adressennummer).Count() <= 0)
                        {
                            Empfaengerliste.Add(new Empfaenger(adressennummer: Adressennummer, empfaengerkurzel: a.Nach_Vorname, mail: a.MAIL.Trim(), id: a.BeaId, anrede: "", beteiligtenart: "WEITERE", isSelected: true, validID: true));
                        }
                    }
                    else if (a.sGovelloID != string.Empty)
                    {
                        if (Empfaengerliste.Where(x => x.Adressnummer == Adressennummer).Count() <= 0)
                        {
                            Empfaengerliste.Add(new Empfaenger(adressennummer: Adressennummer, empfaengerkurzel: a.Nach_Vorname, mail: a.MAIL.Trim(), id: a.sGovelloID, anrede: "", beteiligtenart: "WEITERE", isSelected: true, validID: true));
                        }
                    }
                    // An addressee for this number is added, selected, whenever none exists yet,
                    // whether or not it has an ID.
                    if (AdressatenListe.Where(x => x.Adressnummer == Adressennummer).Count() <= 0)
                    {
                        AdressatenListe.Add(new Adressat(Adressennummer, a.Vor_Nachname, a.IAnr, "", "", a.MAIL.Trim(), aktennummer, GetSaveID(a.BeaId, a.sGovelloID), true, "", Helper.GetBetreff(akte, null, ""), a.AnrSchl));
                    }
                    else if (AdressatenListe.Where(x => x.Adressnummer == Adressennummer && string.IsNullOrEmpty(gerichtskennzeichen) && ((x.Beteiligtenkuerzel.StartsWith("I") && x.Beteiligtenkuerzel.Length > 1 ? Char.IsNumber(x.Beteiligtenkuerzel, 1) : false) || x.Beteiligtenkuerzel.StartsWith("GE") || x.Beteiligtenkuerzel.StartsWith("VG"))).Count() > 0)
                    {
                        // Adds a second, selected "ZUSATZGERICHT" entry when no court reference
                        // was passed and an existing entry for this address has a court-like code.
                        // Example: "I1" qualifies because a digit follows the I, "IX" does not,
                        // and a bare "I" fails the length check.
                        AdressatenListe.Add(new Adressat(Adressennummer, a.Vor_Nachname, a.IAnr, "ZUSATZGERICHT", "", a.MAIL.Trim(), aktennummer, GetSaveID(a.BeaId, a.sGovelloID), true, "", Helper.GetBetreff(akte, null, ""), a.AnrSchl));
                    }
                }

                // The recipient index is 0 when at least one recipient is checked; otherwise it
                // stays at the -1 set at the start.
                if (Empfaengerliste.Where(x => x.IsSelected).Count() > 0)
                {
                    selectedEmpfaengerIndex = 0;
                }

                if (xpTrace.RADebugFlag())
                {
                    xpTrace.Monitor("GetData", "Ende");
                }
            }
            catch (Exception ex)
            {
                // The exception is not rethrown, so callers cannot tell a failed load from a file
                // with few participants except through the trace.
                if (xpTrace.RADebugFlag())
                {
                    xpTrace.Monitor("GetData", ex.Message);
                }
            }
        }

        /// <summary>
        /// Picks the ID to store for an entry. Example: beA "B1" with Govello "G1" gives "B1";
        /// empty beA with "G1" gives "G1"; both empty gives an empty string.
        /// </summary>
        private string GetSaveID(string beaID, string govelloID)
        {
            if (beaID != string.Empty)
            {
                return beaID;
            }
            if (govelloID != string.Empty)
            {
                return govelloID;
            }
            return string.Empty;
        }

        /// <summary>
        /// Same effect as OnPropertyChanged, but public; the null-conditional invoke does nothing
        /// when no one has subscribed.
        /// </summary>
        public void NotifyPropertyChanged(string propertyName)
        {
            this.PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        private void CommandAction(object obj)
        {
        }
    }
}

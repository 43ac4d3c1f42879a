/*
 * Drives a WPF side panel that works alongside an Outlook compose window. The user picks a case
 * file or enters an address number or name, and the code builds a deduplicated list of recipient
 * entries from case participants, substitute addresses and contacts. Commands send `Response`
 * messages through `OutlookServer`, tagged with the compose window's `OutlookRequest.Handle`.
 * These messages fill To, Cc and Bcc, the subject and salutation, add attachments, insert a
 * vOffice invitation or report changed settings. `Recipientlist`, `Recipient`, `akte` and
 * `aktennummer` are shared by these steps, so a case file must be loaded before subjects can use
 * it. `CloseAndSendMail` checks the active Outlook item before closing the panel with a positive
 * dialog result.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows;
using System.Windows.Forms;
using System.Windows.Controls;
using GalaSoft.MvvmLight.Command;
using Infragistics.Controls.Editors;
using log4net;
using Selvolio.MasterData.View.Controls;
using Selvolio.Office.Controls.Classes;
using Selvolio.Office.Outlook;
using Selvolio.Office.Outlook.Common;
using Selvolio.Office.Word.Common;
using Selvolio.Online.VOffice.Interface.Data;
using Selvolio.Shared.View.Controls;
using Selvolio.Web.Applications;
using Selvolio.Web.Applications.Data;
using SELVOLIO.Central.UI.EAFileBrowser;
using galvolin.bu.wdm;
using galvolin.common.ramain;
using galvolin.stm;
using galvolin.tvp;
using Application = Microsoft.Office.Interop.Outlook.Application;
using MailItem = Microsoft.Office.Interop.Outlook.MailItem;

namespace Selvolio.Office.Controls.ViewModels
{
    /// <summary>
    /// View model bound by the send panel; `OutlookServer` and `OutlookRequest` must be assigned
    /// before any command that sends a response or reads the window handle runs.
    /// </summary>
    public class OutlookSendViewModel : ViewModelBase
    {
        // this class logs its exceptions
        private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
        private DockType dock;
        private string pool;
        private string aktennummer;
        private clsAkte akte;
        private string aktenbezeichnung;
        /// <summary>
        /// Recipient entries offered in the panel; entries enter only through AddEntryToList, which
        /// keeps every Anzeigetext unique.
        /// </summary>
        private ObservableCollection<AddressEntry> recipientlist = new ObservableCollection<AddressEntry>();
        /// <summary>
        /// Currently selected recipient; GetSubject reads its Betreff to build the subject, and the
        /// list-building methods set it to the first fitting entry.
        /// </summary>
        private AddressEntry recipient;

        /// <summary>
        /// Stored through the Dock property only; the explicit numbers fix each member's integer
        /// value.
        /// </summary>
        public enum DockType
        {
            Top = 0,
            Left = 1,
            Right = 2,
            Bottom = 3,
        }
        
        #region Commands

        /// <summary>
        /// All commands are created in InitCommands; the view passes the window or input control as
        /// the command parameter.
        /// </summary>
        public RelayCommand<Window> SendMailCommand { get; private set; }
        public RelayCommand<RaComboBoxEx> FillToFieldCommand { get; private set; }
        public RelayCommand<RaComboBoxEx> FillCcFieldCommand { get; private set; }
        public RelayCommand<RaComboBoxEx> FillBccFieldCommand { get; private set; }
        public RelayCommand<RaCaseFileNumberBox> OnCaseFileValidationOKCommand { get; private set; }
        public RelayCommand<RaTextBox> OnAddressNumberValidationOKCommand { get; private set; }
        public RelayCommand<Window> AddAttachmentsCommand { get; private set; }
        public RelayCommand<Window> OpenvOfficeCommand { get; private set; }
        public RelayCommand<Window> OpenSettingsCommand { get; private set; }
        #endregion

        #region Properties

        public OutlookServer OutlookServer { get; set; }
        /// <summary>
        /// Supplies the compose window handle used to tag every response and to parent dialogs; its
        /// Data is read by OpenvOffice as a semicolon-separated string.
        /// </summary>
        public Request OutlookRequest { get; set; }
        public DockType Dock { get { return dock; }      
            set 
            { 
                SetProperty(ref dock, value); 
            }
        }
        public bool TestDock { get; set; }
        public string Pool
        {
            get { return pool; }
            set { SetProperty(ref pool, value); }
        }
       
        /// <summary>
        /// Only a changed value reaches SetProperty, so setting the same case number again raises
        /// no change notification here.
        /// </summary>
        public string Aktennummer
        {
            get { return aktennummer; }
            set
            {
                if (aktennummer != value)
                {
                    SetProperty(ref aktennummer, value);
                }
            }
        }
        public clsAkte Akte
        {
            get { return akte; }
            set { SetProperty(ref akte, value); }
        }
        public string Aktenbezeichnung
        {
            get { return aktenbezeichnung; }
            set { SetProperty(ref aktenbezeichnung, value); }
        }
        /// <summary>
        /// Loads the full case file; an unknown number still returns the empty object after a
        /// message box, so callers must not rely on a null check.
        /// </summary>
        private clsAkte getAkte(string aktennummer)
        {
            clsAktenroutinen oAktenroutinen = new clsAktenroutinen();
            clsAkte oAkte = new clsAkte();
            // The freshly created object is discarded and replaced by the result of getakte_net,
            // read with mode alle.
            oAkte = oAktenroutinen.getakte_net(aktennummer, clsAktenroutinen.raEnumlleseart.alle, false);

            if (string.IsNullOrEmpty(oAkte.sAktennummer))
            {
                RARuntime.Instance.RAMsgBoxEx("Akte nicht angelegt.", "SELVOLIO Outlook.365", MessageBoxButtons.OK);
                return oAkte;
            }

            // When the routines report this flag, the user is told, but the returned object is
            // used as it is.
            if (oAktenroutinen.AktenDLL_bHauptAkteStattUnterAkte == true)
            {
                RARuntime.Instance.RAMsgBoxEx("Die Unterakte " + aktennummer + " ist nicht angelegt. Das Programm verwendet die Hauptakte.", "SELVOLIO Outlook.365", MessageBoxButtons.OK);
            }

            return oAkte;
        }
        public AddressEntry Recipient
        {
            get { return recipient; }
            set { SetProperty(ref recipient, value); }
        }
        public ObservableCollection<AddressEntry> Recipientlist
        {
            get { return recipientlist; }
            set { SetProperty(ref recipientlist, value); }
        }
        /// <summary>
        /// Set to true by CloseAndSendMail just before the window closes, so the caller can tell
        /// sending from cancelling.
        /// </summary>
        public bool SendMail { get; set; }
        public bool SaveFirst { get; set; }
        public bool VOfficeVisible { get; set; }

        #endregion

        /// <summary>
        /// Commands are created here so they exist before the view binds to them.
        /// </summary>
        public OutlookSendViewModel() 
        {
            InitCommands();
        }
        private void InitCommands()
        {
            SendMailCommand = new RelayCommand<Window>(CloseAndSendMail);
            FillToFieldCommand = new RelayCommand<RaComboBoxEx>(FillToField);
            FillCcFieldCommand = new RelayCommand<RaComboBoxEx>(FillCcField);
            FillBccFieldCommand = new RelayCommand<RaComboBoxEx>(FillBccField);
            OnCaseFileValidationOKCommand = new RelayCommand<RaCaseFileNumberBox>(CaseFileValidationOK);
            OnAddressNumberValidationOKCommand = new RelayCommand<RaTextBox>(AddressNumberValidationOK);
            AddAttachmentsCommand = new RelayCommand<Window>(AddAttachments);
            OpenvOfficeCommand = new RelayCommand<Window>(OpenvOffice);
            OpenSettingsCommand = new RelayCommand<Window>(OpenSettingsDialog);
        }
        /// <summary>
        /// After the recipient list is rebuilt for the chosen case file, the Outlook side is sent
        /// the case number with type ASA6SelectFirstContact. Errors are logged only when TraceMe is
        /// on but are always shown in a message box.
        /// </summary>
        private void CaseFileValidationOK(RaCaseFileNumberBox caseFileBox)
        {
            try
            {
                if (caseFileBox != null)
                {
                    FillRecipientList(caseFileBox.CaseFileNumber);
                    Response response = new Response();
                    response.Aktennummer = caseFileBox.CaseFileNumber;
                    response.Type = ResponseType.ASA6SelectFirstContact;
                    response.Handle = OutlookRequest.Handle;
                    OutlookServer.SendResponse(response);
                }
            }
            catch (Exception ex)
            {
                if (OutlookFunctions.TraceMe)
                    log.Error("Serverfehler: " + ex.ToString());
                RARuntime.Instance.RAMsgBoxEx(ex.Message, "CaseFileValidationOK", MessageBoxButtons.OK);
            }
        }
        /// <summary>
        /// Rebuilds the recipient list for a case file. The list is cleared first, so an empty
        /// number leaves it empty. Each participant that is not deactivated is resolved to its
        /// final address, and that address is added if it has mail. The chosen contacts of the
        /// address follow, each deduplicated by AddEntryToList. Any exception aborts the remaining
        /// participants and leaves Akte and Aktenbezeichnung unchanged.
        /// </summary>
        private void FillRecipientList(string aktennummer)
        {
            try
            {
                Recipientlist.Clear();

                if (!string.IsNullOrEmpty(aktennummer))
                {
                    clsAkte oAkte = getAkte(aktennummer);
                    Aktennummer = aktennummer;

                    AdressenClass oAdressenClass = new AdressenClass();
                    Selvolio.Office.Outlook.AddressEntry adressEntry;
                    Adresse pAdresse = null;
                    Adresse pAnspAdresse = null;

                    // Deactivated participants are skipped entirely, including their contacts.
                    IEnumerable<clsAktenbeteiligter> beteiligte = oAkte.colAktenbeteiligte.Where(x => x.bDeaktiviert == false);
                    foreach (clsAktenbeteiligter oAktenBet in beteiligte)
                    {
                        oAdressenClass.GetAdresse(oAktenBet.lAdressnummer.ToString(), ref pAdresse, "", "", false, true);
                        // Nr must parse as a positive integer; a non-numeric Nr throws and ends
                        // the whole loop through the outer catch.
                        if (pAdresse != null && !string.IsNullOrEmpty(pAdresse.Nr) && Convert.ToInt32(pAdresse.Nr) > 0)
                        {
                            int nAdr = oAktenBet.lAdressnummer;

                            List<int> pList = new List<int>();
                            pList.Add(oAktenBet.lAdressnummer);
                            string ver = pAdresse.Ver;
                            // Follows the chain of Ver values starting with A to the address that
                            // finally stands in. For example, address 100 with Ver "A120,x" loads
                            // 120. If 120 has Ver "A100", 100 is already in pList, so the loop
                            // stops with address 120 kept.
                            while (ver.StartsWith("A"))
                            {
                                ver = ver.Substring(1);
                                // Only the part before the first comma is taken as the next
                                // address number.
                                nAdr = Convert.ToInt32(ver.Split(',')[0]);
                                if (pList.Contains(nAdr))
                                    break;
                                pList.Add(nAdr);

                                oAdressenClass.GetAdresse(nAdr.ToString(), ref pAdresse, "", "", true, false);
                                // A failed lookup in the chain drops the participant's own entry
                                // and its contacts, since both checks below require pAdresse.
                                if (pAdresse != null && pAdresse.Nr.Length > 0)
                                {
                                    ver = pAdresse.Ver;
                                }
                                else
                                {
                                    pAdresse = null;
                                    break;
                                }
                            }
                            pList.Clear();

                            if (pAdresse != null && string.IsNullOrEmpty(pAdresse.MAIL) == false)
                            {
                                adressEntry = new Selvolio.Office.Outlook.AddressEntry(pAdresse);
                                adressEntry.SetBetreff(oAktenBet.sBetreffzeile1,
                                                       oAktenBet.sBetreffzeile2,
                                                       oAktenBet.sBetreffzeile3);
                                adressEntry.SetKennzeichen(oAktenBet);

                                // The first entry actually added for an Auftraggeber participant
                                // becomes Recipient, but only while Recipient is still null.
                                if (AddEntryToList(adressEntry))
                                {
                                    if (oAktenBet.lBeteiligtenArt == RABeteiligtenArt.Auftraggeber &&
                                        Recipient == null)
                                    {
                                        Recipient = adressEntry;
                                    }
                                }

                            }


                            //Ansprechpartnerzuordnung
                            List<int> lAnspList = new List<int>();
                            // Picks which contacts to add. A single number from 1 to 254 selects
                            // just that contact. Otherwise the semicolon list is used, for example
                            // "3;5" gives [3, 5], but any 255 clears it. An empty list means every
                            // contact of the address, as tested below.
                            if (oAktenBet.lAnsprechpartnerNr > 0 && oAktenBet.lAnsprechpartnerNr < 255)
                            {
                                lAnspList.Add(oAktenBet.lAnsprechpartnerNr);
                            }
                            else if (!string.IsNullOrEmpty(oAktenBet.sAusgewaehlteAnsprechpartner))
                            {
                                string[] anspNummern = oAktenBet.sAusgewaehlteAnsprechpartner.Split(';');
                                foreach (string anspNum in anspNummern)
                                {
                                    int nr = Convert.ToInt32(anspNum);
                                    if (nr == 255)
                                    {
                                        lAnspList.Clear();
                                        break;
                                    }
                                    else if (nr > 0)
                                        lAnspList.Add(nr);
                                }
                            }
                            else if (oAktenBet.lAnsprechpartnerNr == 0 && oAktenBet.AnsprechpartnerListe != null &&
                                     oAktenBet.AnsprechpartnerListe.Count > 0 &&
                                     oAktenBet.AnsprechpartnerListe[0].AnsprechpartnerNr != 255)
                            {
                                foreach (clsAktenbeteiligterAnsprechpartner anspBet in oAktenBet.AnsprechpartnerListe)
                                {
                                    if (anspBet.AnsprechpartnerNr > 0)
                                        lAnspList.Add(anspBet.AnsprechpartnerNr);
                                }
                            }

                            // Contacts come from the address reached at the end of the substitute
                            // chain, not necessarily the participant's own address.
                            if (pAdresse != null)
                            {
                                foreach (clsAnsprechpartner pAnsp in pAdresse.colAnsprechpartner)
                                {
                                    if (pAnsp != null && (lAnspList.Count == 0 || lAnspList.Contains(pAnsp.lAnsprechpartnerNr)))
                                    {
                                        // A contact with its own address number is loaded as a
                                        // full address and needs mail there; otherwise its own
                                        // E_Mail is used and the parent address supplies the
                                        // Zustellcode.
                                        if (pAnsp.lAdressnummer != 0)
                                        {
                                            pAnspAdresse = null;
                                            oAdressenClass.GetAdresse(pAnsp.lAdressnummer.ToString(), ref pAnspAdresse, "", "", false, true);
                                            if (pAnspAdresse != null && string.IsNullOrEmpty(pAnspAdresse.MAIL) == false)
                                            {
                                                adressEntry = new Selvolio.Office.Outlook.AddressEntry(pAnspAdresse);
                                                adressEntry.SetBetreff(oAktenBet.sBetreffzeile1,
                                                                       oAktenBet.sBetreffzeile2,
                                                                       oAktenBet.sBetreffzeile3);
                                                adressEntry.SetKennzeichen(oAktenBet);

                                                if (AddEntryToList(adressEntry))
                                                {
                                                    if (oAktenBet.lBeteiligtenArt == RABeteiligtenArt.Auftraggeber && Recipient == null)
                                                    {
                                                        Recipient = adressEntry;
                                                    }
                                                }
                                            }
                                        }
                                        else
                                        {
                                            if (string.IsNullOrEmpty(pAnsp.E_Mail) == false)
                                            {
                                                adressEntry = new Selvolio.Office.Outlook.AddressEntry(pAnsp);
                                                adressEntry.SetZustellcode(ref pAdresse);
                                                adressEntry.SetBetreff(oAktenBet.sBetreffzeile1,
                                                                       oAktenBet.sBetreffzeile2,
                                                                       oAktenBet.sBetreffzeile3);
                                                adressEntry.SetKennzeichen(oAktenBet);

                                                if (AddEntryToList(adressEntry))
                                                {
                                                    if (oAktenBet.lBeteiligtenArt == RABeteiligtenArt.Auftraggeber && Recipient == null)
                                                    {
                                                        Recipient = adressEntry;
                                                    }
                                                }
                                            }
                                        }

                                    }
                                }
                            }
                        }
                    }

                    // Set only after all participants succeed; Akte is assigned even when getAkte
                    // returned an empty object.
                    Aktenbezeichnung = oAkte.sAktenkurzbezeichnung_1;
                    Akte = oAkte;
                }
            }
            catch (Exception ex)
            {
                if (OutlookFunctions.TraceMe)
                    log.Error("Serverfehler: " + ex.ToString());
                RARuntime.Instance.RAMsgBoxEx(ex.Message, "FillRecipientList", MessageBoxButtons.OK);
            }
        }
        /// <summary>
        /// Digits-only input is looked up directly as an address number. Any other text is searched
        /// by name and the user picks from NameSelectionDialog. Errors here are only logged when
        /// TraceMe is on; no message box is shown.
        /// </summary>
        private void AddressNumberValidationOK(RaTextBox addressBox)
        {
            try
            {
                if (addressBox != null && addressBox.Text.Length > 0)
                {
                    if (addressBox.Text.All(Char.IsDigit))
                    {
                        AdressenClass DL = new AdressenClass();
                        Adresse adresse = null;
                        DL.GetAdresse(addressBox.Text, ref adresse, "", "", false, true);

                        if (adresse != null)
                        {
                            ReadAddressData(adresse);
                        }
                        else
                        {
                            RARuntime.Instance.RAMsgBoxEx("Keine gültige Adresse gefunden", "Empfängeradresse lesen", MessageBoxButtons.OK);
                        }
                    }
                    else
                    {
                        List<clsAdrInfo> foundList = GetBeteiligteByName(addressBox.Text);
                        NameSelectionDialog nameSelectionDialog = new NameSelectionDialog((IntPtr)OutlookRequest.Handle, foundList);
                        if (nameSelectionDialog.ShowDialog() == true)
                        {
                            AdressenClass addressClass = new AdressenClass();
                            foreach (clsAdrInfo selected in ((NameSelectionViewModel)nameSelectionDialog.DataContext).SelectedAddressInfo)
                            {
                                Adresse ventry = null;
                                addressClass.GetAdresse(selected.lAdressnummer.ToString(), ref ventry, "", "", false, true);
                                if (ventry != null)
                                {
                                    ReadAddressData(ventry);
                                    // The input box is cleared after each selected address that
                                    // was found, so it stays filled only if none resolved.
                                    addressBox.Text = string.Empty;
                                }
                                else
                                {
                                    RARuntime.Instance.RAMsgBoxEx("Keine gültige Adresse gefunden", "Empfängeradresse lesen", MessageBoxButtons.OK);
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                if (OutlookFunctions.TraceMe)
                    log.Error("Serverfehler: " + ex.ToString());
            }
        }
        /// <summary>
        /// Searches the name in the current pool path and returns matches ordered descending by
        /// sDatenpoolbezeichnung. Null is returned when the search reports false or throws.
        /// </summary>
        private List<clsAdrInfo> GetBeteiligteByName(string searchString)
        {
            try
            {
                AdressenClass adrClass = new AdressenClass();
                colSuchNachnamenEx adressenlist = new colSuchNachnamenEx();
                adrClass.AdressDLL_NeuerDatenPath = RARuntime.Instance.RAPlatz.sPoolPath;
                if (adrClass.AdressDLL_SucheNachnamenEx(searchString.Trim(), ref adressenlist))
                {
                    return adressenlist.OrderByDescending(x => x.sDatenpoolbezeichnung).ToList();
                }
            }
            catch (Exception ex)
            {
                if (OutlookFunctions.TraceMe)
                    log.Error("Serverfehler: " + ex.ToString());
            }
            return null;
        }
        /// <summary>
        /// Adds one address and its contacts to the list and always ends with a message box
        /// summarizing the result, including after an error.
        /// </summary>
        private void ReadAddressData(Adresse address)
        {
            string message = string.Empty;
            int cntAnspr = 0;

            try
            {
                AdressenClass DL = new AdressenClass();

                //Vertreter ? Adresse dient als Vertetung
                string origNr = address.Nr;
                int check = 0;
                List<int> list = new List<int>();
                // Unlike FillRecipientList, the whole text after the leading A must be a number
                // here; each lookup replaces address through ref.
                while (!string.IsNullOrEmpty(address.Ver) && address.Ver.StartsWith("A"))
                {
                    check = Convert.ToInt32(address.Ver.Substring(1));
                    // A repeated number marks a cycle; check becomes -1 and the original address
                    // is reloaded below, so no substitute is used.
                    if (list.Contains(check))
                    {
                        check = -1;
                        break;
                    }
                    else
                        list.Add(check);

                    DL.GetAdresse(check.ToString(), ref address, "", "", false, true);
                }
                if (check == -1)
                {
                    DL.GetAdresse(origNr, ref address, "", "", false, true);
                }

                // Contacts are added before the main address, which is why the main entry, when
                // new, is the last one in the list.
                cntAnspr = GetAnsprechpartner(ref address, ref DL);
                if (string.IsNullOrEmpty(address.MAIL))
                {
                    // Without mail on the address only the contact count is reported, for example
                    // 2 gives the "nur 2 ..." text.
                    message = cntAnspr == 0
                                  ? "keine E-Mail Adresse gespeichert"
                                  : "nur " + cntAnspr.ToString() + " Ansprechpartner hinzugefügt";
                }
                else
                {
                    message = cntAnspr > 0
                                  ? " und " + cntAnspr.ToString() + " Ansprechpartner hinzugefügt"
                                  : string.Empty;

                    AddressEntry adressEntry = new AddressEntry(address);
                    message = adressEntry.Name + " (" + adressEntry.EMail + ")" + message;

                    if (AddEntryToList(adressEntry))
                    {
                        // The main entry was just appended after its contacts, so LastOrDefault
                        // selects it.
                        Recipient = Recipientlist.LastOrDefault();
                        message = "hinzugefügt: " + message;
                    }
                    else
                    {
                        // For a duplicate, the existing entry with the same Anzeigetext is
                        // selected instead.
                        foreach (AddressEntry entry in Recipientlist)
                        {
                            if (entry.Anzeigetext == adressEntry.Anzeigetext)
                            {
                                Recipient = entry;
                                break;
                            }
                        }
                        message = "vorhanden: " + message;
                    }
                    // check stays 0 without a chain and is -1 after a cycle, so the substitute
                    // prefix appears only when a substitute was really followed.
                    if (check > 0)
                    {
                        message = "Vertreter " + message;
                    }
                }
            }
            catch (Exception ex)
            {
                if (OutlookFunctions.TraceMe)
                    log.Error("Serverfehler: " + ex.ToString());
                message = "GetAdresse: " + ex.Message;
            }
            RARuntime.Instance.RAMsgBoxEx(message, "Empfängeradresse lesen", MessageBoxButtons.OK);
        }
        /// <summary>
        /// Returns how many contact entries were newly added. Duplicates and contacts without mail
        /// are not counted, and neither ref argument is reassigned.
        /// </summary>
        private int GetAnsprechpartner(ref Adresse adresse, ref AdressenClass adressClass)
        {
            int cntAnspr = 0;
            Adresse pAnspAdresse = null;
            try
            {
                foreach (clsAnsprechpartner pAnsp in adresse.colAnsprechpartner)
                {
                    if (pAnsp != null)
                    {
                        Selvolio.Office.Outlook.AddressEntry ansprEntry = null;
                        if (pAnsp.lAdressnummer != 0)
                        {
                            pAnspAdresse = null;
                            adressClass.GetAdresse(pAnsp.lAdressnummer.ToString(), ref pAnspAdresse, "", "", false, true);
                            if (pAnspAdresse != null && string.IsNullOrEmpty(pAnspAdresse.MAIL) == false)
                            {
                                ansprEntry = new Selvolio.Office.Outlook.AddressEntry(pAnspAdresse);
                            }
                        }
                        else
                        {
                            if (string.IsNullOrEmpty(pAnsp.E_Mail) == false)
                            {
                                ansprEntry = new Selvolio.Office.Outlook.AddressEntry(pAnsp);
                            }
                        }
                        if (ansprEntry != null)
                        {
                            if (AddEntryToList(ansprEntry))
                                cntAnspr++;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                if (OutlookFunctions.TraceMe)
                    log.Error("Serverfehler: " + ex.ToString());
                RARuntime.Instance.RAMsgBoxEx(ex.Message, "LiesAnsprechpartner", MessageBoxButtons.OK);
            }
            return cntAnspr;
        }
        /// <summary>
        /// Returns true only when no entry with the same Anzeigetext exists and the entry was
        /// added; duplicates and errors return false.
        /// </summary>
        private bool AddEntryToList(Selvolio.Office.Outlook.AddressEntry addressEntry)
        {
            try
            {
                if (Recipientlist.Where(x => x.Anzeigetext == addressEntry.Anzeigetext).Count() == 0)
                {
                    Recipientlist.Add(addressEntry);
                    return true;
                }
            }
            catch (Exception ex)
            {
                if (OutlookFunctions.TraceMe)
                    log.Error("Serverfehler: " + ex.ToString());
                RARuntime.Instance.RAMsgBoxEx(addressEntry.Anzeigetext + ":" + ex.Message, "AddEntryToList", MessageBoxButtons.OK);
            }
            return false;
        }
        /// <summary>
        /// Builds the mail subject. A user-defined subject from GetCentralSubject wins when
        /// non-empty. Otherwise the subject is the case number and short title, followed by each
        /// usable Betreff line of Recipient; placeholders are replaced last. Any error yields an
        /// empty string.
        /// </summary>
        private string GetSubject()
        {
            try
            {
                string subject = string.Empty;
                // Betreff holds the participant's lines separated by U+0001; a null Betreff leaves
                // betreffList null, so no lines are added.
                string[] betreffList = recipient.Betreff?.Split('\u0001');

                subject = GetCentralSubject(ref akte, ref betreffList);

                if (string.IsNullOrEmpty(subject))
                {
                    if (akte != null)
                    {
                        subject = akte.sAktennummer;
                        if (!string.IsNullOrWhiteSpace(akte.sAktenkurzbezeichnung_1))
                        {
                            subject = subject + " - " + akte.sAktenkurzbezeichnung_1;
                        }
                    }
                    // The lines are used only when there are exactly three. For example, akte
                    // "K-17" titled "Lease" with lines "A", "", "*x" gives "K-17 - Lease - A".
                    if (betreffList != null && betreffList.Length == 3)
                    {
                        subject += AddSubject(betreffList[0]);
                        subject += AddSubject(betreffList[1]);
                        subject += AddSubject(betreffList[2]);
                    }
                    // Without a case file the text starts with the separator, so " - A" becomes
                    // "A".
                    if (subject != null && subject.StartsWith(" - "))
                        subject = subject.Substring(3);
                }
                if (subject != null)
                    ReplacePlaceHolder(ref subject, ref akte);
                else
                    subject = string.Empty;

                return subject;
            }
            catch (Exception ex)
            {
                if (OutlookFunctions.TraceMe)
                    log.Error("Serverfehler: " + ex.ToString());
                return string.Empty;
            }
        }
        /// <summary>
        /// Returns the configured subject when the provider uses a user-defined format, feeding it
        /// the case file, case number or the three Betreff lines as the provider asks. Null is
        /// returned otherwise or on error.
        /// </summary>
        private string GetCentralSubject(ref clsAkte akte, ref string[] betreffList)
        {
            try
            {
                EMailBetreffProvider provider = new EMailBetreffProvider(false);
                if (provider.UseUserdefined == true)
                {
                    if (provider.IsAktendatenNeeded && akte != null)
                    {
                        provider.SetAkte(akte);
                    }
                    else if (provider.IsAktenNummerNeeded)
                    {
                        // Uses the aktennummer field, which FillRecipientList set through the
                        // Aktennummer property.
                        provider.SetAktendaten(aktennummer, null, null);
                    }
                    if (provider.IsBeteiligtenbetreffNeeded && betreffList != null && betreffList.Length == 3)
                    {
                        provider.SetBeteiligtenbetreff(betreffList[0], betreffList[1], betreffList[2]);
                    }
                    return provider.EMailBetreff;
                }
            }
            catch (Exception ex)
            {
                if (OutlookFunctions.TraceMe)
                    log.Error("Serverfehler: " + ex.ToString());
            }
            return null;
        }
        /// <summary>
        /// Blank lines and lines starting with an asterisk add nothing; others are trimmed and
        /// prefixed with " - ".
        /// </summary>
        private string AddSubject(string sZeile)
        {
            if (!string.IsNullOrWhiteSpace(sZeile) && !sZeile.StartsWith("*"))
                return " - " + sZeile.Trim();
            return string.Empty;
        }
        /// <summary>
        /// Runs only with a case file and when the subject contains both angle brackets. The
        /// subject is passed enclosed in the "&lt;&amp;&amp;+&gt;" and "&lt;&amp;&amp;-&gt;"
        /// markers, and the result replaces it.
        /// </summary>
        private void ReplacePlaceHolder(ref string subject, ref clsAkte akte)
        {
            if (akte != null && subject.Contains("<") && subject.Contains(">"))
            {
                using (XPlatzhalter DL = new XPlatzhalter(false, null))
                {
                    DL.xmodus = XPlatzhalter.XPLATZHALTER_BETRIEBSMODUS.GlobalWithWDM;
                    subject = DL.ReplaceRubrumWDM(ref akte, akte.sAktennummer, "<&&+>" + subject + "<&&->", "");
                }
            }
        }
        /// <summary>
        /// Data must contain at least one semicolon; the first two parts are passed to the vOffice
        /// dialog in reverse order. Only an invitation with a link is sent back, as text and link
        /// on separate lines.
        /// </summary>
        private void OpenvOffice(Window window)
        {
            try
            {
                string ak1 = string.Empty;
                string ak2 = string.Empty;
                string data1 = OutlookRequest.Data.ToString().Split(';')[0];
                string data2 = OutlookRequest.Data.ToString().Split(';')[1];
                if (string.IsNullOrEmpty(data2))
                    data2 = "";

                if (string.IsNullOrEmpty(data1) == false)
                    ak1 = data1.Split(';')[0];

                if (string.IsNullOrEmpty(data2) == false)
                    ak2 = data2.Split(';')[0];

                WaitingRoomInvitation roomData = Run.VOfficeOneCallSelvolioDialog(ak2, ak1, VOfficeOneCallWindowMode.Modal);
                if (roomData != null && string.IsNullOrEmpty(roomData.InviteLink) == false)
                {
                    Response response = new Response();
                    response.Type = ResponseType.OpenVOffice;
                    response.Handle = OutlookRequest.Handle;
                    response.Data = roomData.InviteText + Environment.NewLine + roomData.InviteLink;
                    OutlookServer.SendResponse(response);
                }
            }
            catch (Exception ex)
            {
                if (OutlookFunctions.TraceMe)
                    log.Error("Serverfehler: " + ex.ToString());
                RARuntime.Instance.RAMsgBoxEx(ex.ToString(), "OpenVOffice", MessageBoxButtons.OK);
            }
        }
        /// <summary>
        /// The settings dialog runs on its own STA thread, which WPF windows require, so this
        /// command returns at once. Only a confirmed dialog sends the current configuration as JSON
        /// with type SettingsChanged, and that response carries no Handle.
        /// </summary>
        private void OpenSettingsDialog(Window window)
        {
            try
            {
                Thread settingsDlg = new Thread(() =>
                {
                    try
                    {
                        Window settingsDialog = new OutlookSettingsDialog(IntPtr.Zero);
                        settingsDialog.ShowDialog();
                        if (settingsDialog.DialogResult == true)
                        {
                            Response response = new Response();
                            SelvoLioConfig config = ConfigurationService.GetConfig();
                            response.Data = SerilalizationHelper.JsonSerialize(config);
                            response.Type = ResponseType.SettingsChanged;

                            OutlookServer.SendResponse(response);
                        }
                    }
                    catch (Exception ex)
                    {
                        if (OutlookFunctions.TraceMe)
                            log.Error("Serverfehler: " + ex.ToString());
                    }
                });
                settingsDlg.SetApartmentState(ApartmentState.STA);
                settingsDlg.Start();
            }
            catch (Exception ex)
            {
                if (OutlookFunctions.TraceMe)
                    log.Error("Serverfehler: " + ex.ToString());
                RARuntime.Instance.RAMsgBoxEx(ex.ToString(), "OpenSettingsDialog", MessageBoxButtons.OK);
            }
        }
        /// <summary>
        /// Lets the user pick documents and copies each into a new GUID-named temp folder, so two
        /// documents with the same file name cannot overwrite each other. After the dialog is
        /// disposed, one AddAttachments response per copied file is sent. Errors are only logged.
        /// </summary>
        private void AddAttachments(Window window)
        {
            try
            {
                List<EGVPDocumentsItem> items = new List<EGVPDocumentsItem>();
                using (BrowseEAkteFileDialog dialog = new BrowseEAkteFileDialog(RARuntime.Instance.RATempPath))
                {
                    dialog.AllowMultiselect = true;
                    dialog.SelectOriginalExtensionAsDefault = true;
                    dialog.ShowColumn_SelectedExtension = false;
                    dialog.AllowPreview = true;
                    dialog.ShowDialog();

                    foreach (DMSDocumentView selecteddoc in dialog.SelectedDMSDocumentInfos)
                    {
                        EGVPDocumentsItem item = new EGVPDocumentsItem();
                        string path = System.IO.Path.GetTempPath() + "\\" + Guid.NewGuid().ToString("N").ToUpper();

                        Directory.CreateDirectory(path);
                        File.Copy(selecteddoc.TempFile, System.IO.Path.Combine(path, Path.GetFileName(selecteddoc.TempFile)));

                        item.FilePath = System.IO.Path.Combine(path, Path.GetFileName(selecteddoc.TempFile));
                        item.Bemerkung = selecteddoc.Comment;
                        items.Add(item);
                    }
                }
                foreach (EGVPDocumentsItem item in items)
                {
                    Response response = new Response();
                    response.Type = ResponseType.AddAttachments;
                    response.Handle = OutlookRequest.Handle;
                    response.FileName = item.FilePath;

                    OutlookServer.SendResponse(response);
                }
            }
            catch (Exception ex)
            {
                if (OutlookFunctions.TraceMe)
                    log.Error("Serverfehler: " + ex.ToString());
            }
        }
        /// <summary>
        /// Sends the selected address as To together with a subject. GetSubject reads the Recipient
        /// property, not the entry passed in here.
        /// </summary>
        private void FillToField(RaComboBoxEx comboBox)
        {
            if (comboBox != null)
            {
                AddressEntry selectedEntry = comboBox.SelectedItem as AddressEntry;
                Response response = new Response();
                response.Type = ResponseType.GetNewMailItem;
                response.Handle = OutlookRequest.Handle;
                response.To = selectedEntry.EMail;
                response.Subject = GetSubject();
                string profilepath = Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "Benutzer", RARuntime.Instance.RABenutzer.lNummer.ToString(), "RAWORD.INI");
                // The setting is read from the user's RAWORD.INI under the pool path; its default
                // "1" means the salutation is included unless the file says otherwise.
                int braw = RARuntime.Instance.RAGetProfile("EMail", "MitBriefanrede", "1", profilepath) == "1" ? 1 : 0;
                if (braw != 0)
                    response.Salutation = selectedEntry.Briefanrede;

                OutlookServer.SendResponse(response);
            }
        }
        /// <summary>
        /// Same response type as FillToField, but only Cc is filled; no subject or salutation is
        /// sent.
        /// </summary>
        private void FillCcField(RaComboBoxEx comboBox)
        {
            if (comboBox != null)
            {
                AddressEntry selectedEntry = comboBox.SelectedItem as AddressEntry;
                Response response = new Response();
                response.Type = ResponseType.GetNewMailItem;
                response.Handle = OutlookRequest.Handle;
                response.Cc = selectedEntry.EMail;

                OutlookServer.SendResponse(response);
            }
        }
        /// <summary>
        /// Like FillCcField, only Bcc is filled.
        /// </summary>
        private void FillBccField(RaComboBoxEx comboBox)
        {
            if (comboBox != null)
            {
                AddressEntry selectedEntry = comboBox.SelectedItem as AddressEntry;
                Response response = new Response();
                response.Type = ResponseType.GetNewMailItem;
                response.Handle = OutlookRequest.Handle;
                response.Bcc = selectedEntry.EMail;

                OutlookServer.SendResponse(response);
            }
        }
        /// <summary>
        /// Closes the panel for sending. When Outlook is running, it first checks the active
        /// inspector's mail: an empty To keeps the panel open, and an empty Subject needs
        /// confirmation. Without a running Outlook process the checks are skipped and the window
        /// closes directly.
        /// </summary>
        private void CloseAndSendMail(Window window)
        {
            if (window != null)
            {
                Process[] procList = Process.GetProcessesByName("OUTLOOK");
                Application outlookApp = null;
                if (procList.Length > 0)
                {
                    outlookApp = (Application)Marshal.GetActiveObject("Outlook.Application");
                }
                if (outlookApp != null)
                {
                    // The compose window is activated first so that ActiveInspector refers to it.
                    WinAPI.ActivateWindow((IntPtr)OutlookRequest.Handle);
                    MailItem mailItem = (outlookApp.ActiveInspector().CurrentItem as MailItem);
                    if (string.IsNullOrEmpty(mailItem.To))
                    {
                        MessageDialog empfaenger = new MessageDialog((IntPtr)OutlookRequest.Handle, DialogType.Information, "Hinweis", "Für den Versand der Nachricht muss mindestens ein Empfänger angegeben werden.", 150, 200);
                        empfaenger.ShowDialog();
                        return;
                    }
                    else if (string.IsNullOrEmpty(mailItem.Subject))
                    {
                        MessageDialog dlg = new MessageDialog((IntPtr)OutlookRequest.Handle, DialogType.Warning, "SELVOLIO Schnittstelle", "Nachricht ohne Betreffangabe versenden?", 150, 200);
                        if (dlg.ShowDialog() == true)
                        {
                            // A single space makes the subject non-empty after the user agreed to
                            // send without one.
                            mailItem.Subject = " ";
                        }
                        else
                            return;
                    }
                }
                // SendMail is set before DialogResult so the caller sees it once the dialog
                // returns.
                SendMail = true;
                window.DialogResult = true;
                window.Close();
            }
        }
    }
}

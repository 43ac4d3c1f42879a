/*
 * Code-behind for a WPF dialog that gathers everything needed to send a document electronically: a
 * dispatch channel per recipient, the beA sender and options, attachments, how and where the
 * document is saved, and an optional extra print run. InitEVersand builds an EVersandViewModel
 * from the file number and the input lists and binds it as DataContext. It then sets up the
 * controls from save-option rights, values in the user's RAWORD.INI and runtime settings. While
 * the dialog is open, the checkbox, combo and grid handlers keep docSaveFormat, each recipient's
 * channel flags and the enabled state of the beA controls in step; CheckBeaVisibility recomputes
 * the beA controls after each relevant change. On OK the input is validated and copied into the
 * shared SpeichernParameter2017 and Druckparameter2017 objects, some choices are written back to
 * the INI, DialogResult is set to true and the window closes. The results stay in those objects,
 * which the public properties expose.
 */
using Selvolio.Central.Audio.UIs;
using Selvolio.Central.Ui.Dialogs;
using Selvolio.Shared.View.Controls;
using SELVOLIO.Central.UI.EAFileBrowser;
using talrevik.central.Mail.MailAccount;
using galvolin.bu.dms;
using galvolin.bu.dms.Data;
using galvolin.common.contracts;
using galvolin.common.@out.PDFTronLib;
using galvolin.common.ramain;
using galvolin.common.xptrace;
using galvolin.tvp;
using galvolin.tvp.printword;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Interop;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Windows.Navigation;
using Infragistics.Windows;
using Infragistics.Windows.DataPresenter;
using Microsoft.Win32;

namespace Selvolio.Office.Controls
{
    /// <summary>
    /// Interaction logic for EVersand.xaml
    /// </summary>
    public partial class EVersand : RaWindow
    {
        /// <summary>
        /// Passes isKTV as false to InitEVersand, where all of the setup for both constructors is
        /// done.
        /// </summary>
        public EVersand(IntPtr window, string aktenNr, int adressNr, Druckparameter2017 druckparameter, SpeichernParameter2017 saveparameter, Dictionary<string, PrinterInfo> printerList, Dictionary<string, string> druckdateiList, List<int> ansprechpartnerList)
        {
            InitEVersand(window, aktenNr, adressNr, druckparameter, saveparameter, printerList, druckdateiList, ansprechpartnerList, false);

        }
        /// <summary>
        /// Same as the other constructor, but with the isKTV flag passed through. When the flag is
        /// true, the print file type combo is pinned to its third entry and disabled, here and
        /// again in every handler that could re-enable it.
        /// </summary>
        public EVersand(IntPtr window, string aktenNr, int adressNr, Druckparameter2017 druckparameter, SpeichernParameter2017 saveparameter, Dictionary<string, PrinterInfo> printerList, Dictionary<string, string> druckdateiList, List<int> ansprechpartnerList, bool isKTV)
        {
            InitEVersand(window, aktenNr, adressNr, druckparameter, saveparameter, printerList, druckdateiList, ansprechpartnerList, isKTV);
        }
        /// <summary>
        /// Tooltip text that also serves as state. btnSpeicherformat_Click compares the format
        /// button's current tooltip with this constant and with gelbmisch to decide which format
        /// comes next, so SetSaveFormat must assign exactly these strings.
        /// </summary>
        private const string blaumisch = "Dokument + PDF archiviert (Endfassung)";
        private const string gelbmisch = "Dokument + PDF verlinkt";
        /// <summary>
        /// View model bound as DataContext. SaveDialog_KeyUp and BtnRefresh_Click replace it with a
        /// new instance when another file number is loaded, so handlers read the field each time
        /// instead of keeping a reference.
        /// </summary>
        EVersandViewModel vm;



        /// <summary>
        /// True while a row's Versandweg combo is being filled by XamComboEditorVersandweg_Loaded.
        /// During that time RaComboBoxExVersandweg_SelectionChanged neither ticks nor unticks the
        /// row checkbox and skips CheckBeaVisibility.
        /// </summary>
        private bool firstLoad = false;
        /// <summary>
        /// Set only by SetReducedDialog. On OK it lifts the file-number requirement for e-file
        /// saving and instead requires at least one recipient; it also hides the print-file
        /// overwrite hint and stops attachment options from being reloaded from the profile.
        /// </summary>
        private bool eVersandOnly = false;
        /// <summary>
        /// Copy of the constructor flag, read by the handlers that re-pin the print file type
        /// combo.
        /// </summary>
        private bool isKTV = false;
        /// <summary>
        /// Holds the incoming mailbox number as text when saveparameter.iPostkorbIN is not -1 and
        /// is missing from the allowed list; otherwise it stays null.
        /// cmbDruckdateiname_SelectionChanged uses it to lock the mailbox to this value while a
        /// print file is overwritten, and to reset the mailbox to "-1" otherwise.
        /// </summary>
        private String PostkorbDrinAberGesperrt = null;
        private SpeichernParameter2017 saveparameter;
        private Druckparameter2017 druckparameter;
        private DMSDocumentFields documentFields;
        public SpeichernParameter2017 Saveparameter
        {
            get { return saveparameter; }
            set { saveparameter = value; }
        }

        public Druckparameter2017 Druckparameter
        {
            get { return druckparameter; }
            set { druckparameter = value; }
        }

        /// <summary>
        /// Starts as null unless a caller sets it. btnVerfuegung_Click and btnNotiz_Click create or
        /// load it on first use and then keep working on the same object.
        /// </summary>
        public DMSDocumentFields DocumentFields
        {
            get { return documentFields; }
            set { documentFields = value; }
        }

        /// <summary>
        /// Returns a new list built from vm.Anlageliste. Attachments added or removed later do not
        /// appear in a list that has already been returned.
        /// </summary>
        public List<EGVPDocumentsItem> Anlagen => vm.Anlageliste.ToList();

        /// <summary>
        /// Save format copied to saveparameter.eSaveFormat on OK. Only SetSaveFormat changes it,
        /// which keeps the format button's icon and tooltip consistent with it; the initial value
        /// is word_verlinkt.
        /// </summary>
        SaveFormat docSaveFormat = SaveFormat.word_verlinkt;

        /// <summary>
        /// Trace channel. In InitEVersand, monitor messages and the error box are produced only
        /// when its debug flag is set. raFileSaveBox_LostFocus also passes it by ref to
        /// WerteVW_DDSpeichern.
        /// </summary>
        XPTrace xpTrace = new XPTrace("EVersandWindowViewModel", XPtraceAssemblyDebug.Word);

        /// <summary>
        /// Counts Loaded events of the row Versandweg combos. Because it starts at 1, with three
        /// records the third load sees 3 &gt;= 3, runs CheckBeaVisibility once and clears
        /// firstLoad; the first two loads only increment it.
        /// </summary>
        private int LoadCounter = 1;
        /// <summary>
        /// Shared body of both constructors. Order matters: InitializeComponent must run before any
        /// named control is used, and the view model must exist before its sender list, print type
        /// list and recipient list are read. Exceptions are caught so the window can still open;
        /// the error is shown only when the trace debug flag is set.
        /// </summary>
        private void InitEVersand(IntPtr window, string aktenNr, int adressNr, Druckparameter2017 druckparameter, SpeichernParameter2017 saveparameter, Dictionary<string, PrinterInfo> printerList, Dictionary<string, string> druckdateiList, List<int> ansprechpartnerList, bool isKTV)
        {
            try
            {
                // The wait cursor covers the whole setup and is reset to the arrow both at the end
                // and in the catch block.
                this.Cursor = System.Windows.Input.Cursors.Wait;

                if (xpTrace.RADebugFlag())
                {
                    xpTrace.Monitor("EVersand ", "Initialisierung");
                }

                InitializeComponent();

                // Makes the window whose handle was passed in the owner of this dialog, so the
                // dialog is tied to that window even though the owner is known only by its handle.
                WindowInteropHelper helper = new WindowInteropHelper(this);
                helper.Owner = window;
                this.WindowStartupLocation = WindowStartupLocation.CenterScreen;
                WindowTitle.HorizontalCaptionAlignment = HorizontalAlignment.Center;
                this.isKTV = isKTV;

                vm = new EVersandViewModel(aktenNr, adressNr, druckparameter, printerList, druckdateiList, ansprechpartnerList);

                // With no beA sender available, the beA flag is cleared on every recipient so none
                // of them starts on beA. XamComboEditorVersandweg_Loaded also removes "beA" from
                // each row's choices in this case.
                if (vm.Absenderliste.Count == 0)
                {
                    RARuntime.Instance.RAMsgBoxEx($@"Es ist noch kein beA Benutzer mit dem Anredeschlüssel ""Rechtsanwalt"", ""Rechtsanwältin"" bzw. ""Anwaltskanzlei"" hinterlegt.", "Hinweis", System.Windows.Forms.MessageBoxButtons.OK);
                    vm.AdressatenListe.ForEach(x => x.Bea = false);
                }

                // The pool path set here is later passed from the save panel to cmbUnterordnerTree
                // in CheckBeaVisibility.
                SaveDialog.Pool = RARuntime.Instance.RAPlatz.sPoolPath;

                this.DataContext = vm;

                cmbVorschlagsliste.ItemsSource = vm.VersandwegList.ToList();

                // The print parameters are taken from the view model, while the save parameters
                // are the object passed in. OK writes into these two fields.
                this.druckparameter = vm.Druckparameter;
                this.saveparameter = saveparameter;

                if (xpTrace.RADebugFlag())
                {
                    xpTrace.Monitor("EVersand ", "InitSaveDialog");
                }

                // Sending originals keeps attachments as originals and turns off their conversion
                // to PDF. Otherwise the window title says PDF and the PDF radio button is
                // preselected instead of Word.
                if (druckparameter.bEBriefOriginal)
                {
                    this.Title = "E-Versand (Original)";
                    druckparameter.bAnlageOriginal = true;
                    druckparameter.bChangeAttachmentsToPDF = false;
                }
                else
                {
                    this.Title = "E-Versand (PDF)";
                    rbWord.IsChecked = false;
                    rbPDF.IsChecked = true;
                }

                // Becomes true as soon as any of the three save targets is not allowed. Only in
                // that case is an initial save format chosen further down from the checkboxes that
                // remain.
                bool optionsNotAvailable = false;

                exportWindowFooter.ButtonSaveVisibility = Visibility.Visible;

                // Asks the save-options manager whether print-file, text-folder and e-file saving
                // are allowed. For each target that is not allowed, its controls are disabled and
                // hidden; the print-file and e-file checkboxes are also unchecked.
                galvolin.tvp.saveword.Verwaltung_SpeicherOptionenUndModi optionUndModus = new galvolin.tvp.saveword.Verwaltung_SpeicherOptionenUndModi(false, false, false);

                if (!optionUndModus.OptionMoeglich(galvolin.tvp.saveword.Verwaltung_SpeicherOptionenUndModi.SaveOptions.druckdatei))
                {
                    chkSaveDD.IsChecked = false;
                    chkSaveDD.IsEnabled = false;
                    lblSaveDD.Visibility = Visibility.Hidden;
                    chkSaveDD.Visibility = Visibility.Hidden;
                    cmbDruckdateiname.IsEnabled = false;
                    cmbDruckdateiname.Visibility = Visibility.Hidden;
                    cmbDruckdateityp.IsEnabled = false;
                    cmbDruckdateityp.Visibility = Visibility.Hidden;
                    optionsNotAvailable = true;
                }
                if (!optionUndModus.OptionMoeglich(galvolin.tvp.saveword.Verwaltung_SpeicherOptionenUndModi.SaveOptions.textverzeichnis))
                {
                    chkSaveText.IsEnabled = false;
                    chkSaveText.Visibility = Visibility.Hidden;
                    lblSaveText.Visibility = Visibility.Hidden;
                    raFileSaveBox.IsEnabled = false;
                    raFileSaveBox.Visibility = Visibility.Hidden;
                    optionsNotAvailable = true;
                }
                if (!optionUndModus.OptionMoeglich(galvolin.tvp.saveword.Verwaltung_SpeicherOptionenUndModi.SaveOptions.ekakte))
                {
                    chkSaveEAkte.IsChecked = false;
                    chkSaveEAkte.IsEnabled = false;
                    chkSaveEAkte.Visibility = Visibility.Hidden;
                    lblSaveEAkte.Visibility = Visibility.Hidden;
                    optionsNotAvailable = true;
                }

                // Per-user INI path: the pool path passed through RAAddBackSlash, then
                // "Benutzer\", the user number and "\RAWORD.INI". Several handlers build the same
                // path to read and write the "E-Versand" profile keys.
                string roamingFolder = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) + @"Benutzer\" + RARuntime.Instance.RABenutzer.lNummer.ToString() + @"\" + "RAWORD.INI";

                SaveDialog.SelectedBeteiligter = saveparameter.sAbsenderEmpfaenger ?? string.Empty;
                SaveDialog.SelectedBemerkung = saveparameter.sBemerkung ?? string.Empty;
                SaveDialog.SelectedPostkorb = saveparameter.iPostkorbIN.ToString();
                saveparameter.sRubrik = saveparameter.sRubrik ?? string.Empty;
                saveparameter.sSchlagwort = saveparameter.sSchlagwort ?? string.Empty;
                // Any "solleer" text is removed from the keyword before it is shown. OK removes it
                // again from Rubrik and Schlagwort, and SaveDialog_Loaded removes it from Rubrik.
                SaveDialog.SelectedSchlagwort = saveparameter.sSchlagwort.Replace("solleer", "");
                SaveDialog.SelectedDatum = DateTime.Now;
                // Pressing Return in the save panel reloads the view model for the file number
                // entered there.
                SaveDialog.KeyUp += SaveDialog_KeyUp;

                string ex = string.Empty;
                string richtung = string.Empty;
                string kurzel = string.Empty;

                // sDKSvonAn is a ';'-separated list in which the first character tags each part:
                // '#' for the way, '$' for the direction and '@' for the short code. For example,
                // "#w;$e;@K1" gives "w", "e" and "K1". Parts with any other first character are
                // ignored, and nothing is parsed unless the string is longer than one character.
                if (saveparameter.sDKSvonAn != null && saveparameter.sDKSvonAn.Length > 1)
                {
                    foreach (var str in saveparameter.sDKSvonAn.Split(';'))
                    {
                        switch (str.Substring(0, 1))
                        {
                            case "#":
                                ex = str.Replace("#", "");
                                break;
                            case "$":
                                richtung = str.Replace("$", "");
                                break;
                            case "@":
                                kurzel = str.Replace("@", "");
                                break;
                        }
                    }
                }

                // The way string, even when nothing was parsed, is turned into a list index
                // through CDKSWeg. A missing direction defaults to "a", and a missing short code
                // falls back to the view model's selected participant code.
                SaveDialog.SelectedDksWeg = new galvolin.bu.dms.Data.CDKSWeg(ex).TheValueIndex;
                SaveDialog.SelectedDksRichtung = richtung;
                SaveDialog.SelectedDksKuerzel = kurzel;

                if (SaveDialog.SelectedDksRichtung == string.Empty)
                {
                    SaveDialog.SelectedDksRichtung = "a";
                }
                if (SaveDialog.SelectedDksKuerzel == string.Empty)
                {
                    SaveDialog.SelectedDksKuerzel = vm.SelectedBeteiligtenkurzel;
                }

                // When this runtime setting contains "K", the extra print controls are disabled or
                // dimmed and both print entries are removed from the print type list. Because
                // cmbDrucker is disabled, OK then skips the extra print block.
                if (RARuntime.Instance.get_RADat(670).Contains("K"))
                {
                    cmbDrucker.IsEnabled = false;
                    cmbFolgeseiten.IsEnabled = false;
                    cmbSchacht1.IsEnabled = false;
                    txtExemplare.IsEnabled = false;
                    txtExemplare.Opacity = 0.35;
                    lblDuplex.Opacity = 0.25;
                    lblFolgeseiten.Opacity = 0.25;
                    lblBlatt.Opacity = 0.25;
                    chkDuplex.IsEnabled = false;
                    chkDuplexSchacht1.IsEnabled = false;
                    chkDuplexFolgeseiten.IsEnabled = false;
                    picMarkierung.Opacity = 0.25;
                    vm.DruckTypeList.Remove("E-Akte/Drucken");
                    vm.DruckTypeList.Remove("Drucken");
                    lblMarkierung.Opacity = 0.25;

                    // The print section starts at height 120 here and at 0 otherwise, because
                    // CheckAktenretentVisibility below toggles it. With "K" it ends up collapsed;
                    // without "K" it ends up expanded.
                    Aktenretent.Height = 120;
                }
                else
                {
                    Aktenretent.Height = 0;
                }

                // Restores the last copy count, printer and trays from the profile. The printer
                // name is looked up among the printer list keys, and an index of -1 keeps the view
                // model's default. Tray names are looked up the same way in that printer's Trays
                // list; unknown names leave the combo selection unchanged.
                txtExemplare.Text = RARuntime.Instance.RAGetProfile("E-Versand", "AktenretentExemplare", "1", roamingFolder);
                string defaultDrucker = RARuntime.Instance.RAGetProfile("E-Versand", "AktenretentDrucker", string.Empty, roamingFolder);
                if (!string.IsNullOrEmpty(defaultDrucker))
                {
                    int intDrucker = Array.IndexOf(printerList.Keys.ToArray(), defaultDrucker);
                    if (intDrucker != -1)
                    {
                        vm.SelectedPrinterIndex = intDrucker;

                        List<galvolin.common.@out.Printer.Printer.P_Schacht> schachte = printerList[defaultDrucker].Trays;
                        if (schachte != null)
                        {
                            string defSchacht1 = RARuntime.Instance.RAGetProfile("E-Versand", "AktenretentErsteSeite", string.Empty, roamingFolder);
                            if (!string.IsNullOrEmpty(defSchacht1))
                            {
                                var indexSchacht1 = Array.IndexOf(schachte.Select(x => x.Schachtname).ToArray(), defSchacht1);
                                if (indexSchacht1 != -1)
                                {
                                    cmbSchacht1.SelectedIndex = indexSchacht1;
                                }
                            }
                            string defFolgeSchacht = RARuntime.Instance.RAGetProfile("E-Versand", "AktenretentFolgeseiten", string.Empty, roamingFolder);
                            if (!string.IsNullOrEmpty(defFolgeSchacht))
                            {
                                var indexFolgeSchacht = Array.IndexOf(schachte.Select(x => x.Schachtname).ToArray(), defFolgeSchacht);
                                if (indexFolgeSchacht != -1)
                                {
                                    cmbFolgeseiten.SelectedIndex = indexFolgeSchacht;
                                }
                            }
                        }
                    }
                }

                // When PDFDruck is 0, or missing since 0 is the default, the two tray labels get
                // their page-based captions.
                if (RARuntime.Instance.RAGetProfileInteger("Druck", "PDFDruck", 0, roamingFolder) == 0)
                {
                    lblFolgeseiten.Content = "Folgeseiten";
                    lblBlatt.Content = "1. Seite";
                }

                // Every beA-related control starts disabled and dimmed to 0.3 opacity.
                // CheckBeaVisibility enables them again once a selected recipient uses beA and a
                // sender exists.
                cmbAbsender.IsEnabled = false;
                cmbBeaBetreff.IsEnabled = false;
                cmbBeaEilt.IsEnabled = false;

                BeaUnterordnerStackpanel.IsEnabled = false;
                chkEEB.IsEnabled = false;

                lblEEB.Opacity = 0.3;
     
                lblBeaVon.Opacity = 0.3;
                lblBeaEilt.Opacity = 0.3;
                ttEilt.Opacity = 0.3;
                ttVertraulich.Opacity = 0.3;

                lblBeaUnterordner.Opacity = 0.3;

                tbBea.Opacity = 0.3;
                tbOCR.Opacity = 0.3;
                lblBeaBetreff1.Opacity = 0.3;
                tbBeaBetr.Opacity = 0.3;
                lblBeaBetreff2.Opacity = 0.3;
                rbOCR.IsEnabled = false;
                rbNoOCR.IsEnabled = false;
                chkSignatur.IsEnabled = false;
                chkVertraulich.IsEnabled = false;
                chkAusnahmen.IsEnabled = false;
                ttAusnahmen.Opacity = 0.3;
                ttOCR.Opacity = 0.3;

                // Without subfolders in the save panel, the beA subfolder row is collapsed.
                // CheckBeaVisibility later changes only its IsEnabled and never its Visibility, so
                // it stays collapsed.
                if(SaveDialog.UnterordnerVisible==false)
                {
                    BeaUnterordnerStackpanel.Visibility = Visibility.Collapsed;
                }

                // Toggles the print section from the height set above, which also sets the window
                // and save panel heights for the first display.
                CheckAktenretentVisibility();

                // An empty, hidden context menu stops the normal right-click menu from appearing
                // on the copy count. Releasing the right mouse button there decrements the count
                // instead.
                txtExemplare.ContextMenu = new ContextMenu();
                txtExemplare.ContextMenu.Visibility = Visibility.Hidden;

                // The attachment count label is set once here; btnAttachment_Click updates it
                // after the attachment dialog is confirmed.
                if (vm.Anlageliste != null)
                {
                    lblAttachmentCount.Text = vm.Anlageliste.Count().ToString();
                }

                // With print-file saving on, a print file name list with a single entry leaves
                // only the type choosable. With several entries both combos are enabled, and the
                // first entry is preselected unless the profile key DDNummerNeueVorschlagen is
                // "1". cmbDruckdateiname_Loaded applies the same rule.
                if ((bool)chkSaveDD.IsChecked)
                {
                    if (cmbDruckdateiname.Items.Count == 1)
                    {
                        this.cmbDruckdateiname.IsEnabled = false;
                        this.cmbDruckdateityp.IsEnabled = true;
                    }
                    else
                    {
                        this.cmbDruckdateiname.IsEnabled = true;
                        this.cmbDruckdateityp.IsEnabled = true;
                        if (RARuntime.Instance.RAGetProfile("Allgemein", "DDNummerNeueVorschlagen", string.Empty, roamingFolder).Trim() != "1")
                        {
                            cmbDruckdateiname.SelectedIndex = 0;
                        }
                    }
                }

                // Chooses an initial format only when some target is restricted. E-file alone uses
                // the e-file default (PDF or mixed Word); print file alone uses plain word; with
                // neither text nor e-file it is word_nur_formatiert. Any other combination keeps
                // word_verlinkt.
                if (optionsNotAvailable)
                {
                    if (chkSaveEAkte.IsChecked == true && chkSaveDD.IsChecked == false)
                    {
                        EAkteDocumentType dokFormat = galvolin.bu.dms.Data.DMSDocument.SaveFormatEAkteDefault();
                        // The test holds when the default sets no bits outside pdf: pdf alone
                        // passes, and so does a value with no bits set. A default that has any
                        // other bit set fails the test and selects the mixed Word format.
                        if ((dokFormat & EAkteDocumentType.pdf) == dokFormat)
                        {
                            SetSaveFormat(SaveFormat.PDF_archiviert_Endfassung);
                        }
                        else
                        {
                            SetSaveFormat(SaveFormat.word_formatiert_blau_gelb_gemischt_verlinkt);
                        }
                    }
                    else if (chkSaveEAkte.IsChecked == false && chkSaveDD.IsChecked == true)
                    {
                        SetSaveFormat(SaveFormat.word);
                    }
                    else if (chkSaveText.IsChecked == false && chkSaveEAkte.IsChecked == false)
                    {
                        SetSaveFormat(SaveFormat.word_nur_formatiert);
                    }
                }

                // KTV mode pins the print file type combo to its third entry and disables it,
                // hides the marking picker and makes the window 25 pixels shorter.
                if (isKTV)
                {
                    cmbDruckdateityp.SelectedIndex = 2;
                    cmbDruckdateityp.IsEnabled = false;
                    lblMarkierung.Visibility = Visibility.Collapsed;
                    picMarkierung.Visibility = Visibility.Collapsed;
                    this.Height -= 25;
                }
                panelVerNotWie.Visibility = Visibility.Visible;
                SaveDialog.PostkorbVisibility = true;
                // The allowed mailbox list is handed to the save panel. An incoming mailbox that
                // is set but not on the list is remembered in PostkorbDrinAberGesperrt; if the
                // list is null, nothing is remembered.
                var postkorbRechte = new galvolin.tvp.saveword.PostkorbRechte();
                var liste = postkorbRechte.GetPositivListe();
                SaveDialog.PostkorbErlaubt = liste;
                if (saveparameter.iPostkorbIN > -1)
                {
                    if (liste != null)
                    {
                        if (saveparameter.iPostkorbIN > -1 && !liste.Contains(saveparameter.iPostkorbIN))
                        {
                            PostkorbDrinAberGesperrt = saveparameter.iPostkorbIN.ToString();
                        }
                    }
                }

                this.Cursor = System.Windows.Input.Cursors.Arrow;

                if (xpTrace.RADebugFlag())
                {
                    xpTrace.Monitor("EVersand ", "Laden beendet");
                }
            }
            catch (Exception ex)
            {
                this.Cursor = System.Windows.Input.Cursors.Arrow;

                if (xpTrace.RADebugFlag())
                {
                    xpTrace.Monitor("EVersand ", "Initialisierung", ex.ToString());
                    MessageBox.Show(ex.ToString(), "Initialisierungsfehler");
                }
            }

        }

        /// <summary>
        /// Switches to the dispatch-only layout and relies on vm from construction. It narrows the
        /// window to one column, disables extra printing so OK skips it, and removes the print
        /// entries. It also hides the footer save button, which here starts the voice recording,
        /// and forces PDF with the Word/PDF choice locked. It sets eVersandOnly, which changes the
        /// checks on OK.
        /// </summary>
        public void SetReducedDialog()
        {
            eVersandOnly = true;
            this.Height = 710;
            this.Width = 670;
            GridCol1.Width = new GridLength(640, GridUnitType.Star);
            GridCol2.Width = new GridLength(0, GridUnitType.Star);
            GridCol3.Width = new GridLength(0, GridUnitType.Star);

            borderAdressaten.Width = 595;
            lblFehlermeldung.Width = 398;

            lblDuplex.Visibility = Visibility.Collapsed;
            cmbDrucker.IsEnabled = false;
            cmbFolgeseiten.IsEnabled = false;
            cmbSchacht1.IsEnabled = false;
            txtExemplare.IsEnabled = false;
            chkDuplex.IsEnabled = false;
            chkDuplexSchacht1.IsEnabled = false;
            chkDuplexFolgeseiten.IsEnabled = false;
            vm.DruckTypeList.Remove("E-Akte/Drucken");
            vm.DruckTypeList.Remove("Drucken");
            exportWindowFooter.ButtonSaveVisibility = Visibility.Collapsed;
            rbWord.IsChecked = false;
            rbPDF.IsChecked = true;
            rbWord.IsEnabled = false;
            rbPDF.IsEnabled = false;
            // Attachment sorting is turned on, with the zero-start setting taken from the print
            // parameters, only when the first attachment has a file name.
            if (vm.Anlageliste != null && vm.Anlageliste.Count > 0 && !string.IsNullOrEmpty(vm.Anlageliste[0].Dateiname))
            {
                vm.UseSortFunction = true;
                vm.StartWithZero = vm.Druckparameter.bAnlagenMitNullbeginnen;

            }
        }

        /// <summary>
        /// On Return, if the save panel's file number differs from the view model's, a new view
        /// model is built for that number. It uses address 0 and no contact people, keeps the
        /// printers, print-file list and print parameters, and is then rebound.
        /// RaWindow_DataContextChanged refreshes the recipient grid on each DataContext change.
        /// </summary>
        private void SaveDialog_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Return)
            {
                if (SaveDialog.SelectedAkte.ToString() != vm.Aktennummer)
                {
                    this.DataContext = null;
                    if (!string.IsNullOrEmpty(SaveDialog.SelectedAkte.ToString()))
                    {
                        if (string.IsNullOrEmpty(vm.Aktennummer))
                        {
                            vm = new EVersandViewModel(SaveDialog.SelectedAkte.ToString(), 0, vm.Druckparameter, vm.PrinterList, vm.DruckdateiList, new List<int>());
                            DataContext = vm;
                        }
                        else
                        {
                            vm = new EVersandViewModel(SaveDialog.SelectedAkte.ToString(), 0, vm.Druckparameter, vm.PrinterList, vm.DruckdateiList, new List<int>());
                            DataContext = vm;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Any key press hides the error banner. Return with Alt as the only modifier runs the same
        /// path as the OK button.
        /// </summary>
        private void WordEVersand_KeyDown(object sender, KeyEventArgs e)
        {
            if (lblFehlermeldung.Visibility == Visibility.Visible)
            {
                lblFehlermeldung.Visibility = Visibility.Collapsed;
            }

            if (Keyboard.IsKeyDown(Key.Return) && Keyboard.Modifiers == ModifierKeys.Alt)
            {
                RaWindowFooter_ButtonOkClick(sender, e);
            }
        }

        private void RaWindowFooter_ButtonCancelClick(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Validates the input, copies the dialog state into saveparameter and druckparameter, then
        /// closes with DialogResult true. A failed check shows the error banner and returns with
        /// the dialog still open; only the font-embedding check closes it, with DialogResult false.
        /// Short-letter profile keys are written before the recipient checks, so they persist even
        /// when a later check rejects OK.
        /// </summary>
        private void RaWindowFooter_ButtonOkClick(object sender, EventArgs e)
        {
            try
            {
                // A file number is required for e-file saving, except in dispatch-only mode.
                if (chkSaveEAkte.IsChecked.Value == true && SaveDialog.SelectedAkte == String.Empty && !eVersandOnly)
                {
                    lblFehlermeldung.Visibility = Visibility.Visible;
                    lblFehlermeldungWT.Text = $@"Keine Akte ausgewählt";
                    return;
                }
                // Text-folder saving needs a path whose extension is .docx, .doc or .rtf, compared
                // without regard to case. For example, "letter.DOCX" passes and "letter.pdf" is
                // rejected. raFileSaveBox_LostFocus normally corrects the extension before OK is
                // pressed.
                if (chkSaveText.IsChecked.Value && raFileSaveBox.PreviewValue == string.Empty)
                {
                    lblFehlermeldung.Visibility = Visibility.Visible;
                    lblFehlermeldungWT.Text = $@"Keinen Ordner/Dateinamen ausgewählt";
                    return;
                }
                if (chkSaveText.IsChecked.Value && Path.GetExtension(raFileSaveBox.PreviewValue).ToLower() != ".docx" && Path.GetExtension(raFileSaveBox.PreviewValue).ToLower() != ".doc" && Path.GetExtension(raFileSaveBox.PreviewValue).ToLower() != ".rtf")
                {
                    lblFehlermeldungWT.Text = Path.GetExtension(raFileSaveBox.PreviewValue) + " ist kein zugelassener Dateityp";
                    lblFehlermeldung.Visibility = Visibility.Visible;
                    return;
                }

                string roamingFolder = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) + @"Benutzer\" + RARuntime.Instance.RABenutzer.lNummer.ToString() + @"\" + "RAWORD.INI";
                // A second options object, built with the save panel's web-file flag, decides
                // whether Rubrik, Schlagwort and Unterordner are copied from the panel. For an
                // inactive mode the value already in saveparameter stays.
                var optionsEmpty = new galvolin.tvp.saveword.Verwaltung_SpeicherOptionenUndModi(false, SaveDialog.IsCheckedWebakte, false);


                saveparameter.sAktennummer = vm.Aktennummer;
                saveparameter.sBemerkung = SaveDialog.SelectedBemerkung;
                saveparameter.sAbsenderEmpfaenger = SaveDialog.SelectedBeteiligter;
                // When the document code system is active, the string is built as "<storing
                // value>;$<direction>;@<short code>", for example "V;$a;@K1". Otherwise it is
                // cleared. InitEVersand reads the '$' and '@' parts back in the same form.
                var sDKSvonAnvalue = (new galvolin.bu.dms.Data.CDKSWeg()).getValueAt(SaveDialog.SelectedDksWeg).TheStoringValue;
                if (ControlHelper.IsDokumentenkennsystemAktiv())
                {
                    saveparameter.sDKSvonAn = $@"{sDKSvonAnvalue};$" + SaveDialog.SelectedDksRichtung + ";@" + SaveDialog.SelectedDksKuerzel;
                } else
                {
                    saveparameter.sDKSvonAn = string.Empty;
                }
                saveparameter.sPostkorbOUT = SaveDialog.SelectedPostkorb;
                if (((optionsEmpty.ModusAktiv(galvolin.tvp.saveword.Verwaltung_SpeicherOptionenUndModi.AktiveModi.eAkte_Rubrik))))
                {
                    saveparameter.sRubrik = SaveDialog.SelectedRubrik;
                }
                if ((optionsEmpty.ModusAktiv(galvolin.tvp.saveword.Verwaltung_SpeicherOptionenUndModi.AktiveModi.eAkte_Schlagwort)))
                {
                    saveparameter.sSchlagwort = SaveDialog.SelectedSchlagwort;

                }
                if ((optionsEmpty.ModusAktiv(galvolin.tvp.saveword.Verwaltung_SpeicherOptionenUndModi.AktiveModi.eAkte_Unterordner)))
                {
                    saveparameter.sUnterordner = SaveDialog.SelectedUnterordner;

                }

                if (!string.IsNullOrEmpty(saveparameter.sRubrik))
                {
                    saveparameter.sRubrik = saveparameter.sRubrik.Replace("solleer", "");
                }
                if (!string.IsNullOrEmpty(saveparameter.sSchlagwort))
                {
                    saveparameter.sSchlagwort = saveparameter.sSchlagwort.Replace("solleer", "");
                }

                saveparameter.bMitEAkte = chkSaveEAkte.IsChecked.Value;
                saveparameter.bMitTextverzeichnis = chkSaveText.IsChecked.Value;
                saveparameter.bMitDruckdatei = chkSaveDD.IsChecked.Value;
                saveparameter.eSaveFormat = docSaveFormat;
                saveparameter.bSofortnachricht = SaveDialog.IsCheckedSofortnachricht;
                // The selected date goes through its string form. Today's date keeps its time of
                // day, any other date is cut to midnight, and an unparsable value becomes the
                // current time. For example, today at 10:15 stays 10:15, while yesterday becomes
                // 00:00.
                DateTime datum;
                if (DateTime.TryParse(SaveDialog.SelectedDatum.ToString(), out datum))
                {
                    if (datum.ToShortDateString() == DateTime.Today.ToShortDateString())
                    {
                        saveparameter.dtDocumentDate = datum;
                    }
                    else
                    {
                        saveparameter.dtDocumentDate = datum.Date;
                    }
                }
                else
                {
                    saveparameter.dtDocumentDate = DateTime.Now;
                }

                // Print-file saving stores the print file name and type, text saving stores the
                // folder path with no extension value, and otherwise both are null. When the
                // overwrite hint is hidden, the reserved print file number and iID are cleared.
                // They are kept only while the hint reports that an existing print file will be
                // overwritten.
                if (chkSaveDD.IsChecked.Value)
                {
                    saveparameter.sDateiExtension = cmbDruckdateityp.Text;
                    saveparameter.sDDNr = cmbDruckdateiname.Text;
                    if (lblDDHinweis.Visibility != Visibility.Visible)
                    {
                        saveparameter.sReservierteDDNr = null;
                        saveparameter.iID = 0;
                    }
                }
                else if (chkSaveText.IsChecked.Value)
                {
                    saveparameter.sDDNr = raFileSaveBox.PreviewValue;
                    saveparameter.sDateiExtension = null;
                }
                else
                {
                    saveparameter.sDDNr = null;
                    saveparameter.sDateiExtension = null;
                }
                saveparameter.bWebAkte = SaveDialog.IsCheckedWebakte;
                saveparameter.iWorkprogressStatus2 = Convert.ToInt32(SaveDialog.SelectedDokumentStatus);
                if (vm.Akte != null)
                {
                    saveparameter.sSachbearbeiter = vm.Akte.sAktensachbearbeiter;
                }

                // The short covering letter is switched on when either combo has a selection with
                // non-empty text, and off when the selections have empty text. When neither combo
                // has a selection, the incoming flag stays as it was.
                if (cmbKurzbriefnummer.SelectedValue != null || cmbGrussformel.SelectedValue != null)
                {
                    if (!string.IsNullOrEmpty(cmbKurzbriefnummer.Text) || !string.IsNullOrEmpty(cmbGrussformel.Text))
                    {
                        druckparameter.bVersandMitKurzbrief = true;
                    }
                    else
                    {
                        druckparameter.bVersandMitKurzbrief = false;
                    }
                }
                druckparameter.bAlleSeiten = true;

                if (druckparameter.bVersandMitKurzbrief)
                {
                    if (cmbKurzbriefnummer.SelectedValue != null)
                    {
                        // The text module and greeting come from column 2 of the selected row, and
                        // the same greeting is used for lawyer and client.
                        druckparameter.oZusatzanschreiben.Kurzbrieftextbaustein = cmbKurzbriefnummer.SelectedItem.Row.ItemArray[2].ToString();
                    }

                    if (cmbGrussformel.SelectedValue != null)
                    {
                        druckparameter.oZusatzanschreiben.GrussformelAnwalt = cmbGrussformel.SelectedItem.Row.ItemArray[2].ToString();
                        druckparameter.oZusatzanschreiben.GrussformelMandant = cmbGrussformel.SelectedItem.Row.ItemArray[2].ToString();
                    }



                    // The part of the selected value after the first tab is saved to the profile,
                    // so the Loaded handlers can find that row again by the end of column 3. For
                    // example, "12\tABC" saves "ABC", while a value without a tab saves an empty
                    // string.
                    if (cmbKurzbriefnummer.SelectedValue != null)
                    {
                        var value = Regex.Split(cmbKurzbriefnummer.SelectedValue.ToString(), @"\t");
                        if (value.Count() > 1)
                        {
                            RARuntime.Instance.RAPutProfile("E-Versand", "Kurzbriefbaustein", value[1], roamingFolder);
                        }
                        else
                        {
                            RARuntime.Instance.RAPutProfile("E-Versand", "Kurzbriefbaustein", "", roamingFolder);
                        }
                    }
                    else
                    {
                        RARuntime.Instance.RAPutProfile("E-Versand", "Kurzbriefbaustein", "", roamingFolder);
                    }

                    if (cmbGrussformel.SelectedValue != null)
                    {
                        var value = Regex.Split(cmbGrussformel.SelectedValue.ToString(), @"\t");
                        if (value.Count() > 1)
                        {
                            RARuntime.Instance.RAPutProfile("E-Versand", "Grussformel", value[1], roamingFolder);
                        }
                        else
                        {
                            RARuntime.Instance.RAPutProfile("E-Versand", "Grussformel", "", roamingFolder);
                        }
                    }
                    else
                    {
                        RARuntime.Instance.RAPutProfile("E-Versand", "Grussformel", "", roamingFolder);
                    }

                    // If all three texts are empty after this, the short letter is switched off
                    // again.
                    if (string.IsNullOrEmpty(druckparameter.oZusatzanschreiben.Kurzbrieftextbaustein) && string.IsNullOrEmpty(druckparameter.oZusatzanschreiben.GrussformelAnwalt) && string.IsNullOrEmpty(druckparameter.oZusatzanschreiben.GrussformelMandant))
                    {
                        druckparameter.bVersandMitKurzbrief = false;
                    }
                }


                // A combo with empty text also clears its remembered profile value, whether or not
                // a short letter is sent.
                if (cmbKurzbriefnummer.Text == string.Empty)
                {
                    RARuntime.Instance.RAPutProfile("E-Versand", "Kurzbriefbaustein", "", roamingFolder);
                }

                if (cmbGrussformel.Text == string.Empty)
                {
                    RARuntime.Instance.RAPutProfile("E-Versand", "Grussformel", "", roamingFolder);
                }

                // Walks the grid records, not vm.AdressatenListe, and handles only selected
                // recipients. Each one gets the current short-letter and ZIP flags plus the send
                // options for its channel, and is collected for druckparameter. The beA recipient
                // list is rebuilt from scratch on each OK. The first recipient that fails a check
                // ends OK at that point.
                List<Selvolio.Central.EVersand.Adressat> adressatenEVersand = new List<Selvolio.Central.EVersand.Adressat>();
                druckparameter.beaEmpfaengerListe = new List<Selvolio.beA.Export.Empfaenger>();
                foreach (Record data in XamDataGridMandanten.Records)
                {
                    Selvolio.Central.EVersand.Adressat adressat = (Selvolio.Central.EVersand.Adressat)((DataRecord)data).DataItem;
                    
                    if (adressat.IsSelected)
                    {
                        adressat.Kurzbrief = druckparameter.bVersandMitKurzbrief;
                        adressat.Compressed = druckparameter.bZIP;

                        #region Übergabe der Druckparameter Webeinstellungen (E-Brief, EMail, beA)
                        if (adressat.EBrief)
                        {
                            adressat.EBriefOriginal = druckparameter.bEBriefOriginal;
                            adressat.EBriefPDF = druckparameter.bEBriefPDF;
                            if (cmbEBriefAbsender.SelectedItem != null)
                            {
                                adressat.EBriefAbsender = (cmbEBriefAbsender.SelectedItem as EMailAccountInfo).Address;
                            }
                        }
                        if (adressat.EMail || adressat.MeinRechtApp)
                        {
                            adressat.EMailOriginal = druckparameter.bVersandTextFile;
                            adressat.EMailPDF = druckparameter.bVersandPDFFile;
                        }
                        // beA entries are built only when at least one sender exists, and bBEA is
                        // set as soon as one beA recipient is found.
                        if (adressat.Bea && vm.Absenderliste.Count > 0)
                        {
                            if (druckparameter.beaEmpfaengerListe == null)
                            {
                                druckparameter.beaEmpfaengerListe = new List<Selvolio.beA.Export.Empfaenger>();
                            }
                            druckparameter.bBEA = true;

                            // Font and OCR options are used only when a PDF preview exists. If the
                            // runtime setting contains "#44901", fonts are not embedded and OCR is
                            // not chosen, the fonts whose description contains "nicht" are listed
                            // in a message. The dialog then closes with DialogResult false instead
                            // of returning to the form.
                            if (!string.IsNullOrEmpty(druckparameter.pdfPreviewPath))
                            {
                            
                                // Pruefung auf nicht eingebettete Schriften
                                if (RARuntime.Instance.RADatDollar(283).Contains("#44901") && !druckparameter.pdfFontsEmbedded
                                                                                           && !rbOCR.IsChecked.Value
                                                                                           )
                                {
                                    List<PDFFontEmbedding.FontEmbeddingInfo> fontInfos = galvolin.common.@out.CbeAConformance.getFontEmbeddingInfos(druckparameter.pdfPreviewPath);
                                    string str2 = "Im PDF Dokument fehlen eingebettete Schriften:" + Environment.NewLine + Environment.NewLine;
                                    foreach (PDFFontEmbedding.FontEmbeddingInfo d in fontInfos)
                                    {
                                        if (d.ToString().Contains("nicht"))
                                        {
                                            str2 += d + Environment.NewLine;
                                        }
                                    }
                                    str2 += Environment.NewLine + "Das Dokument ist nicht ERVV-konform.";

                                    MessageBox.Show(str2, "E-Versand");
                                    this.DialogResult = false;
                                    this.Close();

                                    return;
                                }
                            
                                // The OCR and signature choices are copied. The attachment PDF
                                // conversion flag is only set to true here, when the exceptions
                                // box is checked.
                                druckparameter.pdfUseOCR = (bool)rbOCR.IsChecked;
                                druckparameter.forceAttachmentSignature = (bool)chkSignatur.IsChecked;
                                if (chkAusnahmen.IsChecked == true)
                                {
                                    druckparameter.bConvertBeaAttachmentsToPDF = true;
                                }
                            }

                            // A beA sender must be chosen. The sender object is found by BEAID; if
                            // none matches, First() throws and the catch block shows the error.
                            if (cmbAbsender.SelectedValue == null)
                            {
                                lblFehlermeldung.Visibility = Visibility.Visible;
                                lblFehlermeldungWT.Text = $@"Kein beA Absender ausgewählt";
                                return;
                            }
                            druckparameter.beaAbsender = vm.Absenderliste.Where(x => x.BEAID == cmbAbsender.SelectedValue.ToString()).First();
                            Selvolio.beA.Export.Empfaenger empfaenger = new Selvolio.beA.Export.Empfaenger(adressat.Adressnummer, adressat.Anzeigename, adressat.EMailAdresse, adressat.BeaId, adressat.Betreff, adressat.Beteiligtenkuerzel, adressat.IsEnabled, adressat.IsSelected, SaveDialog.SelectedDksKuerzel);
                            // Recipients whose short code is "I" followed by a digit (for example
                            // "I2"), or starts with "GE" or "VG", or whose upper-cased name
                            // contains one of the listed words, get no EEB and may take the
                            // priority key from cmbBeaEilt. All others take the EEB checkbox and
                            // an empty priority. CheckBeaVisibility uses the same rule to enable
                            // cmbBeaEilt.
                            if ((adressat.Beteiligtenkuerzel.StartsWith("I") && adressat.Beteiligtenkuerzel.Length > 1 && Char.IsNumber(adressat.Beteiligtenkuerzel, 1))
                                || adressat.Beteiligtenkuerzel.StartsWith("GE")
                                || adressat.Beteiligtenkuerzel.StartsWith("VG")
                                || adressat.Anzeigename.ToUpper().Contains("FINANZAMT") 
                                || adressat.Anzeigename.ToUpper().Contains("BUNDESAMT") 
                                || adressat.Anzeigename.ToUpper().Contains("BUNDESFINANZHOF") 
                                || adressat.Anzeigename.ToUpper().Contains("GRUNDBUCH") 
                                || adressat.Anzeigename.ToUpper().Contains("GERICHT") 
                                || adressat.Anzeigename.ToUpper().Contains("STAATSANWALTSCHAFT"))
                            {
                                empfaenger.EEB = false;
                                if (!string.IsNullOrEmpty(cmbBeaEilt.Text) && cmbBeaEilt.SelectedItem != null && cmbBeaEilt.SelectedItem != null && cmbBeaEilt.SelectedIndex >= 0)
                                {
                                    empfaenger.Prioritaet = ((KeyValuePair<String, String>)cmbBeaEilt.SelectedItem).Key.ToString();
                                }
                            }
                            else
                            {
                                empfaenger.EEB = (bool)chkEEB.IsChecked;
                                empfaenger.Prioritaet = String.Empty;
                            }

                            // Confidential is applied only for the AnredeSchluessel values "3",
                            // "5", "6", "7" and "10", the same list CheckBeaVisibility uses to
                            // enable the checkbox.
                            if (new List<string> { "3", "5", "6", "7", "10" }.Contains(adressat.AnredeSchluessel))
                            {
                                empfaenger.Vertraulich = (bool)chkVertraulich.IsChecked;
                            }
                            else
                            {
                                empfaenger.Vertraulich = false;
                            }

                            // A beA subject overrides the save panel's remark. A folder picked in
                            // the subfolder tree is passed by its id.
                            if (!string.IsNullOrEmpty(cmbBeaBetreff.Text))
                            {
                                empfaenger.Bemerkung = cmbBeaBetreff.Text;
                            }
                            else
                            {
                                empfaenger.Bemerkung = SaveDialog.SelectedBemerkung;
                            }

                            if (cmbUnterordnerTree.SelectedItem != null)
                            {
                                Selvolio.EAkte.Shared.Views.Model.Folder folder = cmbUnterordnerTree.SelectedItem as Selvolio.EAkte.Shared.Views.Model.Folder;
                                empfaenger.Ordner = folder.Id;
                            }                          

                            druckparameter.beaEmpfaengerListe.Add(empfaenger);
                        }
                        // WebAkte dispatch requires e-file saving together with print-file or text
                        // saving; otherwise OK is rejected.
                        if (adressat.Webakte)
                        {
                            if (chkSaveEAkte.IsChecked.Value && (chkSaveDD.IsChecked.Value || chkSaveText.IsChecked.Value))
                            {
                            }
                            else
                            {
                                lblFehlermeldung.Visibility = Visibility.Visible;
                                lblFehlermeldungWT.Text = $@"Für das Speichern in die WebAkte muss E-Akte und speichern der Druckdatei angewählt sein.";
                                return;
                            }
                        }
                        // Every selected recipient must have at least one channel flag set; the
                        // message names the first recipient without one.
                        if (!adressat.Bea && !adressat.EBrief && !adressat.EMail && !adressat.RaApp && !adressat.Webakte && !adressat.EGVP && !adressat.OMAApp && !adressat.MeinRechtApp)
                        {
                            lblFehlermeldung.Visibility = Visibility.Visible;
                            lblFehlermeldungWT.Text = $@"Für Empfänger " + adressat.Anzeigename + " wurde kein Versandweg ausgewählt";
                            return;
                        }
                        #endregion
                        adressatenEVersand.Add(adressat);
                    }
                }
                // Outside dispatch-only mode, OK may go ahead with no recipient selected.
                if (eVersandOnly && adressatenEVersand.Count == 0)
                {
                    lblFehlermeldung.Visibility = Visibility.Visible;
                    lblFehlermeldungWT.Text = $@"Es wurde kein Empfänger ausgewählt";
                    return;
                }
                druckparameter.AdressatenEVersand = adressatenEVersand;

                // Extra printing is applied only while cmbDrucker is enabled, which it is not
                // under the "K" setting or in the reduced dialog. An unparsable copy count becomes
                // 1. The same printer, trays and duplex flags go into both the LAbschrift and the
                // Abschrift fields, and printer and trays are saved for the next start.
                if (cmbDrucker.IsEnabled)
                {
                    try
                    {
                        druckparameter.iAnzLAbschrift = Convert.ToInt32(txtExemplare.Text);
                    }
                    catch
                    {
                        druckparameter.iAnzLAbschrift = 1;
                    }
                    RARuntime.Instance.RAPutProfile("E-Versand", "AktenretentExemplare", druckparameter.iAnzLAbschrift.ToString(), roamingFolder);
                    druckparameter.strDruckerLAbschrift = cmbDrucker.Text;
                    druckparameter.strSchachtS1LAbschrift = cmbSchacht1.Text;
                    druckparameter.strSchachtFLAbschrift = cmbFolgeseiten.Text;
                    druckparameter.bChkDrucken = true;
                    druckparameter.bDuplexLAbschrift = chkDuplex.IsChecked.Value;
                    druckparameter.bDuplexS1LAbschrift = chkDuplexSchacht1.IsChecked.Value;
                    druckparameter.bDuplexFLAbschrift = chkDuplexFolgeseiten.IsChecked.Value;
                    // The marking counts as on whenever the picker's background is anything other
                    // than Brushes.Transparent; picMarkierung_MouseDown switches between the two.
                    druckparameter.bMarkierungLABschrift = picMarkierung.Background == Brushes.Transparent ? false : true;


                    RARuntime.Instance.RAPutProfile("E-Versand", "AktenretentDrucker", cmbDrucker.Text, roamingFolder);
                    RARuntime.Instance.RAPutProfile("E-Versand", "AktenretentErsteSeite", cmbSchacht1.Text, roamingFolder);
                    RARuntime.Instance.RAPutProfile("E-Versand", "AktenretentFolgeseiten", cmbFolgeseiten.Text, roamingFolder);

                    druckparameter.strDruckerAbschrift = cmbDrucker.Text;
                    druckparameter.strSchachtS1Abschrift = cmbSchacht1.Text;
                    druckparameter.strSchachtFAbschrift = cmbFolgeseiten.Text;
                    druckparameter.bDuplexAbschrift = chkDuplex.IsChecked.Value;
                    druckparameter.bDuplexS1Abschrift = chkDuplexSchacht1.IsChecked.Value;
                    druckparameter.bDuplexFAbschrift = chkDuplexFolgeseiten.IsChecked.Value;
                }
                else
                {
                    // Without extra printing, printing is switched off and iAnzOrig is set to 0.
                    druckparameter.bChkDrucken = false;
                    druckparameter.iAnzOrig = 0;
                }




                // The sorting flags come from the view model, which SetReducedDialog and the
                // attachment dialog work on.
                druckparameter.bAnlagenSortierfunktion = vm.UseSortFunction;
                druckparameter.bAnlagenMitNullbeginnen = vm.StartWithZero;

                druckparameter.bEVersand = true;

                DialogResult = true;
                Close();
            }
            catch (Exception ex)
            {
                lblFehlermeldung.Visibility = Visibility.Visible;
                lblFehlermeldungWT.Text = $@"Unerwarteter Fehler - " + ex.Message;
                MessageBox.Show(ex.ToString(), "E-Versand");
            }
        }

        /// <summary>
        /// Shared click handler for the save and duplex checkboxes, chosen by control Name.
        /// Print-file and text-folder saving exclude each other: checking one unchecks the other.
        /// Every change to a save box recomputes the save format from the three save boxes through
        /// SetSaveFormat.
        /// </summary>
        private void RaCheckBox_Click(object sender, RoutedEventArgs e)
        {
            RaCheckBox cb = (RaCheckBox)sender;
            if ((bool)cb.IsChecked)
            {
                switch (cb.Name)
                {
                    case "chkSaveDD":
                        {
                            // If the box is disabled, the check is undone instead of being
                            // applied.
                            if (!this.chkSaveDD.IsEnabled)
                            {
                                chkSaveDD.IsChecked = false;
                            }
                            else
                            {
                                if (this.cmbDruckdateiname.Items.Count == 1)
                                {
                                    this.cmbDruckdateiname.IsEnabled = false;
                                    this.cmbDruckdateityp.IsEnabled = true;
                                }
                                else
                                {
                                    this.cmbDruckdateiname.IsEnabled = true;
                                    this.cmbDruckdateityp.IsEnabled = true;
                                }
                                chkSaveText.IsChecked = false;
                                this.raFileSaveBox.IsEnabled = false;

                                // With e-file saving also on, a print file or text file is saved
                                // in the linked Word format; without e-file saving it is plain
                                // word.
                                if (chkSaveEAkte.IsChecked == true)
                                {
                                    SetSaveFormat(SaveFormat.word_verlinkt);
                                }
                                else
                                {
                                    SetSaveFormat(SaveFormat.word);
                                }
                            }
                            break;
                        }
                    case "chkSaveText":
                        {
                            if (!this.chkSaveText.IsEnabled)
                            {
                                chkSaveText.IsChecked = false;
                            }
                            else
                            {
                                this.cmbDruckdateiname.IsEnabled = false;
                                this.cmbDruckdateityp.IsEnabled = false;
                                this.raFileSaveBox.IsEnabled = true;
                                chkSaveDD.IsChecked = false;

                                if (chkSaveEAkte.IsChecked == true)
                                {
                                    SetSaveFormat(SaveFormat.word_verlinkt);
                                }
                                else
                                {
                                    SetSaveFormat(SaveFormat.word);
                                }
                            }
                            break;
                        }
                    case "chkSaveEAkte":
                        {
                            if (!this.chkSaveEAkte.IsEnabled)
                            {
                                chkSaveEAkte.IsChecked = false;
                            }
                            else
                            {
                                // When e-file is the only target, its default decides between PDF
                                // and mixed Word, using the same flag test as in InitEVersand.
                                // When it is combined with a print file or text, word_verlinkt is
                                // used.
                                if (chkSaveEAkte.IsChecked == true && chkSaveDD.IsChecked == false && chkSaveText.IsChecked == false)
                                {
                                    EAkteDocumentType dokFormat = galvolin.bu.dms.Data.DMSDocument.SaveFormatEAkteDefault();
                                    if ((dokFormat & EAkteDocumentType.pdf) == dokFormat)
                                    {
                                        SetSaveFormat(SaveFormat.PDF_archiviert_Endfassung);
                                    }
                                    else
                                    {
                                        SetSaveFormat(SaveFormat.word_formatiert_blau_gelb_gemischt_verlinkt);
                                    }
                                }
                                else
                                {
                                    SetSaveFormat(SaveFormat.word_verlinkt);
                                }
                            }
                            break;
                        }
                    // Duplex: checking the main box checks both page boxes. Checking one page box
                    // checks the main box only when the other page box is already checked.
                    case "chkDuplex":
                        {
                            chkDuplexFolgeseiten.IsChecked = true;
                            chkDuplexSchacht1.IsChecked = true;
                            break;
                        }
                    case "chkDuplexFolgeseiten":
                        {
                            if (chkDuplexSchacht1.IsChecked == true)
                            {
                                chkDuplex.IsChecked = true;
                            }
                            break;
                        }
                    case "chkDuplexSchacht1":
                        {
                            if (chkDuplexFolgeseiten.IsChecked == true)
                            {
                                chkDuplex.IsChecked = true;
                            }
                            break;
                        }
                }
            }
            else
            {
                // Unchecking a save box picks the format from the boxes that are still checked.
                // E-file alone uses its default, e-file together with another target uses
                // word_verlinkt, and with no e-file it is word_nur_formatiert.
                switch (cb.Name)
                {
                    case "chkSaveDD":
                        {
                            this.cmbDruckdateiname.IsEnabled = false;
                            this.cmbDruckdateityp.IsEnabled = false;
                            // After print-file saving is unchecked, a single-entry print file name
                            // list keeps the type combo enabled. Otherwise the text save box is
                            // disabled.
                            if (this.cmbDruckdateiname.Items.Count == 1)
                            {
                                this.cmbDruckdateityp.IsEnabled = true;
                            }
                            else
                            {
                                this.raFileSaveBox.IsEnabled = false;
                            }
                            if (chkSaveEAkte.IsChecked == true && chkSaveDD.IsChecked == false && chkSaveText.IsChecked == false)
                            {
                                EAkteDocumentType dokFormat = galvolin.bu.dms.Data.DMSDocument.SaveFormatEAkteDefault();
                                if ((dokFormat & EAkteDocumentType.pdf) == dokFormat)
                                {
                                    SetSaveFormat(SaveFormat.PDF_archiviert_Endfassung);
                                }
                                else
                                {
                                    SetSaveFormat(SaveFormat.word_formatiert_blau_gelb_gemischt_verlinkt);
                                }
                            }
                            else if (this.chkSaveEAkte.IsChecked == true)
                            {
                                this.SetSaveFormat(SaveFormat.word_verlinkt);
                            }
                            else
                            {
                                this.SetSaveFormat(SaveFormat.word_nur_formatiert);
                            }
                            break;
                        }
                    case "chkSaveText":
                        {
                            this.raFileSaveBox.IsEnabled = false;
                            if (chkSaveEAkte.IsChecked == true && chkSaveDD.IsChecked == false && chkSaveText.IsChecked == false)
                            {
                                EAkteDocumentType dokFormat = galvolin.bu.dms.Data.DMSDocument.SaveFormatEAkteDefault();
                                if ((dokFormat & EAkteDocumentType.pdf) == dokFormat)
                                {
                                    SetSaveFormat(SaveFormat.PDF_archiviert_Endfassung);
                                }
                                else
                                {
                                    SetSaveFormat(SaveFormat.word_formatiert_blau_gelb_gemischt_verlinkt);
                                }
                            }
                            else if (chkSaveEAkte.IsChecked == true)
                            {
                                SetSaveFormat(SaveFormat.word_verlinkt);
                            }
                            else
                            {
                                SetSaveFormat(SaveFormat.word_nur_formatiert);
                            }
                            break;
                        }
                    // With e-file unchecked but a print file or text still chosen, the format
                    // becomes plain word.
                    case "chkSaveEAkte":
                        {
                            if (chkSaveEAkte.IsChecked == true && chkSaveDD.IsChecked == false && chkSaveText.IsChecked == false)
                            {
                                EAkteDocumentType dokFormat = galvolin.bu.dms.Data.DMSDocument.SaveFormatEAkteDefault();
                                if ((dokFormat & EAkteDocumentType.pdf) == dokFormat)
                                {
                                    SetSaveFormat(SaveFormat.PDF_archiviert_Endfassung);
                                }
                                else
                                {
                                    SetSaveFormat(SaveFormat.word_formatiert_blau_gelb_gemischt_verlinkt);
                                }
                            }
                            else if (chkSaveDD.IsChecked == true || chkSaveText.IsChecked == true)
                            {
                                SetSaveFormat(SaveFormat.word);
                            }
                            else
                            {
                                SetSaveFormat(SaveFormat.word_nur_formatiert);
                            }
                            break;
                        }
                    // Unchecking the main duplex box clears both page boxes, and unchecking either
                    // page box clears the main box.
                    case "chkDuplex":
                        {
                            chkDuplexFolgeseiten.IsChecked = false;
                            chkDuplexSchacht1.IsChecked = false;
                            break;
                        }
                    case "chkDuplexFolgeseiten":
                        {
                            chkDuplex.IsChecked = false;
                            break;
                        }
                    case "chkDuplexSchacht1":
                        {
                            chkDuplex.IsChecked = false;
                            break;
                        }
                }
            }
            // Click handling may re-enable the type combo, so KTV mode pins it again after every
            // click.
            if (isKTV)
            {
                cmbDruckdateityp.SelectedIndex = 2;
                cmbDruckdateityp.IsEnabled = false;
            }

        }

        /// <summary>
        /// Maps a requested format to docSaveFormat and sets the format button's tooltip and icon.
        /// Two cases depend on saveparameter.iID. Mixed Word becomes the unlinked variant when iID
        /// &gt; 0; for example, with iID 5 the unlinked variant is stored. The PDF request becomes
        /// PDF_nicht_archiviert when iID is 0 or less. Any other format changes nothing.
        /// </summary>
        private void SetSaveFormat(SaveFormat DestSaveFormat)
        {
            switch (DestSaveFormat)
            {
                case SaveFormat.word_formatiert_blau_gelb_gemischt_verlinkt:
                    {
                        if (this.saveparameter.iID > 0)
                        {
                            this.docSaveFormat = SaveFormat.word_formatiert_blau_gelb_gemischt_unverlinkt;
                        }
                        else {
                            this.docSaveFormat = SaveFormat.word_formatiert_blau_gelb_gemischt_verlinkt;
                        }
                        this.btnSpeicherformat.ToolTip = blaumisch;
                        this.imgSpeicherformat.Source = new BitmapImage(new System.Uri(@"../Resources/word_archiviert.png", UriKind.Relative));
                        break;
                    }
                case SaveFormat.word_verlinkt:
                    {
                        this.docSaveFormat = SaveFormat.word_verlinkt;
                        this.btnSpeicherformat.ToolTip = gelbmisch;
                        this.imgSpeicherformat.Source = new BitmapImage(new System.Uri(@"../Resources/word_verlinkt.png", UriKind.Relative));
                        break;
                    }
                case SaveFormat.word_formatiert_blau_gelb_gemischt_unverlinkt:
                    {
                        this.docSaveFormat = SaveFormat.word_formatiert_blau_gelb_gemischt_unverlinkt;
                        this.btnSpeicherformat.ToolTip = blaumisch;
                        this.imgSpeicherformat.Source = new BitmapImage(new System.Uri(@"../Resources/word_archiviert.png", UriKind.Relative));
                        break;
                    }
                case SaveFormat.PDF_archiviert_Endfassung:
                    {
                        if (this.saveparameter.iID > 0)
                        {
                            this.docSaveFormat = SaveFormat.PDF_archiviert_Endfassung;
                        }
                        else
                        {
                            this.docSaveFormat = SaveFormat.PDF_nicht_archiviert;
                        }
                        this.btnSpeicherformat.ToolTip = "PDF archiviert (Endfassung)";
                        this.imgSpeicherformat.Source = new BitmapImage(new System.Uri(@"../Resources/PDF_dokument.png", UriKind.Relative));
                        break;
                    }
                case SaveFormat.word_nur_formatiert:
                    {
                        this.docSaveFormat = SaveFormat.word_nur_formatiert;
                        this.btnSpeicherformat.ToolTip = string.Empty;
                        this.imgSpeicherformat.Source = null;
                        break;
                    }
                case SaveFormat.word:
                    {
                        this.docSaveFormat = SaveFormat.word;
                        this.btnSpeicherformat.ToolTip = $@"Original Textformat in Druckdateiverwaltung";
                        this.imgSpeicherformat.Source = new BitmapImage(new System.Uri(@"../Resources/word_nur_text.png", UriKind.Relative));
                        break;
                    }
                default:
                    {
                        break;
                    }
            }
        }

        /// <summary>
        /// Fills both tray combos from the chosen printer's Trays; a printer without trays keeps
        /// the previous lists. The printer text must be a key of vm.PrinterList, because the
        /// dictionary indexer throws for an unknown key.
        /// </summary>
        private void cmbDrucker_SelectionChanged(object sender, Infragistics.Controls.Editors.SelectionChangedEventArgs e)
        {
            if (!string.IsNullOrEmpty(cmbDrucker.Text))
            {
                PrinterInfo devName = vm.PrinterList[cmbDrucker.Text.ToString()];
                if (devName.Trays.Count > 0)
                {
                    cmbSchacht1.ItemsSource = devName.Trays;
                    cmbFolgeseiten.ItemsSource = devName.Trays;
                }
            }
        }

        private void XamDataGridFiles_RecordsDeleting(object sender, Infragistics.Windows.DataPresenter.Events.RecordsDeletingEventArgs e)
        {
            // Deleting attachment rows asks for no confirmation.
            e.DisplayPromptMessage = false;
        }

        /// <summary>
        /// Adds a file from disk as an attachment. The file is copied into a new temp folder named
        /// by an uppercase GUID, so files with the same name do not overwrite each other, and the
        /// copy is what gets referenced. It is added to both oAnlagen and vm.Anlageliste so that
        /// the two lists stay the same.
        /// </summary>
        private void mnuFileSystem_Click(object sender, RoutedEventArgs e)
        {
            OpenFileDialog dlg = new OpenFileDialog();
            dlg.DefaultExt = "*.*"; // Default file extension

            if (dlg.ShowDialog() == true)
            {
                string filename = dlg.FileName;
                EGVPDocumentsItem datei = new EGVPDocumentsItem();
                string tempPath = Path.GetTempPath() + "\\" + Guid.NewGuid().ToString("N").ToUpper();
                Directory.CreateDirectory(tempPath);
                File.Copy(filename, Path.Combine(tempPath, Path.GetFileName(filename)));
                datei.FilePath = Path.Combine(tempPath, Path.GetFileName(filename));
                datei.Bemerkung = Path.GetFileNameWithoutExtension(filename);
                vm.Druckparameter.oAnlagen.Add(datei);
                vm.Anlageliste.Add(datei);
            }
        }

        /// <summary>
        /// Adds documents picked in the e-file browser the same way: each one's temp file is copied
        /// into its own GUID folder, with its comment as the remark. The loop runs over
        /// SelectedDMSDocumentInfos whatever ShowDialog returned.
        /// </summary>
        private void mnuEAkte_Click(object sender, RoutedEventArgs e)
        {
            using (BrowseEAkteFileDialog dlg = new BrowseEAkteFileDialog(RARuntime.Instance.RATempPath))
            {
                dlg.AllowMultiselect = true;
                dlg.SelectOriginalExtensionAsDefault = true;
                dlg.ShowColumn_SelectedExtension = false;
                dlg.AllowPreview = true;
                dlg.ShowDialog();
                foreach (DMSDocumentView doc in dlg.SelectedDMSDocumentInfos)
                {
                    EGVPDocumentsItem datei = new EGVPDocumentsItem();
                    string tempPath = Path.GetTempPath() + "\\" + Guid.NewGuid().ToString("N").ToUpper();
                    Directory.CreateDirectory(tempPath);
                    File.Copy(doc.TempFile, Path.Combine(tempPath, Path.GetFileName(doc.TempFile)));
                    datei.FilePath = Path.Combine(tempPath, Path.GetFileName(doc.TempFile));
                    datei.Bemerkung = doc.Comment;
                    vm.Druckparameter.oAnlagen.Add(datei);
                    vm.Anlageliste.Add(datei);
                }
            }
        }

        /// <summary>
        /// Switches the format using the button's tooltip as its current state. With e-file as the
        /// only target, mixed Word changes to PDF and any other tooltip changes to mixed Word.
        /// Otherwise mixed changes to word_verlinkt and linked changes to mixed unlinked, while
        /// other tooltips such as plain word are left unchanged.
        /// </summary>
        private void btnSpeicherformat_Click(object sender, RoutedEventArgs e)
        {
            if (chkSaveEAkte.IsChecked == true && chkSaveDD.IsChecked == false && chkSaveText.IsChecked == false)
            {
                if (btnSpeicherformat.ToolTip.ToString() == blaumisch)
                {
                    SetSaveFormat(SaveFormat.PDF_archiviert_Endfassung);
                }
                else
                {
                    SetSaveFormat(SaveFormat.word_formatiert_blau_gelb_gemischt_verlinkt);
                }
            }
            else
            {
                if (btnSpeicherformat.ToolTip.ToString() == blaumisch)
                {
                    SetSaveFormat(SaveFormat.word_verlinkt);
                }
                else if (btnSpeicherformat.ToolTip.ToString() == gelbmisch)
                {
                    SetSaveFormat(SaveFormat.word_formatiert_blau_gelb_gemischt_unverlinkt);
                }
            }
        }

        /// <summary>
        /// Keeps the type combo, the overwrite hint and the mailbox lock in line with the chosen
        /// print file name. When the list has several entries, the first one is the file the hint
        /// reports as overwritten: its type is set and locked, the hint is shown outside
        /// dispatch-only mode, and a blocked incoming mailbox is forced. Any other entry unlocks
        /// the type, hides the hint and resets the mailbox to "-1".
        /// </summary>
        private void cmbDruckdateiname_SelectionChanged(object sender, Infragistics.Controls.Editors.SelectionChangedEventArgs e)
        {
            if (this.chkSaveDD.IsChecked == false)
            {
                this.cmbDruckdateiname.IsEnabled = false;
                this.cmbDruckdateityp.IsEnabled = false;
                this.lblDDHinweis.Visibility = Visibility.Collapsed;
            }
            else
            {
                if (this.cmbDruckdateiname.SelectedIndex == 0)
                {
                    if (this.cmbDruckdateiname.Items.Count == 1)
                    {
                        this.cmbDruckdateityp.IsEnabled = true;
                        this.lblDDHinweis.Visibility = Visibility.Collapsed;
                    }
                    else
                    {
                        // The type comes from vm.DriuckdateiList's value for the name. A name that
                        // is not in the list gives a default pair with a null value, which matches
                        // no case and leaves the format as it was.
                        switch (vm.DruckdateiList.Where(x => x.Key == cmbDruckdateiname.Text).FirstOrDefault().Value)
                        {
                            case "RTF":
                                vm.SelectedDDFileFormat = FileFormat.RTF;
                                break;
                            case "DOC":
                                vm.SelectedDDFileFormat = FileFormat.DOC;
                                break;
                            case "DOCX":
                                vm.SelectedDDFileFormat = FileFormat.DOCX;
                                break;
                        }
                        this.cmbDruckdateityp.IsEnabled = false;
                        this.lblDDHinweis.Content = $@"{cmbDruckdateiname.Text} wird überschrieben";
                        if (!this.eVersandOnly)
                        {
                            this.lblDDHinweis.Visibility = Visibility.Visible;
                        }
                        if (PostkorbDrinAberGesperrt != null)
                        {
                            SaveDialog.PostkorbIsEnabled = false;
                            SaveDialog.SelectedPostkorb = PostkorbDrinAberGesperrt;
                        }
                    }
                }
                else
                {
                    if (this.cmbDruckdateiname.IsEnabled)
                    {
                        this.cmbDruckdateityp.IsEnabled = true;
                    }
                    this.lblDDHinweis.Visibility = Visibility.Collapsed;
                    if (PostkorbDrinAberGesperrt != null)
                    {
                        SaveDialog.SelectedPostkorb = "-1";
                        SaveDialog.PostkorbIsEnabled = true;
                    }
                }
            }

            if (isKTV)
            {
                cmbDruckdateityp.SelectedIndex = 2;
                cmbDruckdateityp.IsEnabled = false;
            }
        }

        /// <summary>
        /// Focus is set through the dispatcher at ContextIdle priority, which runs after pending
        /// layout and input work, so focus changes made during loading do not take it away again.
        /// Rubrik, document status and subfolder are restored from saveparameter here, once the
        /// save panel has loaded.
        /// </summary>
        private void SaveDialog_Loaded(object sender, RoutedEventArgs e)
        {
            this.Dispatcher.BeginInvoke(new Action(() =>
            {
                SaveDialog.SetFocusToAktennummer();
            }), System.Windows.Threading.DispatcherPriority.ContextIdle, null);

            if (!string.IsNullOrEmpty(saveparameter.sRubrik))
            {
                SaveDialog.SelectedRubrik = saveparameter.sRubrik.Replace("solleer", "");
            }
            SaveDialog.SelectedDokumentStatus = saveparameter.iWorkprogressStatus2.ToString();

            SaveDialog.SelectedUnterordner = saveparameter.sUnterordner ?? string.Empty;
        }

        private void dtBeteiligter_SelectedNodesCollectionChanged(object sender, Infragistics.Controls.Menus.NodeSelectionEventArgs e)
        {
            // Any change to the node selection in the participant tree sets the view model's
            // recipient index to 1.
            vm.SelectedEmpfaengerIndex = 1;
        }

        private void cmbAbsender_SelectionChanged(object sender, Infragistics.Controls.Editors.SelectionChangedEventArgs e)
        {
            if (cmbAbsender.SelectedItem != null)
            {
                Selvolio.beA.Export.Absender absender = (Selvolio.beA.Export.Absender)cmbAbsender.SelectedItem;
                // Once a sender is selected, keyboard focus moves on to the next control.
                this.MoveFocus(new TraversalRequest(FocusNavigationDirection.Next));
            }
        }
        private void Border_MouseMove(object sender, System.Windows.Input.MouseEventArgs e)
        {
            // The hover highlight and the click toggle work only at full opacity; the "K" setting
            // dims the picker to 0.25, which turns both off.
            if (picMarkierung.Opacity == 1.0)
            {
                BrushConverter bc = new BrushConverter();
                picMarkierung.BorderBrush = (Brush)bc.ConvertFrom("#87CEFA");
            }

        }

        private void picMarkierung_MouseLeave(object sender, System.Windows.Input.MouseEventArgs e)
        {
            if (picMarkierung.Opacity == 1.0)
            {
                BrushConverter bc = new BrushConverter();
                picMarkierung.BorderBrush = Brushes.White;
            }

        }

        private void picMarkierung_MouseDown(object sender, MouseButtonEventArgs e)
        {
            if (picMarkierung.Opacity == 1.0)
            {
                BrushConverter bc = new BrushConverter();
                // Clicking switches the background between Brushes.Transparent, meaning off, and
                // light blue, meaning on. OK reads this into bMarkierungLABschrift.
                if (picMarkierung.Background != Brushes.Transparent)
                {
                    picMarkierung.Background = Brushes.Transparent;
                }
                else
                {
                    picMarkierung.Background = (Brush)bc.ConvertFrom("#87CEFA");
                }
            }
        }

        /// <summary>
        /// Runs for each grid row when its channel combo loads. From vm.VersandwegList it removes:
        /// beA without senders; beA and EGVP without a beA id; E-Mail and E-Brief without an e-mail
        /// address; WebAkte unless the channel is Client; Mein Recht App unless the channel is
        /// Signatur, Karteikasten, Kastengruppe or UserGroups. It then preselects the first flag
        /// that is set, in the order E-Brief, E-Mail, EGVP, beA, WebAkte, Mein Recht App, and
        /// stores that choice in Versandweg.
        /// </summary>
        private void XamComboEditorVersandweg_Loaded(object sender, RoutedEventArgs e)
        {
            RaComboBoxEx cbxVersandweg = sender as RaComboBoxEx;
            CellValuePresenter cell = Utilities.GetAncestorFromType(cbxVersandweg, typeof(CellValuePresenter), false) as CellValuePresenter;
            DataRecord dr = cell.Record;
            if (dr.DataItem != null)
            {
                // Set for every row being loaded, so the selection change caused by the
                // preselection does not tick the row checkbox.
                firstLoad = true;
                Selvolio.Central.EVersand.Adressat adressat = dr.DataItem as Selvolio.Central.EVersand.Adressat;
                List<String> list = vm.VersandwegList.ToList();
                if (vm.Absenderliste.Count == 0)
                {
                    list = list.Where(s => s != "beA").ToList();
                }
                if (String.IsNullOrEmpty(adressat.BeaId))
                {
                    list = list.Where(s => s != "beA" && s != "EGVP").ToList();
                }
                if (String.IsNullOrEmpty(adressat.EMailAdresse))
                {
                    list = list.Where(s => s != "E-Mail" && s != "E-Brief").ToList();
                }
                if (adressat.Channel != Selvolio.Central.EVersand.CommunicationChannel.ChannelType.Client)
                {
                    list = list.Where(s => s != "WebAkte").ToList();
                }
                if (adressat.Channel != Selvolio.Central.EVersand.CommunicationChannel.ChannelType.Signatur && adressat.Channel != Selvolio.Central.EVersand.CommunicationChannel.ChannelType.Karteikasten
                    && adressat.Channel != Selvolio.Central.EVersand.CommunicationChannel.ChannelType.Kastengruppe && adressat.Channel != Selvolio.Central.EVersand.CommunicationChannel.ChannelType.UserGroups)
                {
                    list = list.Where(s => s != "Mein Recht App").ToList();
                }

                cbxVersandweg.ItemsSource = list;
                if (adressat.EBrief && !String.IsNullOrEmpty(adressat.EMailAdresse))
                {
                    cbxVersandweg.SelectedIndex = list.IndexOf("E-Brief");
                    adressat.Versandweg = "E-Brief";
                }
                else if (adressat.EMail && !String.IsNullOrEmpty(adressat.EMailAdresse))
                {
                    cbxVersandweg.SelectedIndex = list.IndexOf("E-Mail");
                    adressat.Versandweg = "E-Mail";
                }
                else if (adressat.EGVP)
                {
                    cbxVersandweg.SelectedIndex = list.IndexOf("EGVP");
                    adressat.Versandweg = "EGVP";
                }
                else if (adressat.Bea)
                {
                    cbxVersandweg.SelectedIndex = list.IndexOf("beA");
                    adressat.Versandweg = "beA";
                }
                else if (adressat.Channel == Selvolio.Central.EVersand.CommunicationChannel.ChannelType.Client)
                {
                    cbxVersandweg.SelectedIndex = list.IndexOf("WebAkte");
                    adressat.Versandweg = "WebAkte";
                }
                else if (adressat.Channel == Selvolio.Central.EVersand.CommunicationChannel.ChannelType.Signatur || adressat.Channel == Selvolio.Central.EVersand.CommunicationChannel.ChannelType.Karteikasten
                         || adressat.Channel == Selvolio.Central.EVersand.CommunicationChannel.ChannelType.Kastengruppe || adressat.Channel == Selvolio.Central.EVersand.CommunicationChannel.ChannelType.UserGroups)
                {
                    cbxVersandweg.SelectedIndex = list.IndexOf("Mein Recht App");
                    adressat.Versandweg = "Mein Recht App";
                }

                // Recipients that are not enabled keep their channel but cannot change it.
                if (!adressat.IsEnabled)
                {
                    cbxVersandweg.IsEnabled = false;
                }
                // When the last row has loaded, the beA controls are evaluated once for the whole
                // grid and later selection changes count as user changes.
                if (LoadCounter >= XamDataGridMandanten.Records.Count)
                {
                    CheckBeaVisibility();
                    firstLoad = false;
                }
                else
                {
                    LoadCounter++;
                }

            }
        }

        /// <summary>
        /// Applies the channel chosen in a row's combo to its recipient. All channel flags are
        /// cleared and only the chosen one is set; E-Brief, E-Mail and Mein Recht App also take the
        /// PDF and original flags from druckparameter. A user choice ticks the row checkbox, and an
        /// empty or unknown choice unticks it.
        /// </summary>
        private void RaComboBoxExVersandweg_SelectionChanged(object sender, Infragistics.Controls.Editors.SelectionChangedEventArgs e)
        {
            RaComboBoxEx item = sender as RaComboBoxEx;
            CellValuePresenter cell = Utilities.GetAncestorFromType(item, typeof(CellValuePresenter), false) as CellValuePresenter;
            DataRecord dr = cell.Record;
            Selvolio.Central.EVersand.Adressat adressat = dr.DataItem as Selvolio.Central.EVersand.Adressat;
            RaCheckBox cb = Utilities.GetDescendantFromType(Infragistics.Windows.DataPresenter.CellValuePresenter.FromCell(dr.Cells[0]), typeof(RaCheckBox), true) as RaCheckBox;
            Image img = Utilities.GetDescendantFromType(Infragistics.Windows.DataPresenter.CellValuePresenter.FromCell(dr.Cells[0]), typeof(Image), true) as Image;

            if (!firstLoad)
            {
                cb.IsChecked = true;
            }

            adressat.EMail = false;
            adressat.EMailPDF = false;
            adressat.EMailOriginal = false;
            adressat.EBrief = false;
            adressat.EBriefPDF = false;
            adressat.EBriefOriginal = false;
            adressat.Bea = false;
            adressat.Webakte = false;
            adressat.RaApp = false;
            adressat.EGVP = false;
            adressat.MeinRechtApp = false;


            switch (item.Text)
            {
                case "E-Brief":
                    adressat.EBrief = true;
                    adressat.EBriefPDF = druckparameter.bEBriefPDF;
                    adressat.EBriefOriginal = druckparameter.bEBriefOriginal;
                    break;
                case "E-Mail":
                    adressat.EMail = true;
                    adressat.EMailPDF = druckparameter.bVersandPDFFile;
                    adressat.EMailOriginal = druckparameter.bVersandTextFile;
                    break;
                case "beA":
                    adressat.Bea = true;
                    break;
                case "EGVP":
                    adressat.EGVP = true;
                    break;
                case "WebAkte":
                    adressat.Webakte = true;
                    break;
                case "Mein Recht App":
                    adressat.MeinRechtApp = true;
                    adressat.EMailPDF = druckparameter.bVersandPDFFile;
                    adressat.EMailOriginal = druckparameter.bVersandTextFile;
                    break;
                default:
                    {
                        if (!firstLoad)
                        {
                            cb.IsChecked = false;
                        }
                        break;
                    }
            }


            // The lock icon in the first cell shows closed, with Encrypted set, for the listed
            // channel types only when the choice matches the preselected Versandweg. Any other
            // choice shows it open, and an empty choice removes the icon.
            if (item.Text == adressat.Versandweg)
            {
                switch (adressat.Channel)
                {
                    case Selvolio.Central.EVersand.CommunicationChannel.ChannelType.EComAkten:
                    case Selvolio.Central.EVersand.CommunicationChannel.ChannelType.EComAnderer:
                    case Selvolio.Central.EVersand.CommunicationChannel.ChannelType.EComMandanten:
                    case Selvolio.Central.EVersand.CommunicationChannel.ChannelType.EComSachbearbeiter:
                    case Selvolio.Central.EVersand.CommunicationChannel.ChannelType.TelefaxServer:
                    case Selvolio.Central.EVersand.CommunicationChannel.ChannelType.Telefax:
                    case Selvolio.Central.EVersand.CommunicationChannel.ChannelType.UserGroups:
                    case Selvolio.Central.EVersand.CommunicationChannel.ChannelType.Kastengruppe:
                    case Selvolio.Central.EVersand.CommunicationChannel.ChannelType.Signatur:
                        img.Source = new BitmapImage(new Uri(@"../Resources/Schloss_zu.png", UriKind.Relative));
                        adressat.Encrypted = true;
                        break;
                    default:
                        img.Source = new BitmapImage(new Uri(@"../Resources/Schloss_auf.png", UriKind.Relative));
                        adressat.Encrypted = false;
                        break;
                }
            }
            else
            {
                if (string.IsNullOrEmpty(item.Text))
                {
                    img.Source = null;
                }
                else
                {
                    img.Source = new BitmapImage(new Uri(@"../Resources/Schloss_auf.png", UriKind.Relative));
                    adressat.Encrypted = false;
                }
            }
            if (!firstLoad)
            {
                CheckBeaVisibility();
            }
        }

        private void txtExemplare_PreviewTextInput(object sender, TextCompositionEventArgs e)
        {
            // Typed text containing any non-digit is rejected. If the box still holds non-numeric
            // text, OK falls back to a count of 1.
            e.Handled = Regex.IsMatch(e.Text, "[^0-9]+");
        }

        /// <summary>
        /// Releasing the right mouse button lowers the count by one, but not below 1; for example
        /// "3" becomes "2" and "1" stays "1". Non-numeric text resets to "1". Mouse capture is
        /// released, the text is selected and the event is marked handled.
        /// </summary>
        private void txtExemplare_PreviewMouseRightButtonUp(object sender, MouseButtonEventArgs e)
        {
            try
            {
                if (Convert.ToInt32(txtExemplare.Text) > 1)
                {
                    txtExemplare.Text = (Convert.ToInt32(txtExemplare.Text) - 1).ToString();
                }

            }
            catch
            {
                txtExemplare.Text = "1";
            }
            txtExemplare.ReleaseMouseCapture();
            txtExemplare.SelectAll();
            e.Handled = true;
        }

        /// <summary>
        /// Releasing the left mouse button raises the count by one, for example "3" becomes "4";
        /// non-numeric text resets to "1".
        /// </summary>
        private void txtExemplare_PreviewMouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            try
            {
                txtExemplare.Text = (Convert.ToInt32(txtExemplare.Text) + 1).ToString();
            }
            catch
            {
                txtExemplare.Text = "1";
            }
            txtExemplare.ReleaseMouseCapture();
            txtExemplare.SelectAll();
            e.Handled = true;
        }

        /// <summary>
        /// If nothing is selected yet, selects the row whose column 3 ends with the text saved on
        /// the last OK. An empty profile value leaves the selection empty, and when no row matches
        /// the selection is set to null.
        /// </summary>
        private void cmbKurzbriefnummer_Loaded(object sender, RoutedEventArgs e)
        {
            if (cmbKurzbriefnummer.SelectedValue == null)
            {
                string roamingFolder = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) + @"Benutzer\" + RARuntime.Instance.RABenutzer.lNummer.ToString() + @"\" + "RAWORD.INI";
                string dummy = RARuntime.Instance.RAGetProfile("E-Versand", "Kurzbriefbaustein", "", roamingFolder);
                if (!string.IsNullOrEmpty(dummy))
                {
                    cmbKurzbriefnummer.SelectedItem = (from DataRowView a in cmbKurzbriefnummer.DisplayEntries.DefaultView where a.Row.ItemArray[3].ToString().EndsWith(dummy) select a).FirstOrDefault();
                }
            }
        }

        /// <summary>
        /// Same restore logic as for the short-letter combo, using the "Grussformel" profile key.
        /// </summary>
        private void cmbGrussformel_Loaded(object sender, RoutedEventArgs e)
        {
            if (cmbGrussformel.SelectedValue == null)
            {
                string roamingFolder = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) + @"Benutzer\" + RARuntime.Instance.RABenutzer.lNummer.ToString() + @"\" + "RAWORD.INI";
                string dummy = RARuntime.Instance.RAGetProfile("E-Versand", "Grussformel", "", roamingFolder);
                if (!string.IsNullOrEmpty(dummy))
                {
                    cmbGrussformel.SelectedItem = (from DataRowView a in cmbGrussformel.DisplayEntries.DefaultView where a.Row.ItemArray[3].ToString().EndsWith(dummy) select a).FirstOrDefault();
                }
            }
        }

        /// <summary>
        /// One left click on a cell starts its editor right away.
        /// </summary>
        private void CellValuePresenter_PreviewMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            (sender as CellValuePresenter).Editor.StartEditMode();
        }

        /// <summary>
        /// Handles the beA and selection checkboxes inside grid rows, finding the row's recipient
        /// through the CellValuePresenter ancestor. Selecting a Client-channel recipient also
        /// checks e-file and print-file saving where they are enabled, which WebAkte dispatch
        /// requires on OK. With runtime flag "#80099", a check for that recipient runs.
        /// </summary>
        private void RaCheckBox_Click_1(object sender, RoutedEventArgs e)
        {
            RaCheckBox cb = sender as RaCheckBox;
            CellValuePresenter presenter = Infragistics.Windows.Utilities.GetAncestorFromType(cb, typeof(Infragistics.Windows.DataPresenter.CellValuePresenter), false) as Infragistics.Windows.DataPresenter.CellValuePresenter;
            Infragistics.Windows.DataPresenter.DataRecord dr = presenter.Record;
            Selvolio.Central.EVersand.Adressat adressat = dr.DataItem as Selvolio.Central.EVersand.Adressat;

            switch (cb.Name)
            {
                case "chkbeA":
                    {
                        adressat.Bea = (bool)cb.IsChecked;
                        break;
                    }
                case "chkSelected":
                    {
                        adressat.IsSelected = (bool)cb.IsChecked;
                        if (adressat.IsSelected && adressat.Channel == Selvolio.Central.EVersand.CommunicationChannel.ChannelType.Client)
                        {
                            if (chkSaveEAkte.IsEnabled)
                            {
                                chkSaveEAkte.IsChecked = true;
                            }
                            if (chkSaveDD.IsEnabled)
                            {
                                chkSaveDD.IsChecked = true;
                            }
                        }
                        if (RARuntime.Instance.RADatDollar(283).Contains("#80099") && adressat.IsSelected)
                        {
                            galvolin.tvp.Helper.PruefeAufEVSundBringeGgfMeldung(adressat.Adressnummer, adressat.Beteiligtenkuerzel, galvolin.stm.RABeteiligtenArt.Empfaenger);
                        }
                        CheckBeaVisibility();
                        break;
                    }
            }
        }

        private void Grid_MouseDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            // A click anywhere in the grid hides the error banner.
            lblFehlermeldung.Visibility = Visibility.Collapsed;
        }

        /// <summary>
        /// Sends a command string through RASendTo32RA: "HWND", this window's handle as 8 hex
        /// digits, "/A:" and the first part of CommandParameter, then "/AnspNr:" and its second
        /// part. For example, handle 0x1A2B and parameter "100/3" give
        /// "HWND00001A2B/A:100/AnspNr:3". With an empty parameter, Tag alone follows "/A:", and a
        /// null Tag sends nothing.
        /// </summary>
        private void Hyperlink_RequestNavigate(object sender, RequestNavigateEventArgs e)
        {
            Hyperlink h = sender as Hyperlink;
            if (!h.CommandParameter.ToString().Equals(string.Empty))
            {
                RARuntime.Instance.RASendTo32RA(string.Empty, "ALTGRA", $@"HWND" + this.HwndSource.Handle.ToString("X8") + @"/A:" + h.CommandParameter.ToString().Split('/')[0] + "/AnspNr:" + h.CommandParameter.ToString().Split('/')[1]);
            }
            else
            {
                if (h.Tag != null)
                {
                    RARuntime.Instance.RASendTo32RA(string.Empty, "ALTGRA", $@"HWND" + this.HwndSource.Handle.ToString("X8") + @"/A:" + h.Tag.ToString());
                }
            }
        }

        /// <summary>
        /// Any record or cell selection and the active record are cleared as soon as they change,
        /// so grid rows do not stay selected; recipients are chosen through the row checkboxes.
        /// </summary>
        private void XamDataGridMandanten_SelectedItemsChanged(object sender, Infragistics.Windows.DataPresenter.Events.SelectedItemsChangedEventArgs e)
        {
            this.XamDataGridMandanten.SelectedItems.Records.Clear();
            this.XamDataGridMandanten.SelectedItems.Cells.Clear();
            this.XamDataGridMandanten.ActiveRecord = null;
        }

        /// <summary>
        /// Applies the suggested channel to every row whose Versandweg is "nicht zugeordnet". That
        /// row's combo is cleared and then set to the suggestion if the combo's items contain it.
        /// Rows that already have a channel are left alone, and rows without a realized combo are
        /// skipped.
        /// </summary>
        private void cmbVorschlagsliste_SelectionChanged(object sender, Infragistics.Controls.Editors.SelectionChangedEventArgs e)
        {
            RaComboBoxEx cbxVorschlagsliste = sender as RaComboBoxEx;

            foreach (Record data in XamDataGridMandanten.Records)
            {
                CellValuePresenter cellPres = CellValuePresenter.FromCell(((DataRecord)data).Cells[1]);
                RaComboBoxEx cbxVersandweg = Utilities.GetDescendantFromType(cellPres, typeof(RaComboBoxEx), true) as RaComboBoxEx;
                Selvolio.Central.EVersand.Adressat adr = (cellPres as CellValuePresenter).Record.DataItem as Selvolio.Central.EVersand.Adressat;
                if (cbxVersandweg != null && adr.Versandweg == "nicht zugeordnet")
                {
                    cbxVersandweg.SelectedItem = "";
                    foreach (Infragistics.Controls.Editors.ComboEditorItem item in cbxVersandweg.Items)
                    {
                        if (item.Data == cbxVorschlagsliste.SelectedItem)
                        {
                            cbxVersandweg.SelectedItem = cbxVorschlagsliste.SelectedItem;
                            break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Opens the attachment dialog on the shared view model. Outside dispatch-only mode, the
        /// stamp, ZIP and single-PDF options are reloaded first: "False" or a missing key means
        /// off, anything else means on. On OK, oAnlagen is rebuilt from vm.Anlageliste and the
        /// options are saved. On cancel, vm.Anlageliste is restored from oAnlagen, so oAnlagen
        /// holds the confirmed list and Anlageliste the working copy.
        /// </summary>
        private void btnAttachment_Click(object sender, RoutedEventArgs e)
        {
            string roamingFolder = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) + @"Benutzer\" + RARuntime.Instance.RABenutzer.lNummer.ToString() + @"\" + "RAWORD.INI";
            if (!eVersandOnly)
            {
                druckparameter.bAnlagenstempelBemerkung = RARuntime.Instance.RAGetProfile("E-Versand", "Anlagestempel", "False", roamingFolder) == "False" ? false : true;
                druckparameter.bZIP = RARuntime.Instance.RAGetProfile("E-Versand", "ZIP", "False", roamingFolder) == "False" ? false : true;
                druckparameter.bAnlagenGesammelt = RARuntime.Instance.RAGetProfile("E-Versand", "EinPDF", "False", roamingFolder) == "False" ? false : true;
            }
            AttachmentDialog dialog = new AttachmentDialog();
            vm.Druckparameter = druckparameter;
            dialog.DataContext = vm;
            dialog.Anlagestempel = druckparameter.bAnlagenstempelBemerkung;
            dialog.Zip = druckparameter.bZIP;
            dialog.PdfZusammengefasst = druckparameter.bAnlagenGesammelt;

            if (eVersandOnly)
            {
                // In dispatch-only mode two attachment grid columns and the suggestion list are
                // hidden.
                dialog.RaAttachments.XamDataGridFiles.FieldLayouts[0].Fields[2].Visibility = Visibility.Collapsed;
                dialog.RaAttachments.XamDataGridFiles.FieldLayouts[0].Fields[3].Visibility = Visibility.Collapsed;
                dialog.RaAttachments.cmbVorschlagsliste.Visibility = Visibility.Collapsed;
                dialog.RaAttachments.lblVorschlagsliste.Visibility = Visibility.Collapsed;
            }

            dialog.WindowStartupLocation = WindowStartupLocation.CenterScreen;
            if ((bool)dialog.ShowDialog())
            {
                vm.Druckparameter.oAnlagen.Clear();
                foreach (EGVPDocumentsItem item in vm.Anlageliste)
                {
                    vm.Druckparameter.oAnlagen.Add(item);
                }
                druckparameter.bAnlagenstempelBemerkung = dialog.Anlagestempel;
                druckparameter.bZIP = dialog.Zip;
                druckparameter.bAnlagenGesammelt = dialog.PdfZusammengefasst;
                RARuntime.Instance.RAPutProfile("E-Versand", "Anlagestempel", druckparameter.bAnlagenstempelBemerkung.ToString(), roamingFolder);
                RARuntime.Instance.RAPutProfile("E-Versand", "ZIP", druckparameter.bZIP.ToString(), roamingFolder);
                RARuntime.Instance.RAPutProfile("E-Versand", "EinPDF", druckparameter.bAnlagenGesammelt.ToString(), roamingFolder);
                lblAttachmentCount.Text = vm.Anlageliste.Count().ToString();
            }
            else
            {
                vm.Anlageliste.Clear();
                foreach (EGVPDocumentsItem item in vm.Druckparameter.oAnlagen)
                {
                    vm.Anlageliste.Add(item);
                }
            }
        }

        private void RaWindow_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            // Each new or cleared view model makes the recipient grid reload its records.
            XamDataGridMandanten.Refresh();
        }

        /// <summary>
        /// Repeats the print file name setup from InitEVersand once the combo has loaded, then
        /// re-pins the type in KTV mode.
        /// </summary>
        private void cmbDruckdateiname_Loaded(object sender, RoutedEventArgs e)
        {
            if ((bool)chkSaveDD.IsChecked)
            {
                if (cmbDruckdateiname.Items.Count == 1)
                {
                    this.cmbDruckdateiname.IsEnabled = false;
                    this.cmbDruckdateityp.IsEnabled = true;
                }
                else
                {
                    this.cmbDruckdateiname.IsEnabled = true;
                    this.cmbDruckdateityp.IsEnabled = true;
                    string roamingFolder = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) + @"Benutzer\" + RARuntime.Instance.RABenutzer.lNummer.ToString() + @"\" + "RAWORD.INI";
                    if (RARuntime.Instance.RAGetProfile("Allgemein", "DDNummerNeueVorschlagen", string.Empty, roamingFolder).Trim() != "1")
                    {
                        cmbDruckdateiname.SelectedIndex = 0;
                    }
                }
            }
            
            if (isKTV)
            {
                cmbDruckdateityp.SelectedIndex = 2;
                cmbDruckdateityp.IsEnabled = false;
            }

        }

        /// <summary>
        /// Scrolls the first preselected recipient into view and, with flag "#80099", runs the
        /// check for it. The view model list index is used as the grid record index, so both must
        /// be in the same order; only the first selected recipient is handled.
        /// </summary>
        private void XamDataGridMandanten_Loaded(object sender, RoutedEventArgs e)
        {
            int i = 0;
            foreach (Selvolio.Central.EVersand.Adressat adressat in vm.AdressatenListe)
            {
                if (adressat.IsSelected)
                {
                    Cell cell = (this.XamDataGridMandanten.Records[i] as DataRecord).Cells[1];
                    XamDataGridMandanten.BringCellIntoView(cell);
                    if (RARuntime.Instance.RADatDollar(283).Contains("#80099"))
                    {
                        galvolin.tvp.Helper.PruefeAufEVSundBringeGgfMeldung(adressat.Adressnummer, adressat.Beteiligtenkuerzel, galvolin.stm.RABeteiligtenArt.Empfaenger);
                    }
                    return;
                }
                i++;
            }
        }

        /// <summary>
        /// Cleans up the text-folder path when the box loses focus. Empty input shows an error and
        /// takes focus back. An extension other than .docx, .doc or .rtf is replaced with the
        /// default print file format, or that format is appended when there is no extension; for
        /// example "notes.txt" becomes "notes.&lt;format&gt;". A bare name such as "letter.docx" is
        /// placed under the text folder.
        /// </summary>
        private void raFileSaveBox_LostFocus(object sender, RoutedEventArgs e)
        {
            if (raFileSaveBox.PreviewValue == string.Empty)
            {
                this.lblFehlermeldungWT.Text = $@"Keinen Ordner/Dateinamen angegeben";
                this.lblFehlermeldung.Visibility = Visibility.Visible;
                raFileSaveBox.Focus();
            }
            else
            {
                if (Path.GetExtension(raFileSaveBox.PreviewValue).ToLower() != ".docx" && Path.GetExtension(raFileSaveBox.PreviewValue).ToLower() != ".doc" && Path.GetExtension(raFileSaveBox.PreviewValue).ToLower() != ".rtf")
                {
                    string roamingFolder = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) + @"Benutzer\" + RARuntime.Instance.RABenutzer.lNummer.ToString() + @"\" + "RAWORD.INI";
                    galvolin.tvp.saveword.WerteVW_DDSpeichern dummy = new galvolin.tvp.saveword.WerteVW_DDSpeichern(ref xpTrace, roamingFolder);
                    if (Path.GetExtension(raFileSaveBox.PreviewValue) != string.Empty)
                    {
                        raFileSaveBox.PreviewValue = raFileSaveBox.PreviewValue.Replace(Path.GetExtension(raFileSaveBox.PreviewValue), "") + "." + dummy.GetDruckdateiFormatGE();
                    }
                    else
                    {
                        raFileSaveBox.PreviewValue = raFileSaveBox.PreviewValue + "." + dummy.GetDruckdateiFormatGE();
                    }
                }
                if (raFileSaveBox.PreviewValue.StartsWith("\\") || (!raFileSaveBox.PreviewValue.Contains(@"\") && !raFileSaveBox.PreviewValue.Contains(":")))
                {
                    raFileSaveBox.PreviewValue = Path.Combine(ControlHelper.GetTextverzeichnisRA(), raFileSaveBox.PreviewValue);
                }
                // An existing file only changes the hint's text here; its visibility is left as it
                // is.
                if (File.Exists(raFileSaveBox.PreviewValue))
                {
                    this.lblDDHinweis.Content = $@"Datei {raFileSaveBox.PreviewValue} wird überschrieben";
                }
            }
        }

        /// <summary>
        /// Rebuilds the view model for the save panel's file number, like Return in the save panel
        /// but without comparing it to the current number.
        /// </summary>
        private void BtnRefresh_Click(object sender, RoutedEventArgs e)
        {
            this.DataContext = null;
            vm = new EVersandViewModel(SaveDialog.SelectedAkte.ToString(), 0, vm.Druckparameter, vm.PrinterList, vm.DruckdateiList, new List<int>());
            DataContext = vm;
        }

        /// <summary>
        /// Recomputes the enabled state and opacity (1.0 active, 0.3 inactive) of the beA and
        /// short-letter controls from the selected recipients. The beA block becomes active when
        /// any selected recipient uses beA and a sender exists. Called after row loading, checkbox
        /// clicks, channel changes and the Word/PDF choice.
        /// </summary>
        private void CheckBeaVisibility()
        {
            if (vm.AdressatenListe.Where(x => x.Bea == true && x.IsSelected == true).Count() > 0 && vm.Absenderliste.Count > 0)
            {
                cmbAbsender.IsEnabled = true;
                cmbBeaBetreff.IsEnabled = true;
                cmbBeaEilt.IsEnabled = true;
                chkEEB.IsEnabled = true;

                lblEEB.Opacity = 1.0;
            
                lblBeaVon.Opacity = 1.0;
                lblBeaEilt.Opacity = 1.0;
                ttEilt.Opacity = 1.0;
                ttVertraulich.Opacity = 1.0;

                tbBea.Opacity = 1.0;
                lblBeaBetreff1.Opacity = 1.0;
                tbBeaBetr.Opacity = 1.0;
                lblBeaBetreff2.Opacity = 1.0;

                lblBeaUnterordner.Opacity = 1.0;

                chkSignatur.IsEnabled = true;
                chkVertraulich.IsEnabled = true;
                chkAusnahmen.IsEnabled = true;
                ttAusnahmen.Opacity = 1.0;

                // The subfolder tree needs a file number. When subfolders are shown, the tree is
                // loaded for that file and stays disabled if it has no folders.
                if (string.IsNullOrEmpty(vm.Aktennummer))
                {
                    BeaUnterordnerStackpanel.IsEnabled = false;
                } else if (SaveDialog.UnterordnerVisible)
                {
                    cmbUnterordnerTree.Pool = SaveDialog.Pool;
                    cmbUnterordnerTree.Akte = vm.Aktennummer;
                    cmbUnterordnerTree.UpdateUnterordnerList(false);
                 
                    if (cmbUnterordnerTree.UnterordnerTreeItems.Count() > 0)
                    {
                        BeaUnterordnerStackpanel.IsEnabled = true;
                        lblBeaUnterordner.Opacity = 1.0;
                       
                    }
                    else
                    {
                        BeaUnterordnerStackpanel.IsEnabled = false;
                        lblBeaUnterordner.Opacity = 0.3;
                    }
                }
                // OCR is offered only for a PDF with a preview. It is suggested when the preview
                // has images and the global OCR setting is on; otherwise "no OCR" is preselected.
                if (!string.IsNullOrEmpty(druckparameter.pdfPreviewPath))
                {
                    if (rbPDF.IsChecked == true)
                    {
                        tbOCR.Opacity = 1;
                        ttOCR.Opacity = 1;

                        if (druckparameter.pdfHasImages == true && IsOCRCheckEnabled() == true)
                        {
                            rbOCR.IsChecked = true;
                            rbOCR.IsEnabled = true;

                            rbNoOCR.IsChecked = false;
                            rbNoOCR.IsEnabled = true;
                        }
                        else
                        {
                            rbOCR.IsChecked = false;
                            rbOCR.IsEnabled = true;

                            rbNoOCR.IsChecked = true;
                            rbNoOCR.IsEnabled = true;
                        }
                    }
                }

                // EEB stays usable only while at least one selected beA recipient has a short code
                // that is not "I" plus a digit, "GE" or "VG". Unlike OK, names are not checked
                // here. For example, if the only selection is "GE1", EEB is unchecked and
                // disabled.
                if (vm.AdressatenListe.Where(x => x.IsSelected == true && x.Bea == true
                                                  && !(x.Beteiligtenkuerzel.StartsWith("I") && x.Beteiligtenkuerzel.Length > 1 && Char.IsNumber(x.Beteiligtenkuerzel, 1))
                                                  && !x.Beteiligtenkuerzel.StartsWith("GE") && !x.Beteiligtenkuerzel.StartsWith("VG")).Count() == 0)
                {
                    chkEEB.IsChecked = false;
                    chkEEB.IsEnabled = false;
                 
                    lblEEB.Opacity = 0.3;
                }

                // Confidential is enabled only when a selected beA recipient has one of these
                // AnredeSchluessel values, the same list OK uses.
                var lawyerAnredeSchluessel = new List<string> { "3", "5", "6", "7", "10" };

                if (vm.AdressatenListe.Where(x => x.IsSelected == true && x.Bea == true &&
                                                  lawyerAnredeSchluessel.Contains(x.AnredeSchluessel)).Count() != 0)
                {
                    chkVertraulich.IsEnabled = true;
                    ttVertraulich.Opacity = 1;
                }
                else
                {
                    chkVertraulich.IsEnabled = false;
                    chkVertraulich.IsChecked = false;
                    ttVertraulich.Opacity = 0.3;
                }

                // Priority is enabled by the same short-code and name rule OK uses to send a
                // priority; when no recipient matches, the field is cleared.
                if (vm.AdressatenListe.Where(x => x.IsSelected == true && x.Bea == true && (
                x.Beteiligtenkuerzel.StartsWith("VG") ||
                x.Beteiligtenkuerzel.StartsWith("GE") ||
                (x.Beteiligtenkuerzel.StartsWith("I") && x.Beteiligtenkuerzel.Length > 1 && Char.IsNumber(x.Beteiligtenkuerzel, 1)) ||
                x.Anzeigename.ToUpper().Contains("FINANZAMT") ||
                x.Anzeigename.ToUpper().Contains("BUNDESAMT") ||
                x.Anzeigename.ToUpper().Contains("BUNDESFINANZHOF") ||
                x.Anzeigename.ToUpper().Contains("GRUNDBUCH") ||
                x.Anzeigename.ToUpper().Contains("GERICHT") ||
                x.Anzeigename.ToUpper().Contains("STAATSANWALTSCHAFT"))).Count() != 0)
                {
                    cmbBeaEilt.IsEnabled = true;
                    lblBeaEilt.Opacity = 1;
                    ttEilt.Opacity = 1;
                }
                else
                {
                    cmbBeaEilt.IsEnabled = false;
                    cmbBeaEilt.Text = "";
                    lblBeaEilt.Opacity = 0.3;
                    ttEilt.Opacity = 0.3;
                }
            }
            else
            {
                cmbAbsender.IsEnabled = false;
                cmbBeaBetreff.IsEnabled = false;
                cmbBeaEilt.IsEnabled = false;

                chkEEB.IsEnabled = false;
         
                lblEEB.Opacity = 0.3;
                lblBeaVon.Opacity = 0.3;
                lblBeaEilt.Opacity = 0.3;
                ttEilt.Opacity = 0.3;
                ttVertraulich.Opacity = 0.3;

                lblBeaUnterordner.Opacity = 0.3;

                tbBea.Opacity = 0.3;
                lblBeaBetreff1.Opacity = 0.3;
                tbBeaBetr.Opacity = 0.3;
                lblBeaBetreff2.Opacity = 0.3;
                chkSignatur.IsEnabled = false;
                chkVertraulich.IsEnabled = false;
                chkAusnahmen.IsEnabled = false;
                ttAusnahmen.Opacity = 0.3;

                BeaUnterordnerStackpanel.IsEnabled = false;

                tbOCR.Opacity = 0.3;
                rbOCR.IsEnabled = false;
                rbNoOCR.IsEnabled = false;
                ttOCR.Opacity = 0.3;
                rbOCR.IsChecked = false;
                rbNoOCR.IsChecked = false;
            }
            // Choosing Word turns OCR off and locks it, whatever the beA state.
            if (rbWord.IsChecked == true)
            {
                tbOCR.Opacity = 0.3;
                rbOCR.IsEnabled = false;
                rbNoOCR.IsEnabled = false;
                rbOCR.IsChecked = false;
                rbNoOCR.IsChecked = true;
                ttOCR.Opacity = 0.3;

            }

            // The short-letter combos are enabled only when at least one selected recipient does
            // not use beA.
            if (vm.AdressatenListe.Where(x => x.Bea == false && x.IsSelected == true).Count() == 0)
            {
                lblKurzbriefNr.Opacity = 0.3;
                cmbKurzbriefnummer.IsEnabled = false;
                lblGrussformel.Opacity = 0.3;
                cmbGrussformel.IsEnabled = false;
            }
            else
            {
                lblKurzbriefNr.Opacity = 1;
                cmbKurzbriefnummer.IsEnabled = true;
                lblGrussformel.Opacity = 1;
                cmbGrussformel.IsEnabled = true;
            }
        }

        /// <summary>
        /// Reads SaveToBeaOutbox from Benutzer\Global.ini in the pool, not from the per-user file.
        /// A missing key defaults to 1, so OCR counts as enabled, and any non-zero value is true.
        /// </summary>
        private bool IsOCRCheckEnabled()
        {
            string roamingFolder = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) + @"Benutzer\Global.ini";
            return Convert.ToBoolean(RARuntime.Instance.RAGetProfileInteger("E-Akte", "SaveToBeaOutbox", 1, roamingFolder));
        }

        /// <summary>
        /// Returns true for a short code starting with "GE" or "VG", a short code of "I" followed
        /// by a digit, or AnredeSchluessel "9". For example, "I3" is true while "I" and "IA" are
        /// false.
        /// </summary>
        private bool CheckEGVPVisibility(Selvolio.Central.EVersand.Adressat adressat)
        {
            if (adressat.Beteiligtenkuerzel.StartsWith("GE") || adressat.Beteiligtenkuerzel.StartsWith("VG"))
            {
                return true;
            }
            if (adressat.Beteiligtenkuerzel.StartsWith("I"))
            {
                if (adressat.Beteiligtenkuerzel.Length > 1 ? Char.IsNumber(adressat.Beteiligtenkuerzel, 1) : false)
                {
                    return true;
                }
            }
            if (adressat.AnredeSchluessel == "9")
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Toggles the print section between collapsed (0) and expanded (120) and resizes the
        /// window and the save panel. When expanding, the target heights shrink by 70 without the
        /// classic icon view and by 35 for each hidden Rubrik or Schlagwort, but never drop below
        /// the collapsed heights. For example, with subfolders, no classic view and both hidden,
        /// 765-140=625 is below 710, so the window stays 710.
        /// </summary>
        private void CheckAktenretentVisibility()
        {
            int normalHeight = SaveDialog.UnterordnerVisible ? 710 : 675;
            int selectedHeight = SaveDialog.UnterordnerVisible ? 765 : 730;
            int normalHeight1 = SaveDialog.UnterordnerVisible ? 531 : 498;
            int selectedHeight1 = SaveDialog.UnterordnerVisible ? 592 : 557;

            if (Aktenretent.Height > 0)
            {
                this.Height = normalHeight;
                panelSave.Height = normalHeight1;
                Aktenretent.Height = 0;
                imgShowRight.Source = new BitmapImage(new System.Uri(@"../Resources/pfeil_ausklappen.png", UriKind.Relative));
                imgShowRight.ToolTip = $@"Aktentretent drucken einblenden";
            }
            else
            {
                if (!SaveDialog.ClassicIconAnsicht)
                {
                    selectedHeight -= 70;
                    selectedHeight1 -= 70;
                }
                if (!SaveDialog.RubrikVisible)
                {
                    selectedHeight -= 35;
                    selectedHeight1 -= 35;
                }
                if (!SaveDialog.SchlagwortVisible)
                {
                    selectedHeight -= 35;
                    selectedHeight1 -= 35;
                }
                this.Height = selectedHeight < normalHeight ? normalHeight : selectedHeight;
                panelSave.Height = selectedHeight1 < normalHeight1 ? normalHeight1 : selectedHeight1;
                Aktenretent.Height = 120;
                imgShowRight.Source = new BitmapImage(new System.Uri(@"../Resources/pfeil_einklappen.png", UriKind.Relative));
                imgShowRight.ToolTip = $@"Aktentretent drucken ausblenden";
            }


        }

        /// <summary>
        /// Works only while the main application runs; otherwise a hint is shown. documentFields is
        /// loaded from the DMS entry for sDDNr if there is one, otherwise it is created empty for
        /// the save panel's file number, and it is reused afterwards. New Verfügungen hide the
        /// mailbox choice and show their count in bold, for example "Verfügung (2)".
        /// </summary>
        private void btnVerfuegung_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (ControlHelper.IsMainApplicationStarted())
                {
                    if (!string.IsNullOrEmpty(saveparameter.sDDNr) && documentFields == null)
                    {
                        DMSDocumentList a = new DMSDocumentList();
                        a.QueryDocuments(saveparameter.sDDNr);
                        if (a.Count > 0)
                        {
                            documentFields = new DMSDocument(a[0]);
                        }
                    }
                    if (documentFields == null)
                    {

                        documentFields = new DMSDocumentFields();
                        documentFields.Aktennummer = SaveDialog.SelectedAkte.ToString();
                    }
                    documentFields.addOrEditNewVerfuegungenExt(null);
                    if (documentFields.getNewVerfuegungCounter() > 0)
                    {
                        SaveDialog.PostkorbVisibility = false;
                        VText.FontWeight = FontWeights.Bold;
                        VText.Text = $"Verfügung (" + documentFields.getNewVerfuegungCounter() + ")";

                    }
                    else
                    {
                        SaveDialog.PostkorbVisibility = true;
                        VText.FontWeight = FontWeights.Regular;
                        VText.Text = $"Verfügung";

                    }
                }  else
                {
                    ControlHelper.ShowHtmlMessage($"Funktion steht nur mit gestartetem SELVOLIO zur Verfügung.", "Starte Verfügung");
                }
            }
            catch (Exception ex)
            {
                lblFehlermeldung.Visibility = Visibility.Visible;
                lblFehlermeldungWT.Text = $@"Unerwarteter Fehler - " + ex.Message;
            }
        }
        /// <summary>
        /// Same loading of documentFields as for Verfügungen. After editing, any new Notiz hides
        /// the mailbox choice and makes the button text bold.
        /// </summary>
        private void btnNotiz_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (ControlHelper.IsMainApplicationStarted())
                {
                    if (!string.IsNullOrEmpty(saveparameter.sDDNr) && documentFields == null)
                    {
                        DMSDocumentList a = new DMSDocumentList();
                        a.QueryDocuments(saveparameter.sDDNr);
                        if (a.Count > 0)
                        {
                            documentFields = new DMSDocument(a[0]);
                        }
                    }
                    if (documentFields == null)
                    {

                        documentFields = new DMSDocumentFields();
                        documentFields.Aktennummer = SaveDialog.SelectedAkte.ToString();
                    }

                    documentFields.addOrEditNewNotizExt();
                    if (documentFields.getNewNotizCounter() > 0)
                    {
                        SaveDialog.PostkorbVisibility = false;
                        NText.FontWeight = FontWeights.Bold;
                    }
                    else
                    {
                        SaveDialog.PostkorbVisibility = true;
                        NText.FontWeight = FontWeights.Normal;
                    }
                } else
                {
                    ControlHelper.ShowHtmlMessage($"Funktion steht nur mit gestartetem SELVOLIO zur Verfügung.", "Starte Notiz");
                }
            }
            catch (Exception ex)
            {
                lblFehlermeldung.Visibility = Visibility.Visible;
                lblFehlermeldungWT.Text = $@"Unerwarteter Fehler - " + ex.Message;
            }
        }
        /// <summary>
        /// Sends the key combination Ctrl+Alt+V with source "32word" through RAclsRAKeys, but only
        /// while the main application runs.
        /// </summary>
        private void btnWiedervorlage_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (ControlHelper.IsMainApplicationStarted())
                {
                    var raKeys = new galvolin.common.ramain.RAclsRAKeys();
                    raKeys.RA_Keys(false, new System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.V | System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.Alt), "32word");
                } else
                {
                    ControlHelper.ShowHtmlMessage($"Funktion steht nur mit gestartetem SELVOLIO zur Verfügung.", "Starte Wiedervorlage");
                }
            }
            catch (Exception ex)
            {
                lblFehlermeldung.Visibility = Visibility.Visible;
                lblFehlermeldungWT.Text = $@"Unerwarteter Fehler - " + ex.Message;
            }
        }

        private void RaWindowFooter_ButtonSaveClick(object sender, EventArgs e)
        {
            // The footer save button is used for voice recording, stored in
            // saveparameter.sSclipFileName.
            SclipSprachaufnahme(saveparameter.sSclipFileName);
        }

        /// <summary>
        /// Records a voice message with a limit argument of 15 * 60 = 900 into a new uppercase-GUID
        /// .wav file in the temp folder; runtime flag "EPKMIC" decides which recorder is used. An
        /// earlier recording is deleted only after confirmation, and declining stops here. Only a
        /// non-empty result is kept in sSclipFileName and marked on the button icon; an empty file
        /// is deleted.
        /// </summary>
        private void SclipSprachaufnahme(string sclipFileName)
        {
            try
            {
                if (!string.IsNullOrEmpty(sclipFileName) && File.Exists(sclipFileName))
                {
                    var answer = QuestionDialog.Show("Es wurde bereits eine Sprachnachricht aufgenommen. Diese wird durch die Neuaufnahme gelöscht." + Environment.NewLine + Environment.NewLine + "Dennoch fortfahren?", "E-Versand - Sprachaufnahme");

                    if (answer == DialogButtons.OK)
                    {
                        File.Delete(sclipFileName);
                        exportWindowFooter.ButtonSaveImageSource = new BitmapImage(new Uri(@"/Selvolio.Office.Controls;component/Resources/Sclip.png", UriKind.Relative));
                        sclipFileName = string.Empty;
                    }
                    else
                    {
                        return;
                    };
                }

                string uid = Guid.NewGuid().ToString("N").ToUpper();
                string _tempfilemixnotg = Path.Combine(Path.GetTempPath(), uid + ".wav");
                bool _sclipok = false;
                if (RARuntime.Instance.get_RADat(283).Contains("EPKMIC"))
                {
                    _sclipok = CAudioUILauncher.simpleAudioRecorderDlg(_tempfilemixnotg, "E-Versand - Sprachaufnahme", 15*60);
                }
                else
                {
                    _sclipok = CAudioUILauncher.SClipAudioRecord(_tempfilemixnotg, 15 * 60, "E-Versand - Sprachaufnahme");
                }
                if (_sclipok && File.Exists(_tempfilemixnotg))
                {
                    if (new System.IO.FileInfo(_tempfilemixnotg).Length > 0)
                    { 
                        saveparameter.sSclipFileName = _tempfilemixnotg;
                        exportWindowFooter.ButtonSaveImageSource = new BitmapImage(new Uri(@"/Selvolio.Office.Controls;component/Resources/Sclip_on.png", UriKind.Relative));
                    } else
                    {
                         File.Delete(_tempfilemixnotg);
                         exportWindowFooter.ButtonSaveImageSource = new BitmapImage(new Uri(@"/Selvolio.Office.Controls;component/Resources/Sclip.png", UriKind.Relative));
                    }
                }
            }
            catch (Exception ex)
            {
                lblFehlermeldung.Visibility = Visibility.Visible;
                lblFehlermeldungWT.Text = $@"Unerwarteter Fehler - " + ex.Message;
            }
        }

        /// <summary>
        /// Shows the OCR hint; which of the two texts is used depends on comparing the current year
        /// with a fixed year.
        /// </summary>
        private void ttOCR_Click(object sender, RoutedEventArgs e)
        {
            string dummy = string.Empty;
            if (DateTime.Now.Year > 2021)
            {
                dummy = @"Dieses Dokument im Textspeicher enthält Grafiken, die möglicherweise Textzeichen enthalten. " + Environment.NewLine + Environment.NewLine
                  + @"Eine OCR Erkennung einer durch Word gespeicherten PDF Datei vermindert i.d.R. deren grafische Textqualität, kann das Schriftbild verändern, und kann die Durchsuchbarkeit verschlechtern. Die OCR Behandlung entfernt die in das PDF Dokument eingebetteten Schriften, so dass im Postausgang nach der OCR Speicherung von SELVOLIO durch eine Fremdkomponente „PDF Tron“ versucht werden muss, die Schriften einzubetten. Dazu müssen alle Schriften des Dokumentes, auch die aus den Grafiken extrahierten, auf dem PC des Postausganges im Zugriff sein und es müssen dort die Urheberrechte für das Einbetten der Schriften gegeben sein. Es kann sich daher empfehlen, bei für das beA bestimmten Texten die Einfügung von Grafiken mit enthaltenen Textzeichen (auch Fotos) zu unterlassen, um die problematische OCR Bearbeitung im Postausgang zu vermeiden. ";
            }
            else
            {
                dummy = @"Dieses Dokument im Textspeicher enthält Grafiken, die möglicherweise Textzeichen enthalten, und daher möglicherweise gemäß ERVV durch eine OCR Erkennung durchsuchbar gemacht werden müssen (nicht durchsuchbar gemacht werden müssen, z.B. Logos und künstlerisch gestaltete Buchstaben). Daher wird die Checkbox: Postausgang OCR aktiv gesetzt als Vorschlag, der geändert werden kann. " + Environment.NewLine + Environment.NewLine
                       + @"Eine OCR Erkennung einer durch Word gespeicherten PDF Datei vermindert i.d.R. deren grafische Textqualität, kann das Schriftbild verändern, und kann die Durchsuchbarkeit verschlechtern. Die OCR Behandlung entfernt die in das PDF Dokument eingebetteten Schriften, so dass im Postausgang nach der OCR Speicherung von SELVOLIO durch eine Fremdkomponente „PDF Tron“ versucht werden muss, die Schriften einzubetten. Dazu müssen alle Schriften des Dokumentes, auch die aus den Grafiken extrahierten, auf dem PC des Postausganges im Zugriff sein und es müssen dort die Urheberrechte für das Einbetten der Schriften gegeben sein. Es kann sich daher empfehlen, bei für das beA bestimmten Texten die Einfügung von Grafiken mit enthaltenen Textzeichen (auch Fotos) zu unterlassen, um die problematische OCR Bearbeitung im Postausgang zu vermeiden. " + Environment.NewLine + Environment.NewLine + @"Es ist auch möglich, durch das Programm Adobe Acrobat DC manuell am Schreibarbeitsplatz die OCR Bearbeitung manuell durchzuführen und dann eine nachfolgende erneute OCR Bearbeitung im Postausgang durch abhaken der Checkbox: Postausgang OCR auszuschließen. ";
            }
            HintDialog.Show(dummy, "OCR Konformität", "");
        }

        /// <summary>
        /// When the global OCR setting is off, a chosen OCR option is switched back to "no OCR"
        /// with a message pointing to that setting.
        /// </summary>
        private void chkOCR_Click(object sender, RoutedEventArgs e)
        {
            if (!IsOCRCheckEnabled())
            {
                if (rbOCR.IsChecked == true)
                {
                    MessageDialog.Show("Die OCR Option \"OCR Erkennung für beA Postausgang\" ist in den \"Einstellungen E-Workflow\" unter \"Kanzlei/Modul Einstellungen/E-Workflow/E-Akte/OCR\" deaktiviert.", "OCR Konformität");
                    rbOCR.IsChecked = false;
                    rbNoOCR.IsChecked = true;
                }
            }
        }

        /// <summary>
        /// Sets every send flag from the PDF radio button. PDF turns the PDF flags on and the
        /// original flags off; Word does the opposite and also keeps attachments as originals
        /// without PDF conversion. CheckBeaVisibility then re-evaluates OCR.
        /// </summary>
        private void rbWordPDF_Click(object sender, RoutedEventArgs e)
        {
            druckparameter.bEBriefPDF = (bool)rbPDF.IsChecked;
            druckparameter.bEBriefOriginal = !(bool)rbPDF.IsChecked;
            druckparameter.bVersandPDFFile = (bool)rbPDF.IsChecked;
            druckparameter.bVersandTextFile = !(bool)rbPDF.IsChecked;
            druckparameter.bAnlageOriginal = !(bool)rbPDF.IsChecked;
            string dummy = SaveDialog.CaseFile;
            if (druckparameter.bEBriefOriginal)
            {
                this.Title = "E-Versand (Original)";
                SaveDialog.CaseFile = dummy;
                druckparameter.bAnlageOriginal = true;
                druckparameter.bChangeAttachmentsToPDF = false;
            }
            else
            {
                this.Title = "E-Versand (PDF)";
                SaveDialog.CaseFile = dummy;
            }

            CheckBeaVisibility();
        }

        /// <summary>
        /// Top-level folders, which have no Parent, cannot be chosen: picking one clears the
        /// selection. The drop-down closes after every click.
        /// </summary>
        private void cmbUnterordnerTree_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            if (cmbUnterordnerTree.SelectedItem != null)
            {
                if ((cmbUnterordnerTree.SelectedItem as Selvolio.EAkte.Shared.Views.Model.Folder).Parent == null)
                {
                    cmbUnterordnerTree.SelectedIndex = -1;
                }
            }
            cmbUnterordnerTree.IsDropDownOpen = false;
        }

        /// <summary>
        /// Return applies the same rule for top-level folders as a mouse click.
        /// </summary>
        private void cmbUnterordnerTree_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Return)
            {
                if (cmbUnterordnerTree.SelectedItem != null)
                {
                    if ((cmbUnterordnerTree.SelectedItem as Selvolio.EAkte.Shared.Views.Model.Folder).Parent == null)
                    {
                        cmbUnterordnerTree.SelectedIndex = -1;
                    }
                }
            }
        }

        /// <summary>
        /// Shows or hides the extra print section and resizes the window to match.
        /// </summary>
        private void btnShowRight_Click(object sender, RoutedEventArgs e)
        {
            CheckAktenretentVisibility();
        }
    }
}

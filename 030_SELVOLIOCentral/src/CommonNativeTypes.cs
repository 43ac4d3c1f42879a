using System;

namespace SELVOLIO.Central
{
    /// <summary>
    /// Type of folders that the NAM configuration handles.
    /// </summary>
    public enum RMSpecialFolder
    {
        #region NAM folders
        /// <summary>DAT-Pfad (die Ordnerbezeichnung RAXXXX-GL wird erst zur Laufzeit angehängt)</summary>
        DatPath = 0,

        /// <summary>Nutzer-Pfad aller (die Ordnerbezeichnung 0 wird erst zur Laufzeit angehängt)</summary>
        UsersRoot = 10,

        /// <summary>Heimatverzeichnis des aktuellen Nutzers (die Ordnerbezeichnung entspricht der Nutzernummer)</summary>
        CurrentUser = 11,

        /// <summary>MSK Standardordner</summary>
        Masks = 20,

        /// <summary>STANDARD Standardordner</summary>
        Standard = 30,

        /// <summary>LOG Standardordner</summary>
        Logfiles = 40,

        /// <summary>NAM Standardordner</summary>
        Nam = 50,

        /// <summary>NAM_M Standardordner</summary>
        NamM = 60,

        /// <summary>NAM_G Standardordner</summary>
        NamG = 70,

        /// <summary>NAM_K Standardordner</summary>
        NamK = 80,

        /// <summary>WIN_EXE</summary>
        WinExe = 90,
        #endregion

        #region eBrief folders
        /// <summary>EBRIEF</summary>
        EBrief = 200,
        #endregion

        #region E-Fach folders
        /// <summary>
        /// EFACH
        /// </summary>
        EFach = 300,
        #endregion

        #region eQuittung fodlers
        /// <summary>
        /// GO
        /// </summary>
        Go = 400
        #endregion
    } //enum RMSpecialFolder


    /// <summary>
    /// Additional rights that a user needs.
    /// </summary>
    public enum RMRight
    {
        /// <summary>No right</summary>
        None = 0,

        /// <summary>RA-Admin</summary>
        RMAdmin = 1,

        /// <summary>Journal ansehen</summary>
        ViewJournal = 2,

        /// <summary>Versandgut ansehen</summary>
        ViewSentItems = 3,

        /// <summary>Export-Journal benutzen und versenden</summary>
        EWF_SendExportDocuments = 4,

        /// <summary>Fremde Akten von SB-Intern einsehen</summary>
        EWF_ViewReferenceFromSB = 5,


        /// <summary>Zugriff auf das Postfach eines BEA-Benutzers (zum Beispiel eines Bevollmächtigten, den man verwalten darf)</summary>
        BEA_AccessOutboxFromBEAUser = 6,

        /// <summary>BEA - Journal einsehen</summary>
        BEA_ViewJournal = 7,

        /// <summary>BEA - Gesendete Nachrichten einsehen</summary>
        BEA_ViewSentItems = 8,

        /// <summary>EWF - Versand via EAExportKomponente produzieren und an E-AKTE Web-Services zustellen</summary>
        EWF_EAExport_SendEMail = 9,

        /// <summary>Fremdes Aktenzeichen in einer Akte sehen</summary>
        EWF_ViewReferenceWithReferat = 20
    } //enum RMRight


    /// <summary>
    /// Additional rights that a user needs.
    /// </summary>
    public enum APFRight
    {
        /// <summary>No right</summary>
        None = 0,

        /// <summary>RA-Admin</summary>
        RMAdmin = 1,

        /// <summary>Journal ansehen</summary>
        ViewJournal = 2,

        /// <summary>Versandgut ansehen</summary>
        ViewSentItems = 3
    } //enum APFRight


    /// <summary>
    /// Type of calendar recurrence state
    /// </summary>
    public enum RMCalendarRecurrenceState
    {
        /// <summary>Nicht serienbasierend</summary>
        NotRecurring = 0,

        /// <summary>Serientermin</summary>
        RecurrenceRoot = 1,

        /// <summary>Ein einzelnes Auftreten des Serientermins</summary>
        Occurence = 2,

        /// <summary>Ausnahme eines Serientermins</summary>
        Variance = 3
    } //enum RMCalendarRecurrenceState


    /// <summary>
    /// Type of phrase info
    /// </summary>
    public enum RMPhraseInfoType
    {
        /// <summary>Unknown</summary>
        Unknown = 0,

        /// <summary>Baustein / Phrase</summary>
        Phrase = 1,

        /// <summary>Text-E-Brief</summary>
        TextEBrief = 2,

        /// <summary>Kurzbrief</summary>
        Kurzbrief = 3,

        /// <summary>RTF-E-Brief</summary>
        RtfEBrief = 4


    } //enum RMPhraseInfoType


    /// <summary>
    /// Type of phrase
    /// </summary>
    public enum RMPhraseType
    {
        /// <summary>Unknown</summary>
        Unknown = 0,

        /// <summary>Text</summary>
        Text = 1,

        /// <summary>RTF Text</summary>
        RtfText = 2,

        /// <summary>HTML</summary>
        Html = 3

    } //enum RMPhraseType


    /// <summary>
    /// Enumeration of possible reference status values.
    /// </summary>
    public enum RMReferenceStatus
    {
        /// <summary>None</summary>
        None = 0,

        /// <summary>References without 'X' in status field.</summary>
        Normal = 1,

        /// <summary>References with 'X' in status field.</summary>
        Discarded = 2,

        /// <summary>All, including "Vorsicht-X" manipulated references.</summary>
        Both = 3
    } //enum RMReferenceStatus


    /// <summary>
    /// Enumeration of user right flags for reference confidence.
    /// </summary>
    [Flags]
    public enum RMReferenceConfidenceUserRight : uint
    {
        /// <summary>Keine Berechtigung</summary>
        None            = 0,
        /// <summary>Aktenstammdaten</summary>
        ReferenceData   = 1,
        /// <summary>Schriftgut</summary>
        Documents       = 2,
        /// <summary>Aktenstammdaten und Schriftgut</summary>
        All             = ReferenceData + Documents
    } //enum RMReferenceConfidenceUserRight


    /// <summary>
    /// Type of NAM file to update
    /// </summary>
    public enum NAMFileUpdateType
    {
        /// <summary>None</summary>
        None = 0,

        /// <summary>Addresses</summary>
        Addresses = 1,

        /// <summary>References</summary>
        References = 2
    } //enum NAMFileUpdateType


    /// <summary>
    /// Type of RM file
    /// </summary>
    public enum RMEncodingDetectorFileType
    {
        /// <summary>Unknwon file type</summary>
        Unknown = 0,

        /// <summary>File type from folder "standard" (except .ini files)</summary>
        FromFolder_STANDARD = 1,

        /// <summary>File type from folder "masks" (or .mas files due to their insufficient extension definitions)</summary>
        FromFolder_MAS = 2,
    } //enum RMEncodingDetectorFileType


    /// <summary>
    /// Older numbering of the mask types: many names match RMMSKType but have other values, e.g.
    /// KorM is 112 here and 52 there, so never convert between the two enums by number.
    /// </summary>
    public enum RMMSKType_OLD
    {
        /// <summary>None</summary>
        None = 0,

        /// <summary>Unspecific</summary>
        MaskeNULL = 0,

        // MSK_

        /// <summary>Zahlungsgrund für Abschreibung</summary>
        AAbschr = 47,

        /// <summary>Adel</summary>
        AdrAdel = 37,

        /// <summary>Akad. Titel</summary>
        AdrAkad = 38,

        /// <summary>Beruf/Tätigkeit</summary>
        AdrBeruf = 40,

        /// <summary>Alte kurze Kennung</summary>
        AdrKenn = 44,

        /// <summary>Kurze Kennung neu</summary>
        AdrKenn2 = 45,

        /// <summary>Ländercode</summary>
        AdrLkz = 36,

        /// <summary>Rechtsform</summary>
        AdrRecht = 35,

        /// <summary>Standesvorrecht</summary>
        AdrStaat = 39,

        /// <summary>Langes Aktenzeichen</summary>
        Aktlang = 46,

        /// <summary>Abholort</summary>
        AktOrt = 43,

        /// <summary>Anderes Referat</summary>
        AktStand = 42,

        /// <summary>Alarmtext</summary>
        AlarmTxt = 30,

        /// <summary>Mitteilungsart/EGVP-Anliegen</summary>
        Anliegen = 69,

        /// <summary>Gerichte</summary>
        Gerichte = 25,

        /// <summary>Hinzuziehungsgrund (Fibu 2)</summary>
        HFTitel = 32,

        /// <summary>Maske /0 Zusatz ZV</summary>
        MaskeC1 = 4,

        /// <summary>Maske /0 Einschluss ZV</summary>
        MaskeC2 = 5,

        /// <summary>Maske ++ Einfügen Gebühr</summary>
        MaskeG0 = 24,

        /// <summary>Maske /  2. Gerichtlich: 1. Art</summary>
        MaskeGE = 23,

        /// <summary>Maske /  1. Außergerichtlich: 4. Empfänger</summary>
        MaskeGS = 22,

        /// <summary>Maske +0 Büroauftrag-Info</summary>
        MaskeM0 = 31,

        /// <summary>Maske 1. Gerichtlich: Instanz</summary>
        MaskeS0 = 7,

        /// <summary>Maskentest</summary>
        MaskeTest = 1,

        /// <summary>Maske *0 Wiedervorlage</summary>
        MBuText = 2,

        /// <summary>Maske |0 Sachgebiete</summary>
        OPKennZ = 8,

        /// <summary>Orte/Botendienste</summary>
        Orte = 26,

        /// <summary>Rubrik</summary>
        Rubrik = 17,

        /// <summary>Schlagworte (AA)</summary>
        SchlagW = 13,

        /// <summary>SMS-Detail-Liste</summary>
        SMSListe = 49,

        /// <summary>SMS-Listen</summary>
        SMSListen = 50,

        /// <summary>Standardantworten</summary>
        StdAntw = 48,

        /// <summary>Art der Dokumente</summary>
        TArt = 27,

        /// <summary>Terminnotizen</summary>
        TermTxt = 29,

        /// <summary>Maske &amp;# Textinfo</summary>
        TextInfo = 41,

        /// <summary>Liegezeiten</summary>
        TextL = 21,

        /// <summary>Maske "0 WV-Vereinbarungen</summary>
        TextWV = 62,

        /// <summary>Begründung für Vorgang (ABA)</summary>
        VBGrund = 28,

        /// <summary>Maske &amp; # zum Text-Eingeben</summary>
        ZBuText = 3,

        /// <summary>Maske ~0 Verteiler</summary>
        ZMaske = 14,

        /// <summary>Maske ?0 epTerm-Nachricht</summary>
        ZMaske0 = 6,

        /// <summary>Maske 00 Vorstand / Prokura</summary>
        ZMaske1 = 10,

        /// <summary>Maske \\0 Titel</summary>
        ZMaske2 = 20,

        /// <summary>Maske 00 Behörden-Zeichen</summary>
        ZMaske3 = 12,

        /// <summary>Maske =0 Abhängigk.</summary>
        ZMaske4 = 9,

        /// <summary>Maske (  GAÜbernahme</summary>
        ZMaske5 = 19,

        /// <summary>Maske	0 Info/Zahlen</summary>
        ZMaske55 = 11,

        /// <summary>Maske $0 elektr.Quelle</summary>
        ZMaske6 = 16,

        /// <summary>Maske  *#  Überweisung</summary>
        ZMaske7 = 15,

        /// <summary>Maske %0 Zwischenzeilen</summary>
        ZMaske8 = 18,

        /// <summary>Forderungsart</summary>
        ZVTPfand = 34,

        /// <summary>Streitw.-Zusatz</summary>
        ZVZusatz = 33,

        // benvw40

        /// <summary>Zahlgrund beglauben</summary>
        e_begl = 86,

        // Nicht auflisten:

        /// <summary>Text für eaBriefbuch.Bemerk</summary>
        eaBermerk = 90,

        // benvwsql1

        /// <summary>Tabelle benvwsql1</summary>
        benvwsql1 = 107,

        // korkorm2

        /// <summary>Texte für Korrespondenz</summary>
        KorM = 112,

        /// <summary>Korrespondenzbriefe</summary>
        KorG = 109,

        /// <summary>Ids der Briefe</summary>
        KorI = 111,

        /// <summary>Korrespondenzbriefe - Worte</summary>
        KorW = 114,

        /// <summary>Texte für Korrespondenz</summary>
        KorMU = 113,

        /// <summary>Korrespondenzbriefe</summary>
        KorGU = 110,

        /// <summary>Korrespondenzbriefe - Bezeichnungen</summary>
        KorBN = 108,

        /// <summary>Korrespondenzbriefe - Bezeichnungen</summary>
        KorWN = 115,

        // Aktenkennzeichen ändern

        /// <summary>Masken-&gt;ma_ar -&gt; Aktenkennzeichen</summary>
        AktenKennzeichen = 1000,

        /// <summary>
        /// Auflistung der Referate, einschließlich einer Datenkolonne mit den Benutzernummern
        /// der Sachbearbeiter und Koordinatoren. Nur nutzbar mit uiDisplayListDefinition.
        /// </summary>
        Referate = 1001,

        /// <summary>
        /// Auflistung der Sachbearbeiter mit ihren Registerzeichen im unkodierten
        /// Masken-Datenfeld. Nur nutzbar mit uiDisplayListDefinition.
        /// </summary>
        Sachbearbeiter = 1002,

        /// <summary>
        /// Auflistung der Benutzer mit ihrer Nummer als kodiertem Masken-Datenfeld
        /// und der Benutzerbezeichnung als unkodiertem Masken-Datenfeld. Nur nutzbar
        /// mit uiDisplayListDefinition.
        /// </summary>
        Benutzerliste = 1003,

        /// <summary>
        /// Auflistung der je nach angegebenem Auflistungstyp alle, alle unerledigten
        /// oder alle erledigten Jobs mit ihrem Job-Typ als kodiertem Masken-Datenfeld,
        /// der Job-Bezeichnung als unkodiertem Masken-Datenfeld sowie den Daten zum
        /// Starttermin, gültig bis, wiederholen und Wochendaten. Nur nutzbar mit uiDisplayListDefinition.
        /// </summary>
        Jobliste = 5000,

        /// <summary>Mit EA verbundene BenützerInnen</summary>
        NEBVBenutzer = 5001,

        /// <summary>Mit EA verbundene SachbearbeiterInnen</summary>
        NEBVSachbearbeiter = 5002,

        /// <summary>Datenquelle TerminOrteListe</summary>
        TerminOrteListe = 5003,

        /// <summary>Datenquelle FristGrundListe</summary>
        FristGrundListe = 5004,

        /// <summary>Masken-Profil nur mit Edit-Button-Funktion</summary>
        MaskNullMitEditButton = 11111
    }
}

namespace SELVOLIO.Central.Masks
{
    /// <summary>
    /// Types of masks.
    /// </summary>
    public enum RMMSKType
    {
        // "Old masks" (MSK_)
        /// <summary>None</summary>
        None = 0,

        /// <summary>Unspecific</summary>
        MaskeNULL = 0,

        /// <summary>Maske_test.msk</summary>
        MaskeTest = 1,

        /// <summary>Maske_*0.msk (Buchungstext Wiedervorlagetexte)</summary>
        MBuText = 2,

        /// <summary>Maske_&amp;0.msk (Buchungstext Tabelle)</summary>
        ZBuText = 3,

        /// <summary>Maske_0.msk (Vorstand/Prokura)</summary>
        MaskeC1 = 4,

        /// <summary>Maske_1.msk (Rubrikenname/Abteilung)</summary>
        MaskeC2 = 5,

        /// <summary>Maske +0 Maschinenstammdaten</summary>
        ZMaske0 = 6,

        /// <summary>Maske_2.msk (1. Gerichtlich: Instanz)</summary>
        MaskeS0 = 7,

        /// <summary>Maske_3.msk (Temporäre Sachgebiete)</summary>
        OPKennZ = 8,

        /// <summary>Maske_4.msk (SC-Kennzeichen)</summary>
        ZMaske4 = 9,

        /// <summary>Maske_7.msk (Rechtsform)</summary>
        ZMaske1 = 10,

        /// <summary>Maske_8.msk (Währung)</summary>
        ZMaske55 = 11,

        /// <summary>Maske_9.msk (Vollmacht)</summary>
        ZMaske3 = 12,

        /// <summary>Maske_13.msk (Schlagworte)</summary>
        SchlagW = 13,

        /// <summary>Maske_15.msk (Biblio)</summary>
        ZMaske = 14,

        /// <summary>Maske_17.msk (epSMS)</summary>
        ZMaske7 = 15,

        /// <summary>Maske_18.msk</summary>
        ZMaske6 = 16,

        /// <summary>Maske_20.msk (Rubrik)</summary>
        Rubrik = 17,

        /// <summary>Maske_20.msk (Rubrik)</summary>
        ZMaske8 = 18,

        /// <summary>Maske_25.msk (GAÜbergang)</summary>
        ZMaske5 = 19,

        /// <summary>Maske_26.msk (Titel)</summary>
        ZMaske2 = 20,

        /// <summary>Maske_27.msk (Liegezeiten)</summary>
        TextL = 21,

        /// <summary>Maske_31.msk (Gebühren)  /1  4.  Empfänger</summary>
        MaskeGS = 22,

        /// <summary>Maske_31.msk (Gebühren)  /2  1.Gerichtlich:Art</summary>
        MaskeGE = 23,

        /// <summary>Maske_31.msk (Gebühren)  ++  Einfügen Gebühr</summary>
        MaskeG0 = 24,

        /// <summary>Maske_32.msk (Gerichte)</summary>
        Gerichte = 25,

        /// <summary>Maske_33.msk (Orte)</summary>
        Orte = 26,

        /// <summary>Maske_34.msk (Dokumentenart)</summary>
        TArt = 27,

        /// <summary>Maske_38.msk (Vorgangsbegründung)</summary>
        VBGrund = 28,

        /// <summary>Maske_40.msk (Textkürzel Termine)</summary>
        TermTxt = 29,

        /// <summary>Maske_41.msk (Alarm-Texte im Akteninfo)</summary>
        AlarmTxt = 30,

        /// <summary>Maske_43.msk (Büroaufträge)</summary>
        MaskeM0 = 31,

        /// <summary>Maske_49.msk (Hinzuziehungsgrund)</summary>
        HFTitel = 32,

        /// <summary>Maske_52.msk (Streitwert/Beschwerde/Zusatz da)</summary>
        ZVZusatz = 33,

        /// <summary>Maske_53.msk (Forderungsart _da)</summary>
        ZVTPfand = 34,

        /// <summary>Maske_65.msk (Rechtsform)</summary>
        AdrRecht = 35,

        /// <summary>Maske_66.msk (Ländercodes)</summary>
        AdrLkz = 36,

        /// <summary>Maske_67.msk (Adel)</summary>
        AdrAdel = 37,

        /// <summary>Maske_68.msk (Akad. Titel)</summary>
        AdrAkad = 38,

        /// <summary>Maske_69.msk (Standesvorrecht)</summary>
        AdrStaat = 39,

        /// <summary>Maske_70.msk (Beruf/Tätigkeit)</summary>
        AdrBeruf = 40,

        /// <summary>Maske_71.msk (Zusatzinformationen/Verteiler)</summary>
        AktStand = 42,

        /// <summary>Maske_72.msk (Abholort)</summary>
        AktOrt = 43,

        /// <summary>Maske_79.msk (Alte kurze Kennung)</summary>
        AdrKenn = 44,

        /// <summary>Maske_80.msk (Kurze Kennung neu)</summary>
        AdrKenn2 = 45,

        /// <summary>Maske_82.msk (Aktenkürzel)</summary>
        Aktlang = 46,

        /// <summary>Maske_88.msk (Zahlungsgrund Abschreibung)</summary>
        AAbschr = 47,

        /// <summary>Maske_89.msk (Standardantworten)</summary>
        StdAntw = 48,

        /// <summary>Maske_92.msk (SMS-Detailliste)</summary>
        SMSListe = 49,

        /// <summary>Maske_93.msk (SMS-Listen)</summary>
        SMSListen = 50,

        /// <summary>"UserXXX" prefix of MSK_ file</summary>
        Userdefiniert = 51,

        /// <summary>Maske_94.msk oft im User-Konfig (Korrespondenztexte)</summary>
        KorM = 52,

        /// <summary>Maske_95.msk (Korrespondenzbriefe)</summary>
        KorG = 53,

        /// <summary>Maske_96.msk (IDs der Briefe)</summary>
        KorI = 54,

        /// <summary>Maske_97.msk (Korrespondenzbriefe - Worte)</summary>
        KorW = 55,

        /// <summary>Maske_102.msk (Korrespondenztexte - User)</summary>
        KorMU = 56,

        /// <summary>Maske_103.msk (Korrespondenzbriefe - User)</summary>
        KorGU = 57,

        /// <summary>Maske_104.msk (Korrespondenzbriefe - Bezeichnungen)</summary>
        KorBN = 58,

        /// <summary>Maske_105.msk (Korrespondenzbriefe - Bezeichnungen)</summary>
        KorWN = 59,

        /// <summary>Maske_107.msk (Aktenkennzeichen ändern)</summary>
        AktKZ = 60,

        /// <summary>Maske_P1.msk (Verfügung)</summary>
        Verfuegung = 61,

        /// <summary>Maske_P2.msk (Text WV-Vereinbarung)</summary>
        TextWV = 62,

        /// <summary>Maske_P3.msk (Verfügung Vorlagen F2F->VF->|)</summary>
        VerfVF = 63,

        /// <summary>Maske_P3.msk (Verfügung FR)</summary>
        VerfFR = 64,

        /// <summary>Maske_P3.msk (Verfügung WV)</summary>
        VerfWV = 65,

        /// <summary>Maske_v.msk (Verfügung Standard-Texte)</summary>
        ZMaskeTx = 66,

        /// <summary>Maske_9556.msk (Fristgrund)</summary>
        FGrund = 68,

        /// <summary>Maske_7779.msk (Mitteilungsart/EGVP-Anliegen)</summary>
        Anliegen = 69,

        /// <summary>Maske_7780.msk (OM-Vorlage/Betreff)</summary>
        Betreff = 70,

        /// <summary>Maske_7781.msk</summary>
        Auswahl_fuer_Betreff = 71,

        /// <summary>Maske_7782.msk (OM-Vorlage/Aktion)</summary>
        Aktion = 72,

        /// <summary>Maske_7770.msk (E-Mail)</summary>
        Mail = 73,

        /// <summary>Maske_7780.msk (Sachgebiet)</summary>
        Maske_Links = 74,


        /// <summary>Maske_7785.msk (Masken-Profil/Erfolgsrechnung)</summary>
        ERech = 75,

        /// <summary>Maske_7787.msk (Masken-Profil/Bemerkung im Abwesenheitsassistent)</summary>
        PABemerk = 76,

        /// <summary>Maske zum Auswählen eines Befundortes anstelle einer Ortstabelle, Maske_7802.msk (Ort)</summary>
        Orte2 = 77,

        /// <summary>Maske_7818.msk (Kostenstellen je Mitarbeiter im Fahrtenbuch)</summary>
        FahrtKst = 78,

        /// <summary>Maske_7799.msk (Hüllbuch/zurückgegeben an)</summary>
        ZHBemerk = 79,

        /// <summary>Maske_7819.msk (Bemerkung Lichtbilder)</summary>
        FotoKop = 80,

        /// <summary>Maske_8128.msk (Maske zum Eintragen des Fahrtgrundes im Zeitereignis/ohne Nummer)</summary>
        Masken3 = 81,

        /// <summary>Maske_8129.msk (Maske zum Eintragen des Zeitraumes im Zeitereignis/ohne Nummer)</summary>
        Masken5 = 82,

        /// <summary>Maske_8413.msk (Aktendetails/motorisierte Zeiteinheiten-Bemerkungen ohne besondere Nummer)</summary>
        Zeitraum = 83,

        /// <summary>Maske_8526.msk (Richtungshonorarzeitraum im Telefonprotokoll)</summary>
        Pauschalhonorar = 84,

        /// <summary>Maske_9363.msk (Fahrtenbuch/Grund der Fahrt)</summary>
        Fahrtgrund = 85,

        /// <summary>Zahlgrund beglauben</summary>
        e_begl = 86,

        /// <summary>Maske_9636.msk (ggf nur TW/gb_Anrede)</summary>
        gb_anrede = 87,

        /// <summary>Maske_9732.msk (Bemerkung zu Notiz-Eintrag)</summary>
        e_Notiz = 88,

        /// <summary>5-stelliges Kürzel für Akten</summary>
        AktKZ5stellig = 89,

        /// <summary>Bemerkung für Fachanwalt</summary>
        eaBemerk = 90,

        /// <summary>E-Mail-Adresse der Partner für Aktenübergabecockpit</summary>
        email = 100,

        /// <summary>Abholort via Fibu3 Export an AfA übermittelt</summary>
        AfAOrt = 101,

        /// <summary>Zahlungsgrund für Abschreibung via Fibu3 Export an AfA übermittelt</summary>
        AfAKZ = 102,

        /// <summary>Bemerkung für NV-HB-Abgabe</summary>
        HABemerk = 103,

        /// <summary>Maske zur Prüfung der eigenen Kanzlei-Stammdaten (Erfolgsrechnung/Allgemein)</summary>
        ERPruef = 104,

        /// <summary>Allgemeine Masken aus eaFriU im Hauptkonfigurationsordner</summary>
        FriV = 105,

        /// <summary>Tabelle tvspeicher</summary>
        tvspeicher = 106,

        /// <summary>%_Maske_#701_1</summary>
        EAkte_UnterOrdner = 107,

        /// <summary>%_Maske_#512</summary>
        dezernat = 108,

        /// <summary>%_Maske_#513</summary>
        Verwzweck = 109,

        /// <summary>%_Maske_#514</summary>
        KatalogNr = 110,

        /// <summary>%_Maske_#515</summary>
        VorschussTxt = 111,

        /// <summary>%_Maske_#703_1 Häufungspunkt</summary>
        EAkte_UnterOrdnerNotar = 112,

        /// <summary>Maske_7819.msk (Bemerkung Telefonnotiz, zweckentfremdet)</summary>
        TeleNotiz = 113,

        /// <summary>Maske_9107.msk (Aufgaben nach der manuellen Änderung im Aktenstammdatenfeld)</summary>
        AktenAufgaben = 114,

        /// <summary>%_Maske_#510 Bemerkung Kostenstellenprüfung</summary>
        FibuIIBemER = 115,

        /// <summary>Aktenbezeichnung (5-stellige Kürzel) 781/781_1</summary>
        AktenBezeichnung = 116,

        /// <summary>Kennzeichen für Konzernanwaltschaft aus NAM_?/F</summary>
        AdressKennzeichen3 = 117,

        /// <summary>Anlage-User</summary>
        AnlName = 118,

        /// <summary>Maske_9957 2511100/EFaecher</summary>
        EFaecher = 119,

        /// <summary>Maske_9659.msk ga_zusatzinfos1 (2511100/Zusatzinformationen Adressverteiler-Anlage / Masken können auch im ra1.-Konfigurationsordner liegen)</summary>
        AdressZusatzInfos1 = 120,

        /// <summary>Maske_9657.msk ga_zusatzinfos2 2511500/Zusatzinformationen Adressverteiler-Anlage/Selektionsdialog_Anlage_Stellenobjekt</summary>
        AdressZusatzInfos2 = 121,

        /// <summary>Maske_9658.msk ga_zusatzinfos3 2511500/Zusatzinformationen Adressverteiler-Anlage/Bearbeitungsdialog_Stellenobjekt</summary>
        AdressZusatzInfos3 = 122,

        /// <summary>Maske_9659.msk ga_zusatzinfos4 2511100/Zusatzinformationen Adressverteiler-Anlage / Masken können auch im ra1.-Konfigurationsordner liegen</summary>
        AdressZusatzInfos4 = 123,

        /// <summary>Maske_9657.msk ga_zusatzinfos5 2511500/Zusatzinformationen Adressverteiler-Anlage/Selektionsdialog_Anlage_Stellenobjekt</summary>
        AdressZusatzInfos5 = 124,

        /// <summary>Maske_9658.msk ga_zusatzinfos6 2511500/Zusatzinformationen Adressverteiler-Anlage/Bearbeitungsdialog_Stellenobjekt</summary>
        AdressZusatzInfos6 = 125,

        /// <summary>Maske_9659.msk ga_zusatzinfos7 2511100/Zusatzinformationen Adressverteiler-Anlage / Masken können auch im ra1.-Konfigurationsordner liegen</summary>
        AdressZusatzInfos7 = 126,

        /// <summary>Maske_9657.msk ga_zusatzinfos8 2511500/Zusatzinformationen Adressverteiler-Anlage/Selektionsdialog_Anlage_Stellenobjekt</summary>
        AdressZusatzInfos8 = 127,

        /// <summary>Maske_9658.msk ga_zusatzinfos9 2511500/Zusatzinformationen Adressverteiler-Anlage/Bearbeitungsdialog_Stellenobjekt</summary>
        AdressZusatzInfos9 = 128,

        /// <summary>Maske_9659.msk ga_zusatzinfos10 2511100/Zusatzinformationen Adressverteiler-Anlage / Masken können auch im ra1.-Konfigurationsordner liegen</summary>
        AdressZusatzInfos10 = 129,

        /// <summary>2510200//Maske_10231.msk Maske_10264.msk Geschäftsort in NAM_G</summary>
        Geschaeftsort = 130,

        /// <summary>masknam/masken for fibu3-export</summary>
        gtzettel = 131,

        /// <summary>masknam/masken for fibu3-export</summary>
        gtbrief = 132,

        /// <summary>masknam/masken for fibu3-export</summary>
        atzettel = 133,

        /// <summary>masknam/masken for fibu3-export</summary>
        atbrief = 134,

        /// <summary>Maske ~0 Verteiler ZVA</summary>
        ZMaskeZVA = 135,

        /// <summary>Maske ZVA-Aufenthalt</summary>
        ZVAufenthalt = 136,

        /// <summary>Maske ZVA-Auskunft</summary>
        ZVAuskunft = 137,

        /// <summary>Maske ZVA-Haft</summary>
        ZVHaft = 138,

        /// <summary>Maske ZVA-Vermögen</summary>
        ZVVermoegen = 139,

        /// <summary>Maske 00 Info/Zahlen ZVA</summary>
        ZMaskeVA = 140,

        /// <summary>Maske 00 Info/Zahlen SoM</summary>
        ZMaskeSoM = 141,

        /// <summary>Wegfall von NAM_G/73220 - 73222 - AT</summary>
        TerminartAT = 142,

        /// <summary>Fallart im Zeitereignis - Strafrecht</summary>
        ZBuText_3 = 143,

        /// <summary>Einlegergebühr im Gebührentarif</summary>
        ZBuText_5 = 144,

        /// <summary>Erfolgs- und UWG-Abmahnung im Gebührentarif, Masken-Konfiguration zu importieren</summary>
        ZBuText_6 = 145,

        /// <summary>Maske /1 1. Außergerichtlich: 4. Empfänger</summary>
        MaskeG1 = 146,

        /// <summary>Safe-ID</summary>
        ZvaSafeID = 147,

        /// <summary>Fahrzeugfabrikat im Partner-Erweitert-Dialog, Tab ZVA</summary>
        Fahrzeugfabrikat = 148,

        /// <summary>Fahrzeugart im Partner-Erweitert-Dialog, Tab ZVA</summary>
        Fahrzeugart = 149,

        /// <summary>Katalog im Partner-Erweitert-Dialog, Tab ZVA</summary>
        ZV_Katalog = 150,

        /// <summary>Vertragsart im Partner-Erweitert-Dialog, Tab ZVA</summary>
        ZV_Vertragsart = 151,

        /// <summary>Dokumentenstatus beim Senden über eEAkte-Adapter</summary>
        EEAkteDocStatus = 152,

        /// <summary>Rechtsformtabelle ohne Filter</summary>
        AdrRechtSonstige = 153,

        /// <summary>Mehrere Aufgabenempfänger AZ-Änderung</summary>
        maskor = 157,

        /// <summary>Mehrere Aufgabenempfänger AZ-Änderung Meldung Gericht</summary>
        maskorMG = 158,

        /// <summary>NEBV (per E-Mail) gültige Kommunikationswege</summary>
        ZvaKommunikationswege = 159,

        /// <summary>Maske /5 2. Gerichtlich: 2. Durchgänge</summary>
        MaskeG2 = 160,

        /// <summary>Anschriftstyp</summary>
        Anschriftstyp = 1001,

        /// <summary>Dateiformat</summary>
        Dateiformat = 1002,

        /// <summary>Textinfo</summary>
        TextInfo = 1003,

        /// <summary>Sachgebiet</summary>
        Sachgebiet = 1004,

        /// <summary>Inhalt der Sendung</summary>
        Sendungsinhalt = 1005,

        /// <summary>Staaten</summary>
        Staaten = 1006,

        /// <summary>Geschlecht</summary>
        Geschlecht = 1007,

        /// <summary>Allgemeine Vertretungsregelung</summary>
        AllgemeineVertretungsregelung = 1008,

        /// <summary>Besondere Vertretungsregelung</summary>
        BesondereVertretungsregelung = 1009,

        /// <summary>Allgemeine Befreiung</summary>
        AllgemeineBefreiung = 1010,

        /// <summary>Besondere Befreiung</summary>
        BesondereBefreiung = 1011,

        /// <summary>Rollenbezeichnung</summary>
        Rollenbezeichnung = 1012,    // IPG_Rollenbezeichnung

        /// <summary>Mitteilungsart</summary>
        Mitteilungsart = 1013,

        /// <summary>Dokumentart für Registersuche</summary>
        DokumentartRegister = 1014,

        /// <summary>Gerichte aus WindowsApp in WINAPP_TABK</summary>
        GerichteWL = 1015,

        /// <summary>Sachliche Erweiterung Prokura</summary>
        SachlicheErweiterungProkura = 1016,

        /// <summary>Rechtsform (FaktIDs aus WinApp)</summary>
        Rechtsform = 1017,

        /// <summary>Währungen spezial</summary>
        WaehrungISO4217 = 1018,

        /// <summary>Dokumentart Basis</summary>
        DokumentartBasis = 1019,

        // Benutzerdefinierte Masken (ab 10001)

        MaskeK1 = 10067,

        /// <summary>
        /// Entries carry explicit values and gaps are left, so new entries need an unused number;
        /// casting a stored number back needs the same value here.
        /// </summary>
        ZHonorar = 10068,
    }
}

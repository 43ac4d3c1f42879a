' Holds four enums: Rechtvariable and RARechteII are Flags sets whose explicit members are single
' bits, combined with Or and tested with And, while Zusatzmodule and Konvertierungsstand are plain
' consecutive numbers. In both Flags sets the caller-named members appended at the end are
' consecutive values that add low bits to the highest explicit bit, so they are not single bits.
Namespace common.contracts
<Flags()>
Public Enum Rechtvariable
    ''' <summary>
    ''' None is 0, also the value of an unassigned Rechtvariable; And-ing any value with it yields
    ''' 0.
    ''' </summary>
    None
    ''' <summary>
    ''' Recht_LoCheck is bit 29 and Recht_HiCheck bit 30; bit 29 is also FLAG_PERSONAL_DESKTOP
    ''' below, so a bit test for either one matches the other.
    ''' </summary>
    Recht_LoCheck = &H20000000
    Recht_HiCheck = &H40000000
    FLAG_RATEXT = 1
    FLAG_RABKKB = 2
    FLAG_PLATZ = 4
    FLAG_POOL = 8
    FLAG_SETUP = 16
    FLAG_RANOTAR = 32
    FLAG_RAINFO = 64
    FLAG_RAGEB = 128
    FLAG_RAADR = 256
    FLAG_RAAREG = 512
    FLAG_RAAKBUCH = 1024
    FLAG_RAOPOS = 2048
    FLAG_RATERMIN = 4096
    FLAG_RAZV = 8192
    FLAG_RALOHN = 16384
    FLAG_USER_SET = 32768
    FLAG_URB2MDB = 65536
    FLAG_RAMAIL = 131072
    FLAG_RAFAX = 262144
    FLAG_RAGELD = 524288
    FLAG_UNTER = 1048576
    FLAG_BGRAFIK = 2097152
    ''' <summary>
    ''' Jumps from bit 21 to bit 23: 4194304, bit 22, belongs to no member of this enum.
    ''' </summary>
    FLAG_RAFIBU = 8388608
    FLAG_TRESOR = 16777216
    FLAG_AUTOMATISCHER_VOLLZUG = 33554432
    FLAG_GRUSSFORMEL = 67108864
    FLAG_JURISTISCHER_BROWSER = 134217728 ' Akten zum Download verfügbar machen
    FLAG_VW = 268435456 ' Verwaltungsmodul
    FLAG_PERSONAL_DESKTOP = 536870912 ' Personal-Desktop
    ' Named by callers in other parts.
    AlleAktenInVertrauensstellung = 1073741825
    ''' <summary>
    ''' Counts on from AlleAktenInVertrauensstellung = 1073741825, which is Recht_HiCheck Or
    ''' FLAG_RATEXT; bVerwalter is 1073741826, Recht_HiCheck Or FLAG_RABKKB, and each later name
    ''' adds one, up to WebAkte_Einstellungen = 1073741843.
    ''' </summary>
    bVerwalter
    eOPTRAEndbenutzer
    eOPTRAGrund
    FreigabeTVSchemenverwaltung
    KZ_BKKB
    KZ_PLATZ
    KZ_SETUP
    KZ_VW
    RACOP_RmtPostbenutzer
    rav_9R5
    RECHT_GRUNDEINSTELLUNGEN
    RECHT_SYSADMINISTRATION
    Schreiben_VW_oder_GBO
    Tresor
    VERWALTER
    VerwalterRecht
    VW_Schemaverwaltung
    WebAkte_Einstellungen
End Enum
<Flags()>
Public Enum RARechteII As Integer
    None = 0
    RECHT_KANZLEI_UEBERSICHT = 1
    ''' <summary>
    ''' Skips 2, so no explicit member is bit 1; the implicit names below do set it, e.g. Modul =
    ''' 4099 = 4096 + 2 + 1.
    ''' </summary>
    RECHT_ZH_I = 4
    RECHT_VERBRAUCHERINSOLVENZ = 8
    RECHT_WERKZEUGE = 16
    RECHT_E_AKTE = 32
    RECHT_KOSTENBLATT = 64
    RECHT_DISPODATEI = 128
    RECHT_RAEPOST = 256
    RECHT_RA_RC = 512
    RECHT_DIENSTPROGRAMME = 1024
    RECHT_DATENEXPORTE = 2048
    RECHT_SUPPORTMELDUNG_PROGRAMMSTOERUNG = 4096
    ' Named by callers in other parts.
    EPostfach
    ''' <summary>
    ''' Counts on from EPostfach = 4097, RECHT_SUPPORTMELDUNG_PROGRAMMSTOERUNG Or
    ''' RECHT_KANZLEI_UEBERSICHT: essential is 4098, RAEPost 4100 and RARecht_Textklassen_Aendern
    ''' 4106.
    ''' </summary>
    essential
    Modul
    RAEPost
    RARecht_Anwendung_M_Rechte_Aendern
    RARecht_Extern_Referenz_HinzufügenBearbeiten
    RARecht_Funktions_OBJK_starten
    RARecht_Matchcode_Erweitert
    RARecht_Shell_Layout_DLL
    RARecht_Textklassen_Aendern
End Enum
''' <summary>
''' No Flags attribute and consecutive values, so Or-combining members gives another member, e.g.
''' Zusatz_Kanzleitext Or Zusatz_Lohn = 3 = Zusatz_Termin; an unassigned variable reads as
''' Zusatz_Insolvenz.
''' </summary>
Public Enum Zusatzmodule As Integer
    Zusatz_Insolvenz = 0
    Zusatz_Kanzleitext
    Zusatz_Lohn
    Zusatz_Termin
    Zusatz_Zahlung
    Zusatz_Mahngericht
    Zusatz_ElectronicBanking
    Zusatz_Scanner
    Zusatz_Heimarbeit_Kanzlei
    Zusatz_Heimarbeit_Heim
    Zusatz_Fibu_Zwei                 ' = 10
    Zusatz_Notar
    Zusatz_Zv_Import
    'war frueher: Schnellakte
    Zusatz_Zeithonorar
    'war friher:   Hist. Schnellakte
    Zusatz_Kolli
    Zusatz_Import_Telefonkosten        ' = 15
    Zusatz_Telefon_assistent
    ''' <summary>
    ''' start_lizenz is 17, counting on from Zusatz_Import_Telefonkosten = 15; the caller-named
    ''' block runs from Adressverwaltung = 25 to Zwangsversteigerung = 49.
    ''' </summary>
    start_lizenz
    ZV_Nicht_lizenziert
    Zusatz_Notar_Zwei
    Zusatz_Notar_Zwei_Vollzug
    Fibu_I_Nicht_lizenziert
    AFA_Nicht_lizenziert
    Urlaubsplanung_Nicht_lizenziert
    Dispo_Nicht_lizenziert
    ' Named by callers in other parts.
    Adressverwaltung
    Billing
    BRZ
    Chfile
    Communication
    Controlling
    demand
    Dokumente
    Eigentumergemein
    EUR
    Handel
    Hauptbuch
    Immobilien
    Internet
    Mahnverfahren
    RAçDATA
    Reisekosten
    Scaniface
    Schriftgutverwaltung
    Shuttle
    Urkundenrolle
    Winview
    Wohnungsverwaltung
    Zeiterfassung
    Zwangsversteigerung
End Enum
''' <summary>
''' Values run 0 to 22, with no member at 7 or 13; the caller-named block continues implicitly from
''' 23 to 110, so an ordering comparison places all of those after RM_HTML5_CALENDAR.
''' </summary>
Public Enum Konvertierungsstand As Integer

    MischbetriebAbgeschaltet = 0
    BeteiligteKonvertiert = 1
    Fibu_Auf_Euro_Umgestellt = 2
    Fibu_Von_Euro_Auf_DM_Zurueckgeschaltet = 3
    Neuer_WDM = 4
    NEUE_BETEILIGTENVERWALTUNG = 5
    SELVOLIO_NET = 6
    NEUE_BENUTZERVERWALTUNG = 8
    E_AKTE_SQL_SERVER = 9
    LOHN_GEHALT_SQL_SERVER = 10
    TERMINVERWALTUNG_SQL_SERVER = 11
    ADRREL_AUF_SQL_SERVER = 12
    ADRESSEN_AUF_SQL_SERVER = 14
    VOLUMENLIZENZ = 15
    AKTEN_AUF_SQL_SERVER = 16
    Fibu_AUF_SQL_SERVER = 17
    ERWEITERTE_ZV_DATENSTRUKTUR = 18
    MS_OUTLOOK_KALENDER = 19
    RMX_Mode = 20
    SELVOLIO_8_KALENDER = 21
    RM_HTML5_CALENDAR = 22
    ' Named by callers in other parts.
    _4_1_16_VereinheitlichungAkteUkto
    ''' <summary>
    ''' ac_nv is 24, one after _4_1_16_VereinheitlichungAkteUkto = 23.
    ''' </summary>
    ac_nv
    ac_sAk
    ADR_GM_Passworte
    ADR_SQL
    ADR_STM_CHANGE20100327JUE
    Adressen
    Adressen3Postanschriften
    Adressen_Auf_SQL
    ADRESSEN_MSSQL_Umstellung
    AdressenAufSQL
    AdrRel
    Advoware8All
    AkteAuf6Stellen
    AKTEN_2021
    Akten_Auf_SQL
    AktenAufSql
    AktenDatenAufSqlServer
    Aktentypen
    Aktnr_2010
    BEREICH_BTKANZLEIEN
    BeteiligtenAufneuebeteiligtenverwaltungumgestellt
    BeteiligtenstrukturGeaendert
    Beteiligungsmodell
    braextract
    Bundesbankenliste
    Dat307
    DMS_ext
    Einheitswert2020
    FC_SELVOLIO_100
    Finanzbuchhaltung_auf_SQL_Server_
    Generic
    GxAkte
    Haendler20220101
    Indexfiles
    Insert_dataadapters
    iSQL
    iWDMklassen
    K_7_25_00
    K_SQL
    Katalog_der_Mitgliedsnummern_Gliederung_der_Kanzlei_der_DomRae_Paramter_der_Waechteranzeige_03_11_98
    klSBinBetreffzeile3
    klSozietaetAdr
    Konv_SQL
    konvAdresssenvertrag
    konvertierungsstand1
    KS_7_0_22_22
    ktsSQL_EAKTE
    LInPlaceSql
    Login_und_Passwort_aktiv_
    LädtCspoolLex
    mdb_300
    MSSQL
    NACH_SQL_VERSETZT
    Neue_Beteiligtenstammdatei
    NeueVerwaltungVonGläubigerSchuldnerUnterFoko
    NeueVolltextsuche
    NL
    NR16
    OPinSQL
    Pfade_verlassen_und_SQL_verwenden
    PoolPfadKorrektur
    rak107
    rakonvEbV130ProziSp
    Ralf
    raqlstorage
    rmAnwaltsaktenMitSQL
    RuntimeV8
    sql
    SQL_Aktennummer
    SQLAkten
    SQLDAO
    SQLDB
    Stamm_30400
    Stand_17
    Ste_DMS_Konvertierung6425
    SteuerdateienNeu
    TAPI3ProzedurenEntfernt
    TblSQLAdressen
    TVMNET
    v6_7_1
    v7_1_0
    Version05LauffähigSQL
    VERSION_14_0
    Welche710Version
    WvFelderErweitert
    ZV9_Vorkehrungen_2018_10_30
    raStandOrdnerstruktur
End Enum
End Namespace

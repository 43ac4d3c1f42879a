' Numbers the masks with explicit values, mostly 0 to 160 in steps of one, plus a block 1001 to
' 1019 and a few five-digit entries. Source order and value order differ in places, so a value has
' to be looked up by name, not by position. Caller-named members at the end continue implicitly
' after _XPBriefAnrede = 10069 up to 10144, overlapping none of the explicit values.
Namespace common.contracts
Public Enum XPMasken As Integer


    ''' <summary>
    ''' MaskeNULL, 0, is the value an unassigned XPMasken variable holds.
    ''' </summary>
    MaskeNULL = 0
    MaskeTest = 1
    MBuText = 2
    ZBuText = 3
    MaskeC1 = 4
    MaskeC2 = 5
    ZMaske0 = 6       'Zusatztextmaske für die Bürokommunikation
    MaskeS0 = 7
    OPKennZ = 8
    ZMaske4 = 9
    ZMaske1 = 10
    ZMaske55 = 11
    ZMaske3 = 12
    SchlagW = 13
    ZMaske = 14       'Maske zur Eingabe von Einleitungszusatztexten
    ZMaske7 = 15      'Maske zur Eingabe von Erledigungszusatztexten
    ZMaske6 = 16      'Maske zur Eingabe von Brief/Telefon-Datenbankzusatztexten
    Rubrik = 17
    ZMaske8 = 18      'Maske zur Eingabe von Abschriftlichen Zusatztexten
    ZMaske5 = 19
    ZMaske2 = 20
    TextL = 21

    MaskeGS = 22
    MaskeGE = 23
    MaskeG0 = 24
    Gerichte = 25
    Orte = 26

    TArt = 27
    VBGrund = 28 'V&B-Grund in der Kommunikationsgrundmaske

    TermTxt = 29 'Termin-Text
    AlarmTxt = 30
    MaskeM0 = 31

    ' Haftpflichtfelder
    HFTitel = 32

    ZVZusatz = 33
    ZVTPfand = 34
    'Überarbeitung der Adreßmaske

    AdrRecht = 35
    AdrLkz = 36
    AdrAdel = 37
    AdrAkad = 38
    AdrStaat = 39
    AdrBeruf = 40

    ''' <summary>
    ''' Stands among 35 to 46 but takes 1003, the slot between Dateiformat = 1002 and Sachgebiet =
    ''' 1004 in the block further down; 41 is given to no member.
    ''' </summary>
    TextInfo = 1003
    'Aktenstand
    AktStand = 42
    'Ausgangsort der Akte
    AktOrt = 43
    'Kennzeichen Adresse
    AdrKenn = 44
    AdrKenn2 = 45
    'Aktenbezeichnung
    Aktlang = 46
    AAbschr = 47

    StdAntw = 48
    SMSListe = 49
    SMSListen = 50

    '### Starter und Premium User laden seperatetr
    Userdefiniert = 51

    KorM = 52
    KorG = 53
    KorI = 54
    KorW = 55
    KorMU = 56
    KorGU = 57
    KorBN = 58
    KorWN = 59

    'Aktenbezeichnung LKZ

    AktKZ = 60

    Verfuegung = 61
    TextWV = 62
    VerfVF = 63
    VerfFR = 64
    VerfWV = 65

    ZMaskeTx = 66 ' TextZusätze angepasst
    ''' <summary>
    ''' MaskeK1 and ZHonorar take 10067 and 10068 rather than 67 and 68; 68 goes to FGrund further
    ''' down and 67 to no member.
    ''' </summary>
    MaskeK1 = 10067
    ZHonorar = 10068

    Anliegen = 69

    Betreff = 70
    Auswahl_fuer_Betreff = 71

    Aktion = 72
    Mail = 73

    Maske_Links = 74

    'Start für Rechnung im E-Mail-Bereich
    ERech = 75

    PABemerk = 76
    Orte2 = 77
    FahrtKst = 78
    ZHBemerk = 79
    FotoKop = 80

    'neue Pauschal-Masken
    Masken3 = 81
    Masken5 = 82

    ' Fahrten- und Zeiterfassung
    Zeitraum = 83

    ''' <summary>
    ''' Placed after Zeitraum = 83 in the source, yet valued 68, the slot ZHonorar does not take.
    ''' </summary>
    FGrund = 68

    Pauschalhonorar = 84 'PauschalHonorar
    Fahrtgrund = 85

    ' EMail-Formular-Maske

    e_begl = 86
    gb_anrede = 87
    e_Notiz = 88

    'Aktenkennzeichen 5-stellig
    AktKZ5stellig = 89
    eaBemerk = 90
    ''' <summary>
    ''' Jumps from eaBemerk = 90 to 100, so 91 to 99 name no mask.
    ''' </summary>
    email = 100
    AfAOrt = 101
    AfAKZ = 102
    HABemerk = 103
    ERPruef = 104
    FriV = 105
    tvspeicher = 106
    EAkte_UnterOrdner = 107
    dezernat = 108
    Verwzweck = 109
    KatalogNr = 110
    VorschussTxt = 111

    ' Notar-Maske für Unterordneranlage
    EAkte_UnterOrdnerNotar = 112

    TeleNotiz = 113

    AktenAufgaben = 114

    FibuIIBemER = 115
    AktenBezeichnung = 116

    'erweiterte AdressMaske
    AdressKennzeichen3 = 117         'nicht aufgelöste Anfrage

    AnlName = 118 ' Anlage-Control

    EFaecher = 119
    'Adressenobjekt
    AdressZusatzInfos1 = 120
    AdressZusatzInfos2 = 121
    AdressZusatzInfos3 = 122
    AdressZusatzInfos4 = 123
    AdressZusatzInfos5 = 124
    AdressZusatzInfos6 = 125
    AdressZusatzInfos7 = 126
    AdressZusatzInfos8 = 127
    AdressZusatzInfos9 = 128
    AdressZusatzInfos10 = 129

    Geschaeftsort = 130
    gtzettel = 131
    gtbrief = 132
    atzettel = 133
    atbrief = 134
    ZMaskeZVA = 135
    ZVAufenthalt = 136
    ZVAuskunft = 137
    ZVHaft = 138
    ZVVermoegen = 139
    ZMaskeVA = 140
    ZMaskeSoM = 141
    TerminartAT = 142
    ZBuText_3 = 143
    ZBuText_5 = 144
    ZBuText_6 = 145
    MaskeG1 = 146

    ' ZvaSafeID
    ZvaSafeID = 147
    Fahrzeugfabrikat = 148
    Fahrzeugart = 149

    ZV_Katalog = 150
    ZV_Vertragsart = 151
    EEAkteDocStatus = 152
    AdrRechtSonstige = 153

    ''' <summary>
    ''' Values 154 to 156 are skipped before maskor = 157.
    ''' </summary>
    maskor = 157
    maskorMG = 158

    'ZvaKommunikationswege
    ZvaKommunikationswege = 159
    MaskeG2 = 160

'########    konverter.Formulare.FormderungType.Anschriftstyp
    Anschriftstyp = 1001
    ''' <summary>
    ''' Part of the 1001 to 1019 block opened by Anschriftstyp = 1001 above; its one slot not filled
    ''' here, 1003, is taken by TextInfo.
    ''' </summary>
    Dateiformat = 1002
    Sachgebiet = 1004
    Sendungsinhalt = 1005
    Staaten = 1006
    Geschlecht = 1007
    AllgemeineVertretungsregelung = 1008
    BesondereVertretungsregelung = 1009
    AllgemeineBefreiung = 1010
    BesondereBefreiung = 1011
    Rollenbezeichnung = 1012
    Mitteilungsart = 1013
    DokumentartRegister = 1014

    ' Sachgebiet schon vorhanden
    'Sachlicher Zuständigkeitsbereich
    GerichteWL = 1015
    ''' <summary>
    ''' The block goes on from GerichteWL = 1015 just above and ends at DokumentartBasis = 1019.
    ''' </summary>
    SachlicheErweiterungProkura = 1016
    Rechtsform = 1017
    WaehrungISO4217 = 1018
    DokumentartBasis = 1019
    ' Named by callers in other parts.
    _XPBriefAnrede = 10069
    ''' <summary>
    ''' ADRESSFEIN_NOTAR is 10070, one past _XPBriefAnrede = 10069, and each following name adds
    ''' one; eFalse, for instance, is 10092, not 0.
    ''' </summary>
    ADRESSFEIN_NOTAR
    ADRESSFEIN_RA
    aEINSTAKTEN
    aEINSTBEHOERDE
    aEINSTBRIEFPARTNER
    aEINSTGEGNER
    aEINSTGVERTRETER
    aEINSTNAKTEN
    aEINSTNOTAR
    aEINSTRSA
    aktuell
    BEHOERDEN_GERICHTE
    Bemerkung
    Bemerkung70
    Benutzerdefiniert
    BuildUserdefComfo
    COM_MASK_USER_DEF
    DMS_Rubriken
    Dokument_Rubrik
    DOKUMENT_STATUS
    DS__Undefiniert
    DS_Userdefined_Maske
    eFalse
    EGVP_FND_Adressdaten_Gegenseite
    EGVP_FND_Adressdaten_Gericht
    EGVP_FND_Adressdaten_Zeugen
    eMaskIcons
    FreieMaske
    GEGNERVERTRETER_RA
    Grussformel
    IZ_XPC_GENERELL
    Kalenderkorrekturen
    kmFinanzamt
    Kurzbrief
    KURZBRIEF_ADRESSMODUS
    KURZBRIEFBK_ANREDE
    LAND
    ljAdr1Maske_Gericht_1110
    ljAdr1Maske_Sachverstaendiger_1122
    ljAdr1Maske_Zwangsverwalter_1119
    maddy
    maddy2
    maddyStePoS
    maddyStgKy
    MASCARA_TEXT_KEY_TAB
    MaskeBeginschreiben
    maskTextWV
    Memo
    mskKurztexte
    mskTextex
    Nichts
    ''' <summary>
    ''' None is 10121, one above Nichts = 10120; neither equals MaskeNULL = 0.
    ''' </summary>
    None
    NormalerText
    NurGrussformeln
    ohne
    outLDTbaustein
    Personen
    PlatzhaltervorbelegungAnlagename
    RECHTSSCHUTZVERSICHERUNG
    RubrikMaske
    Rueckspracheart
    s002_Grußformel
    s010_Schlagwort
    s011_SaveBemerk
    s012_SaveRubrik
    s014_KBrief
    SACHGEBIETE_NotarAkte
    SACHGEBIETE_RA_GEG
    SACHGEBIETE_RA_MAND
    Schlagwort
    StrM
    Unknown
    VarEnzyklo
    XPAL_AKTEN_ORTE
    ''' <summary>
    ''' Last implicit member, 10144; XPAL_AKTEN_ORTE just above is 10143, distinct from AktOrt = 43.
    ''' </summary>
    XPAL_AKTENKENNZEICHEN
End Enum
End Namespace

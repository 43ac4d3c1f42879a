' Explicit members take fixed values from RAAlle = 0 to 35, with no member at 7, 8 or 14 and 35
' given twice. The caller-named members after them continue implicitly from
' AKTENBETEILIGTER_BEVOLLMAECHTIGTER = 36 to ZweitAkte = 282. Names of similar wording in the two
' groups never share a value, so a conversion between them needs an explicit mapping.
Namespace stm
''' <summary>
''' RAAlle, 0, is also what an unassigned RABeteiligtenArt variable holds.
''' </summary>
Public Enum RABeteiligtenArt
    'siehe Tabelle: BETEILIGTENART

RAAlle = 0                                       'temp
''' <summary>
''' RAMandant to RAInstanz count 1 to 6; the next explicit value, RAGegnerBevollmächtigter = 9,
''' leaves 7 and 8 without a member.
''' </summary>
RAMandant = 1
RAGegner = 2
RARechtsschutz = 3
RAKorrespondenz = 4
RAWeitereBeteiligte = 5
RAInstanz = 6
RAGegnerBevollmächtigter = 9

''' <summary>
''' The trailing notes restart at 1 in each group while the values keep rising: RAMandantPrivat is
''' 10 with the note 1, RASchiedsgericht 19 with the note 10, and RASchuldner 22 with the note 1.
''' </summary>
RAMandantPrivat = 10                      'A1   |  1
RAMandantHaftpflicht = 11              'A2   |  2
RAGegnerRechtsschutz = 12          'A3   |  3
RAGegnerHaftplicht = 13              'A4   |  4
''' <summary>
''' The values jump from 13 to 15 here while the notes go from A4 to A5; further down the notes jump
''' from A7 to A9 while the values go on from 17 to 18.
''' </summary>
RAGericht_2_Instanz = 15             'A5   |  5
RAGericht_3_Instanz = 16             'A6   |  6
RAGericht_4_Instanz = 17             'A7   |  7
RASchlichtungsstelle = 18             'A9   |  9
RASchiedsgericht = 19                   'A10 | 10
RAUrkundsbeteiligter = 20             'A11 | 11
RABeteiligtenvertreter = 21           'A12 | 12

RASchuldner = 22                        'B1   |   1
RASchuldnervertreter = 23           'B2   |   2
RAGläubiger = 24                        'B3   |   3
RAGläubigervertreter = 25           'B4   |   4
RATreuhänder_VereinfachtesInsolvenzverfahren = 26 'B5 | 5
RATreuhänderVertretter_VereinfachtesInsolvenzverfahren = 27 'B6|  6
RATreuhänder_Restschuld = 28             'B7 |  7
RATreuhändervertreter_Restschuld = 29 'B8 |  8
RAInsolvenzgericht = 30               'B9 |  9
RABeschwerdegericht = 31             'B10 | 10

RAKorrespondenzanwalt = 32        '11
RASonstigerUnterbeteiligter = 33       '12
RASonstigerUnterbeteiligterGegner = 34           '13
RMSonstigerUnterbeteiligterWeitererBeteiligter = 35   ' 14   CBTR
''' <summary>
''' Shares 35 with the line above, so the two names compare equal, and ToString or Enum.GetName for
''' 35 may return either one.
''' </summary>
RMSonstigerUnterbeteiligterWeitere = 35               ' 30    CBTU
    ' Named by callers in other parts.
    AKTENBETEILIGTER_BEVOLLMAECHTIGTER
    ''' <summary>
    ''' The implicit block begins at 36 with AKTENBETEILIGTER_BEVOLLMAECHTIGTER; this member is 37,
    ''' and each line below adds one.
    ''' </summary>
    AKTENBETEILIGTER_BEVOLLMAECHTIGTER_GEGNERSEITIG
    AKTENBETEILIGTER_DRITTEINSTANZ
    AKTENBETEILIGTER_GEGNER
    AKTENBETEILIGTER_GEGNERISCHE_PARTEIEN
    AKTENBETEILIGTER_GLAEUBIGER
    AKTENBETEILIGTER_HAFTPFLICHTGEGNER
    AKTENBETEILIGTER_HAFTPFLICHTVERSICHERUNGSNEHMER
    AKTENBETEILIGTER_INSTANZ
    ''' <summary>
    ''' AKTENBETEILIGTER_MANDANT is 45, Mandant further down 168 and RAMandant 1: three distinct
    ''' values, so equality never holds between them.
    ''' </summary>
    AKTENBETEILIGTER_MANDANT
    AKTENBETEILIGTER_RECHTSSCHUTZGEGNER
    AKTENBETEILIGTER_RECHTSSCHUTZVERSICHERUNGSNEHMER
    AKTENBETEILIGTER_SCHULDNER
    AKTENBETEILIGTER_VERTRETER_MANDANT
    AKTENBETEILIGTER_VERTRETERGLAEUBIGER
    AKTENBETEILIGTER_VERTRETERSCHULDNER
    AKTENBETEILIGTER_VERTRETERVERSICHERUNGSNEHMER
    AKTENBETEILIGTER_VIERTEINSTANZ
    AKTENBETEILIGTER_WEITERE
    AKTENBETEILIGTER_WEITERE_IN_BETEILIGT
    AKTENBETEILIGTER_ZWEITEINSTANZ
    All
    allAktenbeteiligten
    Alle
    Allgemein
    Amtsgericht
    Ansprechpartner
    Anspruchsgegener
    Anspruchsgegner
    Anspruchsgegner_Unterbeteiligung
    Anspruchsteller
    Anwalt
    Anwalt_kündigender
    Arbeitsrichter
    Auftraggeber
    Auftraggeber2
    Auftraggeber_Beteiliger_Schuldner
    Auftragnehmer
    Behoerde
    BehoerdeGericht
    Beklagter
    Beschwerdegericht
    Beteiligte1
    Beteiligte1_Anwalt
    Beteiligte_RAW
    Beteiligte_weitere
    Beteiligtenvertreter
    Beteiligter
    Beteiligter2
    Bevollmaechtigter
    bGläubiger1
    Bürge
    Drittakte
    DRITTBETEILIGTER
    eBeteiligter
    eBevollmächtigter
    eGegner
    eGegner_Vertreter
    eInstanz_Behoerde
    eKorranwalt
    eMandant
    Empfaenger
    EndSchuldner
    Entgegengesetzter
    eRechtschutz
    eSonstigerUnterbeteiligterWeitererBeteiligter
    eSonstUnterbet_Gegner
    eSonstUnterbet_Mandant
    eVermieter
    eVertreter
    eWeiterBeteiligt
    eWeitereBeteiligte
    Finanzamt
    fremdenameAdresse
    ''' <summary>
    ''' Gegner is 110, while RAGegner is 2 and AKTENBETEILIGTER_GEGNER 39.
    ''' </summary>
    Gegner
    Gegner2
    Gegner_2
    Gegner_Anwalt
    Gegner_Anwalt_32
    Gegner_bevollmächtigter_9
    Gegner_Glaeubiger
    GegnerAuftraggeber
    GegnerBev
    Gegnerbevollmächtigter
    GegnerHaftPlichtVersicherung
    Gegnerischer_Beteiligtenvertreter
    gegnerischerBevollmächtigter
    GegnerRA
    GegnerRechtsschutzVers
    GegnerVertreter
    GegnerVM
    GegnerVRS
    GELDADRESSE
    Gericht
    Gericht2
    Gericht3
    Gericht4
    Gericht_6
    Gericht_der_1_Instanz_15
    Gericht_der_2_Instanz_16
    Gericht_der_3_Instanz_17
    Gerichtsvollzieher
    GesetzlicherVertreter
    ''' <summary>
    ''' Glaeubiger (139) and Gläubiger (140) are separate members; RAGläubiger is 24.
    ''' </summary>
    Glaeubiger
    Gläubiger
    Haftpflichtversicherung
    IGericht
    Insolvenzgericht
    Insolvenzglaubiger
    Instanz
    Instanz2
    Instanz3
    Instanz4
    InstanzAndereGerichte
    Justizbehoerde
    ''' <summary>
    ''' keine is 151, NoneBetArt 180, Unbekannt 267 and Unknown 268; none of them equals RAAlle = 0.
    ''' </summary>
    keine
    Klaeger
    Klageerweiterung
    Korrespondenz
    Korrespondenzadres_4
    KorrespondenzAnwalt
    Korrespondenzanwälte
    Korrespondenzbeteiligter
    KorrespondenzBev
    KuendigenderArbeitnehmer
    Kuendigungsgegner
    Landgericht
    ljBetGericht
    ljBetSachverstaendiger
    ljBetZwangsverwalter
    lng_Gegner
    lng_Mandant
    Mandant
    Mandant_1
    Mandanten
    MandantenHaftplichtVerischerung
    MandantenPrivat
    Mandantenvertreter
    MandantPrivat
    MandantVM
    MandantVRS
    Nebenintervenient
    Nebenintervenient_Beklagter
    Nebenintervenient_Klaeger
    NoneBetArt
    Notar
    Oberlandesgericht
    RA_EIGENE_PARTEI
    RA_GEGNER
    RA_KORRESPONDENZ
    RA_StB_WP
    RAABET_Gegner
    RAABET_Mandant
    rabaGegner
    rabaMandant
    raBEANWALT_2
    raBEANWALT_3
    raBEBEHOERDE
    raBEBENEFICIARY
    raBEBESCHLGEBER
    raBEBRIEFPARTNER
    raBEBSTELLER
    raBEGEGNER
    raBEGEGNERVERTRETER
    raBEGERICHT
    raBEMANDANT
    raBEPARTEIUNBEKANNT
    raBERSA
    raBESTAATSANWALT
    raBeteiligteGegner
    raBeteiligtenartMandant
    raBeteiligtePartner
    raBeteiligterGegenanwaltKurz
    raBeteiligterGegner
    raBeteiligterGSBAnwalt
    raBeteiligterMandant
    raBeteiligterMandantKurz
    raBeteiligterSachbearbeiter
    raBeteiligterUnterbevollmaechtigterAnwalt
    raBeteiligteSonstige
    raBEUNTERGEGNER
    raBEVERSICHERUNG
    RABTNT_glaeubiger
    RAGlaeubigerausschuss
    RAInsGläubiger
    RAInsSchuldner
    RARechtsschutzversicherungMandant
    raSachbearbeiter
    RAStreithelfer
    RAVerwalter
    RAzBr
    rbaAUFTRAGgeber
    rbaGegner
    rbaRECHTSSCHUTZversicherung
    rbaRVGegner
    RechtsanwaltGegner
    RechtsanwaltMandant
    RechtsanwaltMandantKarteikarte3
    RechtschutzversicherungMandant
    Rechtsschutz
    Rechtsschutz_3
    RECHTSSCHUTZS
    RechtsschutzversichererBGverband
    RechtsschutzVersicherung
    ReportAdresse
    Richter
    RS
    RsVersicherung
    Sachbearbeiter1
    Sachbearbeiter2
    Sachbearbeiter_Gericht
    Sachverstaendiger
    Sachverständiger
    Schiedsrichter
    ''' <summary>
    ''' Schuldner is 250; the explicit RASchuldner is 22.
    ''' </summary>
    Schuldner
    Sonstige
    SonstigerGegner
    SonstigerMandant
    SonstigerNichtKorrespondenzmäßiger
    SonstigeRs
    Staatsanwaltschaft
    Streitgenosse_Beklagter
    Streitgenosse_Klaeger
    taFinanzamt
    taGegner
    taGegnerbevollm
    taMandant
    taRechtsanwaltGeg
    taRechtsanwaltMan
    taRechtsschutz
    taWeitereBetSonstige
    Unbekannt
    Unknown
    UnterbeteiligterGegner
    UnterbeteiligterMandant
    Verbindung
    Versicherung
    VersicherungsNummer
    VERTRETER
    Vollstreckungsgericht
    Weitere_Akte
    WeitereBeteiligte
    weitereBeteiligteName
    Weiterer
    WeitererBeteiligter
    Zeuge
    ''' <summary>
    ''' ZweitAkte, 282, is the highest value; a name appended after it would take 283.
    ''' </summary>
    ZweitAkte
End Enum
End Namespace

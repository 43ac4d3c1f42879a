' Defines the coded values the claim logic stores and compares: interest kinds, payment
' distributions, interest starts, claim kinds, export flags, form numbers and the dunning
' catalogue, plus DateRange for spans of days. Many enums give one number several names, so the
' number is what counts, not the name. Renumbering a member changes the meaning of stored data.
' DateRange behaves like a value: two ranges with the same start and end are equal and hash alike.
' GetRanges cuts a set of start days into adjacent ranges that do not overlap.
Namespace Core
    ''' <summary>
    ''' Interest kind (Zinskennung) of a claim or cost item. Letters in the files: D Diskont
    ''' (Basiszins), K Korrent, M monthly (Misch), T daily; a booking without a letter is read as
    ''' Unverzinslich, which bears interest at a positive rate (UnverzinslichePeriode).
    ''' Names that mean the same kind share its value.
    ''' </summary>
    Public Enum Zinsart
        ''' <summary>
        ''' Unverzinslich and its aliases are 0, so a Zinsart that was never set reads as this kind.
        ''' </summary>
        Unverzinslich = 0
        Unverzinst = 0
        Zinsfrei = 0
        Z0 = 0
        UnverzinslichePeriode = 0
        Keine = 0
        Verzinst = 1
        FestzinssatzPa = 1
        FestzinsPA1 = 1
        UsZJ = 1
        Diskont = 2
        Basiszins = 2
        Sonderzins = 2
        BaZn = 2
        DiskontZinsen = 2
        InterpolierterBasissatzPlus5 = 2
        Korrent = 3
        Korrentzins = 3
        Zinssatzkorrent = 3
        KorrentZinsen = 3
        InterpoliererBasissatz = 3
        Misch = 4
        DauerauftragZinsen = 4
        FestzinsPm = 4
        FestzinsPM12 = 4
        Monatszins = 4
        UsERGV = 4
        TZS = 5
        Tageszins = 5
        PromilleTagesszins = 5
        TaeglicheZinsen = 5
        ZinssatzZPO = 5
        Inkassozinsen = 7
        Verzugsschaden = 8
        Netto = 10
        Brutto = 11
        ZZB = 12
        P360 = 13
        ActACt = 14
        Normalform = 15
        Monatsform = 16
        p_Tagesform = 17
        fest_nur_ungerade_Monate = 19
        InterpolierterBasissatzInProzent = 20
        HingeUes = 24
        ZinssatzNT = 25
        Verzugszins = 26
        SchriftsatzRA = 27
        SchriftsatzMedia = 28
        Satzzins = 29
        ProMyriade = 30
        ProMille = 31
        Pauschal = 32
        Kostenzins = 33
        Jahreszins = 34
        ''' <summary>
        ''' Unknown, NichtDefiniert, Undefiniert and Stufenzins share -1, the only negative value.
        ''' An unset Zinsart is 0, not -1, so it cannot be told from Unverzinslich by this enum
        ''' alone.
        ''' </summary>
        Unknown = -1
        NichtDefiniert = -1
        Undefiniert = -1
        Stufenzins = -1
    End Enum

    ''' <summary>
    ''' Distribution of a payment. 0 to 9 are the keys of the payment kinds 50 to 59 in the files
    ''' (50 + key): 0 nach BGB (§ 367), 1 Kostenzinsen, 2 unverzinsliche Kosten, 3 verzinsliche
    ''' Kosten, 4 Hauptforderungszinsen, 5 Hauptforderungen, 6 Zinsen und Hauptforderungen,
    ''' 9 Erlass. Kinds that are no payment get Keine. The standard order (interest, then the
    ''' main claim, then costs) is 0.
    ''' </summary>
    Public Enum Zahlungsverteilung
        ''' <summary>
        ''' 0 is also the default of a new variable, so an unset distribution means the standard
        ''' order.
        ''' </summary>
        NACHBGB = 0
        Keine = 0
        Automatik = 0
        Standard = 0
        PrioHfZinsKv = 0
        kuerzerste = 1
        zvUnverzinslich = 2
        UnverzinslicheKosten = 2
        verrechnungweg = 2
        zvAutomatisch = 3
        VerzinslicheKosten = 3
        zvFolgeForderung = 3
        GebuchteZinsforderungen = 4
        AngegebeneHauptforderung = 5
        EinzelneHauptforderung = 5
        Hauptforderung = 5
        GanzeHauptforderung = 7
        PrioHfHfZinsKv = 8
        AufEvGebühr = 9
        PrioHfKvZinsHf = 10
        LaufendeZinsenGleichmass = 11
        teilzahlung = 12
        Monatsvorrang = 13
        KeinerBuchung = 14
        VVPauschalvertretung = 15
        PerSatzmodell = 16
        Guthaben = 17
        NichtAbrittfähigGuthaben = 18
        NichtAbrittfähigBelastung = 19
        ZahlungsverrechnungAmAblaufEigenkonten = 20
    End Enum

    ''' <summary>
    ''' Start of interest. 0 to 3 are the keys of the old ZinsbeginnEnum.
    ''' </summary>
    Public Enum Zinsbeginn
        ''' <summary>
        ''' 0 means no interest start, and it is also the value of an unset field.
        ''' </summary>
        Keiner = 0
        zinsfrei = 0
        Nicht = 0
        AbDatum = 1
        Tag_Datum = 1
        Datum = 1
        VomZinsdatum = 1
        AbZustellung = 2
        ab_Zustellung = 2
        Zustellung = 2
        AbZustellungMB = 2
        AbMbAntrag = 3
        ab_MB_Antrag = 3
        AbAntragMB = 3
        Folgetag = 4
        Folgetag_Datum = 4
        Letztes_Sollbuchungsdatum = 5
        AbDatumLetzterSollzinsberechnungszeitraum = 5
        SalvatorischeKlausel = 6
        VomZahlungsdatumUndSollZinsberechnungBegonnenWerden = 7
        AbAbgabedatumDesZinssatzesAmZahlungsdatum = 8
        ZeitraumBenutzerdefiniertBeginn = 9
        ZeitraumBenutzerdefiniertVoll = 10
        ZinsenbeginnBesonderesDatum = 11
        AbMnBeginn = 12
        Buchungsdatum = 13
    End Enum

    Public Enum Forderungsart
        Hauptforderungen = 0
        Hauptforderung = 0
        Hauptsache = 0
        Hauptforderungszinsen = 1
        Zinsen = 1
        Kostenzinsen = 2
        Kostensumme = 3
        Kosten = 3
        Verzinslich = 4
        VerzinslicheKosten = 4
        Unverzinslich = 5
        UnverzinslicheKosten = 5
        Vollstreckbarkeitserklaerung = 6
    End Enum

    Public Enum AktennummernFormat
        Keine
        IST
        FuhuZvNummernFormat
    End Enum

    ''' <summary>
    ''' Extra fields of the balance export (combined as flags).
    ''' </summary>
    <Flags()>
    Public Enum Exportzusatzfelder
        ''' <summary>
        ''' Each flag is a power of two, so several fields combine with Or: Sachstand Or
        ''' BetreffGegner is 17. The alias names equal their partner and add no bit, and Keine (0)
        ''' means no extra field.
        ''' </summary>
        Keine = 0
        Sachstand = 1
        Aktenlangbezeichnung = 2
        Kontozusatzbezeichnung = 4
        FokoKontozusatzbezeichung = Kontozusatzbezeichnung
        BetreffMandant = 8
        Mandantenbetreff = BetreffMandant
        BetreffGegner = 16
        Gegnerbetreff = BetreffGegner
    End Enum

    Public Enum Gebuehrenkuerzung
        Keine
        Anrechnung
    End Enum

    ''' <summary>
    ''' The ZV functions (forms) by their numbers.
    ''' </summary>
    Public Enum ZvFunktion
        ''' <summary>
        ''' No member has an explicit value, so Unbekannt is 0 and the rest count up in the listed
        ''' order (Z10 is 1, Z24 is 22). Inserting a member shifts every later number.
        ''' </summary>
        Unbekannt
        Z10
        Z11
        Z12
        Z13
        Z14
        Z15
        Z16
        Z17
        Z17W
        Z18
        Z20
        Z21
        Z21P
        Z23
        Z28
        Z28P
        Z228
        Z229
        Z230
        Z63
        Z65
        Z24
    End Enum

    Public Enum RubrumEintraege
        SchuldnerErsteAdresszeile
        SchuldnerGeburtsdatum
        SchuldnerGeburtsnameOrt
        SchuldnerTelefon
        SchuldnerTelefonBevollmaechtigter
        SchuldnerEMail
        SchuldnerBank
    End Enum

    Public Enum Anordnung
        Untereinander
        Nebeneinander
    End Enum

    Public Enum Berechnungszeitpunkt
        Standard
        IgnoriereLetzterTagTilgung
    End Enum

    Public Enum UeberweisungstraegerPosten
        EinzahlungAufBankkasse
    End Enum

    ''' <summary>
    ''' Numbers of the claim catalogue of the dunning procedure (KatalognummerManager).
    ''' </summary>
    Public Enum KatalogNummer
        ''' <summary>
        ''' The values are the catalogue numbers and leave gaps; 3, 12 and 17, among others, have no
        ''' member. Casting such a number to KatalogNummer still succeeds and gives an unnamed
        ''' value, so use Enum.IsDefined where that matters.
        ''' </summary>
        AnzeigenInZeitungen = 1
        AerztlicheLeistung = 2
        Darlehensrueckzahlung = 4
        Dienstleistung = 5
        Frachtkosten = 6
        GeschaeftsbesorgungDurchSelbstaendige = 7
        Handwerkerleistung = 8
        Heimunterbringung = 9
        Hotelkosten = 10
        Kaufvertrag = 11
        Krankenhauskosten = 13
        Lagerkosten = 14
        LeasingMietkauf = 15
        LehrgangsUnterrichtskosten = 16
        MieteFuerKraftfahrzeug = 18
        Mietnebenkosten = 20
        Miete = 21
        Pacht = 23
        RechtsanwaltsRechtsbeistandshonorar = 24
        Reparaturleistung = 26
        RueckgriffAusVersicherungsvertrag = 27
        Schuldanerkenntnis = 33
        Speditionskosten = 34
        TilgungsZinsraten = 35
        VermittlungsMaklerprovision = 40
        VersicherungspraemieBeitrag = 41
        VersorgungsleistungStrom = 42
        Warenlieferungen = 43
        WerkvertragWerklieferungsvertrag = 44
        ZeitungsZeitschriftenbezug = 45
        ZinsrueckstaendeVerzugszinsen = 46
        NichtEingehalteneAbnahmeverpflichtungen = 47
        FahrgeldOhneGueltigenFahrausweis = 48
        ErhoehtesEntgeltFahrtOhneGueltigenFahrausweis = 49
        InkassokostenVergleichAbzahlungsvereinbarung = 50
        ''' <summary>
        ''' This member needs its own name because the name Darlehensrueckzahlung is already taken
        ''' by 4.
        ''' </summary>
        Darlehensrueckzahlung52 = 52
        Geschaeftsgebuehr = 53
        RueckzahlungVonHandelsvertreterprovisionen = 54
        ZahlungKassierterUndNichtAbgefuehrterInkassogelder = 55
        UnerlaubteNutzung = 56
        GesetzlicherVerguetungsanspruch = 57
        FaelligePauschaleUrheberrechtlicherNutzungsrechte = 58
        RueckzahlungDesFamiliengruendungsdarlehen = 59
        Versorgungsleistung = 60
        WahlleistungenBeiStationaererBehandlung = 61
        FolgebeitragZurVersicherung = 62
        ZwischenbeitragZurVersicherung = 63
        BeitragLautVersicherungsschein = 64
        NachtragZurVersicherung = 65
        BeitragsrueckstandZurVersicherung = 66
        ScheckruecklaufZurVersicherung = 67
        RestforderungAbzueglichGutschriften = 68
        EntgeltforderungGemaeßTelekomRechnung = 69
        Kindertagesstaettenbeitrag = 70
        RueckzahlungBausparkassengesetz = 72
        GesetzlicherVerguetungsanspruchNach = 73
        Kreditkartenvertrag = 74
        Reisevertrag = 75
        Telekommunikationsleistungen = 76
        Krankentransportkosten = 77
        TieraerztlicheLeistung = 78
        Verpflegungskosten = 79
        RueckgriffAusBuergschaftOderGarantie = 80
        EntschaedigungDesSortenschutzinhabersFuerNachbau = 81
        PraemienzuschlagKvWegenNichtversicherung = 82
        PraemienrueckstandFuerKrankheitskostenversicherung = 83
        SaeumniszuschlagPraemienrueckstandKv = 84
        GueterrechtlicherAusgleichsanspruch = 85
        SonstigerFamilienrechtlicherAnspruch = 86
        WohngeldHausgeldWohnungseigentuemergemeinschaft = 90
        BeitraegePrivatenPflegeversicherung = 95
    End Enum

    ''' <summary>
    ''' A span of days from InclusiveStart to End (both included; End Nothing is open).
    ''' </summary>
    Public Class DateRange
        Public ReadOnly Property InclusiveStart As Date
        Public ReadOnly Property [End] As Date?
        Public Sub New(start As Date, [end] As Date?)
            Me.InclusiveStart = start
            Me.End = [end]
        End Sub
        Public Function Contains(d As Date) As Boolean
            ' The comparison with End uses <=, so the last day is inside the range. Dates are
            ' compared with their time of day, so when End is at midnight, a later moment on that
            ' day falls outside.
            Return d >= InclusiveStart AndAlso (Not [End].HasValue OrElse d <= [End].Value)
        End Function
        ''' <summary>
        ''' The ranges between the given start dates: each ends the day before the next starts,
        ''' the last one is open.
        ''' </summary>
        Public Shared Function GetRanges(startDates As IEnumerable(Of Date)) As IEnumerable(Of DateRange)
            ' Duplicates are dropped and the days sorted, so the input order does not matter. An
            ' empty input gives an empty list.
            Dim sorted = startDates.Distinct().OrderBy(Function(d) d).ToList()
            ' Each range ends one day before the next start, and the last one has no end. Example:
            ' the starts day 10, day 1 and day 10 become day 1 to day 9, then day 10 with an open
            ' end. ToList fixes the result, so later reads do not enumerate the input again.
            Return sorted.Select(Function(d, i) New DateRange(d, If(i + 1 < sorted.Count, sorted(i + 1).AddDays(-1), CType(Nothing, Date?)))).ToList()
        End Function
        Public Overrides Function Equals(obj As Object) As Boolean
            Dim o = TryCast(obj, DateRange)
            ' Nullable.Equals treats two open ends as equal and an open end as unequal to any
            ' date.
            Return o IsNot Nothing AndAlso o.InclusiveStart = InclusiveStart AndAlso Nullable.Equals(o.End, [End])
        End Function
        Public Overrides Function GetHashCode() As Integer
            ' An open end hashes as 0, so an open range hashes as its start alone. Equal ranges
            ' always get equal hashes, as Equals requires.
            Return InclusiveStart.GetHashCode() Xor [End].GetHashCode()
        End Function
        Public Overrides Function ToString() As String
            ' Uses the short date format of the current culture. An open range prints with nothing
            ' after the dash.
            Return $"{InclusiveStart:d} - {If([End].HasValue, [End].Value.ToString("d"), "")}"
        End Function
    End Class
End Namespace

' Declares the enumerations for booking kinds, interest, costs, measures, cycles and status, plus
' read-only arrays that group enum values and a progress-callback delegate. Several enums give one
' number more than one name, so code that reads these values should compare numbers, not names.
' Many members carry Obsolete with its error flag set to True, and any reference to them stops the
' build. Two arrays use the Zinsart type from the imported Selvolio.ZV.Core namespace.
Imports Selvolio.ZV.Core

Namespace Core

Public Module ZvTypes

    ''' <summary>
    ''' statisch, keiner and einmalig all share 0, so converting 0 back to text may yield any of the
    ''' three. The values after them run implicitly from täglich = 1 to jährlich = 6.
    ''' </summary>
    Public Enum HfZyklusType
        statisch
        keiner = statisch
        einmalig = statisch
        täglich
        wöchentlich
        monatlich
        vierteljährlich
        halbjährlich
        jährlich
    End Enum

    ''' <summary>
    ''' The values run from 0 to 5 and do not line up with HfZyklusType, so the two cannot be cast
    ''' by number. For example, monatlich is 2 here but 3 in HfZyklusType.
    ''' </summary>
    Public Enum ZahlungszyklusEnum
        wöchentlich
        zweiwöchentlich
        monatlich
        vierteljährlich
        halbjährlich
        jährlich
    End Enum

    ''' <summary>
    ''' The values match the payment bookings in BuchungsartEnum minus 50. For example, NachBgb 0
    ''' corresponds to ZahlungNachBgb 50, and Erlass 9 corresponds to Erlass 59.
    ''' </summary>
    <Obsolete("Use Selvolio.ZV.Core.Zahlungsverteilung in Selvolio.ZV.Definitions.dll", True)>
    Public Enum ZahlungsverteilungEnum
        NachBgb = 0
        AufKostenzinsen = 1
        AufUnverzinslicheKosten = 2
        AufVerzinslicheKosten = 3
        AufHauptforderungszinsen = 4
        AufHauptforderungen = 5
        AufZinsenUndHauptforderungen = 6
        Erlass = 9
    End Enum

    <Obsolete("Veraltet, bitte den Enum 'Zinsbeginn' aus der Selvolio.ZV.Definitions.dll verwenden [AB, 2018-05-15]", True)>
    Public Enum ZinsbeginnEnum
        Unverzinslich = 0
        AbDatum
        AbZustellung
        AbMbAntrag
    End Enum

    ''' <summary>
    ''' Standard, Default and Aktuell all equal 0. The implicit values then continue with ZVT = 1,
    ''' ZVTneu = 2 and DB = 3.
    ''' </summary>
    Public Enum ZvDatenSpeicherOrtEnum
        Standard
        ''' <summary>
        ''' The name is bracketed because Default is a Visual Basic keyword.
        ''' </summary>
        [Default] = Standard
        ' Name 007 (galvolin.fib) uses for the place the settings choose.
        Aktuell = Standard
        ZVT
        ZVTneu
        DB
    End Enum

    ''' <summary>
    ''' ReadOnly protects only the field, not the array elements, which can still be overwritten.
    ''' The array holds seven FokoStatusEnum values.
    ''' </summary>
    <Obsolete("Use FokoStatusHelper or Extensions in Core.Extension.FokoStatusExtensions", True)>
    Public ReadOnly FokoStatusBescheide() As FokoStatusEnum = {FokoStatusEnum.Mahnbescheid, FokoStatusEnum.MahnbescheidAuto, FokoStatusEnum.MahnbescheidArbG, FokoStatusEnum.MahnbescheidHerkömmlich, FokoStatusEnum.Vollstreckungsbescheid, FokoStatusEnum.VbAuto, FokoStatusEnum.VbArbG}

    ''' <summary>
    ''' The values follow declaration order, not the digits in the names. Z24 comes last and is 19,
    ''' while Z65 is 18.
    ''' </summary>
    <Obsolete("enum ZvFunktion im Namespace Selvolio.ZV.Core benutzen (Selvolio.ZV.Definitions)", True)>
    Public Enum ZvFunktionen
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
        Z228
        Z63
        Z65
        Z24
    End Enum

    ''' <summary>
    ''' Apart from 0, each value is a distinct power of two, so options can be combined with Or. For
    ''' example, Auslagen Or MwStAusweis = 33. There is no Flags attribute, so a combination prints
    ''' as its number. AlleOptionen is 0 and cannot be found with an And test, so compare it with =.
    ''' </summary>
    Public Enum ZvKostenoptionenEnum
        AlleOptionen = 0
        Auslagen = 1
        RAGebühren = 2
        MBVBGebühren = 4
        FestgesetzteKosten = 8
        VorgerichtlicheKosten = 16
        MwStAusweis = 32
        Auslagen26Gesondert = 64
        OhneAuslagenAkto = 128
    End Enum

    ''' <summary>
    ''' The numbers are explicit and have gaps. Payment kinds use 50–56 and 59, and the Merkposten
    ''' kinds use 71–79 and 99. Changing any number changes what a stored value means.
    ''' </summary>
    Public Enum BuchungsartEnum
        Unbekannt = 0
        Textzeile = 1
        Gebühr = 2
        Auslagen = 3
        VorgerichtlicheKosten = 4
        ZahlungAllgemein = 5
        WeitereZinsforderung = 6
        FestgesetzteKosten = 7
        SonstigeKosten = 9
        ZinssatzänderungAlleHf = 10
        Hauptforderung = 11
        Zinsberechnung = 15
        RückstandKostenzinsen = 20
        ReduzierungErhöhungEinzelneMonatlicheHf = 21
        ZinssatzänderungEinzelneHf = 22
        ReduzierungErhöhungTäglicheHf = 24
        ZinsartänderungAlleHf = 25
        ReduzierungErhöhungWöchentlicheHf = 26
        ReduzierungErhöhungVierteljährlicheHf = 27
        ReduzierungErhöhungHalbjährlicheHf = 28
        ReduzierungErhöhungJährlicheHf = 29
        ReduzierungGetilgteKostenzinsen = 30
        ReduzierungMonatlicheHfOhneNummer = 31
        ZinsartänderungEinzelneHf = 32
        ZinsartänderungBasiskosten = 33
        ZinssatzänderungVerzinslicheKosten = 34
        ZinsänderungUnverzinslicherFestgesetzterKosten = 35
        ZustellungMb = 40
        VerzinslicheGebühr = 42
        VirtuelleZinsberechnung = 45
        ZahlungNachBgb = 50
        ''' <summary>
        ''' This shares 50 with ZahlungNachBgb, so a stored 50 may convert back to either name.
        ''' </summary>
        ZahlungSchuldner = 50
        ZahlungAufKostenzinsen = 51
        ZahlungAufUnverzinslicheKosten = 52
        ZahlungAufVerzinslicheKosten = 53
        ZahlungAufHfZinsen = 54
        ZahlungAufHf = 55
        ZahlungAufHfZinsenUndHf = 56
        Erlass = 59
        DynamischeZinsforderung = 60
        ErlassHfPauschal = 61           'Erlass einer Hauptforderung (pauschal)
        ErlassHfTeilbetrag = 62         'Erlass einer Hauptforderung (Teilbetrag)
        ErlassHfKomplett = 63           'Erlass einer Hauptforderung (komplett)
        ErlassHfZinsenPauschal = 64     'Erlass der Zinsen auf eine Hauptforderung (Pauschal)
        ErlassHfZinsenTeilbetrag = 65   'Erlass der Zinsen auf eine Hauptforderung (Teilbetrag)
        ErlassHfZinsenKomplett = 66     'Erlass der Zinsen auf eine Hauptforderung (komplett)
        MerkpostenMehrvertrag = 71
        MerkpostenGebühr = 72
        MerkpostenAuslagen = 73
        MerkpostenVerzinslicheGebühr = 74
        MerkpostenNebenforderung = 75
        MerkpostenVertrag = 76
        MerkpostenGeschäftsgebühr = 77
        MerkpostenKfUmlage = 78
        MerkpostenSonstigeKosten = 79
        EvGebührBegehren = 96
        EvGebührLoeschung = 97
        EvGebührReduzierung = 98
        MerkpostenEvGebühr = 99
        ' Names 007 (galvolin.fib) books a claim from the accounts under: a claim is other costs,
        ' a cost-neutral claim is only noted.
        Forderung = SonstigeKosten
        Forderung_kosten_neutral = MerkpostenSonstigeKosten
    End Enum

    <Obsolete("Use Collection in BuchungsartHelper or Extension in Core.Extension.BuchungsartExtensions", True)>
    Public ReadOnly VerzinslicheForderungTypes() As BuchungsartEnum = {BuchungsartEnum.Hauptforderung, BuchungsartEnum.FestgesetzteKosten}

    <Obsolete("Use Collection in BuchungsartHelper or Extension in Core.Extension.BuchungsartExtensions", True)>
    Public ReadOnly MerkpostenTypes() As BuchungsartEnum =
        {BuchungsartEnum.MerkpostenAuslagen,
         BuchungsartEnum.MerkpostenEvGebühr,
         BuchungsartEnum.MerkpostenGebühr,
         BuchungsartEnum.MerkpostenSonstigeKosten,
         BuchungsartEnum.MerkpostenVerzinslicheGebühr}

    <Obsolete("Use Collection in BuchungsartHelper or Extension in Core.Extension.BuchungsartExtensions", True)>
    Public ReadOnly GebührenTypes() As BuchungsartEnum =
        {BuchungsartEnum.Gebühr,
         BuchungsartEnum.VerzinslicheGebühr,
         BuchungsartEnum.SonstigeKosten}

    <Obsolete("Use Collection in BuchungsartHelper or Extension in Core.Extension.BuchungsartExtensions", True)>
    Public ReadOnly KostenTypes() As BuchungsartEnum =
        {BuchungsartEnum.Auslagen,
         BuchungsartEnum.Gebühr,
         BuchungsartEnum.VerzinslicheGebühr,
         BuchungsartEnum.SonstigeKosten,
         BuchungsartEnum.VorgerichtlicheKosten}

    <Obsolete("Use Collection in BuchungsartHelper or Extension in Core.Extension.BuchungsartExtensions", True)>
    Public ReadOnly ReduzierungErhöhungTypes() As BuchungsartEnum =
        {BuchungsartEnum.ReduzierungErhöhungEinzelneMonatlicheHf,
         BuchungsartEnum.ReduzierungErhöhungHalbjährlicheHf,
         BuchungsartEnum.ReduzierungErhöhungJährlicheHf,
         BuchungsartEnum.ReduzierungErhöhungTäglicheHf,
         BuchungsartEnum.ReduzierungErhöhungVierteljährlicheHf,
         BuchungsartEnum.ReduzierungErhöhungVierteljährlicheHf,
         BuchungsartEnum.ReduzierungErhöhungWöchentlicheHf,
         BuchungsartEnum.ReduzierungMonatlicheHfOhneNummer}

    ''' <summary>
    ''' ZahlungNachBgb equals ZahlungSchuldner, so a membership test on 50 matches both names.
    ''' Erlass (59) is not listed.
    ''' </summary>
    <Obsolete("Use Collection in BuchungsartHelper or Extension in Core.Extension.BuchungsartExtensions", True)>
    Public ReadOnly ZahlungTypes() As BuchungsartEnum =
        {BuchungsartEnum.ZahlungAllgemein,
         BuchungsartEnum.ZahlungAufHf,
         BuchungsartEnum.ZahlungAufHfZinsen,
         BuchungsartEnum.ZahlungAufHfZinsen,
         BuchungsartEnum.ZahlungAufHfZinsenUndHf,
         BuchungsartEnum.ZahlungAufKostenzinsen,
         BuchungsartEnum.ZahlungAufUnverzinslicheKosten,
         BuchungsartEnum.ZahlungAufVerzinslicheKosten,
         BuchungsartEnum.ZahlungNachBgb}

    ''' <summary>
    ''' Negative values mark bookings in progress or meant only for calculation. Zero and above mark
    ''' normal, new or changed bookings.
    ''' </summary>
    Public Enum BuchungsstatusEnum
        ''' <summary>
        ''' Obsolete here has no error flag, so references only raise a warning.
        ''' </summary>
        <Obsolete("Wird nicht mehr in .NET benötigt")>
        StatusStammdatenHf = -99
        StatusInBearbeitung = -2
        StatusNurBerechnung = -1
        StatusNormal = 0
        StatusBuchungNeu = 1
        StatusBuchungGeändert = 2
        ' Name 007 (galvolin.fib) uses for a booking it adds.
        Ok = StatusNormal
    End Enum

    <Obsolete("Use Selvolio.ZV.Core.Zinsart in Selvolio.ZV.Definitions.dll", True)>
    Public Enum ZinsartEnum
        zaNormalzins = 0
        zaDiskont = 1
        zaKorrent = 2
        zaTageszins = 3
        zaMonatszins = 4
        zaUnverzinslich = 5
        zaSonderzinsII = 6
    End Enum

    Public Enum SonderzinsEnum
        Unbekannt = 0
        Korrentzins
        Sonderzins
        Basiszins
    End Enum

    ''' <summary>
    ''' These numbers differ from ZinsartEnum. For example, Normal is 1 here but zaNormalzins is 0
    ''' there, and Unverzinzlich is 0 while zaUnverzinslich is 5, so casting between them gives the
    ''' wrong kind.
    ''' </summary>
    Public Enum ZinsartType ' zinsart
        Unverzinzlich = 0 ' 0
        Normal = 1 ' 1
        Diskont = 2 ' 2
        Korrent = 3 ' 3
        Sonderzins = 4
    End Enum

    ' Bitte keine Eigenmächtigkeiten != Selvolio.ZV.Constants.KostenartEnum
    Public Enum KostenartEnum
        ''' <summary>
        ''' Each value is explicit, from 0 to 8, so the numbers in use stay fixed when members are
        ''' reordered.
        ''' </summary>
        kaUnbekannt = 0
        kaRatenzahlungsgebuehr = 1
        kaInkasso = 2
        kaAuskunft = 3
        kaBankruecklast = 4
        kaMahnkosten = 5
        kaMbAuslagen = 6
        kaPorto = 7
        kaTitulierteVorgerichtlicheAnwaltskosten = 8
    End Enum

    Public Enum KostenartAufstellung
        Unbekannt = 0
        SummenAuswertung = 1
        AuslagenFestgesetzteKosten = 2
        Gebuehr = 3
        Nebenforderung = 4
        NebenforderungAusAnrechnung = 5
        MerkpostenAuslagen = 6
        SonstigeKosten = 7
    End Enum

    ''' <summary>
    ''' Unbekannt, Keine and Unknown are all 0. The Rvg2021 values (229–232) lie below the Brago
    ''' values, and 236–238, 241–242 and 246 are unused. The order of the numbers therefore says
    ''' nothing about which fee schedule is older.
    ''' </summary>
    Public Enum BerechnungsartEnum
        Unbekannt = 0
        Keine = 0
        Unknown = 0
        MahngebührRvg2021 = 229
        MbGebührRvg2021 = 230
        VbGebührRvg2021 = 231
        RaGebührRvg2021 = 232
        MahngebührBrago = 233
        MbGebührBrago = 234
        VbGebührBrago = 235
        RaGebührBrago = 239
        RaGebührRvg = 240
        MahngebührRvg = 243
        MbGebührRvg = 244
        VbGebührRvg = 245
        RaGebührRvg2013 = 247
        MahngebührRvg2013 = 248
        MbGebührRvg2013 = 249
        VbGebührRvg2013 = 250
        ' Bases 007 (galvolin.fib) gives bookings from the accounts: a fee with 7 % VAT and
        ' expenses at 100 % (free numbers).
        Honorar_MWST7 = 1
        StandardAuslagen100 = 2
    End Enum

    <Obsolete("Use BerechnungsartHelper or Extensions in Core.Extension.BerechnungsartExtensions", True)>
    Public ReadOnly BragoGebührenarten() As BerechnungsartEnum =
            {BerechnungsartEnum.RaGebührBrago,
             BerechnungsartEnum.MahngebührBrago,
             BerechnungsartEnum.MbGebührBrago,
             BerechnungsartEnum.VbGebührBrago}

    ''' <summary>
    ''' Each of these arrays holds one fee kind from each of the four schedules: Brago, Rvg, Rvg2013
    ''' and Rvg2021.
    ''' </summary>
    <Obsolete("Use BerechnungsartHelper or Extensions in Core.Extension.BerechnungsartExtensions", True)>
    Public ReadOnly MsGebührenarten() As BerechnungsartEnum = {BerechnungsartEnum.MahngebührBrago, BerechnungsartEnum.MahngebührRvg, BerechnungsartEnum.MahngebührRvg2013, BerechnungsartEnum.MahngebührRvg2021}
    <Obsolete("Use BerechnungsartHelper or Extensions in Core.Extension.BerechnungsartExtensions", True)>
    Public ReadOnly MbGebührenarten() As BerechnungsartEnum = {BerechnungsartEnum.MbGebührBrago, BerechnungsartEnum.MbGebührRvg, BerechnungsartEnum.MbGebührRvg2013, BerechnungsartEnum.MbGebührRvg2021}

    <Obsolete("Use BerechnungsartHelper or Extensions in Core.Extension.BerechnungsartExtensions", True)>
    Public ReadOnly RaGebührenarten() As BerechnungsartEnum = {BerechnungsartEnum.RaGebührBrago, BerechnungsartEnum.RaGebührRvg, BerechnungsartEnum.RaGebührRvg2013, BerechnungsartEnum.RaGebührRvg2021}

    <Obsolete("Use BerechnungsartHelper or Extensions in Core.Extension.BerechnungsartExtensions", True)>
    Public ReadOnly VbGebührenarten() As BerechnungsartEnum = {BerechnungsartEnum.VbGebührBrago, BerechnungsartEnum.VbGebührRvg, BerechnungsartEnum.VbGebührRvg2013, BerechnungsartEnum.VbGebührRvg2021}

    ''' <summary>
    ''' The values are implicit, from OhnePKA = 0 to Sachwalter = 19.
    ''' </summary>
    Public Enum PkaEnum
        OhnePKA
        Gesamtvollstreckungsverwalter
        Insolvenzverwalter
        Konkursverwalter
        Nachlasskonkursverwalter
        Nachlasspfleger
        Nachlassverwalter
        Niessbrauchsverwalter
        PflegerfuerSammelvermoegen
        Sequester
        Sequesterin
        Sicherungsverwalter
        Sonderverwalter
        Testamentsvollstrecker
        Vergleichsverwalter
        VorlaeufigeInsolvenzverwalterin
        VorlaeufigerInsolvenzverwalter
        Zwangsverwalter
        TreuhaenderGem313InsO
        Sachwalter

        ''' <summary>
        ''' This alias equals the highest value (19), so a loop from 0 to PkaMaxIndex covers every
        ''' member. A member added after Sachwalter needs this line moved to it.
        ''' </summary>
        PkaMaxIndex = Sachwalter
    End Enum

    Public Enum MpStapelverarbeitungsart
        Mahnschreiben = 0
        Mahnbescheid = 1
        ZvAuftrag = 2
    End Enum

    Public Enum MahnverfahrenType
        Unbekannt = 0
        Mahnbescheid = 1
        Vollstreckungsbescheid = 2
    End Enum

    ''' <summary>
    ''' The numbers are explicit, and 22 is unused between MbEditieren (21) and Pfüb (23).
    ''' </summary>
    Public Enum FokoStatusEnum
        Einstellungen = 0
        EvAntrag = 1
        FokoAnDritte = 2
        FokoAnzeigen = 3
        FokoBuchen = 4
        FokoDrucken = 5
        FokoExport = 6
        FokoKlonen = 7
        FokoLoeschen = 8
        FokoSaldenliste = 9
        FokoStammdaten = 10
        GebührenBuchen = 11
        GebührenBuchenMb = 12
        GebührenBuchenVb = 13
        GebührenBuchenVba = 14
        Mahnbescheid = 15
        MahnbescheidAuto = 16
        MahnbescheidArbG = 17
        MahnbescheidHerkömmlich = 18
        Mahnschreiben = 19
        MahnschreibenAuto = 20
        MbEditieren = 21
        Pfüb = 23
        Sammelausdruck = 24
        SonstigeMaßnahmen = 25
        Teilzahlungsvereinbarung = 26
        Tilgungsplan = 27
        VbAuto = 28
        Vollstreckungsandrohung = 29
        Vollstreckungsbescheid = 30
        VbArbG = 31
        Zustellungsauftrag = 32
        ZvAuftrag = 33
        ZvAuftragAuto = 34
    End Enum

    ''' <summary>
    ''' The values run without gaps from 0 to 28.
    ''' </summary>
    Public Enum MaßnahmeType
        Unknown = 0
        AnfrageSchuldnerverzeichnis = 1
        Auskunftsanspruch = 2
        Durchsuchungsbeschluss = 3
        EmaAnfrage = 4
        Gewerbeamtsanfrage = 5
        Handelsregisterauskunft = 6
        Mahnschreiben = 7
        Nachtbeschluss = 8
        Pfüb = 9
        PfübForderungAusUnerlaubterHandlung = 10
        RäumUndZvAuftrag = 11
        Sachstandsanfrage = 12
        TeilzahlungsvereinbarungGeschäftsgebühr = 13
        TeilzahlungsvereinbarungEinigungsgebühr_1000 = 14
        TeilzahlungsvereinbarungEinigungsgebühr_1000_1003 = 15
        Testausdruck = 16
        Unterhaltspfändung = 17
        Verhaftungsauftrag = 18
        Vermögensauskunft = 19
        Vollstreckungsandrohung = 20
        VorläufigesZahlungsverbotOhnePfüb = 21
        VorläufigesZahlungsverbotMitPfüb = 22
        Zustellungsauftrag = 23
        ZvAuftrag = 24
        Zwangshypothek = 25
        ZwangshypothekMehrereGrundstücke = 26
        Zwangsversteigerung = 27
        Zwangsverwaltung = 28
    End Enum

    Public Enum MaßnahmengruppeType
        Unbekannt = 0
        Mahnschreiben = 1
        Vermögensauskunft = 2
        PfÜB = 3
        ZvAndrohung = 4
        ZvAuftrag = 5
        Teilzahlung = 6
        Sonstige = 7
    End Enum

    ''' <summary>
    ''' This array and the next hold the same two Zinsart values.
    ''' </summary>
    <Obsolete("Use ZinsartHelper or Extensions in Core.Extension.ZinsartExtensions", True)>
    Public ReadOnly SonderzinsTypes() As Zinsart = {Zinsart.Korrent, Zinsart.Sonderzins}

    <Obsolete("Use ZinsartHelper or Extensions in Core.Extension.ZinsartExtensions", True)>
    Public ReadOnly ZyklischeZinsTypes() As Zinsart = {Zinsart.Korrent, Zinsart.Sonderzins}

    ''' <summary>
    ''' Callbacks receive a position, a total and a text, and return nothing.
    ''' </summary>
    Public Delegate Sub ProgressHandler(pos As Integer, total As Integer, info As String)

End Module

End Namespace

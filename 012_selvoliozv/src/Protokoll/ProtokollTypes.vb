' Defines three enumerations for booking kinds, kinds of change and actions, and pins each member
' to an explicit integer value.
Namespace Protokoll
Public Module ProtokollTypes
    ''' <summary>
    ''' The values are not contiguous (for example, 16 to 20 and 36 to 39 are absent), so converting
    ''' an integer to Buchungsart can give a value that matches no member. An unassigned Buchungsart
    ''' variable holds 0, which is Zinsforderung rather than Unbekannt.
    ''' </summary>
    Public Enum Buchungsart
        Unbekannt = -1
        Zinsforderung = 0
        Zinsberechnung = 1
        Rechtsanwaltskosten = 2
        Barauslagen = 3
        MbKosten = 4
        Gutschrift = 5
        Hauptforderung = 6
        FestgesetzteKosten = 7
        ZinsänderungHf = 8
        SonstigeKosten = 9
        Textzeile = 10
        ReduzierungLfdHf = 11
        ErhöhungLfdHf = 12
        KostenzinsenRückstand = 13
        ZinsänderungFestgesetzteKosten = 14
        VirtuelleZinsberechnung = 15
        ReduzierungErhöhungEinzelneMonatlicheHf = 21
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

        ZahlungNachBgb = 50
        ZahlungAufKostenzinsen = 51
        ZahlungAufUnverzinslicheKosten = 52
        ZahlungAufVerzinslicheKosten = 53
        ZahlungAufHfZinsen = 54
        ZahlungAufHf = 55
        ZahlungAufHfZinsenUndHf = 56
        Erlass = 59
        DynamischeZinsforderung = 60

        MerkpostenGebühr = 72
        MerkpostenAuslagen = 73
        MerkpostenVerzinslicheGebühr = 74
        MerkpostenSonstigeKosten = 79

        MerkpostenEvGebühr = 99
    End Enum

    ''' <summary>
    ''' Unlike the other two enums, Unbekannt is 0 here, so an unassigned Änderungsart variable
    ''' reads as Unbekannt.
    ''' </summary>
    Public Enum Änderungsart
        Unbekannt = 0
        Betrag = 1
        Datum = 2
        Buchungstext = 3
        Zinsart = 4
        Zinssatz = 5
        Mindestzinssatz = 6
        Zahlungsverrechnung = 7
        Schuldnerzuordnung = 8
        Zeilennummer = 9
        Maximalzinssatz = 10
        IsBestritten = 11
    End Enum

    ''' <summary>
    ''' Unbekannt is -1, so a default-initialized Aktion is KontoGelöscht (0) rather than Unbekannt.
    ''' </summary>
    Public Enum Aktion
        Unbekannt = -1
        KontoGelöscht = 0
        ZeileGelöscht = 1
        ZeileGeändert = 2
        ZeileStorniert = 3
    End Enum
End Module
End Namespace

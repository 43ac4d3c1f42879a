' Groups BuchungsartEnum values into fixed category lists that callers test membership against.
' Each list is a private module field, filled once from an array literal and handed out unchanged
' by a read-only property. The categories overlap: every Gebuehren entry also appears in Kosten,
' so one booking kind can fall into several categories at once.
Namespace Core
''' <summary>
''' Hilfsfunktion zum Einordnen von Buchungsarten in die verschiedenen Kategorien.
''' </summary>
Public Module BuchungsartHelper

#Region "Specific Collections of BuchungsartEnum"
    ''' <summary>
    ''' Payment kinds: general payments, payments on Hf, on its interest or on both, on cost
    ''' interest, on interest-bearing or non-interest-bearing costs, and payments under BGB.
    ''' </summary>
    Private _Zahlungen As IEnumerable(Of ZvTypes.BuchungsartEnum) = {
        ZvTypes.BuchungsartEnum.ZahlungAllgemein,
        ZvTypes.BuchungsartEnum.ZahlungAufHf,
        ZvTypes.BuchungsartEnum.ZahlungAufHfZinsen,
        ZvTypes.BuchungsartEnum.ZahlungAufHfZinsen,
        ZvTypes.BuchungsartEnum.ZahlungAufHfZinsenUndHf,
        ZvTypes.BuchungsartEnum.ZahlungAufKostenzinsen,
        ZvTypes.BuchungsartEnum.ZahlungAufUnverzinslicheKosten,
        ZvTypes.BuchungsartEnum.ZahlungAufVerzinslicheKosten,
        ZvTypes.BuchungsartEnum.ZahlungNachBgb
    }
    ''' <summary>
    ''' Returns the field itself rather than a copy, so all callers share one array instance, as
    ''' with the other properties here.
    ''' </summary>
    Public ReadOnly Property Zahlungen As IEnumerable(Of ZvTypes.BuchungsartEnum)
        Get
            Return _Zahlungen
        End Get
    End Property
    ''' <summary>
    ''' Reductions or increases of Hf for each interval from daily to yearly; the monthly entry
    ''' without a number appears only as a reduction.
    ''' </summary>
    Private _ReduzierungErhoehungen As IEnumerable(Of ZvTypes.BuchungsartEnum) = {
        ZvTypes.BuchungsartEnum.ReduzierungErhöhungEinzelneMonatlicheHf,
        ZvTypes.BuchungsartEnum.ReduzierungErhöhungHalbjährlicheHf,
        ZvTypes.BuchungsartEnum.ReduzierungErhöhungJährlicheHf,
        ZvTypes.BuchungsartEnum.ReduzierungErhöhungTäglicheHf,
        ZvTypes.BuchungsartEnum.ReduzierungErhöhungVierteljährlicheHf,
        ZvTypes.BuchungsartEnum.ReduzierungErhöhungVierteljährlicheHf,
        ZvTypes.BuchungsartEnum.ReduzierungErhöhungWöchentlicheHf,
        ZvTypes.BuchungsartEnum.ReduzierungMonatlicheHfOhneNummer
    }
    Public ReadOnly Property ReduzierungErhoehungen As IEnumerable(Of ZvTypes.BuchungsartEnum)
        Get
            Return _ReduzierungErhoehungen
        End Get
    End Property
    ''' <summary>
    ''' Broader than Gebuehren, because it adds Auslagen and VorgerichtlicheKosten to the three fee
    ''' kinds.
    ''' </summary>
    Private _Kosten As IEnumerable(Of ZvTypes.BuchungsartEnum) = {
        ZvTypes.BuchungsartEnum.Auslagen,
        ZvTypes.BuchungsartEnum.Gebühr,
        ZvTypes.BuchungsartEnum.VerzinslicheGebühr,
        ZvTypes.BuchungsartEnum.SonstigeKosten,
        ZvTypes.BuchungsartEnum.VorgerichtlicheKosten
    }
    Public ReadOnly Property Kosten As IEnumerable(Of ZvTypes.BuchungsartEnum)
        Get
            Return _Kosten
        End Get
    End Property
    ''' <summary>
    ''' Every entry here is also in Kosten, so a Gebuehren match implies a Kosten match but not the
    ''' reverse.
    ''' </summary>
    Private _Gebuehren As IEnumerable(Of ZvTypes.BuchungsartEnum) = {
        ZvTypes.BuchungsartEnum.Gebühr,
        ZvTypes.BuchungsartEnum.VerzinslicheGebühr,
        ZvTypes.BuchungsartEnum.SonstigeKosten
    }
    Public ReadOnly Property Gebuehren As IEnumerable(Of ZvTypes.BuchungsartEnum)
        Get
            Return _Gebuehren
        End Get
    End Property
    ''' <summary>
    ''' Neither Kosten nor Gebuehren lists any of these Merkposten members, so a Merkposten kind
    ''' matches neither cost category.
    ''' </summary>
    Private _Merkposten As IEnumerable(Of ZvTypes.BuchungsartEnum) = {
        ZvTypes.BuchungsartEnum.MerkpostenAuslagen,
        ZvTypes.BuchungsartEnum.MerkpostenEvGebühr,
        ZvTypes.BuchungsartEnum.MerkpostenGebühr,
        ZvTypes.BuchungsartEnum.MerkpostenSonstigeKosten,
        ZvTypes.BuchungsartEnum.MerkpostenVerzinslicheGebühr,
        ZvTypes.BuchungsartEnum.MerkpostenNebenforderung
    }
    Public ReadOnly Property Merkposten As IEnumerable(Of ZvTypes.BuchungsartEnum)
        Get
            Return _Merkposten
        End Get
    End Property
    Private _VerzinslicheForderungen As IEnumerable(Of ZvTypes.BuchungsartEnum) = {
        ZvTypes.BuchungsartEnum.Hauptforderung,
        ZvTypes.BuchungsartEnum.FestgesetzteKosten
    }
    Public ReadOnly Property VerzinslicheForderungen As IEnumerable(Of ZvTypes.BuchungsartEnum)
        Get
            Return _VerzinslicheForderungen
        End Get
    End Property

#End Region

End Module
End Namespace

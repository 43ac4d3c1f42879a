''' <summary>
''' Holds per-run state as plain values: totals as Double, switches as Boolean, counters and address
''' numbers as Integer, and date-like values as String. Each value sits behind a property that reads
''' or writes its private backing field, with no validation, conversion or side effect. The
''' constructor is the only logic in ClsMbInfo: it creates a galvolin.stm.clsAkte instance, so
''' clsAkte is not Nothing from the start. The other three types are field or auto-property
''' containers, and ClsStorno adds Clear to restore defaults and Clone to copy. ClsMbInfo,
''' ClsMBInfoNF and ClsMB_Buch_Dat carry the Obsolete attribute, so any use of them compiles with a
''' warning.
''' </summary>
<System.Obsolete()>
Public Class ClsMbInfo
    ''' <summary>
    ''' String fields start as Nothing, not String.Empty, until a setter runs, so readers of
    ''' Sachbearbeiter, Referat or GeschZeich must allow for Nothing.
    ''' </summary>
    Private _Sachbearbeiter As String
    Private _Referat As String
    Private _GeschZeich As String
    ''' <summary>
    ''' The Sum_ and related Double fields are stored exactly as given. Nothing here adds them up,
    ''' rounds them or keeps them in step with each other, so any relation between the totals is up
    ''' to the caller.
    ''' </summary>
    Private _Sum_HFord As Double
    Private _Sum_GFord As Double
    Private _Sum_Zahlung As Double
    Private _Sum_Kosten As Double
    Private _Sum_KoZinsen As Double
    Private _Sum_RAKosten As Double
    Private _Sum_HFZinsen As Double
    Private _Sum_MBZinsen As Double
    Private _Sum_TGZinsen As Double
    Private _KoZinsenGetilgt As Double
    Private _Zahlung_MB_VB As Double
    Private _Nebenford As Double
    Private _NebenfordBez As String

    ''' <summary>
    ''' Boolean flags default to False on construction. No setter checks one flag against another,
    ''' so every combination of MBgebucht, VBgebucht and the other flags is accepted.
    ''' </summary>
    Private _MBgebucht As Boolean
    Private _MBGebRVG As Boolean
    Private _MBerhöht As Boolean
    Private _VBgebucht As Boolean
    ''' <summary>
    ''' VBgebuchtAm and VBZahlungAm keep dates as raw text with no parsing here, so their format and
    ''' validity depend on whoever sets them, and an unset value reads as Nothing.
    ''' </summary>
    Private _VBgebuchtAm As String
    Private _VBZahlungAm As String
    Private _MwStAbzug As Boolean

    ''' <summary>
    ''' Integer fields start at 0 until set, and no range check is made, so negative or zero counts
    ''' and numbers pass through unchanged.
    ''' </summary>
    Private _AnzahlHF As Integer
    Private _ZahlungHFnr As Integer
    Private _AktSchuldner As Integer
    Private _GerKoNurBer As Boolean
    Private _InsZinsZeile As Boolean
    ''' <summary>
    ''' ZinsDatumVon and ZinsDatumBis are plain strings as well, so nothing here ensures that the
    ''' from value lies before the to value.
    ''' </summary>
    Private _ZinsDatumVon As String
    Private _ZinsDatumBis As String
    ''' <summary>
    ''' The address fields hold bare Integer numbers; this class does not look them up or check that
    ''' they exist.
    ''' </summary>
    Private _AkteMandAdr As Integer
    Private _AkteGeg1Adr As Integer
    Private _AkteGeg2Adr As Integer
    Private _lAdrNrRSVAkte As Integer
    Private _AktMaßnahme As String

    Private _Storno As Boolean
    Private _Verzugsschaden As Boolean
    Private _MBAnlage_gelad As Boolean
    Private _RA_in_eigener_Sache As Boolean
    Private _AnzahlDruckExemplare As Integer
    Private _PKH_Beantragt As Boolean

    ''' <summary>
    ''' Like every property in ClsMbInfo, this one passes straight through to its backing field, so
    ''' reading right after a write returns exactly the value written.
    ''' </summary>
    Public Property AkteGeg1Adr As Integer
        Get
            Return Me._AkteGeg1Adr
        End Get
        Set(ByVal value As Integer)
            Me._AkteGeg1Adr = value
        End Set
    End Property

    Public Property AkteGeg2Adr As Integer
        Get
            Return Me._AkteGeg2Adr
        End Get
        Set(ByVal value As Integer)
            Me._AkteGeg2Adr = value
        End Set
    End Property

    Public Property AkteMandAdr As Integer
        Get
            Return Me._AkteMandAdr
        End Get
        Set(ByVal value As Integer)
            Me._AkteMandAdr = value
        End Set
    End Property

    Public Property AktMaßnahme As String
        Get
            Return Me._AktMaßnahme
        End Get
        Set(ByVal value As String)
            Me._AktMaßnahme = value
        End Set
    End Property
    Public Property AktSchuldner As Integer
        Get
            Return Me._AktSchuldner
        End Get
        Set(ByVal value As Integer)
            Me._AktSchuldner = value
        End Set
    End Property
    Public Property AnzahlDruckExemplare As Integer
        Get
            Return Me._AnzahlDruckExemplare
        End Get
        Set(ByVal value As Integer)
            Me._AnzahlDruckExemplare = value
        End Set
    End Property
    Public Property AnzahlHF As Integer
        Get
            Return Me._AnzahlHF
        End Get
        Set(ByVal value As Integer)
            Me._AnzahlHF = value
        End Set
    End Property
    ''' <summary>
    ''' This is the backing field for clsAkte. The constructor fills it, and the setter can replace
    ''' it with any instance or with Nothing; after Nothing is set, readers receive Nothing.
    ''' </summary>
    Private mvarclsAkte As galvolin.stm.clsAkte
    Public Property clsAkte() As galvolin.stm.clsAkte
        Get
            ' Assigning to the property name sets the Get's return value in Visual Basic.
            clsAkte = mvarclsAkte
        End Get
        Set(value As galvolin.stm.clsAkte)
            mvarclsAkte = value
        End Set
    End Property
    ''' <summary>
    ''' In the shown code this is called only from New. It gives each ClsMbInfo its own fresh
    ''' clsAkte, so two instances share one only if a caller assigns the same object to both.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        mvarclsAkte = New galvolin.stm.clsAkte()
    End Sub
    ''' <summary>
    ''' The base constructor runs first and then clsAkte is allocated, so code using a newly created
    ''' object can read clsAkte without a Nothing check.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    ''' <summary>
    ''' Setting the field to Nothing drops the reference to clsAkte, and afterwards the clsAkte
    ''' getter returns Nothing.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        mvarclsAkte = Nothing
    End Sub
    Public Property GerKoNurBer As Boolean
        Get
            Return _GerKoNurBer
        End Get
        Set(ByVal value As Boolean)
            _GerKoNurBer = value
        End Set
    End Property
    Public Property GeschZeich As String
        Get
            Return _GeschZeich
        End Get
        Set(ByVal value As String)
            _GeschZeich = value
        End Set
    End Property
    Public Property InsZinsZeile As Boolean
        Get
            Return _InsZinsZeile
        End Get
        Set(ByVal value As Boolean)
            _InsZinsZeile = value
        End Set
    End Property
    Public Property KoZinsenGetilgt As Double
        Get
            Return _KoZinsenGetilgt
        End Get
        Set(ByVal value As Double)
            _KoZinsenGetilgt = value
        End Set
    End Property
    Public Property LAdrNrRSVAkte As Integer
        Get
            Return _lAdrNrRSVAkte
        End Get
        Set(ByVal value As Integer)
            _lAdrNrRSVAkte = value
        End Set
    End Property
    Public Property MBAnlage_gelad As Boolean
        Get
            Return _MBAnlage_gelad
        End Get
        Set(ByVal value As Boolean)
            _MBAnlage_gelad = value
        End Set
    End Property
    Public Property MBerhöht As Boolean
        Get
            Return _MBerhöht
        End Get
        Set(ByVal value As Boolean)
            _MBerhöht = value
        End Set
    End Property
    Public Property MBGebRVG As Boolean
        Get
            Return _MBGebRVG
        End Get
        Set(ByVal value As Boolean)
            _MBGebRVG = value
        End Set
    End Property
    Public Property MBgebucht As Boolean
        Get
            Return _MBgebucht
        End Get
        Set(ByVal value As Boolean)
            _MBgebucht = value
        End Set
    End Property

    Public Property MwStAbzug As Boolean
        Get
            Return _MwStAbzug
        End Get
        Set(ByVal value As Boolean)
            _MwStAbzug = value
        End Set
    End Property
    Public Property Nebenford As Double
        Get
            Return _Nebenford
        End Get
        Set(ByVal value As Double)
            _Nebenford = value
        End Set
    End Property
    ''' <summary>
    ''' NebenfordBez carries its own Obsolete attribute on top of the class-level one, so code that
    ''' reads or writes it gets a warning for this member as well.
    ''' </summary>
    <Obsolete>
    Public Property NebenfordBez As String
        Get
            Return _NebenfordBez
        End Get
        Set(ByVal value As String)
            _NebenfordBez = value
        End Set
    End Property
    Public Property PKH_Beantragt As Boolean
        Get
            Return _PKH_Beantragt
        End Get
        Set(ByVal value As Boolean)
            _PKH_Beantragt = value
        End Set
    End Property
    Public Property RA_in_eigener_Sache As Boolean
        Get
            Return _RA_in_eigener_Sache
        End Get
        Set(ByVal value As Boolean)
            _RA_in_eigener_Sache = value
        End Set
    End Property
    Public Property Referat As String
        Get
            Return _Referat
        End Get
        Set(ByVal value As String)
            _Referat = value
        End Set
    End Property
    Public Property Sachbearbeiter As String
        Get
            Return _Sachbearbeiter
        End Get
        Set(ByVal value As String)
            _Sachbearbeiter = value
        End Set
    End Property
    Public Property Storno As Boolean
        Get
            Return _Storno
        End Get
        Set(ByVal value As Boolean)
            _Storno = value
        End Set
    End Property
    Public Property Sum_GFord As Double
        Get
            Return _Sum_GFord
        End Get
        Set(ByVal value As Double)
            _Sum_GFord = value
        End Set
    End Property
    Public Property Sum_HFord As Double
        Get
            Return _Sum_HFord
        End Get
        Set(ByVal value As Double)
            _Sum_HFord = value
        End Set
    End Property
    Public Property Sum_HFZinsen As Double
        Get
            Return _Sum_HFZinsen
        End Get
        Set(ByVal value As Double)
            _Sum_HFZinsen = value
        End Set
    End Property
    Public Property Sum_Kosten As Double
        Get
            Return _Sum_Kosten
        End Get
        Set(ByVal value As Double)
            _Sum_Kosten = value
        End Set
    End Property
    Public Property Sum_KoZinsen As Double
        Get
            Return _Sum_KoZinsen
        End Get
        Set(ByVal value As Double)
            _Sum_KoZinsen = value
        End Set
    End Property
    Public Property Sum_MBZinsen As Double
        Get
            Return _Sum_MBZinsen
        End Get
        Set(ByVal value As Double)
            _Sum_MBZinsen = value
        End Set
    End Property
    Public Property Sum_RAKosten As Double
        Get
            Return _Sum_RAKosten
        End Get
        Set(ByVal value As Double)
            _Sum_RAKosten = value
        End Set
    End Property
    Public Property Sum_TGZinsen As Double
        Get
            Return _Sum_TGZinsen
        End Get
        Set(ByVal value As Double)
            _Sum_TGZinsen = value
        End Set
    End Property
    Public Property Sum_Zahlung As Double
        Get
            Return _Sum_Zahlung
        End Get
        Set(ByVal value As Double)
            _Sum_Zahlung = value
        End Set
    End Property
    Public Property VBgebucht As Boolean
        Get
            Return _VBgebucht
        End Get
        Set(ByVal value As Boolean)
            _VBgebucht = value
        End Set
    End Property
    Public Property VBgebuchtAm As String
        Get
            Return _VBgebuchtAm
        End Get
        Set(ByVal value As String)
            _VBgebuchtAm = value
        End Set
    End Property
    Public Property VBZahlungAm As String
        Get
            Return _VBZahlungAm
        End Get
        Set(ByVal value As String)
            _VBZahlungAm = value
        End Set
    End Property
    Public Property Verzugsschaden As Boolean
        Get
            Return _Verzugsschaden
        End Get
        Set(ByVal value As Boolean)
            _Verzugsschaden = value
        End Set
    End Property
    Public Property Zahlung_MB_VB As Double
        Get
            Return _Zahlung_MB_VB
        End Get
        Set(ByVal value As Double)
            _Zahlung_MB_VB = value
        End Set
    End Property
    Public Property ZahlungHFnr As Integer
        Get
            Return _ZahlungHFnr
        End Get
        Set(ByVal value As Integer)
            _ZahlungHFnr = value
        End Set
    End Property
    Public Property ZinsDatumBis As String
        Get
            Return _ZinsDatumBis
        End Get
        Set(ByVal value As String)
            _ZinsDatumBis = value
        End Set
    End Property
    Public Property ZinsDatumVon As String
        Get
            Return _ZinsDatumVon
        End Get
        Set(ByVal value As String)
            _ZinsDatumVon = value
        End Set
    End Property
End Class

''' <summary>
''' Five public Double fields with no properties or logic. A new instance holds 0 in each, and
''' callers read and write the fields directly.
''' </summary>
<System.Obsolete()>
Public Class ClsMBInfoNF
    Public Inkassokosten As Double
    Public Auskuenfte As Double
    Public Mahnkosten As Double
    Public BankRuecklast As Double
    Public Portokosten As Double
End Class
''' <summary>
''' Public-field record in which amounts are Double. The account numbers SachKtoNr and FinKtoNr are
''' kept as strings, so leading zeros or non-digit characters survive unchanged.
''' </summary>
<System.Obsolete()>
Public Class ClsMB_Buch_Dat
    Public AktGerkoBuText As String
    Public AktRaGebBetrag As Double
    Public AktRaGebBuText As String
    Public SachKtoNr As String
    Public FinKtoNr As String
    Public JouAuslagBetrag As Double
    Public FokGerkoBuText As String
    Public FokRagebBetrag As Double
    Public FokRaGebBuText As String
    Public FokAuslagen As Double
    Public FokMwSt As Double
    Public sArtBescheid As String
End Class
''' <summary>
''' Auto-implemented properties hold the values. Clear and Clone are the only methods, and both work
''' member by member on properties they name explicitly. A property added to the class must
''' therefore also be added to both methods if it is to be reset and copied.
''' </summary>
Public Class ClsStorno
    Public Property AktenkontoGebühr() As Double
    Public Property AktenkontoStreitwert() As Double
    Public Property AnrechnungsGebühr() As Double
    Public Property AnrechnungsStreitwert() As Double
    Public Property AnrechnungsZehntelSatz() As Double
    Public Property MahnschreibenGebührGebuchtInAktenkonto() As Boolean
    Public Property MahnschreibenGebührStorniert() As Boolean
    Public Property Berechnungsgrundlage() As zv.Core.ZvTypes.BerechnungsartEnum
    ''' <summary>
    ''' Datum and Zinsdatum are nullable, so Nothing means "no date" and is distinct from any real
    ''' date. Callers must test HasValue before reading Value.
    ''' </summary>
    Public Property Datum() As Date?
    Public Property FokoGebühr() As Double
    Public Property FokoStreitwert() As Double
    Public Property FokoAuslagen() As Double
    Public Property FokoMehrwertsteuerBetrag() As Double
    Public Property RestGebühr() As Double
    Public Property Buchungstext() As String
    Public Property Vollstreckungskosten() As Double
    Public Property ZehntelSatz() As Double
    Public Property Gebühr2300Verzinslich() As Boolean = False
    Public Property Zinsdatum() As Date? = Nothing
    Public Property Zinsbeginn() As ZV.Core.Zinsbeginn

    ''' <summary>
    ''' Resets the named properties in place, so other holders of a reference to this object see the
    ''' cleared values. A new instance and a cleared one are not identical. A new instance leaves
    ''' Berechnungsgrundlage at the type's default and Buchungstext at Nothing, while Clear sets
    ''' MahngebührRvg2013 and String.Empty.
    ''' </summary>
    Public Sub Clear()
        AktenkontoGebühr = 0
        AktenkontoStreitwert = 0
        AnrechnungsGebühr = 0
        AnrechnungsStreitwert = 0
        AnrechnungsZehntelSatz = 0
        MahnschreibenGebührGebuchtInAktenkonto = False
        MahnschreibenGebührStorniert = False
        Berechnungsgrundlage = zv.Core.ZvTypes.BerechnungsartEnum.MahngebührRvg2013
        Datum = Nothing
        FokoGebühr = 0
        FokoStreitwert = 0
        FokoAuslagen = 0
        FokoMehrwertsteuerBetrag = 0
        RestGebühr = 0
        ' Clear uses String.Empty rather than Nothing, so after Clear, code can call string
        ' methods on Buchungstext without a Nothing check.
        Buchungstext = String.Empty
        Vollstreckungskosten = 0
        ZehntelSatz = 0
        Gebühr2300Verzinslich = False
        Zinsdatum = Nothing
    End Sub

    ''' <summary>
    ''' Builds a new object with an initializer that copies each named property. The Double, Boolean
    ''' and nullable Date values are copied by value, and Buchungstext is an immutable .NET String,
    ''' so setting a property on one object does not change the other. Example: after
    ''' clone.FokoGebühr = 10, the source keeps its previous FokoGebühr.
    ''' </summary>
    Public Function Clone() As ClsStorno
        Return New ClsStorno() With {
            .AktenkontoGebühr = Me.AktenkontoGebühr,
            .AktenkontoStreitwert = Me.AktenkontoStreitwert,
            .AnrechnungsGebühr = Me.AnrechnungsGebühr,
            .AnrechnungsStreitwert = Me.AnrechnungsStreitwert,
            .AnrechnungsZehntelSatz = Me.AnrechnungsZehntelSatz,
            .MahnschreibenGebührGebuchtInAktenkonto = Me.MahnschreibenGebührGebuchtInAktenkonto,
            .MahnschreibenGebührStorniert = Me.MahnschreibenGebührStorniert,
            .Berechnungsgrundlage = Me.Berechnungsgrundlage,
            .Datum = Me.Datum,
            .FokoGebühr = Me.FokoGebühr,
            .FokoStreitwert = Me.FokoStreitwert,
            .FokoAuslagen = Me.FokoAuslagen,
            .FokoMehrwertsteuerBetrag = Me.FokoMehrwertsteuerBetrag,
            .RestGebühr = Me.RestGebühr,
            .Buchungstext = Me.Buchungstext,
            .Vollstreckungskosten = Me.Vollstreckungskosten,
            .ZehntelSatz = Me.ZehntelSatz,
            .Gebühr2300Verzinslich = Me.Gebühr2300Verzinslich,
            .Zinsdatum = Me.Zinsdatum
            }
    End Function
End Class

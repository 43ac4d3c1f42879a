' Models single cost entries (collection fees, copies, travel costs, time-based fees) and the rows
' used for reports and statistics, all derived from clsKostenItem. The input setters in Kopien,
' Reisekosten and Zeithonorar each call a private berechneBetrag, which rewrites the inherited
' Betrag. Because of this, Betrag always reflects the field values and the SubType as they stood
' at the last input assignment. Each Berechnung getter rebuilds its calculation text from the
' fields on every read. clsMainReport spreads Betrag into per-category display columns and sums
' rows through addValuesTo. clsZHStatistik adds every assigned amount into month buckets, split
' into open and billed.
Imports talrevik.central.routines
Imports talrevik.business.fib.Rechnungen.modCommon


Namespace Kosten
    ''' <summary>
    ''' Holds the business value and notary text of a collection-fee entry. Neither setter touches
    ''' the inherited Betrag, so the amount has to be assigned separately.
    ''' </summary>
    Public Class Hebegebuehr
        Inherits clsKostenItem
        Implements IHebeGebProperties

        Private m_GeschaeftsWert As Decimal = 0.0
        Private m_Notariat As String = String.Empty

#Region "IKostenItem Members"

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByRef Parent As IKostenDaten)
            MyBase.New(Parent)
        End Sub

#End Region

#Region " IHebeGebProperties Members"

        Public Property Geschaeftswert() As Decimal Implements IHebeGebProperties.Geschaeftswert
            Get
                Return Me.m_GeschaeftsWert
            End Get
            Set(ByVal Value As Decimal)
                Me.m_GeschaeftsWert = Value
            End Set
        End Property
        Public Property Notariat() As String Implements IHebeGebProperties.Notariat
            Get
                Return Me.m_Notariat
            End Get
            Set(ByVal Value As String)
                Me.m_Notariat = Value
            End Set
        End Property
#End Region
    End Class

    ''' <summary>
    ''' A copy entry keeps either a fixed amount or a page count in Betrag, depending on whether
    ''' KopieBetrag is positive; see berechneBetrag.
    ''' </summary>
    Public Class Kopien
        Inherits clsKostenItem
        Implements IKopienProperties

        Private _Berechnung As String = String.Empty
        Private _Anzahl As Integer = 0
        Private _KopieBetrag As Decimal = 0
        Private _AnzahlFarbe As Integer = 0
        Private _sGroupName As String = String.Empty

#Region "IKostenItem Members"

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByRef Parent As IKostenDaten)
            MyBase.New(Parent)
        End Sub

        ''' <summary>
        ''' XmlIgnore keeps this derived text out of XML. The getter works only from the subtype,
        ''' the counts and the current Betrag.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()>
        Public Overrides Property Berechnung As String
            Get
                Dim sText As String = String.Empty
                With Me
                    Select Case .SubType
                        ' Both incoming subtypes fall through with no statement, so their
                        ' calculation text is always empty.
                        Case eKostenUnterart.dtsEingangsGNotKG_A2, eKostenUnterart.dtsEingangsGNotKG_A3
                        Case eKostenUnterart.dtsKopienGNotKG_A3
                            ' For A3 copies with no fixed amount the black-and-white/colour split
                            ' is shown. A positive fixed amount shows the money value instead. A
                            ' negative KopieBetrag matches neither branch and yields an empty
                            ' text.
                            If ._KopieBetrag = 0 Then
                                sText = "s/w: " & (._Anzahl - ._AnzahlFarbe).ToString & " Farbe: " & ._AnzahlFarbe.ToString
                            ElseIf ._KopieBetrag > 0 Then
                                sText = "Kosten: " & .Betrag.ToString("N2")
                            End If
                        Case Else
                            ' Black-and-white pages are derived as total minus colour. Example:
                            ' Anzahl 10 and AnzahlFarbe 3 give "s/w: 7 Farbe: 3".
                            sText = "s/w: " & (._Anzahl - ._AnzahlFarbe).ToString & " Farbe: " & ._AnzahlFarbe.ToString
                    End Select
                End With

                Return sText

            End Get
            Set(ByVal Value As String)
                Me._Berechnung = Value
            End Set
        End Property

#End Region

#Region "IKopienProperties Members"

        ''' <summary>
        ''' Each of the three count/amount setters re-runs berechneBetrag, so the order in which
        ''' Anzahl, AnzahlFarbe and KopieBetrag are assigned does not change the final Betrag.
        ''' </summary>
        Public Property Anzahl As Integer Implements IKopienProperties.Anzahl
            Get
                Return Me._Anzahl
            End Get
            Set(ByVal Value As Integer)
                Me._Anzahl = Value
                berechneBetrag()
            End Set
        End Property
        Public Property KopieBetrag As Decimal Implements IKopienProperties.KopieBetrag
            Get
                Return Me._KopieBetrag
            End Get
            Set(ByVal value As Decimal)
                Me._KopieBetrag = value
                berechneBetrag()
            End Set
        End Property
        Public Property AnzahlFarbe As Integer Implements IKopienProperties.AnzahlFarbe
            Get
                Return Me._AnzahlFarbe
            End Get
            Set(ByVal Value As Integer)
                Me._AnzahlFarbe = Value
                berechneBetrag()
            End Set
        End Property
        Public Property GroupName As String Implements IKopienProperties.GroupName
            Get
                Return Me._sGroupName
            End Get
            Set(ByVal Value As String)
                ' The incoming text is filtered, so only the part between Group tags is stored
                ' when such tags are present.
                Me._sGroupName = ExtractGroupName(Value)
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Returns the text between the first "&lt;Group&gt;" and the first "&lt;/Group&gt;".
        ''' Example: "ab&lt;Group&gt;X&lt;/Group&gt;cd" returns "X" and leaves sSource as "abcd".
        ''' </summary>
        Private Function ExtractGroupName(ByRef sSource As String) As String
            Dim sGroup As String = String.Empty
            If sSource IsNot Nothing AndAlso sSource.Contains("<Group>") Then
                ' Builds the closing tag "</Group>" from the opening tag.
                Dim EndTag As String = "<Group>".Replace("<", "</")
                ' A missing end tag gives IndexOf -1, and an end tag placed before the start tag
                ' also fails this test. In both cases an empty group name is returned.
                If sSource.IndexOf("<Group>") < sSource.IndexOf(EndTag) Then
                    Dim iStart As Integer
                    iStart = sSource.IndexOf("<Group>") + "<Group>".Length
                    sGroup = sSource.Substring(iStart, sSource.IndexOf(EndTag) - iStart)
                    ' Cuts the tagged block out of sSource through ByRef. Called from the
                    ' GroupName setter, this only changes the setter's own Value parameter.
                    sSource = sSource.Substring(0, sSource.IndexOf("<Group>")) + sSource.Substring(sSource.IndexOf(EndTag) + EndTag.Length)
                End If
            Else
                ' Without an opening tag the whole input is returned unchanged, including Nothing.
                sGroup = sSource
            End If
            Return sGroup
        End Function

        ''' <summary>
        ''' A positive fixed amount wins. Otherwise Betrag becomes the plain page count, e.g. Anzahl
        ''' 12 gives Betrag 12. AnzahlFarbe plays no part in the amount.
        ''' </summary>
        Private Sub berechneBetrag()
            If _KopieBetrag > 0 Then
                Me.Betrag = _KopieBetrag
            Else
                Me.Betrag = _Anzahl
            End If
        End Sub



    End Class

    ''' <summary>
    ''' A travel entry charges kilometres times a per-km rate, scaled by a share such as 1/2. The
    ''' Porto subtype reuses the share but keeps an externally set Betrag.
    ''' </summary>
    Public Class Reisekosten
        Inherits clsKostenItem
        Implements IKMProperties

        Private _Berechnung As String = String.Empty
        Private _Kilometer As Single
        Private _KMSatz As Decimal
        ''' <summary>
        ''' The share is kept twice, as "Zaehler/Nenner" text and as two integers. The Anteil setter
        ''' and berechneBetrag keep the two in step, starting at 1/1.
        ''' </summary>
        Private _Anteil As String = "1/1"
        Private _AnteilZaehler As Integer = 1
        Private _AnteilNenner As Integer = 1
#Region "IKostenItem Members"

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByRef Parent As IKostenDaten)
            MyBase.New(Parent)
        End Sub

        <System.Xml.Serialization.XmlIgnore()>
        Public Overrides Property Berechnung As String
            Get
                Dim sText As String = String.Empty
                ' For Porto, Betrag already holds the shared amount. Multiplying by Nenner/Zaehler
                ' rebuilds the full amount for display. Example: Betrag 10 with share 1/2 shows
                ' 20,00 formatted as currency, followed by " * 1/2".
                If Me.SubType = eKostenUnterart.dtsPorto Then
                    If _AnteilNenner > 0 Then
                        sText = FormatCurrency(Me.Betrag * _AnteilNenner / _AnteilZaehler, 2)
                        sText &= " * " & _AnteilZaehler & "/" & _AnteilNenner
                    End If
                Else
                    ' The rate is passed through RoundKfm with precision 2, the same way
                    ' berechneBetrag uses it, so the text and the amount rest on the same rate.
                    sText = FormatNumber(Me._Kilometer, 0) & " km * " & RoundKfm(Me._KMSatz, 2) & " " & g_sEuro & "/km"
                    If _AnteilNenner > 0 Then
                        sText &= " * " & _AnteilZaehler & "/" & _AnteilNenner
                    End If
                End If
                Return sText
            End Get
            Set(ByVal Value As String)
                Me._Berechnung = Value
            End Set

        End Property

#End Region

#Region "IKMProperties Members"

        Public Property Kilometer As Single Implements IKMProperties.Kilometer
            Get
                Return Me._Kilometer
            End Get
            Set(ByVal Value As Single)
                Me._Kilometer = Value
                berechneBetrag()
            End Set
        End Property
        Public Property KMSatz As Decimal Implements IKMProperties.KMSatz
            Get
                Return Me._KMSatz

            End Get
            Set(ByVal Value As Decimal)
                Me._KMSatz = Value
                berechneBetrag()
            End Set
        End Property
        Public Property Anteil As String Implements IKMProperties.Anteil
            Get
                Return Me._Anteil
            End Get
            Set(ByVal Value As String)
                Me._Anteil = Value
                Dim cTrenner As Char = "/"c
                ' Text without "/" leaves both counters unchanged; only the text field is
                ' replaced.
                If Value.Contains(cTrenner) Then
                    Dim ArrTemp() As String = Value.Split(cTrenner)
                    ' Integer.Parse throws on parts that are not integers. Segments after the
                    ' second are ignored ("1/2/3" gives 1 and 2). Unlike the counter setters, this
                    ' path does not raise zero or negative values to 1.
                    _AnteilZaehler = Integer.Parse(ArrTemp(0))
                    _AnteilNenner = Integer.Parse(ArrTemp(1))
                End If
                ' Recalculating here also rewrites _Anteil from the parsed counters in the
                ' non-Porto case, which normalises text such as " 1/ 2".
                berechneBetrag()
            End Set
        End Property
        ''' <summary>
        ''' The counters are XmlIgnore, so only the Anteil text carries the share in XML. On
        ''' loading, the Anteil setter restores both counters.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()>
        Public Property AnteilZaehler As Integer Implements IKMProperties.AnteilZaehler
            Get
                Return Me._AnteilZaehler

            End Get
            Set(ByVal Value As Integer)
                ' Math.Max raises 0 or negative input to 1, so these two setters can never produce
                ' a zero denominator.
                Me._AnteilZaehler = Math.Max(1, Value)
                berechneBetrag()
            End Set
        End Property
        <System.Xml.Serialization.XmlIgnore()>
        Public Property AnteilNenner As Integer Implements IKMProperties.AnteilNenner
            Get
                Return Me._AnteilNenner

            End Get
            Set(ByVal Value As Integer)
                Me._AnteilNenner = Math.Max(1, Value)
                berechneBetrag()
            End Set
        End Property
#End Region


        Private Sub berechneBetrag()
            ' Porto amounts are left untouched, so for that subtype Betrag comes only from direct
            ' assignment.
            If Me.SubType <> eKostenUnterart.dtsPorto Then
                ' Example: 120 km at a rate of 0.30 gives 36. With share 1/2 the next step halves
                ' it to 18.
                Me.Betrag = Me._Kilometer * CSng(RoundKfm(Me._KMSatz, 2))
                If _AnteilNenner > 0 Then
                    ' Integer "/" in VB yields a Double, so 1/3 becomes 0.333… before CDec and the
                    ' amount is not rounded here.
                    Me.Betrag *= CDec(_AnteilZaehler / _AnteilNenner)
                End If
                ' Re-syncs the text form with the counters, so Anteil reads "2/3" after
                ' AnteilZaehler and AnteilNenner are set separately.
                _Anteil = _AnteilZaehler.ToString() & "/" & _AnteilNenner.ToString()
            End If
        End Sub

    End Class

    ''' <summary>
    ''' A time-based fee: minutes come from Parse or Minuten, and Betrag is minutes/60 times the
    ''' hourly rate in HonorarBetrag.
    ''' </summary>
    Public Class Zeithonorar
        Inherits clsKostenItem
        Implements IZHProperties

        Private _Berechnung As String = String.Empty
        ''' <summary>
        ''' Nothing for DateTime is DateTime.MinValue at midnight. Berechnung treats a short time of
        ''' "00:00" as unset.
        ''' </summary>
        Private _ZeitDauer As DateTime = Nothing
        Private _ZeitVon As DateTime = Nothing
        Private _ZeitBis As DateTime = Nothing
        Private _ZeitEinheit As Double = 0.0
        Private _Minuten As Integer = 0
        Private _Abrechenbar As Boolean = True
        Private _HonorarSchluessel As String = String.Empty 'Honorar Kennzeichen bzw. Änderungsbedingt dCutoffNr 
        Private _HonorarBetrag As Double = 0.0 'Honorarbetrag

#Region "IKostenItem Members"

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByRef Parent As IKostenDaten)
            MyBase.New(Parent)
        End Sub


        <System.Xml.Serialization.XmlIgnore()>
        Public Overrides Property Berechnung As String
            Get
                Dim sText As String = String.Empty

                ' Branch priority is a decimal unit count first, then a duration, then a from–to
                ' range with both ends set. Only the first branch found is shown.
                If _ZeitEinheit > 0 Then
                    sText = _ZeitEinheit.ToString("N2") & " = " & _Minuten & " min * " & _HonorarBetrag.ToString("N2") & " " & If(g_bIstEuroZeit, g_sEuro, " DM") & "/h"
                ElseIf Not _ZeitDauer.ToShortTimeString.Equals("00:00") Then
                    ' Unlike the other two branches, the duration branch always uses g_sEuro and
                    ' ignores g_bIstEuroZeit.
                    sText = FormatDateTime(_ZeitDauer, vbShortTime) & " = " & _Minuten & " min * " & _HonorarBetrag.ToString("N2") & " " & g_sEuro & "/h"
                ElseIf Not (_ZeitVon.ToShortTimeString.Equals("00:00") = True Or _ZeitBis.ToShortTimeString.Equals("00:00") = True) Then
                    sText = FormatDateTime(_ZeitVon, vbShortTime) & "-" & FormatDateTime(_ZeitBis, vbShortTime) & " = " & _Minuten & " min * " & _HonorarBetrag.ToString("N2") & " " & (If(g_bIstEuroZeit, g_sEuro, " DM")) & "/h"
                End If

                ' A zero amount together with zero minutes blanks any text built above.
                If Me.Betrag = 0 And _Minuten = 0 Then
                    sText = ""
                End If

                Return sText
            End Get
            Set(ByVal Value As String)
                Me._Berechnung = Value
            End Set
        End Property

#End Region

#Region " IZHProperties Members"

        Public Property HonorarSchluessel() As String Implements IZHProperties.HonorarSchluessel
            Get
                Return Me._HonorarSchluessel
            End Get
            Set(ByVal Value As String)
                Me._HonorarSchluessel = Value
                ' Copies the key into the inherited Honorarschl as well, so both always carry the
                ' same value after assignment.
                Me.Honorarschl = Me._HonorarSchluessel
            End Set
        End Property
        Public Property HonorarBetrag() As Double Implements IZHProperties.HonorarBetrag
            Get
                Return Me._HonorarBetrag
            End Get
            Set(ByVal Value As Double)
                Me._HonorarBetrag = Value
                ' Changing the rate recalculates Betrag from the current _Minuten.
                berechneBetrag()
            End Set
        End Property
        ''' <summary>
        ''' Returns the rounded minutes but does not assign Minuten, so the caller must store the
        ''' result to update Betrag. s2 must not be Nothing; an empty s2 selects single-value mode.
        ''' </summary>
        Public Function Parse(ByVal s1 As String, ByVal s2 As String) As Integer Implements IZHProperties.Parse
            Dim culture As System.Globalization.CultureInfo
            culture = System.Globalization.CultureInfo.CreateSpecificCulture("de-DE")
            Dim Minutes As Integer
            'treat it as minutes?
            If s2.Length = 0 Then
                If s1.Contains(":") Then
                    If s1.Contains(" ") Then
                        ' Drops everything up to the first space, so a leading date part before
                        ' the time is ignored.
                        s1 = s1.Substring(s1.IndexOf(" ") + 1)
                    End If
                    _ZeitDauer = DateTime.Parse(s1, culture)
                    Dim zeroTime As DateTime
                    zeroTime = DateTime.Parse("00:00", culture)
                    ' Both parses fill in the same current date, so the tick difference is just
                    ' the time of day. Example: "1:30" gives 90 minutes.
                    Dim ts As New TimeSpan(_ZeitDauer.Ticks - zeroTime.Ticks)
                    Minutes = CInt(ts.TotalMinutes)
                    Minutes = zeitRundung(Minutes)
                Else
                    ' The leading "0" makes "" and ".5" parseable, and "." becomes ",".
                    ' Single.Parse uses the current culture, so the comma is only a decimal
                    ' separator where that culture uses one. Example: "1.5" gives 1,5 units, which
                    ' the next line turns into 90 minutes.
                    _ZeitEinheit = Single.Parse("0" & s1.Replace(".", ","))
                    'now calculate the minutes
                    Minutes = CInt(_ZeitEinheit * 60)
                    Minutes = zeitRundung(Minutes)
                End If
            ElseIf s1.Contains(":") And s2.Contains(":") Then
                _ZeitVon = DateTime.Parse(s1, culture)
                _ZeitBis = DateTime.Parse(s2, culture)

                ' von and bis receive the times as "HH:mm" text, but only when the parsed value is
                ' later than DateTime.MinValue.
                If _ZeitVon > DateTime.MinValue Then von = _ZeitVon.ToString("HH:mm")
                If _ZeitBis > DateTime.MinValue Then bis = _ZeitBis.ToString("HH:mm")

                ' An end time earlier than the start is taken as the next day. Example: 22:00 to
                ' 01:30 becomes 210 minutes.
                If _ZeitBis.Ticks - _ZeitVon.Ticks < 0 Then
                    _ZeitBis = _ZeitBis.AddDays(1)
                End If

                Dim ts As New TimeSpan(_ZeitBis.Ticks - _ZeitVon.Ticks)
                Minutes = CInt(ts.TotalMinutes)
                Minutes = zeitRundung(Minutes)
            Else
                ' Two values without a colon in each give 0 minutes.
                Minutes = 0
            End If

            Return Minutes
        End Function
        ''' <summary>
        ''' Rounds minutes by a "first|second" profile value. A non-zero first value rounds up to
        ''' its multiple, e.g. 15 turns 37 into 45. Only when the first value is 0 does the second
        ''' value round down, e.g. 10 turns 37 into 30.
        ''' </summary>
        Private Function zeitRundung(ByVal minutes As Integer) As Integer
            ' The default "J" contains no "|", so without a profile entry the minutes pass through
            ' unchanged.
            Dim s As String = RAMain.RAGetProfile("Zeithonorar", "Rundung", "J", "32Geb.ini")
            Dim nMinAbrechenbar As Integer
            Dim nMinAufrunden As Integer

            If InStr(s, "|") > 0 Then
                ' The "0" prefix makes an empty part read as 0 through Val.
                nMinAbrechenbar = Val("0" & Left(s, InStr(s, "|") - 1))
                nMinAufrunden = Val("0" & Mid(s, InStr(s, "|") + 1))
                If nMinAbrechenbar > 0 Then
                    Dim rest As Integer = minutes Mod nMinAbrechenbar
                    If rest > 0 Then
                        minutes = minutes + (nMinAbrechenbar - rest)
                    End If
                ElseIf nMinAufrunden > 0 Then
                    Dim rest As Integer = minutes Mod nMinAufrunden
                    If rest > 0 Then
                        minutes = minutes - rest
                    End If
                End If
            End If
            zeitRundung = minutes
        End Function
        Public Property ZeitDauer() As DateTime Implements IZHProperties.ZeitDauer
            Get
                Return _ZeitDauer
            End Get
            Set(ByVal Value As DateTime)
                _ZeitDauer = Value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnore()>
        Public Property ZeitDauerTS() As TimeSpan Implements IZHProperties.ZeitDauerTS
            Get
                ' The duration is the raw DateTime ticks, so a time stored on the minimum date
                ' converts to exactly that duration.
                Return New TimeSpan(_ZeitDauer.Ticks)
            End Get
            Set(ByVal Value As TimeSpan)
                _ZeitDauer = New DateTime(Value.Ticks)
            End Set

        End Property
        Public Property ZeitVon() As DateTime Implements IZHProperties.ZeitVon
            Get
                Return _ZeitVon
            End Get
            Set(ByVal Value As DateTime)
                _ZeitVon = Value
            End Set
        End Property
        Public Property ZeitBis() As DateTime Implements IZHProperties.ZeitBis
            Get
                Return _ZeitBis
            End Get
            Set(ByVal Value As DateTime)
                Me._ZeitBis = Value
            End Set
        End Property
        Public Property ZeitEinheit() As Double Implements IZHProperties.ZeitEinheit
            Get
                Return Me._ZeitEinheit
            End Get
            Set(ByVal Value As Double)
                Me._ZeitEinheit = Value
            End Set
        End Property
        Public Property Minuten() As Integer Implements IZHProperties.Minuten
            Get
                Return Me._Minuten
            End Get
            Set(ByVal Value As Integer)
                ' Values below Mindestzeit are raised to it before storing, so 0 cannot be set
                ' once Mindestzeit is positive.
                If Value < Mindestzeit Then Value = Mindestzeit
                Me._Minuten = Value
                ' Mirrors the minutes into the inherited Min, which clsMainReport.addValuesTo
                ' sums.
                Me.Min = Me._Minuten
                berechneBetrag()
            End Set
        End Property
        Public Property Abrechenbar() As Boolean Implements IZHProperties.Abrechenbar
            Get
                Return Me._Abrechenbar
            End Get
            Set(ByVal Value As Boolean)
                Me._Abrechenbar = Value
            End Set
        End Property

#End Region

        Private Sub berechneBetrag()
            ' Rounds to cents with banker's rounding. Example: 45 minutes at 200 gives 150.00, and
            ' 7 minutes at 100 gives 11.67.
            Me.Betrag = CDec(Math.Round(CDbl(_Minuten) / 60 * _HonorarBetrag, 2, MidpointRounding.ToEven))
        End Sub

    End Class

    ''' <summary>
    ''' A report row. Setting Betrag also writes a display text into the column for the row's cost
    ''' type, and addValuesTo adds one row into another.
    ''' </summary>
    Public Class clsMainReport
        Inherits clsKostenItem
        Implements IReportGroups, IKopienProperties

        Private m_dPost As String = String.Empty
        Private m_dAblicht As String = String.Empty
        Private m_dReise As String = String.Empty
        Private m_dZeit As String = String.Empty
        Private m_dHebegeb As String = String.Empty
        Private m_dHonorarAusl As String = String.Empty
        Private m_dInternet As String = String.Empty
        Private _iAnzahl As Integer = 0
        Private _AnzahlFarbe As Integer
        Private _sGroupname As String = String.Empty
        Private _dKopieBetrag As Decimal = 0

        ''' <summary>
        ''' When given, the source item's data is copied in through CopyTo after the parent is set.
        ''' </summary>
        Public Sub New(ByRef Parent As IKostenDaten, ByVal Item As IKostenItem)
            MyBase.New(Parent)
            If Item IsNot Nothing Then
                Item.CopyTo(Me)
            End If
        End Sub
        ''' <summary>
        ''' These overrides only pass through to the base so that DisplayName can label the report
        ''' columns.
        ''' </summary>
        <System.ComponentModel.DisplayName("abg.")>
        Public Overrides Property abgerechnet As Boolean
            Get
                Return MyBase.abgerechnet
            End Get
            Set(ByVal Value As Boolean)
                MyBase.abgerechnet = Value
            End Set
        End Property

        Public Overrides Property Datum As DateTime
            Get
                Return MyBase.Datum
            End Get
            Set(ByVal Value As DateTime)
                MyBase.Datum = Value
            End Set
        End Property

        <System.ComponentModel.DisplayName("Kostenart")>
        Public Overrides Property TypeKey As String
            Get
                Return MyBase.TypeKey
            End Get
            Set(ByVal Value As String)
                MyBase.TypeKey = Value
            End Set
        End Property

        <System.ComponentModel.DisplayName("Bezeichnung")>
        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal Value As String)
                MyBase.Text = Value
            End Set
        End Property

        ''' <summary>
        ''' The column properties hold preformatted text, not numbers; the Betrag setter fills them.
        ''' </summary>
        <System.ComponentModel.DisplayName("Post/Tele.")>
        Public Overloads Property Postauslagen() As String _
            Implements IReportGroups.Postauslagen
            Get
                Return Me.m_dPost
            End Get
            Set(ByVal Value As String)
                Me.m_dPost = Value
            End Set
        End Property

        <System.ComponentModel.DisplayName("Ablicht.")>
        Public Overloads Property Ablichtungen() As String _
            Implements IReportGroups.Ablichtungen
            Get
                Return Me.m_dAblicht
            End Get
            Set(ByVal Value As String)
                Me.m_dAblicht = Value
            End Set
        End Property

        <System.ComponentModel.DisplayName("Reisekosten")>
        Public Overloads Property Reisekosten() As String _
            Implements IReportGroups.Reisekosten
            Get
                Return Me.m_dReise
            End Get
            Set(ByVal Value As String)
                Me.m_dReise = Value
            End Set
        End Property

        <System.ComponentModel.DisplayName("Zeithonorar")>
        Public Overloads Property Zeithonorar() As String _
            Implements IReportGroups.Zeithonorar
            Get
                Return Me.m_dZeit
            End Get
            Set(ByVal Value As String)
                Me.m_dZeit = Value
            End Set
        End Property

        <System.ComponentModel.DisplayName("Hebegebühr")>
        Public Overloads Property Hebegebuehren() As String _
            Implements IReportGroups.Hebegebuehren
            Get
                Return Me.m_dHebegeb
            End Get
            Set(ByVal Value As String)
                Me.m_dHebegeb = Value
            End Set
        End Property

        <System.ComponentModel.DisplayName("Honorarausl.")>
        Public Overloads Property Honorarauslagen() As String _
            Implements IReportGroups.Honorarauslagen
            Get
                Return Me.m_dHonorarAusl
            End Get
            Set(ByVal Value As String)
                Me.m_dHonorarAusl = Value
            End Set
        End Property

        <System.ComponentModel.DisplayName("Internet")>
        Public Overloads Property Internet() As String _
            Implements IReportGroups.Internet
            Get
                Return Me.m_dInternet
            End Get
            Set(ByVal Value As String)
                Me.m_dInternet = Value
            End Set
        End Property

        <System.ComponentModel.DisplayName("Netto/Stck.")>
        Public Overrides ReadOnly Property DisplayBetrag As String
            Get
                Return MyBase.DisplayBetrag
            End Get
        End Property

        ''' <summary>
        ''' Hidden from property grids because the amount appears through the per-type column texts.
        ''' </summary>
        <System.ComponentModel.Browsable(False)>
        Public Overrides Property Betrag() As Decimal
            Get
                Return MyBase.Betrag
            End Get
            Set(ByVal Value As Decimal)
                ' Only the column that matches the current Type is written. Types not listed here
                ' get no column text but still reach the base amount.
                Select Case Me.Type
                    Case eKostenArt.dtPorto, eKostenArt.dtAuslage, eKostenArt.dtTelefon
                        Me.Postauslagen = ToDisplayValue(Value)
                    Case eKostenArt.dtKopie, eKostenArt.dtEDatei
                        ' Any ",00" is removed from the copy column text, since for copies Betrag
                        ' can be a plain page count.
                        Me.Ablichtungen = ToDisplayValue(Value).Replace(",00", "")
                    Case eKostenArt.dtReise
                        Me.Reisekosten = ToDisplayValue(Value)
                    Case eKostenArt.dtZeithonorar
                        Me.Zeithonorar = ToDisplayValue(Value)
                    Case eKostenArt.dtOnline
                        Me.Internet = ToDisplayValue(Value)
                    Case eKostenArt.dtHebegebuehr
                        Me.Hebegebuehren = ToDisplayValue(Value)
                    Case eKostenArt.dtHonorarauslagen
                        Me.Honorarauslagen = ToDisplayValue(Value)
                End Select
                MyBase.Betrag = Value
            End Set
        End Property

        ''' <summary>
        ''' Adds this row's minutes, amounts, gross and VAT into Item, except for copy rows, and
        ''' returns this row rather than Item.
        ''' </summary>
        Public Function addValuesTo(ByRef Item As clsMainReport) As clsMainReport
            If Me.Type <> eKostenArt.dtKopie Then
                Item.Min += Me.Min
                With Item
                    Dim iArt As eKostenArt = .Type
                    ' Item's Type is switched to this row's type for the assignment, so that
                    ' Item's Betrag setter writes the summed total into this type's column. It is
                    ' then restored.
                    .Type = Me.Type
                    .Betrag += Me.Betrag
                    .Type = iArt
                    .BruttoBetrag += Me.BruttoBetrag
                    .MwStBetrag += Me.MwStBetrag
                End With

            End If
            Return Me
        End Function

#Region "kopien properties"

        ''' <summary>
        ''' These interface members are Private, so they can only be reached through an
        ''' IKopienProperties reference, e.g. when CopyTo fills them.
        ''' </summary>
        <System.ComponentModel.Browsable(False)>
        Private Property Anzahl As Integer Implements IKopienProperties.Anzahl
            Get
                Return _iAnzahl
            End Get
            Set(ByVal Value As Integer)
                _iAnzahl = Value
            End Set
        End Property

        <System.ComponentModel.Browsable(False)>
        Private Property AnzahlFarbe As Integer Implements IKopienProperties.AnzahlFarbe
            Get
                Return _AnzahlFarbe
            End Get
            Set(ByVal Value As Integer)
                _AnzahlFarbe = Value
            End Set
        End Property

        <System.ComponentModel.Browsable(False)>
        Private Property GroupName As String Implements IKopienProperties.GroupName
            Get
                Return _sGroupname
            End Get
            Set(ByVal Value As String)
                _sGroupname = Value
            End Set
        End Property

        <System.ComponentModel.Browsable(False)>
        Private Property KopieBetrag As Decimal Implements IKopienProperties.KopieBetrag
            Get
                Return Me._dKopieBetrag
            End Get
            Set(ByVal Value As Decimal)
                'this property is to used to move the amount if the reserve is only a single value
                Me._dKopieBetrag = Value
                ' A positive fixed copy amount clears the copy column text.
                If Value > 0 Then
                    Me.Ablichtungen = String.Empty
                End If
            End Set
        End Property


#End Region

    End Class

    ''' <summary>
    ''' These three report row types add nothing to clsKostenItem apart from a constructor that
    ''' copies a source item through IKostenItem.CopyTo.
    ''' </summary>
    Public Class clsPostausgangsbuch
        Inherits clsKostenItem
        Public Sub New(ByRef Parent As IKostenDaten, ByVal Item As clsKostenItem)
            MyBase.New(Parent)
            If Item IsNot Nothing Then
                CType(Item, IKostenItem).CopyTo(Me)
            End If
        End Sub
    End Class

    Public Class clsSammelAbr
        Inherits clsKostenItem
        Public Sub New(ByRef Parent As IKostenDaten, ByVal Item As clsKostenItem)
            MyBase.New(Parent)
            If Item IsNot Nothing Then
                CType(Item, IKostenItem).CopyTo(Me)
            End If
        End Sub
    End Class

    Public Class clsSBAbr
        Inherits clsKostenItem
        Public Sub New(ByRef Parent As IKostenDaten, ByVal Item As clsKostenItem)
            MyBase.New(Parent)
            If Item IsNot Nothing Then
                CType(Item, IKostenItem).CopyTo(Me)
            End If
        End Sub
    End Class

    ''' <summary>
    ''' A time-fee statistics row. Every assignment to Betrag adds the value into one of twelve
    ''' month buckets, open or billed; the monthly and total properties read them back.
    ''' </summary>
    Public Class clsZHStatistik
        Inherits clsKostenItem
        Public Sub New(ByRef Parent As IKostenDaten, ByVal Item As clsKostenItem)
            MyBase.New(Parent)
            If Item IsNot Nothing Then
                CType(Item, IKostenItem).CopyTo(Me)
            End If
        End Sub
        ''' <summary>
        ''' The bound 11 gives twelve elements, indexed by month minus one.
        ''' </summary>
        Private m_MonthValue(11) As Decimal
        Private m_MonthValue_Abgerechnet(11) As Decimal

        Public Property Januar() As Decimal
            Get
                Return Me.m_MonthValue(0)
            End Get
            Set(ByVal Value As Decimal)
                Me.m_MonthValue(0) = Value
            End Set
        End Property
        ''' <summary>
        ''' The billed buckets have no setter; they fill only through the Betrag setter.
        ''' </summary>
        Public ReadOnly Property Januar_Abgerechnet() As Decimal
            Get
                Return Me.m_MonthValue_Abgerechnet(0)
            End Get
        End Property
        Public Property Februar() As Decimal
            Get
                Return Me.m_MonthValue(1)
            End Get
            Set(ByVal Value As Decimal)
                Me.m_MonthValue(1) = Value
            End Set
        End Property
        Public ReadOnly Property Februar_Abgerechnet() As Decimal
            Get
                Return Me.m_MonthValue_Abgerechnet(1)
            End Get
        End Property
        Public Property Maerz() As Decimal
            Get
                Return Me.m_MonthValue(2)
            End Get
            Set(ByVal Value As Decimal)
                Me.m_MonthValue(2) = Value
            End Set
        End Property
        Public ReadOnly Property Maerz_Abgerechnet() As Decimal
            Get
                Return Me.m_MonthValue_Abgerechnet(2)
            End Get
        End Property
        Public Property April() As Decimal
            Get
                Return Me.m_MonthValue(3)
            End Get
            Set(ByVal Value As Decimal)
                Me.m_MonthValue(3) = Value
            End Set
        End Property
        Public ReadOnly Property April_Abgerechnet() As Decimal
            Get
                Return Me.m_MonthValue_Abgerechnet(3)
            End Get
        End Property
        Public Property Mai() As Decimal
            Get
                Return Me.m_MonthValue(4)
            End Get
            Set(ByVal Value As Decimal)
                Me.m_MonthValue(4) = Value
            End Set
        End Property
        Public ReadOnly Property Mai_Abgerechnet() As Decimal
            Get
                Return Me.m_MonthValue_Abgerechnet(4)
            End Get
        End Property
        Public Property Juni() As Decimal
            Get
                Return Me.m_MonthValue(5)
            End Get
            Set(ByVal Value As Decimal)
                Me.m_MonthValue(5) = Value
            End Set
        End Property
        Public ReadOnly Property Juni_Abgerechnet() As Decimal
            Get
                Return Me.m_MonthValue_Abgerechnet(5)
            End Get
        End Property
        Public Property Juli() As Decimal
            Get
                Return Me.m_MonthValue(6)
            End Get
            Set(ByVal Value As Decimal)
                Me.m_MonthValue(6) = Value
            End Set
        End Property
        Public ReadOnly Property Juli_Abgerechnet() As Decimal
            Get
                Return Me.m_MonthValue_Abgerechnet(6)
            End Get
        End Property
        Public Property August() As Decimal
            Get
                Return Me.m_MonthValue(7)
            End Get
            Set(ByVal Value As Decimal)
                Me.m_MonthValue(7) = Value
            End Set
        End Property
        Public ReadOnly Property August_Abgerechnet() As Decimal
            Get
                Return Me.m_MonthValue_Abgerechnet(7)
            End Get
        End Property
        Public Property September() As Decimal
            Get
                Return Me.m_MonthValue(8)
            End Get
            Set(ByVal Value As Decimal)
                Me.m_MonthValue(8) = Value
            End Set
        End Property
        Public ReadOnly Property September_Abgerechnet() As Decimal
            Get
                Return Me.m_MonthValue_Abgerechnet(8)
            End Get
        End Property
        Public Property Oktober() As Decimal
            Get
                Return Me.m_MonthValue(9)
            End Get
            Set(ByVal Value As Decimal)
                Me.m_MonthValue(9) = Value
            End Set
        End Property
        Public ReadOnly Property Oktober_Abgerechnet() As Decimal
            Get
                Return Me.m_MonthValue_Abgerechnet(9)
            End Get
        End Property
        Public Property November() As Decimal
            Get
                Return Me.m_MonthValue(10)
            End Get
            Set(ByVal Value As Decimal)
                Me.m_MonthValue(10) = Value
            End Set
        End Property
        Public ReadOnly Property November_Abgerechnet() As Decimal
            Get
                Return Me.m_MonthValue_Abgerechnet(10)
            End Get
        End Property
        Public Property Dezember() As Decimal
            Get
                Return Me.m_MonthValue(11)
            End Get
            Set(ByVal Value As Decimal)
                Me.m_MonthValue(11) = Value
            End Set
        End Property
        Public ReadOnly Property Dezember_Abgerechnet() As Decimal
            Get
                Return Me.m_MonthValue_Abgerechnet(11)
            End Get
        End Property

        ''' <summary>
        ''' The getter returns the base amount, which this setter never changes. Reading Betrag
        ''' therefore does not show the accumulated buckets.
        ''' </summary>
        Public Overrides Property Betrag() As Decimal
            Get
                Return MyBase.Betrag
            End Get
            Set(ByVal value As Decimal)
                ' With an invoice number the amount is booked by the invoice month into the billed
                ' buckets. Without one it is booked by the cost date's month into the open
                ' buckets.
                If CType(Me, IKostenItem).RgNr.Length > 0 Then
                    'nach Rechnungsdatum
                    Dim Monat As Integer = Me.getRgDate(CType(Me, IKostenItem).RgNr).Month
                    ' "+=" accumulates, so assigning 100 twice within the same month leaves 200 in
                    ' that bucket.
                    m_MonthValue_Abgerechnet(Monat - 1) += value
                Else
                    'nach Kostendatum
                    m_MonthValue(Me.Datum.Month - 1) += value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Sums the twelve open buckets; the billed ones are summed separately.
        ''' </summary>
        Public ReadOnly Property Summe() As Decimal
            Get
                Summe = 0
                For Each Wert In Me.m_MonthValue
                    Summe += Wert
                Next
            End Get
        End Property

        Public ReadOnly Property Summe_Abgerechnet() As Decimal
            Get
                Summe_Abgerechnet = 0
                For Each wert In Me.m_MonthValue_Abgerechnet
                    Summe_Abgerechnet += wert
                Next
            End Get
        End Property

        ''' <summary>
        ''' Numbers shorter than seven characters are read as an OLE Automation date serial. Longer
        ''' ones are looked up through Get_OPsatz, and its RgDatum text is parsed.
        ''' </summary>
        Private Function getRgDate(ByVal sRgNr As String) As DateTime
            ' This conversion runs before the Try, so a non-numeric number throws to the caller.
            Dim iRgDat As Double = Convert.ToDouble("0" & sRgNr)
            Dim Datum As Date
            ' Any exception in the lookup is swallowed, and so is a record that is not found.
            ' Datum then keeps the default date, whose Month is 1, so such amounts land in
            ' January.
            Try
                If sRgNr.Length < 7 Then
                    Datum = CDate(Date.FromOADate(iRgDat))
                Else
                    Dim OP As New galvolin.fib.OPliste.OPFunktionen
                    Dim Satz As galvolin.fib.OPliste.OPBuchSatz = OP.Get_OPsatz(sRgNr)
                    If Satz IsNot Nothing AndAlso Satz.RgNr.Length > 0 Then
                        Datum = Date.Parse(Satz.RgDatum)
                    End If
                End If
            Catch ex As Exception
            End Try
            Return Datum
        End Function

        ''' <summary>
        ''' The share values are stored only and are not calculated anywhere in this class.
        ''' </summary>
        Private _Anteil As Single = 0.0
        Public Property Anteil As Single
            Get
                Return _Anteil
            End Get
            Set(ByVal Value As Single)
                _Anteil = Value
            End Set
        End Property

        Private _Anteil_Abgerechnet As Single = 0.0
        Public Property Anteil_Abgerechnet As Single
            Get
                Return _Anteil_Abgerechnet
            End Get
            Set(ByVal Value As Single)
                _Anteil_Abgerechnet = Value
            End Set
        End Property
    End Class
End Namespace

' Holds the selection criteria for accounting evaluations and file lists as nested filter objects:
' from/to pairs (clsFilterItem), lists of accounts and numbers, option flags and special settings.
' clsFilter is the root, and each sub-filter is created on first read by its property getter, so
' callers can write through a getter such as sAktenNr.von without creating anything first. The
' Saldenliste constructor fills in ranges from the file years on record and from the runtime
' configuration. clsAktenDetailsFilter.IsMatch tests one file against the file criteria as a chain
' of gates. Change notification comes only from clsSpezialFilter.eAktoType, which clsFilter
' forwards as its own PropertyChanged.
Imports galvolin.stm
Imports galvolin.business.stammdaten
Imports System.ComponentModel
Imports System.Windows.Forms
Imports galvolin.central.globals

Namespace Fibu
Public Class clsFilter
    Public Event PropertyChanged()

    ''' <summary>
    ''' Runtime instance; only the Saldenliste constructor reads it, to get configuration entry
    ''' RADat(134).
    ''' </summary>
    Dim RAMain As galvolin.common.ramain.RARuntime = RAMain.Instance

    ''' <summary>
    ''' Sub-filter fields stay Nothing until their property getter is first read, and the getter
    ''' then creates them. A setter may store Nothing, and the next read then creates a new default
    ''' object in its place.
    ''' </summary>
    Private _AktenDetails As clsAktenDetailsFilter
    Private _sAktenNr As clsFilterItem(Of String)
    Private _iAdressNr As clsFilterItem(Of Integer)
    Private _dtDatum As clsFilterItem(Of Date)
    Private _iJahrgang As clsFilterItem(Of Integer)
    ''' <summary>
    ''' A plain Integer, unlike its neighbours: defaults to 0 and is never created lazily or
    ''' range-checked.
    ''' </summary>
    Private _iMonat As Integer
    Private _Rechnung As clsRechnungsFilter
    Private _Optionen As clsOptionenFilter
    Private _BetragsFilter As clsBetragsFilter
    ''' <summary>
    ''' WithEvents keeps _Spezial_PropertyChanged attached to whatever instance is stored here.
    ''' Assigning a new filter through the Spezial setter unhooks the old one and hooks the new one
    ''' automatically.
    ''' </summary>
    Private WithEvents _Spezial As clsSpezialFilter
    Private _iKontoNr As clsFilterItem(Of Integer)
    Private _sKontenUStErstattung As List(Of String)
    Private _sKontenUStZahlung As List(Of String)
    Private _lstKonten As List(Of String)
    Private m_cBetriebsergebnis As clsBetriebsergebnis

    ''' <summary>
    ''' Selects a preset in New(InitType); Saldenliste is its only value and the constructor's only
    ''' case.
    ''' </summary>
    Enum eInitType
        Saldenliste
    End Enum

    ''' <summary>
    ''' Stored in clsSpezialFilter.eSelection; nothing in this file branches on it.
    ''' </summary>
    Enum eSelectiontyp
        RgNr
        Adresse
        Akte
        Rgdatum
        Mahndatum
        OffBetrag
        MS
        RGBetrag
        Vorschuss
        Gutschrift
    End Enum

    Enum eSortdirection
        Ascendend
        Descendend
    End Enum

    ''' <summary>
    ''' Leaves every sub-filter to the defaults its lazy getter supplies.
    ''' </summary>
    Sub New()
    End Sub

    ''' <summary>
    ''' Saldenliste preset: the file range runs from file 1 of the first file year to the last file
    ''' of the last year, the date range runs from 1 January of the first year to today, and the
    ''' reference and SB ranges are opened fully.
    ''' </summary>
    Sub New(InitType As eInitType)
        Select Case InitType
            Case eInitType.Saldenliste
                Dim cAkto As New clsAktenroutinen
                Dim iAktenJahrgangVon As Integer
                Dim iAktenJahrgangBis As Integer
                ' Both year variables are passed to this call and read right after it, so it must
                ' leave usable years in them.
                cAkto.AktenDLL_AktenJahrgängeErmitteln(iAktenJahrgangVon, iAktenJahrgangBis)
                ' Substring(2) keeps the last two digits of a four-digit year, e.g. from-year 2015
                ' gives "1/15".
                Me.sAktenNr.von = "1/" & iAktenJahrgangVon.ToString.Substring(2)
                ' The last year is capped at the current year, e.g. 2031 becomes the current year
                ' before the last file number is fetched.
                iAktenJahrgangBis = If(iAktenJahrgangBis > Date.Today.Year, Date.Today.Year, iAktenJahrgangBis)
                ' Builds "<last file number>/<two-digit year>" using the capped year, so file
                ' number and year suffix refer to the same year.
                Me.sAktenNr.bis = cAkto.AktenDLL_LieferLetzteAktenNr(iAktenJahrgangBis) & "/" & iAktenJahrgangBis.ToString.Substring(2)

                ' Date.Parse uses the current culture, so the day-first dotted form "01.01.2015"
                ' must be accepted there.
                Me.dtDatum.von = Date.Parse("01.01." & iAktenJahrgangVon.ToString)
                Me.dtDatum.bis = Date.Today

                ' Two-digit strings "01".."99" cover every reference number written in the
                ' ToString("00") form that IsMatch uses.
                Me.AktenDetails.sRef.von = "01"
                Me.AktenDetails.sRef.bis = "99"
                ' When RADat(134) contains "S", the SB range becomes "AA".."ZZ", otherwise
                ' "A".."Z". Under the string comparison in IsMatch, "ZB" sorts after "Z", so the
                ' one-letter range would drop such two-letter codes.
                Me.AktenDetails.sSB.von = "A" & If(RAMain.RADat(134).Contains("S"), "A", "")
                Me.AktenDetails.sSB.bis = "Z" & If(RAMain.RADat(134).Contains("S"), "Z", "")
        End Select
    End Sub

    ''' <summary>
    ''' Aktendetails - Typ clsAktenDetailsFilter - z.B. Notariat/Rechtsanwalt, Akteninfos
    ''' </summary>
    Public Property AktenDetails As clsAktenDetailsFilter
        Get
            If _AktenDetails Is Nothing Then _AktenDetails = New clsAktenDetailsFilter
            Return _AktenDetails
        End Get
        Set(value As clsAktenDetailsFilter)
            _AktenDetails = value
        End Set
    End Property
    ''' <summary>
    ''' Lazily created with both ends as empty strings, whereas sRef and sSB in
    ''' clsAktenDetailsFilter start with Nothing.
    ''' </summary>
    Property sAktenNr As clsFilterItem(Of String)
        Get
            If _sAktenNr Is Nothing Then
                _sAktenNr = New clsFilterItem(Of String)
                _sAktenNr.von = ""
                _sAktenNr.bis = ""
            End If
            Return (_sAktenNr)
        End Get
        Set(value As clsFilterItem(Of String))
            _sAktenNr = value
        End Set
    End Property

    ''' <summary>
    ''' No lazy default: it stays Nothing until assigned.
    ''' </summary>
    Property Akte As clsAkte = Nothing

    Property iAdressNr As clsFilterItem(Of Integer)
        Get
            If _iAdressNr Is Nothing Then _iAdressNr = New clsFilterItem(Of Integer)
            Return (_iAdressNr)
        End Get
        Set(value As clsFilterItem(Of Integer))
            _iAdressNr = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to Date.MinValue through today. "Today" is taken when the getter first runs, not
    ''' when the filter is applied.
    ''' </summary>
    Property dtDatum As clsFilterItem(Of Date)
        Get
            If _dtDatum Is Nothing Then
                _dtDatum = New clsFilterItem(Of Date)
                _dtDatum.von = Date.MinValue
                _dtDatum.bis = Date.Today
            End If
            Return (_dtDatum)
        End Get
        Set(value As clsFilterItem(Of Date))
            _dtDatum = value
        End Set
    End Property

    ''' <summary>
    ''' The getter's default object has both ends 0 and skips the normalisation below, which only
    ''' the setter applies. The setter changes the passed object in place and dereferences it, so
    ''' assigning Nothing throws.
    ''' </summary>
    Property iJahrgang As clsFilterItem(Of Integer)
        Get
            If _iJahrgang Is Nothing Then _iJahrgang = New clsFilterItem(Of Integer)
            Return (_iJahrgang)
        End Get

        Set(value As clsFilterItem(Of Integer))

            ' -1 as the lower bound means open and becomes 0. Other values under 100 are read as
            ' two-digit years: above 50 become 19xx (51 gives 1951), the rest 20xx (50 gives 2050,
            ' 7 gives 2007).
            If value.von = -1 Then
                value.von = 0
            Else
                If value.von < 100 Then
                    If value.von > 50 Then
                        value.von = 1900 + value.von
                    Else
                        value.von = 2000 + value.von
                    End If
                End If
            End If

            ' -1 as the upper bound means open and becomes 9999. Two-digit values map exactly as
            ' for von.
            If value.bis = -1 Then
                value.bis = 9999
            Else
                If value.bis < 100 Then
                    If value.bis > 50 Then
                        value.bis = 1900 + value.bis
                    Else
                        value.bis = 2000 + value.bis
                    End If
                End If
            End If

            _iJahrgang = value
        End Set
    End Property

    Property iMonat As Integer
        Get

            Return _iMonat

        End Get
        Set(value As Integer)
            _iMonat = value
        End Set
    End Property

    Property Rechnung As clsRechnungsFilter
        Get
            If _Rechnung Is Nothing Then _Rechnung = New clsRechnungsFilter
            Return (_Rechnung)
        End Get
        Set(value As clsRechnungsFilter)
            _Rechnung = value
        End Set
    End Property

    Property Optionen As clsOptionenFilter
        Get
            If _Optionen Is Nothing Then _Optionen = New clsOptionenFilter
            Return _Optionen
        End Get
        Set(value As clsOptionenFilter)
            _Optionen = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only: the object can be changed but never replaced or cleared.
    ''' </summary>
    ReadOnly Property BetragsFilter As clsBetragsFilter
        Get
            If _BetragsFilter Is Nothing Then _BetragsFilter = New clsBetragsFilter
            Return _BetragsFilter
        End Get
    End Property

    ''' <summary>
    ''' Assigning here goes through the WithEvents field, so the forwarding handler follows the new
    ''' instance.
    ''' </summary>
    Property Spezial As clsSpezialFilter
        Get
            If _Spezial Is Nothing Then _Spezial = New clsSpezialFilter
            Return _Spezial
        End Get
        Set(value As clsSpezialFilter)
            _Spezial = value
        End Set
    End Property

    ''' <summary>
    ''' Relays the special filter's notification. clsFilter raises PropertyChanged nowhere else, so
    ''' changes to its other criteria notify no one.
    ''' </summary>
    Private Sub _Spezial_PropertyChanged() Handles _Spezial.PropertyChanged
        RaiseEvent PropertyChanged()
    End Sub

    Public Property iKontoNr As clsFilterItem(Of Integer)
        Get
            If _iKontoNr Is Nothing Then _iKontoNr = New clsFilterItem(Of Integer)
            Return (_iKontoNr)
        End Get
        Set(value As clsFilterItem(Of Integer))
            _iKontoNr = value
        End Set
    End Property

    Public Property sKontenUStErstattung As List(Of String)
        Get
            If _sKontenUStErstattung Is Nothing Then _sKontenUStErstattung = New List(Of String)
            Return _sKontenUStErstattung
        End Get
        Set(value As List(Of String))
            _sKontenUStErstattung = value
        End Set
    End Property

    Public Property sKontenUStZahlung As List(Of String)
        Get
            If _sKontenUStZahlung Is Nothing Then _sKontenUStZahlung = New List(Of String)
            Return _sKontenUStZahlung
        End Get
        Set(value As List(Of String))
            _sKontenUStZahlung = value
        End Set
    End Property

    Public Property lstKonten As List(Of String)
        Get
            If _lstKonten Is Nothing Then _lstKonten = New List(Of String)
            Return (_lstKonten)
        End Get
        Set(value As List(Of String))
            _lstKonten = value
        End Set
    End Property

    ''' <summary>
    ''' Lazily created like the other sub-filters, although its field uses the m_ prefix.
    ''' </summary>
    Public Property cBetriebsergebnis As clsBetriebsergebnis
        Get
            If m_cBetriebsergebnis Is Nothing Then m_cBetriebsergebnis = New clsBetriebsergebnis
            Return m_cBetriebsergebnis
        End Get
        Set(value As clsBetriebsergebnis)
            m_cBetriebsergebnis = value
        End Set
    End Property

End Class

''' <summary>
''' File criteria. The default fields admit every file type and leave the text filters empty, so the
''' checks in IsMatch that depend on them are skipped.
''' </summary>
Public Class clsAktenDetailsFilter

    Public bMitNotar As Boolean = True
    Public bMitAnwalt As Boolean = True
    Public bMitInsolvenz As Boolean = True
    Public sAktenkennzeichen As String = String.Empty
    Public sSachbearbeiter As String = String.Empty
    Public sReferate As String = String.Empty
    Public sKurzBezName As String = String.Empty
    Public sSachstand As String = String.Empty
    ''' <summary>
    ''' Three-state filed check in IsMatch: Unchecked (the default) rejects files with a nonzero
    ''' lAblagenummer, Checked rejects files with 0, and Indeterminate skips the test.
    ''' </summary>
    Public eAbgelegt As System.Windows.Forms.CheckState = CheckState.Unchecked
    Private _lstAdrNr As List(Of Integer)
    Private _sRef As clsFilterItem(Of String)
    Private _sSB As clsFilterItem(Of String)
    Private _lstInfotext As List(Of Integer)
    Private _lstStandort As List(Of String)
    Private _dtAblage As clsFilterItem(Of Date?)

    ''' <summary>
    ''' Field initializers run before this body, so the values end up the same as the initializers
    ''' give. sSachstand and eAbgelegt are set only by their initializers.
    ''' </summary>
    Public Sub New()
        bMitAnwalt = True
        bMitNotar = True
        bMitInsolvenz = True
        sAktenkennzeichen = String.Empty
        sSachbearbeiter = String.Empty
        sReferate = String.Empty
        sKurzBezName = String.Empty
    End Sub

    Public Property lstAdrNr As List(Of Integer)
        Get
            If _lstAdrNr Is Nothing Then _lstAdrNr = New List(Of Integer)
            Return _lstAdrNr
        End Get
        Set(value As List(Of Integer))
            _lstAdrNr = value
        End Set
    End Property


    Public Property sRef As clsFilterItem(Of String)
        Get
            If _sRef Is Nothing Then _sRef = New clsFilterItem(Of String)
            Return (_sRef)
        End Get
        Set(value As clsFilterItem(Of String))
            _sRef = value
        End Set
    End Property

    Public Property sSB As clsFilterItem(Of String)
        Get
            If _sSB Is Nothing Then
                _sSB = New clsFilterItem(Of String)
            End If
            Return (_sSB)
        End Get
        Set(value As clsFilterItem(Of String))
            _sSB = value
        End Set
    End Property

    Public Property lstInfotext As List(Of Integer)
        Get
            If _lstInfotext Is Nothing Then
                _lstInfotext = New List(Of Integer)
            End If
            Return (_lstInfotext)
        End Get
        Set(value As List(Of Integer))
            _lstInfotext = value
        End Set
    End Property

    Public Property lstStandort As List(Of String)
        Get
            If _lstStandort Is Nothing Then
                _lstStandort = New List(Of String)
            End If
            Return (_lstStandort)
        End Get
        Set(value As List(Of String))
            _lstStandort = value
        End Set
    End Property

    ''' <summary>
    ''' The ends are nullable dates, so a new item has HasValue False at both ends, and IsMatch then
    ''' skips the filed-date range.
    ''' </summary>
    Public Property dtAblage As clsFilterItem(Of Date?)
        Get
            If _dtAblage Is Nothing Then
                _dtAblage = New clsFilterItem(Of Date?)
            End If
            Return (_dtAblage)
        End Get
        Set(value As clsFilterItem(Of Date?))
            _dtAblage = value
        End Set
    End Property

    ''' <summary>
    ''' Considers only five criteria: file types lawyer or notary excluded, or file mark, SB or
    ''' reference text set. The insolvency flag, short name, status, lists and filed state do not
    ''' count. The non-short-circuit Or evaluates every operand.
    ''' </summary>
    Public ReadOnly Property bAktenFilter_gesetzt As Boolean
        Get
            Return Not bMitAnwalt Or Not bMitNotar Or sAktenkennzeichen.Length > 0 Or sSachbearbeiter.Length > 0 Or sReferate.Length > 0
        End Get
    End Property

    ''' <summary>
    ''' Runs the criteria as a chain: the result starts True only for files with a creation date
    ''' after Date.MinValue, and each later block runs only while it is still True, so the first
    ''' failing test decides. The filed check returns False at once.
    ''' </summary>
    Public Function IsMatch(ByRef Akte As clsAkte) As Boolean
        Dim bIstTreffer As Boolean = Akte.dtAnlagedatum > Date.MinValue

        ' Types are checked only when at least one type flag is off. A file of any other type is
        ' then rejected, while with all three on every type passes.
        If bIstTreffer AndAlso Not (bMitAnwalt And bMitNotar And bMitInsolvenz) Then
            Select Case Akte.lAktenTyp
                Case clsAkte.EnumAktentyp.Anwaltsakte
                    bIstTreffer = bMitAnwalt
                Case clsAkte.EnumAktentyp.Notariatsakte
                    bIstTreffer = bMitNotar
                Case clsAkte.EnumAktentyp.Insolvenzakte
                    bIstTreffer = bMitInsolvenz
                Case Else
                    bIstTreffer = False
            End Select
        End If

        ' A semicolon list of SBs takes precedence over the range: any exact entry among the
        ' file's SBs matches, e.g. "AB;CD" admits a file with SB "CD".
        If bIstTreffer AndAlso sSachbearbeiter.Length > 0 Then 'Sachbearbeiter habe Vorrang vor der Sachbearbeiterbereichssuche
            bIstTreffer = False
            For Each Sb As clsSBsZurAkte In Akte.colSBsZurAkte
                If sSachbearbeiter.Split(";").Contains(Sb.sAktensachbearbeiter) Then
                    bIstTreffer = True
                    Exit For
                End If
            Next
        ElseIf bIstTreffer AndAlso Not (String.IsNullOrEmpty(sSB.von) Or String.IsNullOrEmpty(sSB.bis)) AndAlso ((sSB.von.Length > 0 Or sSB.bis.Length > 0)) Then
            bIstTreffer = False
            ' With SB entries on the file, one of them must lie in the range; otherwise the file's
            ' single sAktensachbearbeiter is tested. Both ends are inclusive under culture-aware
            ' String.Compare, e.g. "MB" lies in "A".."Z" but "ZB" does not.
            If Akte.colSBsZurAkte.Count > 0 Then
                For Each Sb As clsSBsZurAkte In Akte.colSBsZurAkte
                    If (sSB.von.Length > 0 AndAlso Not String.Compare(Sb.sAktensachbearbeiter, sSB.von) < 0) And
                       (sSB.bis.Length > 0 AndAlso Not String.Compare(Sb.sAktensachbearbeiter, sSB.bis) > 0) Then
                        bIstTreffer = True
                        Exit For
                    End If
                Next
            ElseIf (sSB.von.Length > 0 AndAlso Not String.Compare(Akte.sAktensachbearbeiter, sSB.von) < 0) And
                   (sSB.bis.Length > 0 AndAlso Not String.Compare(Akte.sAktensachbearbeiter, sSB.bis) > 0) Then
                bIstTreffer = True
            End If
        End If

        ' The reference number is formatted with two digits, so 7 becomes "07" and matches the
        ' list "07;12".
        If bIstTreffer AndAlso sReferate.Length > 0 Then
            bIstTreffer = sReferate.Split(";").Contains(Akte.lReferat.ToString("00"))
        End If

        ' The file mark must equal a list entry exactly. A file with a blank mark also matches if
        ' the list contains the literal word "Ohne".
        If bIstTreffer AndAlso sAktenkennzeichen.Length > 0 Then
            bIstTreffer = sAktenkennzeichen.Split(";").Contains(Akte.sAktenkennzeichen)
            If bIstTreffer = False AndAlso Akte.sAktenkennzeichen.Trim.Length = 0 Then
                bIstTreffer = sAktenkennzeichen.Split(";").Contains("Ohne")
            End If
        End If

        ' ToLower on both sides makes this a case-insensitive substring test, e.g. "meier" matches
        ' "Meier GmbH".
        If bIstTreffer AndAlso sKurzBezName.Length > 0 Then
            bIstTreffer = Akte.sAktenkurzbezeichnung.ToLower.Contains(sKurzBezName.ToLower)
        End If

        ' The file passes when any one party's address number is in the list.
        If bIstTreffer AndAlso lstAdrNr.Count > 0 Then
            bIstTreffer = False
            For Each Bet As clsAktenbeteiligter In Akte.colAktenbeteiligte
                If lstAdrNr.Contains(Bet.lAdressnummer) Then
                    bIstTreffer = True
                    Exit For
                End If
            Next
        End If

        ' The Trim only decides whether the filter is set; the comparison itself is exact and
        ' case-sensitive against the untrimmed text.
        If bIstTreffer AndAlso sSachstand.Trim.Length > 0 Then
            bIstTreffer = Akte.clsInfoDatei.sBemerkung.Equals(sSachstand)
        End If

        ' The file passes when any of its info entries has a type in the list.
        If bIstTreffer AndAlso lstInfotext.Count > 0 Then
            bIstTreffer = False
            For Each info As clsInfo In Akte.clsInfoDatei.colInfoDatei
                If lstInfotext.Contains(info.lInfoTyp) Then
                    bIstTreffer = True
                    Exit For
                End If
            Next
        End If

        If bIstTreffer AndAlso lstStandort.Count > 0 Then
            bIstTreffer = False
            If lstStandort.Contains(Akte.sAktenStandort) Then
                bIstTreffer = True
            End If
        End If

        ' Return False leaves at once. A passing file keeps the current result and falls through
        ' to the date test.
        If bIstTreffer AndAlso eAbgelegt <> CheckState.Indeterminate Then
            If Akte.lAblagenummer <> 0 Then 'Akte ist abgelegt
                If eAbgelegt = CheckState.Unchecked Then Return False 'Akte darf aber nicht abgelegt sein
            Else
                If eAbgelegt = CheckState.Checked Then Return False 'Akte muss aber abgelegt sein
            End If
        End If

        ' The filed date is checked only when both ends are set and the file has a filed date, so
        ' files without one pass. Both ends are inclusive.
        If bIstTreffer AndAlso dtAblage.von.HasValue AndAlso dtAblage.bis.HasValue AndAlso Akte.dtAblagedatum > Date.MinValue Then
            If Akte.dtAblagedatum < dtAblage.von OrElse Akte.dtAblagedatum > dtAblage.bis Then
                bIstTreffer = False
            End If
        End If

        Return bIstTreffer
    End Function
End Class

''' <summary>
''' Miscellaneous criteria: only the eAktoType setter raises PropertyChanged, so writes to the
''' public fields notify no one.
''' </summary>
Public Class clsSpezialFilter

    Public Event PropertyChanged()

    Private _eAktoType As galvolin.fib.Aktenkonto.clsAktoListItem.eAktoItemType = galvolin.fib.Aktenkonto.clsAktoListItem.eAktoItemType.Alle
    Public iFlag As Integer = 0
    Public sEingangsrechnungsNummer As String = ""
    ''' <summary>
    ''' Not initialised, so it holds ListSortDirection.Ascending, the enum's zero value.
    ''' </summary>
    Public eSortDirection As ListSortDirection

    Public Property eAktoType() As galvolin.fib.Aktenkonto.clsAktoListItem.eAktoItemType
        Get
            Return _eAktoType
        End Get
        Set(ByVal value As galvolin.fib.Aktenkonto.clsAktoListItem.eAktoItemType)
            _eAktoType = value
            RaiseEvent PropertyChanged()
        End Set
    End Property

    Public eSelection As clsFilter.eSelectiontyp
    Public eOPTyp As galvolin.fib.OPliste.OPTyp
    Public sSortfeld As String = String.Empty
    Public sFinanzkonto As String = String.Empty

    Private _sAuszug As clsFilterItem(Of String)
    Private _Beleg As clsFilterItem(Of String)
    Public sBetragAusgabe As String = String.Empty 'Für die historischen Rechnungen in Zahlungsentscheidung
    Public sBetragEinnahme As String = String.Empty 'Für die historischen Rechnungen in Zahlungsentscheidung
    Public sBuchungstext As String = String.Empty
    Public sDiktatzeichen As String = String.Empty
    Public sBeleg As String = String.Empty
    Public MwSt As String = String.Empty
    ''' <summary>
    ''' Not created lazily, so it stays Nothing until assigned, unlike the list properties elsewhere
    ''' in this file.
    ''' </summary>
    Public ListAkten As List(Of String)
    Private _OhneBuchung As Date = Date.MinValue

    ''' <summary>
    ''' Lazily created with both ends as empty strings, whereas the ends of sAuszug start as
    ''' Nothing.
    ''' </summary>
    Property Beleg As clsFilterItem(Of String)
        Get
            If _Beleg Is Nothing Then
                _Beleg = New clsFilterItem(Of String)
                _Beleg.bis = String.Empty
                _Beleg.von = String.Empty
            End If
            Return (_Beleg)
        End Get
        Set(value As clsFilterItem(Of String))
            _Beleg = value
        End Set
    End Property

    Public Property sAuszug As clsFilterItem(Of String)
        Get
            If _sAuszug Is Nothing Then
                _sAuszug = New clsFilterItem(Of String)
            End If
            Return (_sAuszug)
        End Get
        Set(value As clsFilterItem(Of String))
            _sAuszug = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to Date.MinValue through the field initializer.
    ''' </summary>
    Public Property OhneBuchung As Date
        Get
            Return _OhneBuchung
        End Get
        Set(value As Date)
            _OhneBuchung = value
        End Set
    End Property

End Class

''' <summary>
''' Option flags only, all False by default. Setting one field changes no other field in this class.
''' </summary>
Public Class clsOptionenFilter

    Public bArchivierte As Boolean = False
    Public bIgnoreAktenstatus As Boolean = False
    Public bMitKostenblatt As Boolean = False
    Public bMitAktenAdressangaben As Boolean = False
    Public bMitLeerenEinträgen As Boolean = False
    Public bMitDeaktiviertenEinträgen As Boolean = False
    Public bFaxOnly As Boolean = False
    Public bEmailOnly As Boolean = False
    Public bZwischensummen As Boolean = False
    Public MitAdressangaben As Boolean = False
    Public bSortiertAdresse As Boolean 'Nur für WEG-Formular, wird nicht über FilterGUI ausgelesen sondern per Code!
    Public bNurNichtElektronischeEingangsrechnungen As Boolean
    Public bNurElektronischeEingangsrechnungen As Boolean
    Public bErledigteEingangsrechnungen As Boolean
    Public bOffeneEingangsrechnungen As Boolean
    Public bStornierteEingangsrechnungen As Boolean
    Public bMitUVAAngaben As Boolean
    Public bMitFikoBewegung As Boolean
    Public bMitVermögensstatus As Boolean
    Public bMitSozienAuswertung As Boolean
    Public bMitSaldenliste As Boolean
    Public bMitSaldenAbstimmen As Boolean
    Public bMitSBJahresauswertung As Boolean
    Public bMitAktenstatistik As Boolean
    Public bMitFinanzkontostände As Boolean

    Public bMitAktenKurzBezeichnung As Boolean
    Public bMitAktenKennzeichen As Boolean
    Public bMitBetreffMandant As Boolean
    Public bMitBetreffGegner As Boolean
    Public bMitBetreffRSV As Boolean
    Public bMitSozien As Boolean

    Public bBruttoAusweis As Boolean 'Optionaler Nettoausweis bei Kasse unterdrückt Steuern, für Aktenkonto gewünscht
    Public bNachAuszug As Boolean
    Public bNurSummen As Boolean
    Public bOhneSummen As Boolean
    Public Gruppensummen As clsFunktionen.eJournalGruppensummen
    Public bMitVorsteuer100 As Boolean 'Setzt implizit bBruttoAusweis = True 
    Public bFinanzKontenblatt As Boolean 'Soll das historische Finanzkontenblatt ausgewertet werden 

    Public bOhneBewegung As Boolean 'Für historisches Bilanzkorrekturformular (oder auch für Aktienbestandsauswertung)
    Public bSortiertDatum As Boolean 'Soll nach Datum sortiert ausgegeben werden
    Public bMitUmsatzproAkte As Boolean 'Setzt implizit bBruttoAusweis = True 
    Public bBebuchteKonten As Boolean 'Nicht bebuchte Konten ausblenden
End Class


''' <summary>
''' Invoice criteria with differing lazy defaults: running number 1..99999, invoice date
''' Date.MinValue through the day of first access, reminder level "0".."0". The other ranges start
''' with Nothing for strings and 0 or Date.MinValue for values.
''' </summary>
Public Class clsRechnungsFilter

    Private _sRgNummer As clsFilterItem(Of String)
    Private _lfdRgNr As clsFilterItem(Of Integer)
    Private _dtRgDatum As clsFilterItem(Of Date)
    ''' <summary>
    ''' Due date without a range, Date.MinValue by default.
    ''' </summary>
    Private _dtRgFaelligkeit As Date = Date.MinValue
    Private _OPKennzeichen As String = ""
    Private _dRgBetrag As clsFilterItem(Of Double)
    Private _dRgOffenerBetrag As clsFilterItem(Of Double)
    Private _sMahnDatum As clsFilterItem(Of Date)
    Private _sMahnStufe As clsFilterItem(Of String)

    Public Property sRgNummer As clsFilterItem(Of String)
        Get
            If _sRgNummer Is Nothing Then
                _sRgNummer = New clsFilterItem(Of String)
            End If
            Return (_sRgNummer)
        End Get
        Set(value As clsFilterItem(Of String))
            _sRgNummer = value
        End Set
    End Property

    Public Property lfdRgNr As clsFilterItem(Of Integer)
        Get
            If _lfdRgNr Is Nothing Then
                _lfdRgNr = New clsFilterItem(Of Integer)
                _lfdRgNr.von = 1
                _lfdRgNr.bis = 99999
            End If
            Return (_lfdRgNr)
        End Get
        Set(value As clsFilterItem(Of Integer))
            _lfdRgNr = value
        End Set
    End Property

    Public Property dtRgDatum As clsFilterItem(Of Date)
        Get
            If _dtRgDatum Is Nothing Then
                _dtRgDatum = New clsFilterItem(Of Date)
                _dtRgDatum.von = Date.MinValue
                _dtRgDatum.bis = Date.Today
            End If
            Return (_dtRgDatum)
        End Get
        Set(value As clsFilterItem(Of Date))
            _dtRgDatum = value
        End Set
    End Property


    Public Property dtRgFaelligkeit() As Date
        Get
            Return _dtRgFaelligkeit
        End Get
        Set(ByVal value As Date)
            _dtRgFaelligkeit = value
        End Set
    End Property

    Public Property OPKennzeichen() As String
        Get
            Return _OPKennzeichen
        End Get
        Set(ByVal value As String)
            _OPKennzeichen = value
        End Set
    End Property

    ''' <summary>
    ''' Lazily created with both amount ends 0.0.
    ''' </summary>
    Public Property dRgBetrag As clsFilterItem(Of Double)
        Get
            If _dRgBetrag Is Nothing Then
                _dRgBetrag = New clsFilterItem(Of Double)

            End If
            Return (_dRgBetrag)
        End Get
        Set(value As clsFilterItem(Of Double))
            _dRgBetrag = value
        End Set
    End Property

    Public Property dRgOffenerBetrag As clsFilterItem(Of Double)
        Get
            If _dRgOffenerBetrag Is Nothing Then
                _dRgOffenerBetrag = New clsFilterItem(Of Double)

            End If
            Return (_dRgOffenerBetrag)
        End Get
        Set(value As clsFilterItem(Of Double))
            _dRgOffenerBetrag = value
        End Set
    End Property

    Public Property sMahnDatum As clsFilterItem(Of Date)
        Get
            If _sMahnDatum Is Nothing Then
                _sMahnDatum = New clsFilterItem(Of Date)
            End If
            Return (_sMahnDatum)
        End Get
        Set(value As clsFilterItem(Of Date))
            _sMahnDatum = value
        End Set
    End Property

    ''' <summary>
    ''' Reminder levels are stored as strings, both ends "0" by default.
    ''' </summary>
    Public Property sMahnStufe As clsFilterItem(Of String)
        Get
            If _sMahnStufe Is Nothing Then
                _sMahnStufe = New clsFilterItem(Of String)
                _sMahnStufe.von = "0"
                _sMahnStufe.bis = "0"
            End If
            Return (_sMahnStufe)
        End Get
        Set(value As clsFilterItem(Of String))
            _sMahnStufe = value
        End Set
    End Property
End Class

''' <summary>
''' A plain from/to pair with no check that von does not exceed bis. New ends take the default of T:
''' Nothing for String and Date?, 0 for numbers, Date.MinValue for Date. Getters hand out the same
''' stored instance, so callers change the filter by writing to its ends.
''' </summary>
Public Class clsFilterItem(Of T)

    Private _von As T
    Private _bis As T

    Public Property von As T
        Get
            Return (_von)
        End Get
        Set(value As T)
            _von = value
        End Set
    End Property

    Public Property bis As T
        Get
            Return (_bis)
        End Get
        Set(value As T)
            _bis = value
        End Set
    End Property

End Class

End Namespace

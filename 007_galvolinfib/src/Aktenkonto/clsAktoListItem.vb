' Holds one booking line of a file account and exposes it to XML storage, a property grid and a
' list display. Amounts, booking code (sBuchArt), account, VAT rate and text are kept in plain
' fields. The item type, default text, invoice numbers and the formatted column strings are worked
' out from those fields each time they are read, so the order in which setters run matters. An
' owning IAktoList sets the item's index when it is attached and looks up the file record. The
' owner's concrete type also decides whether invoice numbers are stored or parsed out of the text.
' Kontoabgleich sub-bookings are merged and ordered in arrKtoAbgl.
#Region "Imports"

Imports System.ComponentModel
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Xml.Serialization
Imports galvolin.common.ramain

#End Region

Namespace Aktenkonto

    ''' <summary>
    ''' Serialized as a "Buchung" element, with most values as short-named XML attributes and
    ''' distributed items nested under "Verteilt".
    ''' </summary>
    <XmlType("Buchung")>
    Public Class clsAktoListItem
        Implements ICloneable

        ''' <summary>
        ''' Owning list. It stays Nothing when the parameterless constructor is used, and then CAkte
        ''' returns Nothing and sRechnungsNr falls back to parsing the text.
        ''' </summary>
        Private _CParent As IAktoList = Nothing
        Private _iIndex As Integer = 0
        Private _guid As String = ""
        ''' <summary>
        ''' Marker put before the Auslagen, Gebühren or Fremdgeld column text when the matching bit
        ''' is set in ChangedValueFlag; the third constructor can replace it.
        ''' </summary>
        Private SaldenValueChangeText As String = "*"
        Public KorrekturInfo1916BetragOrg As Decimal

        ''' <summary>
        ''' Parameterless constructor, which XmlSerializer needs; no parent or index is set.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(parent As IAktoList)
            _CParent = parent
            ' The index is the parent's item count at construction, which is the slot the item
            ' gets if it is appended next; with 3 existing items it is 3.
            _iIndex = _CParent.ListItems.Count
        End Sub

        Public Sub New(parent As IAktoList, Sign As String)
            _CParent = parent
            _iIndex = _CParent.ListItems.Count
            ' Sign is trimmed before it replaces the default "*" change marker.
            SaldenValueChangeText = Sign.Trim
        End Sub

        Public WriteOnly Property Cparent As IAktoList
            Set(value As IAktoList)
                _CParent = value
                ' Attaching to a list recomputes the index from that list's current count, as the
                ' constructors do.
                _iIndex = _CParent.ListItems.Count
            End Set
        End Property

        ''' <summary>
        ''' Space-separated debug text of date, text, the four amounts formatted with "N", account
        ''' and VAT rate.
        ''' </summary>
        Public Overrides Function ToString() As String
            ToString = _dtDatum.ToShortDateString & " " & _
                            _sText & " " & _
                            _dBetrag.ToString("N") & " " & _
                            _dAuslagen.ToString("N") & " " & _
                            _dGebuehren.ToString("N") & " " & _
                            _dFremdgeld.ToString("N") & " " & _
                            _sKonto & " " & _
                            _fMwSt.ToString()
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' The hash is built from file, date (dd.MM.yyyy), text, amount (N2), booking code and
            ' dictation mark. TrimEnd takes a character set, so any trailing characters that occur
            ' in "|" plus the invoice number are cut off, not just that suffix. Math.Abs keeps the
            ' result non-negative.
            GetHashCode = Math.Abs(String.Format("{0}_{1}_{2}_{3}_{4}_{5}", _
                                                 Me.sAkte, _
                                                 Me.dtDatum.ToString("dd.MM.yyyy"), _
                                                 Me.sText.TrimEnd(("|" & _sRechnungsNr).ToCharArray), _
                                                 Me.dBetrag.ToString("N2"), _
                                                 Me.sBuchArt, _
                                                 Me.sDiktatzeichen).GetHashCode())
        End Function

        Public Function GetCheckSum() As String
            If Me.eType.Equals(eAktoItemType.Honorarauslage) Then
                ' A Honorarauslage checksum also includes sSBKonto and uses the net amount: gross
                ' divided by (1 + MwSt/100) and rounded by RARundeKaufm. For example, 119 at 19 %
                ' gives 100.00. Commas in the formatted amount are replaced by dots.
                GetCheckSum = galvolin.fib.Kosten.modCommon.GetChecksum(New String() _
                {"[" & Me.sAkte & "]", _
                Convert.ToDateTime(Me.dtDatum).ToString("dd.MM.yy"), _
                Convert.ToChar(0) & "" & Convert.ToChar(0), _
                Me.sText.Replace("|" & _sRechnungsNr, String.Empty), _
                "", _
                Me.sSBKonto, _
                "", _
                "", _
                Math.Abs(RARuntime.Instance.RARundeKaufm(System.Convert.ToSingle(Me.dBetrag) / _
                                                         (1 + Me.fMwSt / 100))). _
                                                         ToString("N2").Replace(",", ".") & _
                                                         RARuntime.Instance.RAToAnsi(Convert.ToChar(238)), _
                ""})
            Else
                ' Other types use the same ten-part layout without the SB account, with the
                ' absolute gross amount in the amount slot. In both branches the "|" plus invoice
                ' number text is removed from the booking text first.
                GetCheckSum = galvolin.fib.Kosten.modCommon.GetChecksum(New String() _
                {"[" & Me.sAkte & "]", _
                Convert.ToDateTime(Me.dtDatum).ToString("dd.MM.yy"), _
                Convert.ToChar(0) & "" & Convert.ToChar(0), _
                Me.sText.Replace("|" & _sRechnungsNr, String.Empty), _
                "", _
                "", _
                "", _
                "", _
                Math.Abs(Me.dBetrag).ToString("N2").Replace(",", ".") & RARuntime.Instance.RAToAnsi(Convert.ToChar(238)), ""})
            End If

        End Function

        <Browsable(False)> _
        Public ReadOnly Property HasValue As Boolean
            Get
                ' True when any of the four amounts is non-zero; dVorschuss is not taken into
                ' account.
                HasValue = _dBetrag <> 0 Or _dAuslagen <> 0 Or _dGebuehren <> 0 Or _dFremdgeld <> 0
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property iIndex As Integer
            Get
                iIndex = _iIndex
            End Get
        End Property

        ''' <summary>
        ''' -1 means no position has been assigned yet.
        ''' </summary>
        Private _Position As Integer = -1
        Private _eFontStyle As FontStyle = FontStyle.Regular
        Private _cBackColor As Color = Color.FromKnownColor(KnownColor.Window)

        <Browsable(False)> _
        Public Property Position As Integer
            Get
                Position = _Position
            End Get
            Set(value As Integer)
                _Position = value
            End Set
        End Property

        <Browsable(False)>
        <XmlIgnore>
        Public Property eFontStyle As FontStyle
            Get
                eFontStyle = _eFontStyle
            End Get
            Set(value As FontStyle)
                _eFontStyle = value
            End Set
        End Property

        <Browsable(False)>
        <XmlIgnore>
        Public Property cBackColor As Color
            Get
                cBackColor = _cBackColor
            End Get
            Set(value As Color)
                _cBackColor = value
            End Set
        End Property


        ''' <summary>
        ''' Stored type. The eType getter overwrites it for known booking codes, and the column
        ''' properties read this field directly, so they see whatever eType last computed or was set
        ''' to.
        ''' </summary>
        Private _eType As eAktoItemType = eAktoItemType.Alle

        <Browsable(False)> _
        <XmlAttribute("Type")>
        Public Property eTypeInt As Integer
            Get
                ' Reads the field, not the eType getter, so XML stores the last computed or
                ' assigned value as an integer "Type" attribute.
                eTypeInt = CInt(_eType)
            End Get
            Set(value As Integer)
                _eType = CType(value, eAktoItemType)
            End Set
        End Property

        <Browsable(False)> _
        <XmlIgnore()> _
        Public Property eType As eAktoItemType
            Get
                ' The type is derived from the booking code on every read and written back to
                ' _eType. Codes not listed keep the previously stored or assigned type, for
                ' example Saldo set by the owner.
                Select Case _sBuchArt
                    Case "&&", "&" & Convert.ToChar(253), "&" & Convert.ToChar(254)
                        _eType = eAktoItemType.Text
                    Case "70", "7m", "0a", "1a", "4a", "1A", "aK"
                        _eType = eAktoItemType.Auslage
                    Case "4*" 'nur in ProVis bereinigen eine 4*-Buchung die nur Auslagen, nur Gebühren oder nur Fremdgeld enthält.
                        ' The first non-zero amount in the order Auslagen, Gebühren, Fremdgeld
                        ' decides the type; if all three are zero, the stored type stays
                        ' unchanged.
                        If _dAuslagen <> 0 Then
                            _eType = eAktoItemType.Auslage
                        ElseIf _dGebuehren <> 0 Then
                            _eType = eAktoItemType.Gebuehr
                        ElseIf _dFremdgeld <> 0 Then
                            _eType = eAktoItemType.Fremdgeld
                        End If
                    Case "60", "80", "8m", "8Z", "1S", "0g", "1g", "4g", "gK", "Hm"
                        _eType = eAktoItemType.Gebuehr
                        ' "80" with an account of two or more characters counts as Honorarauslage
                        ' instead of Gebuehr. This makes the type depend on sKonto as well.
                        If _sBuchArt = "80" And _sKonto.Length > 1 Then _eType = eAktoItemType.Honorarauslage
                    Case "50", "5m", "0f", "1f", "4f", "fK"
                        _eType = eAktoItemType.Fremdgeld
                    Case "9R" 'Vorschuss Rg.
                        _eType = eAktoItemType.VorschussRg
                    Case "R*" 'Vorschuss Rg. Zahlung + Zahlungszuordnung
                        _eType = eAktoItemType.VorschussRgZahlung
                    Case "90" 'Vorschuss (nur in Sonderfällen)
                        _eType = eAktoItemType.VorschussForderung
                    Case "1*", "0*"
                        _eType = eAktoItemType.Zahlung
                    Case "am"
                        _eType = eAktoItemType.AbrechnungAktenkonto
                End Select

                ' Balancing codes add the Kontenabgleich flag to the type found above. "8m" gives
                ' Gebuehr Or Kontenabgleich = 1 + 512 = 513. "6m" and "xx" are not matched above,
                ' so they add the flag to the previously stored type.
                Select Case _sBuchArt
                    Case "5m", "6m", "7m", "8m", "xx", "Hm"
                        _eType = _eType Or eAktoItemType.Kontenabgleich
                End Select
                Return _eType
            End Get
            Set(ByVal value As eAktoItemType)
                _eType = value
            End Set
        End Property


        Private _sSource As String = String.Empty

        <Browsable(False)>
        <XmlIgnore>
        Public Property sSource As String
            Get
                Return _sSource
            End Get
            Set(value As String)
                _sSource = value
            End Set
        End Property

        Private _sAkte As String = String.Empty

        <DisplayName("Akte")> _
        <Browsable(False)> _
        <XmlAttribute("Akte")>
        Public Property sAkte As String
            Get
                Return _sAkte
            End Get
            Set(value As String)
                _sAkte = value
            End Set
        End Property

        Private _CAkte As galvolin.stm.clsAkte = Nothing

        <Browsable(False)> _
        Public ReadOnly Property CAkte As galvolin.stm.clsAkte
            Get
                If Not _CParent Is Nothing Then
                    ' Resolved through the parent on every read from sAkte; there is no caching.
                    CAkte = _CParent.FindAktenClass(_sAkte)
                Else
                    CAkte = Nothing
                End If
            End Get
        End Property

        Private _dtDatum As Date

        <Browsable(False)> _
        <DisplayName("Datum")> _
        <XmlAttribute("Datum")>
        Public Property dtDatum As Date
            Get
                Return _dtDatum
            End Get
            Set(ByVal value As Date)
                _dtDatum = value
            End Set
        End Property

        Private _displayDatum As String = Nothing
        Public Property Datum As String
            Get
                ' Dates before 1900, including an unset Date, show as empty. Otherwise a display
                ' string set by friend code takes priority over the formatted date.
                If _dtDatum.Year < 1900 Then
                    Datum = String.Empty
                ElseIf Not String.IsNullOrEmpty(_displayDatum) Then
                    Datum = _displayDatum
                Else
                    Datum = toStringDatum(_dtDatum)
                End If
            End Get

            Friend Set(ByVal value As String)
                _displayDatum = value
            End Set
        End Property


        Private _dBetrag As Decimal = 0.0

        <Browsable(False)>
        <DisplayName("Betrag")>
        <XmlAttribute("Betrag")>
        Public Property dBetrag As Decimal
            Get
                Return _dBetrag
            End Get
            Set(ByVal value As Decimal)
                _dBetrag = value
            End Set
        End Property

        Public ReadOnly Property Betrag As String
            Get
                Dim Prefix As String = String.Empty
                ' Prefix is always empty. Saldo rows use toStringN2 and other rows use
                ' toStringN2Ohne0, both on the raw _eType.
                If _eType = eAktoItemType.Saldo Then
                    Betrag = Prefix & toStringN2(_dBetrag)
                Else
                    Betrag = Prefix & toStringN2Ohne0(_dBetrag)
                End If
            End Get
        End Property

        Private _sText As String = String.Empty
        Private _sOriginalText As String = String.Empty
        Private _UseOriginalInvoiceNumber As Boolean = False

        <DisplayName("Text")> _
        <XmlAttribute("Text")>
        Public Property sText As String
            Get
                ' An empty text is filled lazily from the booking code, and that generated text
                ' also becomes the original text.
                If _sText.Length = 0 Then
                    _sText = GetDefaultText()
                    _sOriginalText = _sText
                End If
                Return _sText
            End Get
            Set(ByVal value As String)
                ' Only the first non-empty value assigned is kept as the original text. Asterisks
                ' are stripped from the text that is stored.
                If value.Length > 0 AndAlso String.IsNullOrEmpty(_sOriginalText) Then
                    _sOriginalText = value
                End If
                ' im Aktenkonto nicht anzeigen, Info 19a nach 16/19 ändern
                _sText = value.Replace("*", String.Empty)
            End Set
        End Property

        <Browsable(False)>
        Public ReadOnly Property sOriginalText As String
            Get
                sOriginalText = _sOriginalText
            End Get
        End Property

        ''' <summary>
        ''' Makes the current, asterisk-free text the new baseline for sOriginalText.
        ''' </summary>
        Public Sub ResetOriginalText()
            _sOriginalText = _sText
        End Sub

        <Browsable(False)>
        <XmlIgnore> _
        Public Property UseOriginalInvoiceNumber() As Boolean
            Get
                Return _UseOriginalInvoiceNumber
            End Get
            Set(ByVal value As Boolean)
                _UseOriginalInvoiceNumber = value
            End Set
        End Property

        Private _sRechnungsNr As String = String.Empty
        <Browsable(False)>
        <XmlAttribute("RgNr")>
        Public Property sRechnungsNr As String
            Get
                ' For an SQL-backed parent or when UseOriginalInvoiceNumber is set, the stored
                ' number is returned unchanged. Otherwise numbers are extracted from the text, and
                ' the setter's value is ignored.
                If TypeOf Me._CParent Is clsAktoListSQL OrElse _
                   _UseOriginalInvoiceNumber Then 'Javascript Aktoregister
                    Return _sRechnungsNr
                End If

                sRechnungsNr = String.Empty
                ' Every run of seven digits in the raw text is joined with "|". For example, "Rg
                ' 2023001 und 2023002" gives "2023001|2023002", and "12345678" yields only
                ' "1234567". The raw field is used, so no default text is generated here.
                Dim regText As String = "[0-9]{7}"
                For Each regMatch As Match In Regex.Matches(_sText, regText)
                    sRechnungsNr &= If(sRechnungsNr.Length > 0, "|", "") & regMatch.Value
                Next
            End Get
            Set(ByVal value As String)
                _sRechnungsNr = value
            End Set
        End Property

        Private Function GetDefaultText() As String
            ' The second character of the code is checked first (Z, A, S, 3). After that, a few
            ' whole codes are matched. For example, "aK" has second character "K", falls to the
            ' inner Select and returns "Saldobuchung".
            If _sBuchArt.Length > 1 Then
                Select Case _sBuchArt.Substring(1, 1)
                    Case "Z"
                        Return "Kostenzinsen"
                    Case "A"
                        Return "Abschreibung Auslagen"
                    Case "S"
                        Return "Gebührenstorno"
                    Case "3"
                        Return "Korrekturbuchung"
                    Case Else
                        Select Case _sBuchArt
                            Case "xx"
                                Return "Kontoabgleich"
                            Case "aK", "gK", "fK"
                                Return "Saldobuchung"
                            Case "9y"
                                Return "Stck. Fotokopien"
                        End Select
                End Select
            End If

            ' Otherwise a leading digit 0–9 picks one of the ten labels through Choose(i + 1). For
            ' example, "8m" gives "RA-Kosten"; codes without a leading digit get an empty text.
            If _sBuchArt.Length > 0 AndAlso IsNumeric(_sBuchArt.Substring(0, 1)) Then
                Dim i As Integer = Integer.Parse(_sBuchArt.Substring(0, 1))
                Dim s As String = Choose(i + 1, "Zahlung Auftrag.", "Zahlung Dritter", _
                    "Zahlung Gericht", "Korrekturbuchung", "Umbuchung", "Auszahlung", _
                    "Gebührenrückzahl.", "Auslagen", "RA-Kosten", "Saldobuchung")
                ' Code 8 on a file whose sAktenArt is "N" is labelled "Notarkosten"; this reads
                ' CAkte, which needs a parent.
                If i = 8 AndAlso CAkte IsNot Nothing AndAlso CAkte.sAktenArt = "N" Then
                    s = "Notarkosten"
                End If
                Return s
            Else
                Return String.Empty
            End If
        End Function

        Private _dAuslagen As Decimal = 0.0

        <Browsable(False)>
        <DisplayName("Auslagen")> _
        <XmlAttribute("Ausl")>
        Public Property dAuslagen As Decimal
            Get
                Return _dAuslagen
            End Get
            Set(ByVal value As Decimal)
                _dAuslagen = value
            End Set
        End Property

        Public ReadOnly Property Auslagen As String
            Get
                ' Saldo rows always show N2 unless their text ends with a non-breaking space
                ' (Chr(160)). Otherwise the setting string RADat(172) decides the format: without
                ' "G", the change marker may be prefixed; with "G", toStringN2Ohne0 is used.
                If _eType = eAktoItemType.Saldo AndAlso Not _sText.EndsWith(Chr(160)) Then
                    Auslagen = toStringN2(_dAuslagen)
                ElseIf Not RARuntime.Instance.RADat(172).Contains("G") Then
                    ' in Kostenanzeige nicht angezeigt
                    ' auch keine Zeichen anzeigen
                    Dim BuchungPrefix As String = String.Empty

                    ' A row without a booking code shows nothing in this column, not even the
                    ' marker.
                    If _sBuchArt.Length = 0 Then
                        Return BuchungPrefix
                    End If
                    ' ChangedValueFlag is tested bitwise, so several columns can be marked at
                    ' once. A flag of 3 marks both Auslagen and Gebühren.
                    If (ChangedValueFlag And eAktoItemType.Auslage) = eAktoItemType.Auslage Then
                        BuchungPrefix = SaldenValueChangeText
                    End If
                    Auslagen = BuchungPrefix & toStringN2(_dAuslagen)
                Else
                    Auslagen = toStringN2Ohne0(_dAuslagen)
                End If
            End Get
        End Property

        Private _dGebuehren As Decimal = 0.0
        Private _dHiddenGebuehren As Decimal = 0.0
        <Browsable(False)>
        <DisplayName("Gebühren")> _
        <XmlAttribute("Geb")>
        Public Property dGebuehren As Decimal
            Get
                Return _dGebuehren
            End Get
            Set(ByVal value As Decimal)
                _dGebuehren = value
            End Set
        End Property

        <Browsable(False)>
        Friend Property dHiddenGebuehren As Decimal
            Get
                Return _dHiddenGebuehren
            End Get
            Set(value As Decimal)
                _dHiddenGebuehren = value
            End Set
        End Property

        Public ReadOnly Property Gebühren As String
            Get
                ' Same rules as Auslagen, applied to the fee amount and the Gebuehr bit.
                If _eType = eAktoItemType.Saldo AndAlso Not _sText.EndsWith(Chr(160)) Then
                    Gebühren = toStringN2(_dGebuehren)
                ElseIf Not RARuntime.Instance.RADat(172).Contains("G") Then
                    Dim BuchungPrefix As String = String.Empty

                    If _sBuchArt.Length = 0 Then
                        Return BuchungPrefix
                    End If
                    If (ChangedValueFlag And eAktoItemType.Gebuehr) = eAktoItemType.Gebuehr Then
                        BuchungPrefix = SaldenValueChangeText
                    End If

                    Gebühren = BuchungPrefix & toStringN2(_dGebuehren)
                Else
                    Gebühren = toStringN2Ohne0(_dGebuehren)
                End If
            End Get
        End Property

        Private _dFremdgeld As Decimal = 0.0
        <Browsable(False)>
        <DisplayName("Fremdgeld")> _
        <XmlAttribute("FG")>
        Public Property dFremdgeld As Decimal
            Get
                Return _dFremdgeld
            End Get
            Set(ByVal value As Decimal)
                _dFremdgeld = value
            End Set
        End Property

        Public ReadOnly Property Fremdgeld As String
            Get
                ' Same rules as Auslagen, applied to the client-money amount and the Fremdgeld
                ' bit.
                If _eType = eAktoItemType.Saldo AndAlso Not _sText.EndsWith(Chr(160)) Then
                    Fremdgeld = toStringN2(_dFremdgeld)
                ElseIf Not RARuntime.Instance.RADat(172).Contains("G") Then
                    Dim BuchungPrefix As String = String.Empty

                    If _sBuchArt.Length = 0 Then
                        Return BuchungPrefix
                    End If
                    If (ChangedValueFlag And eAktoItemType.Fremdgeld) = eAktoItemType.Fremdgeld Then
                        BuchungPrefix = SaldenValueChangeText
                    End If

                    Fremdgeld = BuchungPrefix & toStringN2(_dFremdgeld)
                Else
                    Fremdgeld = toStringN2Ohne0(_dFremdgeld)
                End If
            End Get
        End Property

        Private _dVorschuss As Decimal = 0.0

        <Browsable(False)>
        <XmlAttribute("VR")>
        Public Property dVorschuss As Decimal
            Get
                Return _dVorschuss
            End Get
            Set(ByVal value As Decimal)
                _dVorschuss = value
            End Set
        End Property
        Private _sKonto As String = String.Empty

        <DisplayName("Konto")> _
        <XmlAttribute("Konto")>
        Public Property sKonto As String
            Get
                Return _sKonto
            End Get
            Set(ByVal value As String)
                ' An account containing "/" is dropped unless the booking code starts with "4".
                ' Setting sBuchArt after sKonto therefore cannot bring back a discarded value.
                If value.Contains("/") And _sBuchArt.RASubString(0, 1) <> "4" Then
                    value = String.Empty
                End If
                _sKonto = value
            End Set
        End Property

        Private _sSBKonto As String = String.Empty
        <Browsable(False)>
        <XmlAttribute("SBKonto")>
        Public Property sSBKonto As String
            Get
                Return _sSBKonto
            End Get
            Set(ByVal value As String)
                _sSBKonto = value
            End Set
        End Property

        Private _fMwSt As Single = 0.0

        <Browsable(False)>
        <DisplayName("MwSt %")> _
        <XmlAttribute("MwSt")>
        Public Property fMwSt As Single
            Get
                Return _fMwSt
            End Get

            Set(ByVal value As Single)
                _fMwSt = value
            End Set
        End Property

        <MyDisplayName("x")>
        Public ReadOnly Property sMwSt As String
            Get
                ' Reading eType recomputes _eType first, so the checks below use the freshly
                ' derived type.
                If eType = eAktoItemType.KorrekturInfo1916 Then
                    Return "16/19"
                End If
                If _dtDatum.Year < 1900 _
                   Or _eType = eAktoItemType.Saldo _
                   Or _eType = eAktoItemType.Text _
                   Or Not HasValue Then
                    Return String.Empty
                Else
                    ' An item with distributed sub-items shows "%" instead of one rate whenever
                    ' its amount or fees are non-zero.
                    If _arrExtItems.Length > 0 Then
                        If _dBetrag <> 0 OrElse _dGebuehren <> 0 Then
                            Return "%"
                        End If
                    End If

                    Return _fMwSt.ToString("N")
                End If
            End Get
        End Property

        ''' <summary>
        ''' Sub-items across which this booking is distributed; serialized under the "Verteilt"
        ''' element.
        ''' </summary>
        Private _arrExtItems() As clsAktoListItem = New clsAktoListItem() {}
        <Browsable(False)>
        <XmlArray("Verteilt")>
        Public Property arrExtItems() As clsAktoListItem()
            Get
                Return _arrExtItems
            End Get

            Set(ByVal value As clsAktoListItem())
                _arrExtItems = value
            End Set
        End Property

        Private _arrKtoAbgl() As clsAktoListItem = New clsAktoListItem() {}

        <Browsable(False)>
        Public ReadOnly Property arrKtoAbgl() As clsAktoListItem()
            Get
                Return _arrKtoAbgl
            End Get
        End Property

        ''' <summary>
        ''' Adds item as a Kontoabgleich sub-booking and rewrites its text, amounts, VAT and
        ''' account; the total is their sum. The return value is the sum of the passed amounts
        ''' before any merge.
        ''' </summary>
        Public Function AppendKtoAbgl(item As clsAktoListItem, dAuslagen As Decimal, dGebuehren As Decimal, dFremdgeld As Decimal, fMwSt As Single) As Decimal
            Dim ret As Decimal = dAuslagen + dGebuehren + dFremdgeld
            Dim i As Integer = _arrKtoAbgl.Length
            ReDim Preserve _arrKtoAbgl(i)
            ' Reserves a new slot. The placeholder has zero amounts, so the searches below can
            ' only find older entries.
            _arrKtoAbgl(i) = New clsAktoListItem(_CParent)
            If dAuslagen <> 0 Then
                ' Auslagen merge into an existing Auslagen entry. The array shrinks back and the
                ' item takes that entry's slot. With [Ausl 10] and dAuslagen 5, the result is
                ' [Ausl 15] and the method returns 5.
                Dim idx As Integer = Array.FindIndex(_arrKtoAbgl, Function(x) x.dAuslagen <> 0)
                If idx > -1 Then
                    dAuslagen += _arrKtoAbgl(idx).dAuslagen
                    ReDim Preserve _arrKtoAbgl(i - 1)
                    i = idx
                End If
            ElseIf dFremdgeld <> 0 Then
                ' Fremdgeld merges the same way, but only when there are no Auslagen; fees are
                ' never merged and are always appended.
                Dim idx As Integer = Array.FindIndex(_arrKtoAbgl, Function(x) x.dFremdgeld <> 0)
                If idx > -1 Then
                    dFremdgeld += _arrKtoAbgl(idx).dFremdgeld
                    ReDim Preserve _arrKtoAbgl(i - 1)
                    i = idx
                End If
            End If
            With item
                .sText = "Kontoabgleich"
                .dAuslagen = dAuslagen
                .dGebuehren = dGebuehren
                .dFremdgeld = dFremdgeld
                .fMwSt = fMwSt
                .sKonto = String.Empty
                .dBetrag = dAuslagen + dGebuehren + dFremdgeld
                ' The item's own list is emptied so that a stored sub-booking holds no nested
                ' balancing entries.
                .ClearKtoAbgl()
            End With
            _arrKtoAbgl(i) = item
            ' Auslagen immer als erste Position
            For n As Integer = 0 To _arrKtoAbgl.Length - 1
                ' The first later entry with Auslagen moves to the front, and the others keep
                ' their order.
                If _arrKtoAbgl(n).dAuslagen <> 0 And n > 0 Then
                    Dim temp(0) As clsAktoListItem
                    temp(0) = _arrKtoAbgl(n)
                    For l As Integer = 0 To _arrKtoAbgl.Length - 1
                        If l <> n Then
                            ReDim Preserve temp(temp.Length)
                            temp(temp.Length - 1) = _arrKtoAbgl(l)
                        End If
                    Next
                    _arrKtoAbgl = temp
                    Exit For
                ElseIf _arrKtoAbgl(n).dFremdgeld <> 0 And n < _arrKtoAbgl.Length - 1 Then
                    i = _arrKtoAbgl.Length
                    ReDim Preserve _arrKtoAbgl(i)
                    _arrKtoAbgl(i) = _arrKtoAbgl(n)
                    For l As Integer = n To _arrKtoAbgl.Length - 2
                        _arrKtoAbgl(l) = _arrKtoAbgl(l + 1)
                    Next
                    ReDim Preserve _arrKtoAbgl(i - 1)
                    Exit For
                End If
            Next

            Return ret
        End Function

        Public Sub ClearKtoAbgl()
            ' ReDim to upper bound -1 leaves an empty array rather than Nothing.
            ReDim _arrKtoAbgl(-1)
        End Sub

        Private _sDiktatzeichen As String = String.Empty

        <DisplayName("DZ")> _
        <XmlAttribute("DZ")>
        Public Property sDiktatzeichen As String
            Get
                Return _sDiktatzeichen
            End Get
            Set(ByVal value As String)
                _sDiktatzeichen = value
            End Set
        End Property

        Private _sBuchArt As String = String.Empty

        <DisplayName("Art")>
        <Browsable(True)>
        <XmlAttribute("Art")>
        Public Property sBuchArt As String
            Get
                Return _sBuchArt
            End Get
            Set(ByVal value As String)
                _sBuchArt = value
            End Set
        End Property

        Public Property Guid As String
            Get
                Return _guid
            End Get
            Set(ByVal value As String)
                _guid = value
            End Set
        End Property

        Private _iDMSDocumentIDs() As Integer = New Integer() {}
        <Browsable(False)>
        Public Property iDMSDocumentIDs As Integer()
            Get
                Return _iDMSDocumentIDs
            End Get
            Set(value As Integer())
                _iDMSDocumentIDs = value
            End Set
        End Property

        <DisplayName(" ")>
        <XmlIgnore>
        Public ReadOnly Property DocumentImage() As Image
            Get
                ' Shows the DMS icon when at least one document ID is linked.
                If Not iDMSDocumentIDs.Any Then
                    Return Nothing
                Else
                    Return My.Resources.dms24
                End If
            End Get
        End Property

        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' MemberwiseClone is a shallow copy, so the clone shares the parent, arrays and
            ' document ID list with the original.
            Return Me.MemberwiseClone
        End Function

        Public Sub SetBrowsableAttribute(propname As String, value As Boolean)
            ' Finds the property descriptor case-insensitively, then uses reflection to flip the
            ' Browsable field on its attribute object, but only when the current value differs.
            Dim pd = TypeDescriptor.GetProperties(Me).Find(propname, True)
            ' GetProperties should be used with great care.
            If pd IsNot Nothing Then
                Dim attribute As BrowsableAttribute = DirectCast(pd.Attributes(GetType(BrowsableAttribute)), BrowsableAttribute)
                If attribute IsNot Nothing AndAlso attribute.Browsable = Not value Then
                    If attribute.Browsable = Not value Then
                        ' Find field and set it
                        Dim isBrowsable As FieldInfo = attribute.[GetType]().GetField("Browsable", BindingFlags.IgnoreCase Or _
                        BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic)
                        If isBrowsable IsNot Nothing Then
                            isBrowsable.SetValue(attribute, value)
                        End If
                    End If
                    ' Note: don't forget that there are TypeDescriptor's Refresh methods 
                    ' if you need to let other aware of this change.
                End If
            End If
        End Sub

        ''' <summary>
        ''' Column caption whose text comes from settings, not from the given key.
        ''' </summary>
        Public Class MyDisplayNameAttribute
            Inherits DisplayNameAttribute

            Public Sub New(key As String)
                MyBase.New(Lookup(key))
            End Sub

            Private Shared Function Lookup(key As String) As String
                Try
                    ' "USt %" when RADatDollar(186) contains "U", otherwise "MwSt %". If the
                    ' lookup throws, the key itself is used.
                    If RARuntime.Instance.RADatDollar(186).IndexOf("U") >= 0 Then
                        Lookup = "USt %"
                    Else
                        Lookup = "MwSt %"
                    End If
                Catch
                    Lookup = key
                End Try
            End Function
        End Class


        ''' <summary>
        ''' Bit values combined with Or, for example Gebuehr Or Kontenabgleich. KorrekturInfo1916,
        ''' SaldoTrenner, Text and Saldo use high bits that no booking code sets.
        ''' </summary>
        Public Enum eAktoItemType
            Text = 536870912
            Gebuehr = 1
            Auslage = 2
            Fremdgeld = 4
            Honorarauslage = 8
            Zahlung = 16
            Vorschuss = 32
            VorschussRg = 64
            VorschussRgZahlung = 128
            VorschussForderung = 256
            Kontenabgleich = 512
            AbrechnungAktenkonto = 1024
            KorrekturInfo1916 = &H8000000
            SaldoTrenner = 268435456
            Saldo = 1073741824
            ''' <summary>
            ''' Alle and None are both 0, so the default type matches no bit test.
            ''' </summary>
            Alle = 0
            None = 0
            Auskehrung = 2048
        End Enum

        <Browsable(False)>
        <XmlIgnore()>
        Public bHidden As Boolean = False

        <Browsable(False)>
        <XmlIgnore()>
        Public ChangedValueFlag As eAktoItemType

    End Class

End Namespace

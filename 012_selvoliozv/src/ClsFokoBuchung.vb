' Models one receivable-account booking with rate, cost, date and classification data. It derives
' its behaviour from that data: editability, visibility, payment and interest checks, and the
' generated booking text. Assign copies every stored value, and Clone builds on Assign to return
' an independent copy. AreEqual compares the same values, except Id and Tag, field by field.
' Several checks depend on each other. IsEditable calls IsVirtual, IsMerkposten and IsVerzinslich.
' IsVerzinslich and GetZinsinfo both map the Zinsart string through GetZinskennungFromZinsart.
' CreateBuchungstext builds its text from Zinsart, Zinssatz, the bound fields, Werktag and the
' dates.
Imports Selvolio.ZV.Settings
Imports Selvolio.ZV.Core
Imports Selvolio.ZV.Core.ZvTypes
Imports Selvolio.ZV.Core.Extensions
Imports talrevik.central.routines

''' <summary>
''' eine Forderungskontobuchung
''' </summary>
''' <remarks></remarks>
Public Class ClsFokoBuchung
    Implements ICloneable

#Region "Eigenschaften des Buchungssatzes"

    ''' <summary>
    ''' Assign copies this identifier, so a clone keeps the same Id. AreEqual ignores it, so two
    ''' bookings that differ only in Id compare as equal.
    ''' </summary>
    Friend Property Id As Integer
    Private _rechnungsnummer As String = String.Empty
    Public Property Rechnungsnummer As String
        Get
            Return _rechnungsnummer
        End Get
        Set(value As String)
            ' Nothing becomes an empty string and surrounding blanks are removed. The backing
            ' field is therefore never Nothing, and AreEqual compares trimmed values.
            _rechnungsnummer = If(value?.Trim(), String.Empty)
        End Set
    End Property
    Public Property Katalognummer As Integer?
    Public Property Rechnungsdatum As Date?
    Public Property RechnungsdatumBis As Date?
    Private _maßnahme As String = String.Empty
    Public Property Maßnahme As String
        Get
            Return _maßnahme
        End Get
        Set(value As String)
            _maßnahme = If(value?.Trim(), String.Empty)
        End Set
    End Property
    Public Property Berechnungsgrundlage As BerechnungsartEnum
    Public Property Zehntelsatz As Double
    ''' <summary>
    ''' Assign copies this value by plain assignment, so a reference-type object here is shared
    ''' between a booking and its clone. AreEqual does not compare it.
    ''' </summary>
    Public Property Tag As Object
    Public Property TzvRaQuote As Double
    Public Property TzvRaGebühr As Double
    Public Property TzvBeQuote As Double
    Public Property TzvBeGebühr As Double
    Public Property Mehrwertsteuer As Double
    Public Property Gegenstandswert As Double
    Public Property Auslagen As Double
    Public Property GebuchtInAktenkonto As Boolean
    Public Property HfNummer As Integer
    Public Property Zahlungsverteilung As Zahlungsverteilung
    ''' <summary>
    ''' CreateBuchungstext reads this value. 0 adds no day phrase, 1 to 21 adds "am N. Werktag", and
    ''' 22 adds " am". Other values add nothing, and any value above 0 allows the Enddatum suffix.
    ''' </summary>
    Public Property Werktag As Byte
    ''' <summary>
    ''' The constructor sets 1000, and MinMaxZinssatzPart prints an upper bound only below 1000. The
    ''' default therefore produces no "&lt;" part in the text.
    ''' </summary>
    Public Property Maximalzins As Double
    Public Property Mindestzins As Double
    Public Property Zinssatz As Double
    Private _Zinsart As String = String.Empty
    Public Property Zinsart As String
        Get
            Return _Zinsart
        End Get
        Set(value As String)
            ' Like the other text setters, this one turns Nothing into an empty string and trims
            ' blanks. CreateBuchungstext can then call Contains on Zinsart without a null check.
            _Zinsart = If(value?.Trim(), String.Empty)
        End Set
    End Property
    ''' <summary>
    ''' Each of these six flags tests only the first character of Zinsart. An empty Zinsart makes
    ''' all of them False, and at most one of them can be True at a time.
    ''' </summary>
    Public ReadOnly Property Täglich As Boolean
        Get
            Return If(Zinsart?.StartsWith("Z"), False)
        End Get
    End Property
    Public ReadOnly Property Wöchentlich As Boolean
        Get
            Return If(Zinsart?.StartsWith("W"), False)
        End Get
    End Property
    Public ReadOnly Property Monatlich As Boolean
        Get
            Return If(Zinsart?.StartsWith("L"), False)
        End Get
    End Property
    Public ReadOnly Property Vierteljährlich As Boolean
        Get
            Return If(Zinsart?.StartsWith("V"), False)
        End Get
    End Property
    Public ReadOnly Property Halbjährlich As Boolean
        Get
            Return If(Zinsart?.StartsWith("H"), False)
        End Get
    End Property
    Public ReadOnly Property Jährlich As Boolean
        Get
            Return If(Zinsart?.StartsWith("J"), False)
        End Get
    End Property
    Public Property Zinsbeginn As Zinsbeginn
    Public Property Zinsdatum As Date?
    Public Property Enddatum As Date?
    Public Property Stornodatum As Date?
    Public Property SchuldnerZuordnung As Integer
    Private _forderungsbezeichnung As String = String.Empty
    Public Property Forderungsbezeichnung As String
        Get
            Return _forderungsbezeichnung
        End Get
        Set(value As String)
            _forderungsbezeichnung = If(value?.Trim(), String.Empty)
        End Set
    End Property
    Private _buchungstext As String = String.Empty
    Public Property Buchungstext As String
        Get
            Return _buchungstext
        End Get
        Set(value As String)
            _buchungstext = If(value?.Trim(), String.Empty)
        End Set
    End Property
    Public Property Betrag As Double
    Public Property DmBetrag As Double
    Public Property Buchungsart As BuchungsartEnum
    Public Property Buchungsdatum As Date?
    Public Property LaufendeNummer As Integer
    Public Property Storniert As Boolean
    Public Property EuroBuchung As Boolean
    <Obsolete("Wohl unnütz")>
    Public Property Sichtbar As Boolean
    Public Property Anrechnung As Boolean
    Public Property Merkposten As Boolean
    Public Property Status As BuchungsstatusEnum

    Public Property Abtretungsinfo As Foko.Abtretungsinfo
    Public Property Mietinfo As Foko.Mietinfo
    Public Property Verbraucherkreditinfo As Foko.Verbraucherkreditinfo
    Public Property Vertraginfo As Foko.Vertraginfo

    Public Property IsBestritten As Boolean

#End Region

#Region "Kostenbuchungsproperties"

    ''' <summary>
    ''' The four properties in this region store nothing of their own; each reads and writes one of
    ''' the Tzv fields above. Assign and AreEqual cover them through those fields, and setting one
    ''' changes the value the matching Tzv property returns.
    ''' </summary>
    Public Property GegenstandswertBestritten As Double
        Get
            Return TzvBeGebühr
        End Get
        Set(value As Double)
            TzvBeGebühr = value
        End Set
    End Property

    Public Property ZehntelsatzBestritten As Double
        Get
            Return TzvBeQuote
        End Get
        Set(value As Double)
            TzvBeQuote = value
        End Set
    End Property

    Public Property GebuehrensummeUnbestritten As Double
        Get
            Return TzvRaQuote
        End Get
        Set(value As Double)
            TzvRaQuote = value
        End Set
    End Property

    Public Property GebuehrensummeBestritten As Double
        Get
            Return TzvRaGebühr
        End Get
        Set(value As Double)
            TzvRaGebühr = value
        End Set
    End Property

#End Region


    ''' <summary>
    ''' New bookings start as euro bookings with no lower rate bound, an upper bound of 1000 and no
    ''' attached info objects. Buchungsart stays at its default of 0, so IsValid returns False until
    ''' a type is set.
    ''' </summary>
    Public Sub New()

        Me.EuroBuchung = True
        Me.Sichtbar = True
        Me.Anrechnung = False
        Me.Merkposten = False
        Id = 0
        Me.Mindestzins = 0
        Me.Maximalzins = 1000
        Me.Abtretungsinfo = Nothing
        Me.Mietinfo = Nothing
        Tag = Nothing
        Me.Verbraucherkreditinfo = Nothing
        Me.Vertraginfo = Nothing
    End Sub

    ''' <summary>
    ''' Only a subset of fields appears here, chiefly the interest and amount data. Two bookings can
    ''' print identically and still differ in AreEqual.
    ''' </summary>
    Public Overrides Function ToString() As String

        Return $"LfdNr: {LaufendeNummer}, Datum: {Buchungsdatum}, Betrag: {Betrag}, Art: {Buchungsart}, Zinsart: {Zinsart}, Zinssatz: {Zinssatz}, Buchungstext: {Buchungstext}"

    End Function

    ''' <summary>
    ''' erstellt eine Kopie der Instanz
    ''' </summary>
    ''' <returns></returns>
    Public Function Clone() As Object Implements ICloneable.Clone
        ' Clone gets its depth from Assign: the four info objects are cloned, while Tag and all
        ' value fields are copied as they stand.
        Dim l_Result As New ClsFokoBuchung
        l_Result.Assign(Me)
        Return l_Result
    End Function

    ''' <summary>
    ''' Kopiert sämtliche Zustände und Eigenschaften der Quelle
    ''' </summary>
    ''' <param name="quelle"></param>
    ''' <remarks></remarks>
    Public Sub Assign(quelle As ClsFokoBuchung)

        ' Throws NullReferenceException when quelle is Nothing, since quelle is dereferenced
        ' without a check. Every stored value is overwritten, including Id, so the target becomes
        ' a full copy of the source.
        Id = quelle.Id
        Katalognummer = quelle.Katalognummer
        Rechnungsdatum = quelle.Rechnungsdatum
        RechnungsdatumBis = quelle.RechnungsdatumBis
        ' Each info object is cloned rather than shared, so later edits to the copy's info objects
        ' leave the source unchanged. A source value of Nothing clears the target's value.
        If quelle.Abtretungsinfo IsNot Nothing Then
            Me.Abtretungsinfo = DirectCast(quelle.Abtretungsinfo.Clone, Foko.Abtretungsinfo)
        Else
            Me.Abtretungsinfo = Nothing
        End If
        If quelle.Mietinfo IsNot Nothing Then
            Me.Mietinfo = DirectCast(quelle.Mietinfo.Clone, Foko.Mietinfo)
        Else
            Me.Mietinfo = Nothing
        End If
        If quelle.Verbraucherkreditinfo IsNot Nothing Then
            Me.Verbraucherkreditinfo = DirectCast(quelle.Verbraucherkreditinfo.Clone, Foko.Verbraucherkreditinfo)
        Else
            Me.Verbraucherkreditinfo = Nothing
        End If
        If quelle.Vertraginfo IsNot Nothing Then
            Me.Vertraginfo = DirectCast(quelle.Vertraginfo.Clone, Foko.Vertraginfo)
        Else
            Me.Vertraginfo = Nothing
        End If

        Me.Anrechnung = quelle.Anrechnung
        Me.EuroBuchung = quelle.EuroBuchung
        Me.GebuchtInAktenkonto = quelle.GebuchtInAktenkonto
        Me.Merkposten = quelle.Merkposten
        Me.Sichtbar = quelle.Sichtbar
        Me.Storniert = quelle.Storniert
        Me.Stornodatum = quelle.Stornodatum

        Me.Auslagen = quelle.Auslagen
        Me.Betrag = quelle.Betrag
        Me.DmBetrag = quelle.DmBetrag
        Me.Gegenstandswert = quelle.Gegenstandswert
        Me.Maximalzins = quelle.Maximalzins
        Me.Mindestzins = quelle.Mindestzins
        Me.Mehrwertsteuer = quelle.Mehrwertsteuer
        Me.TzvBeGebühr = quelle.TzvBeGebühr
        Me.TzvBeQuote = quelle.TzvBeQuote
        Me.TzvRaGebühr = quelle.TzvRaGebühr
        Me.TzvRaQuote = quelle.TzvRaQuote
        Me.Zehntelsatz = quelle.Zehntelsatz
        Me.Zinssatz = quelle.Zinssatz

        Me.Berechnungsgrundlage = quelle.Berechnungsgrundlage
        Me.Buchungsart = quelle.Buchungsart
        Me.SchuldnerZuordnung = quelle.SchuldnerZuordnung
        Me.Werktag = quelle.Werktag
        Me.Zahlungsverteilung = quelle.Zahlungsverteilung
        Me.HfNummer = quelle.HfNummer
        Me.LaufendeNummer = quelle.LaufendeNummer
        Me.Status = quelle.Status
        Me.Tag = quelle.Tag

        Me.Buchungsdatum = quelle.Buchungsdatum
        ' Text values go through the trimming setters again. The stored text stays the same,
        ' because the source already holds trimmed values.
        Me.Buchungstext = quelle.Buchungstext
        Me.Enddatum = quelle.Enddatum
        Me.Forderungsbezeichnung = quelle.Forderungsbezeichnung
        Me.Maßnahme = quelle.Maßnahme
        Me.Rechnungsnummer = quelle.Rechnungsnummer
        Me.Zinsart = quelle.Zinsart
        Me.Zinsbeginn = quelle.Zinsbeginn
        Me.Zinsdatum = quelle.Zinsdatum

        Me.IsBestritten = quelle.IsBestritten

    End Sub

    Public Function IsZyklischeForderung() As Boolean
        Return ZvUtils.IsZinsartLaufenderForderung(Zinsart)
    End Function

    Public Function GetZinskennungFromZinsart() As Selvolio.ZV.Core.Zinsart
        Return ZvUtils.GetZinskennungFromZinsart(Zinsart)
    End Function

    Public Function IsVerzinslich() As Boolean
        ' Discount and current-account interest count as interest-bearing whatever the rate is.
        ' The periodic kinds need a positive rate. For example, daily interest with Zinssatz 0
        ' returns False, and with 0.5 it returns True.
        Select Case Me.GetZinskennungFromZinsart
            Case Selvolio.ZV.Core.Zinsart.DiskontZinsen, Selvolio.ZV.Core.Zinsart.KorrentZinsen
                Return True

            Case Selvolio.ZV.Core.Zinsart.UnverzinslichePeriode, Selvolio.ZV.Core.Zinsart.DauerauftragZinsen, Selvolio.ZV.Core.Zinsart.TaeglicheZinsen
                Return Me.Zinssatz > 0

            Case Else
                Return False
        End Select

    End Function

    Public Function GetKostenart() As KostenartEnum
        Return ZvUtils.GetKostenartFromBuchungstext(Buchungstext)
    End Function
    ''' <summary>
    ''' Ermittelt die Kostenkennung eines Buchungstexts
    ''' </summary>
    ''' <param name="buchungstext"></param>
    ''' <returns></returns>
    ''' <summary>
    ''' The kind of cost, read from the booking text.
    ''' </summary>
    Public ReadOnly Property Kostenart As KostenartEnum
        Get
            ' Delegates to the shared overload, so the instance method, this property and the
            ' shared function all give the same result for the same text.
            Return GetKostenart(Buchungstext)
        End Get
    End Property

    Public Shared Function GetKostenart(buchungstext As String) As KostenartEnum
        Return ZvUtils.GetKostenartFromBuchungstext(buchungstext)
    End Function
    Public Function IsMerkposten() As Boolean
        ' All five listed types count as reminder items. IsSichtbar hides only the first four, so
        ' MerkpostenEvGebühr is a reminder item that still shows in the open items.
        Select Case Buchungsart
            Case BuchungsartEnum.EvGebührBegehren, BuchungsartEnum.EvGebührLoeschung, BuchungsartEnum.EvGebührReduzierung, BuchungsartEnum.MerkpostenSonstigeKosten, BuchungsartEnum.MerkpostenEvGebühr
                Return True

            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Gibt an, ob dieser Datensatz im Offenen Posten angezeigt wird.
    ''' </summary>
    ''' <returns></returns>
    Public Function IsSichtbar() As Boolean
        Select Case Buchungsart
            Case BuchungsartEnum.EvGebührBegehren, BuchungsartEnum.EvGebührLoeschung, BuchungsartEnum.EvGebührReduzierung, BuchungsartEnum.MerkpostenSonstigeKosten
                Return False

            Case Else
                Return True

        End Select
    End Function

    ''' <summary>
    ''' Funktion Istr True, wenn die Buchung eine Berchenbare Forderung ist. False sind zB. die Ev-Gebühr
    ''' </summary>
    ''' <returns></returns>
    Public Function IsBerechenbar() As Boolean
        ' Only cancelled bookings, MerkpostenEvGebühr and Textzeile are excluded. The other
        ' reminder types from IsMerkposten still count as calculable here.
        If Me.Storniert Then
            Return False
        End If
        If Me.Buchungsart = BuchungsartEnum.MerkpostenEvGebühr Then
            Return False
        End If
        If Me.Buchungsart = BuchungsartEnum.Textzeile Then
            Return False
        End If
        Return True

    End Function

    ''' <summary>
    ''' Ermittelt, ob es sich bei der Buchung um eine Zahlung handelt
    ''' </summary>
    ''' <returns></returns>
    Public Function IsZahlung() As Boolean
        Select Case Buchungsart
            ' The range covers every BuchungsartEnum value whose underlying number lies from 52 to
            ' 56 inclusive, in addition to the two named payment types.
            Case BuchungsartEnum.ZahlungAllgemein, BuchungsartEnum.ZahlungNachBgb, CType(52, BuchungsartEnum) To CType(56, BuchungsartEnum)
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Function IsVirtual() As Boolean
        Return Buchungsart = BuchungsartEnum.VirtuelleZinsberechnung
    End Function

    ''' <summary>
    ''' Prüft, ob die Forderung editiert werden kann. Die Kriterien werden festgelegt in ZV-139
    ''' </summary>
    ''' <returns></returns>
    Public Function IsEditable() As Boolean
        ' The order of checks matters. These three exclusions run first, and a booking whose
        ' Berechnungsgrundlage is Keine then returns True before any of the later Buchungsart
        ' checks. A VerzinslicheGebühr booking with Keine is therefore editable.
        If Me.Storniert OrElse IsVirtual() OrElse IsMerkposten() Then
            Return False
        End If

        If Berechnungsgrundlage = BerechnungsartEnum.Keine Then
            Return True
        End If

        ' A booking with a reminder-letter base is limited to FestgesetzteKosten only when it is
        ' interest-bearing. A non-interest-bearing one falls through to the checks below.
        If Berechnungsgrundlage.IsMahnschreibenGebuehr AndAlso Me.IsVerzinslich() Then
            Return Buchungsart = BuchungsartEnum.FestgesetzteKosten
        End If

        If Berechnungsgrundlage.IsMahnbescheidGebuehr Then
            Return Buchungsart = BuchungsartEnum.FestgesetzteKosten
        End If

        If Berechnungsgrundlage.IsVollstreckungsbescheidGebuehr Then
            Return False
        End If

        ' Values under about half a cent count as zero. A Gegenstandswert of 0.004 does not block
        ' editing, while 0.01 makes a VorgerichtlicheKosten booking read-only.
        If Buchungsart = BuchungsartEnum.VorgerichtlicheKosten AndAlso Gegenstandswert > 0.004999999999999 Then
            Return False
        End If

        If Buchungsart = BuchungsartEnum.VerzinslicheGebühr Then
            Return False
        End If

        If Buchungsart = BuchungsartEnum.MerkpostenEvGebühr Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Prüft ob es sich um eine Kostenbuchung handelt.
    ''' </summary>
    ''' <returns></returns>
    Public Function IsKostenbuchung() As Boolean
        Return Me.Buchungsart.IsKosten() OrElse Me.Buchungsart.IsMerkposten()
    End Function

    ''' <summary>
    ''' Erstellt den Buchungstext aus der Datenkomponente der Buchung
    ''' Beispiel: Hauptford. 5.54 % lfd. monatlich am 5. Werktag
    ''' </summary>
    ''' <returns></returns>
    Public Function CreateBuchungstext() As String
        ' An amount of about half a cent or less yields an empty text, so callers get "" rather
        ' than a bare "Hauptford. " prefix.
        If Me.Betrag <= 0.004999999999999 Then
            Return ""
        End If

        Dim buchungstext As String = "Hauptford. "

        ' Zinssatz. Bei ganzzahligem Wert 0 Nachkommastellen ausgeben,
        ' ansonsten bis zu 3. Nullen rechts des Kommas sollen aber nicht angezeigt
        ' werden,
        ' zB: 2.5% aber 4.456% und 7%, nicht 7.00% oder 0.4560%.
        ' Negative Zinssätze dürfen nicht ausgegeben werden

        Dim p As Double = System.Math.Abs(Me.Zinssatz), ps As String
        ' The integer test uses the signed rate, and the printed value is always positive. The
        ' sign is added later only in ZinssatzPartZinstabelle. Both formats use the current
        ' culture's decimal separator. For example, 5.54 prints as "5.54" and 7 prints as "7".
        If Me.Zinssatz = Int(Me.Zinssatz) Then
            ps = p.ToString("#0")
        Else
            ps = p.ToString("#0.0##")
        End If

        ' Values are matched exactly after trimming. A Zinsart outside the listed cases adds no
        ' rate part, though the date and monthly parts below still apply. For "" or "L" with
        ' Zinssatz 0, the text keeps only the prefix before the date part.
        Select Case Trim(Zinsart)
            Case "", "L"
                ' Zinssatz lt. Formular oder gestaffelt lt. Zinstabelle.
                If Me.Zinssatz <> 0 Then buchungstext &= $"{ps} %"
            Case "D", "LD"
                buchungstext &= ZinssatzPartZinstabelle("Basiszins", ps)
            Case "T", "LT"
                buchungstext &= ps & " Promille Tageszinsen"
            Case "K", "LK"
                ' When the configured name is empty or whitespace, "Korrentsatz" is used instead.
                Dim settings = Selvolio.ZV.Settings.Factory.LibFactory.GetZvSettings
                Dim text = settings.Values.FokoZinsenKorrentname
                text = If(String.IsNullOrWhiteSpace(text), "Korrentsatz", text)
                buchungstext &= ZinssatzPartZinstabelle(text, ps)

            Case "M", "LM"
                buchungstext &= ps & " % (p.m.)"
            Case "S", "LS"
                ' Zinsart "S" or "LS" makes the whole method throw NotImplementedException, so no
                ' text is produced for those values.
                Throw New NotImplementedException("Sonderzinsen außer Diskont und Korrent nicht implementiert")
        End Select

        ' A set Buchungsdatum takes precedence over a delivery start. When neither applies, no
        ' start phrase is added. In the date pattern the dots are literal, so the day, month and
        ' year are always separated by dots.
        If Me.Buchungsdatum.HasValue Then
            Dim bd As Date = Me.Buchungsdatum.Value
            buchungstext &= $" ab {bd.ToString("dd.MM.yyyy")}"

        ElseIf Me.Zinsbeginn = Zinsbeginn.Zustellung Then
            buchungstext &= " ab Zustellung"
        End If
        ' Contains matches "L" at any position, so "L", "LD", "LT" and the other L-prefixed values
        ' all get the monthly suffix. For example, Zinssatz 5.54, Zinsart "L", no Buchungsdatum
        ' and Werktag 5 give "Hauptford. 5.54 % lfd. monatlich am 5. Werktag".
        If Zinsart.Contains("L") Then
            buchungstext &= " lfd. monatlich"
            Select Case Werktag
                Case 0 ' letzter Tag
                Case 1 To 21
                    buchungstext &= $" am {Werktag}. Werktag"
                Case 22 ' unterer bzw. letzter Tag des Monats
                    buchungstext &= " am"
            End Select
            ' The end month and year are added only when Werktag is above 0. With Werktag 0, a set
            ' Enddatum does not appear in the text.
            If (Me.Werktag > 0) AndAlso Me.Enddatum.HasValue Then
                buchungstext &= $" bis {CDate(Me.Enddatum).ToString("MM.yyyy")}"
            End If
        End If
        Return buchungstext
    End Function

    ''' <summary>
    ''' A zero rate gives "gemäß " plus the name. A non-zero rate appends its sign and the unsigned
    ''' rate text. For example, name "Basiszins" with Zinssatz -2.5 gives "Basiszins-2.5 %". With
    ''' Zinssatz 5 and Mindestzins 1, the result is "Basiszins+5&gt;1.0 %".
    ''' </summary>
    Private Function ZinssatzPartZinstabelle(zinsname As String, zinssatzString As String) As String
        ' Zinssatzparameter = minimaler Zinssatz, Zinsstabelle laut..., Zinssatz
        '   minimaler Zinssatz
        Dim result = $"{If(Me.Zinssatz = 0, "gemäß ", "")}{zinsname}"
        If Zinssatz <> 0 Then
            result &= $"{If(Me.Zinssatz < 0, "-", "+")}{zinssatzString}"
        End If
        result = $"{result}{MinMaxZinssatzPart()} %"
        Return result
    End Function

    Private Function MinMaxZinssatzPart() As String
        ' A lower bound takes precedence, so at most one bound is shown. With Mindestzins 2 and
        ' Maximalzins 9, only ">2.0" appears.
        If Me.Mindestzins > 0 Then
            Return $">{Me.Mindestzins.ToString("#0.0##")}"
        End If
        If Me.Maximalzins < 1000 Then
            Return $"<{Me.Maximalzins.ToString("#0.0##")}"
        End If
        Return ""
    End Function

    Public Function IsValid() As Boolean
        ' Zero is the enum's default, which a new booking keeps until Buchungsart is assigned.
        Return Buchungsart <> 0
    End Function

    Friend Shared Function AreEqual(buchung1 As ClsFokoBuchung, buchung2 As ClsFokoBuchung) As Boolean
        ' Two Nothing references count as equal, and exactly one Nothing counts as unequal. After
        ' that, every stored value except Id and Tag must match.
        If buchung1 Is Nothing AndAlso buchung2 Is Nothing Then
            Return True
        End If
        If buchung1 Is Nothing OrElse buchung2 Is Nothing Then
            Return False
        End If

        ' The Double values are compared exactly, so amounts differing by any rounding residue
        ' count as unequal. Nullable.Equals treats two empty dates as equal. The info objects are
        ' compared through their own AreEqual methods.
        Return buchung1.Rechnungsnummer = buchung2.Rechnungsnummer AndAlso
                Nullable.Equals(buchung1.Katalognummer, buchung2.Katalognummer) AndAlso
                Nullable.Equals(buchung1.Rechnungsdatum, buchung2.Rechnungsdatum) AndAlso
                Nullable.Equals(buchung1.RechnungsdatumBis, buchung2.RechnungsdatumBis) AndAlso
                buchung1.Maßnahme = buchung2.Maßnahme AndAlso
                buchung1.Berechnungsgrundlage = buchung2.Berechnungsgrundlage AndAlso
                buchung1.Zehntelsatz = buchung2.Zehntelsatz AndAlso
                buchung1.TzvRaQuote = buchung2.TzvRaQuote AndAlso
                buchung1.TzvRaGebühr = buchung2.TzvRaGebühr AndAlso
                buchung1.TzvBeQuote = buchung2.TzvBeQuote AndAlso
                buchung1.TzvBeGebühr = buchung2.TzvBeGebühr AndAlso
                buchung1.Mehrwertsteuer = buchung2.Mehrwertsteuer AndAlso
                buchung1.Gegenstandswert = buchung2.Gegenstandswert AndAlso
                buchung1.Auslagen = buchung2.Auslagen AndAlso
                buchung1.GebuchtInAktenkonto = buchung2.GebuchtInAktenkonto AndAlso
                buchung1.HfNummer = buchung2.HfNummer AndAlso
                buchung1.Zahlungsverteilung = buchung2.Zahlungsverteilung AndAlso
                buchung1.Werktag = buchung2.Werktag AndAlso
                buchung1.Maximalzins = buchung2.Maximalzins AndAlso
                buchung1.Mindestzins = buchung2.Mindestzins AndAlso
                buchung1.Zinssatz = buchung2.Zinssatz AndAlso
                buchung1.Zinsart = buchung2.Zinsart AndAlso
                buchung1.SchuldnerZuordnung = buchung2.SchuldnerZuordnung AndAlso
                buchung1.Forderungsbezeichnung = buchung2.Forderungsbezeichnung AndAlso
                buchung1.Buchungstext = buchung2.Buchungstext AndAlso
                buchung1.Betrag = buchung2.Betrag AndAlso
                buchung1.DmBetrag = buchung2.DmBetrag AndAlso
                buchung1.Buchungsart = buchung2.Buchungsart AndAlso
                buchung1.Zinsbeginn = buchung2.Zinsbeginn AndAlso
                Nullable.Equals(buchung1.Zinsdatum, buchung2.Zinsdatum) AndAlso
                Nullable.Equals(buchung1.Enddatum, buchung2.Enddatum) AndAlso
                Nullable.Equals(buchung1.Stornodatum, buchung2.Stornodatum) AndAlso
                Nullable.Equals(buchung1.Buchungsdatum, buchung2.Buchungsdatum) AndAlso
                buchung1.LaufendeNummer = buchung2.LaufendeNummer AndAlso
                buchung1.Storniert = buchung2.Storniert AndAlso
                buchung1.EuroBuchung = buchung2.EuroBuchung AndAlso
                buchung1.Sichtbar = buchung2.Sichtbar AndAlso
                buchung1.Anrechnung = buchung2.Anrechnung AndAlso
                buchung1.Merkposten = buchung2.Merkposten AndAlso
                buchung1.Status = buchung2.Status AndAlso
                buchung1.IsBestritten = buchung2.IsBestritten AndAlso
                Foko.Abtretungsinfo.AreEqual(buchung1.Abtretungsinfo, buchung2.Abtretungsinfo) AndAlso
                Foko.Mietinfo.AreEqual(buchung1.Mietinfo, buchung2.Mietinfo) AndAlso
                Foko.Verbraucherkreditinfo.AreEqual(buchung1.Verbraucherkreditinfo, buchung2.Verbraucherkreditinfo) AndAlso
                Foko.Vertraginfo.AreEqual(buchung1.Vertraginfo, buchung2.Vertraginfo)

    End Function

    ''' <summary>
    ''' Returns True only for the twelve listed Buchungsart values, which are checked by membership
    ''' in an array built on each call.
    ''' </summary>
    Friend Function IstHfNummerMöglich() As Boolean
        Return {
            BuchungsartEnum.ReduzierungErhöhungEinzelneMonatlicheHf,
            BuchungsartEnum.ZinssatzänderungEinzelneHf,
            BuchungsartEnum.ReduzierungErhöhungTäglicheHf,
            BuchungsartEnum.ReduzierungErhöhungWöchentlicheHf,
            BuchungsartEnum.ReduzierungErhöhungVierteljährlicheHf,
            BuchungsartEnum.ReduzierungErhöhungHalbjährlicheHf,
            BuchungsartEnum.ReduzierungErhöhungJährlicheHf,
            BuchungsartEnum.ErlassHfKomplett,
            BuchungsartEnum.ErlassHfTeilbetrag,
            BuchungsartEnum.ErlassHfZinsenKomplett,
            BuchungsartEnum.ErlassHfZinsenTeilbetrag,
            BuchungsartEnum.ZinsartänderungEinzelneHf
        }.Contains(Buchungsart)

    End Function

    Friend Function GetZinsinfo() As Zinsinfo
        ' The result starts as Normal with an unknown cycle. Discount and current-account interest
        ' change only the kind, and daily and standing-order interest change only the cycle. Any
        ' other kind, including UnverzinslichePeriode, becomes Unverzinzlich.
        Dim result As New Zinsinfo With {.Zinsart = ZvTypes.ZinsartType.Normal, .Zinszyklus = Zinszyklusart.Unbekannt}
        Select Case GetZinskennungFromZinsart()
            Case Selvolio.ZV.Core.Zinsart.DiskontZinsen
                result.Zinsart = ZvTypes.ZinsartType.Diskont
            Case Selvolio.ZV.Core.Zinsart.KorrentZinsen
                result.Zinsart = ZvTypes.ZinsartType.Korrent
            Case Selvolio.ZV.Core.Zinsart.TaeglicheZinsen
                result.Zinszyklus = Zinszyklusart.Taeglich
            Case Selvolio.ZV.Core.Zinsart.DauerauftragZinsen
                result.Zinszyklus = Zinszyklusart.Monatlich
            Case Else
                result.Zinsart = ZvTypes.ZinsartType.Unverzinzlich
                result.Zinszyklus = Zinszyklusart.Unbekannt
        End Select
        ' CDec throws OverflowException for Double values outside the Decimal range.
        result.Zinssatz = CDec(Me.Zinssatz)
        ' Bounds of 0 or below become 0 rather than Nothing, so both bounds always have a value
        ' here. The default Maximalzins of 1000 passes through unchanged as 1000.
        result.Minimalzins = If(Me.Mindestzins > 0, CDec(Me.Mindestzins), 0D)
        result.Maximalzins = If(Me.Maximalzins > 0, CDec(Me.Maximalzins), 0D)
        result.Zinsbeginntyp = Me.Zinsbeginn
        result.Zinsbeginndatum = Me.Zinsdatum
        result.Zinsenddatum = Me.Enddatum
        Return result
    End Function

    ''' <summary>
    ''' Carries the interest data of one booking as Decimal values, so callers get typed kind and
    ''' cycle enums instead of the Zinsart text. GetZinsinfo fills every property.
    ''' </summary>
    Friend Class Zinsinfo
        Public Property Zinssatz As Decimal
        Public Property Zinsart As ZvTypes.ZinsartType
        Public Property Minimalzins As Decimal?
        Public Property Maximalzins As Decimal?
        Public Property Zinszyklus As Zinszyklusart
        Public Property Zinsbeginntyp As Zinsbeginn
        Public Property Zinsbeginndatum As Date?
        Public Property Zinsenddatum As Date?
    End Class

End Class ' ClsFokoBuchung

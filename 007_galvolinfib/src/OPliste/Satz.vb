' COPSatz holds one open item (an invoice) with properties for a bound grid and writes itself as a
' fixed-size binary record into a per-year file under the pool path. OPTeil does the same for part
' records in a separate per-year file. Save_Rechnung first writes or overwrites the main record,
' then takes the record's slot number from the stream position and stores it in RgNr. It then
' saves each part in listTeilsatz with that slot number as the link. Main slots are 128 bytes and
' part slots 60, both numbered from 1, so the record layout and file positions depend on each
' other.
Imports galvolin.common.ramain
Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Forms

Namespace OPliste
    Public Class COPSatz : Implements IOpliste

        ''' <summary>
        ''' Marks a record as not yet saved: while RgNr equals this value, Save_Rechnung appends a
        ''' new record; otherwise it overwrites an existing slot.
        ''' </summary>
        Public Const RGNR_DEFAULT As String = "2111111111"

#Region "Members"
        Private _RgNr As String = RGNR_DEFAULT
        Private _Akte As String = ""
        Private _Aktenbezeichnung As String = ""
        ''' <summary>
        ''' Has no initializer. Init sets it to "0" so that CInt(Adresse) in Save_Rechnung and
        ''' SortAdresse get a number for a fresh record.
        ''' </summary>
        Private _Adresse As String
        Private _Adressdaten As String = ""
        Private _RgDatum As String = ""
        Private _RgBetrag As Decimal = 0
        Private _BetragOffen As Decimal
        Private _RgAuslagen As Decimal
        Private _AuslagenOffen As Decimal
        Private _StornoBetrag As Decimal
        Private _MwSt As String = ""
        Private _Fälligkeit As String = ""
        Private _Kennzeichen As String = ""
        Private _Mahnstufe As String = ""
        Private _LetzteMahnung As String = ""
        Private _Mahnung1 As String = ""
        Private _Mahnung2 As String = ""
        Private _Ref As String = "00"
        Private _SB As String = ""
        ''' <summary>
        ''' Stored as Decimal but exposed as Byte through the Empfart property.
        ''' </summary>
        Private _Empfart As Decimal
        Private _TeilsatzID As Integer
        Private _SortRGNr As Integer
        Private _Status As OPStatus
        Private _Typ As OPTyp
        Private _SortAkte As Decimal
        Private _Fax As String = ""
        Private _Betreff_Mandant As String = ""
        Private _Betreff_Gegner As String = ""
        Private m_Abzugsbetrag As Decimal
        Private _SortAdresse As Long = 0
        ''' <summary>
        ''' Part records. When the list is non-empty, Save_Rechnung flags the main record and saves
        ''' each part after it.
        ''' </summary>
        Public listTeilsatz As List(Of OPTeil)
        ''' <summary>
        ''' Starts as True and isn't reset by Init.
        ''' </summary>
        Private _Mark As Boolean = True
        Private _Korrespondenzkuerzel As String = ""

#End Region

        Sub New()
            Init()
        End Sub

        ''' <summary>
        ''' Resets through the property setters, so their trimming and checks apply.
        ''' Aktenbezeichnung, SB, Ref, the Betreff texts, Mark and Korr keep their field initial
        ''' values.
        ''' </summary>
        Private Sub Init()
            Me.RgNr = RGNR_DEFAULT
            Me.Akte = ""
            Me.Adresse = "0"
            Me.Adressdaten = ""
            Me.RgDatum = ""
            Me.RgBetrag = 0
            Me.BetragOffen = 0
            Me.RGAuslagen = 0
            Me.AuslagenOffen = 0
            Me.Stornobetrag = 0
            Me.MwSt = ""
            Me.Fälligkeit = ""
            Me.Kennzeichen = ""
            Me.Mahnstufe = ""
            Me.LetzteMahnung = ""
            Me.Mahnung1 = ""
            Me.Mahnung2 = ""
            Me.Empfart = 0
            Me.TeilsatzID = 0
            Me.SortRGNr = 0
            ' Fully qualified because, inside this class, the bare name OPStatus in an expression
            ' resolves to the read-only string property of that name.
            Me.Status = galvolin.fib.OPliste.OPStatus.offen
            Me.Typ = OPTyp.optNormal
            Me.SortAkte = 0
            Me.Fax = ""

        End Sub
        Public Property RgNr As String Implements IOpliste.RgNr
            Get
                Return _RgNr
            End Get
            Set(value As String)
                _RgNr = value
            End Set
        End Property
        <DisplayName("Datum")> Public Property RgDatum As String Implements IOpliste.RgDatum
            Get
                Return _RgDatum
            End Get
            Set(value As String)
                _RgDatum = value
            End Set
        End Property
        Public Property Akte As String Implements IOpliste.Akte
            Get
                Return _Akte
            End Get
            Set(value As String)
                ' Trim on Nothing throws, so Akte, Aktenbezeichnung, Adresse and Fax can't be set
                ' to Nothing. The Betreff setters instead ignore Nothing.
                _Akte = value.Trim
            End Set
        End Property

        Public Property Aktenbezeichnung As String Implements IOpliste.Aktenbezeichnung
            Get
                Return _Aktenbezeichnung
            End Get
            Set(value As String)
                _Aktenbezeichnung = value.Trim
            End Set
        End Property
        Public Property Adresse As String Implements IOpliste.Adresse
            Get
                Return _Adresse
            End Get
            Set(value As String)
                _Adresse = value.Trim
            End Set
        End Property
        <DisplayName("Rechnungsempfänger")> Public Property Adressdaten As String Implements IOpliste.Adressdaten
            Get
                Return _Adressdaten
            End Get
            Set(value As String)
                _Adressdaten = value
            End Set
        End Property
        <DisplayName("MS")> Public Property Mahnstufe As String Implements IOpliste.Mahnstufe
            Get
                Return _Mahnstufe
            End Get
            Set(value As String)
                _Mahnstufe = value
            End Set
        End Property
        <DisplayName("l. Mahnung")> Public Property LetzteMahnung As String Implements IOpliste.LetzteMahnung
            Get
                Return _LetzteMahnung
            End Get
            Set(value As String)
                _LetzteMahnung = value
            End Set
        End Property
        <DisplayName("offener Betrag")> Public Property BetragOffen As Decimal Implements IOpliste.BetragOffen
            Get
                Return _BetragOffen
            End Get
            Set(value As Decimal)
                _BetragOffen = value
            End Set
        End Property
        <DisplayName("Status")> Public ReadOnly Property OPStatus As String
            Get
                ' nicht_definiert shows as an empty cell; any other status shows its enum member
                ' name.
                If Status = galvolin.fib.OPliste.OPStatus.nicht_definiert Then
                    Return ""
                End If
                Return Status.ToString
            End Get
        End Property
        <DisplayName("Rechnungsbetrag")> Public Property RgBetrag As Decimal Implements IOpliste.RgBetrag
            Get
                Return _RgBetrag
            End Get
            Set(value As Decimal)
                _RgBetrag = value
            End Set
        End Property
        Public Property Fälligkeit As String Implements IOpliste.Fälligkeit
            Get
                ' The first read of an empty due date copies the current RgDatum into the field,
                ' so the due date stays fixed even if RgDatum changes later. If RgDatum is still
                ' empty, the field stays empty and is checked again on the next read.
                If _Fälligkeit = "" Then
                    _Fälligkeit = RgDatum
                End If
                Return _Fälligkeit
            End Get
            Set(value As String)
                _Fälligkeit = value
            End Set
        End Property
        <DisplayName("Kz")> Public Property Kennzeichen As String Implements IOpliste.Kennzeichen
            Get
                Return _Kennzeichen
            End Get
            Set(value As String)
                _Kennzeichen = value
            End Set
        End Property
        Public Property SB As String Implements IOpliste.SB
            Get
                Return _SB
            End Get
            Set(value As String)
                _SB = value
            End Set
        End Property
        <DisplayName("Ref")> Public Property Ref As String Implements IOpliste.Ref
            Get
                ' The stored text is converted with RAToInteger(0) and shown with at least two
                ' digits, e.g. "7" reads back as "07".
                Return Format(_Ref.RAToInteger(0), "00")
            End Get
            Set(value As String)
                _Ref = value
            End Set
        End Property
        Public Property MwSt As String Implements IOpliste.MwSt
            Get
                Return _MwSt
            End Get
            Set(value As String)
                ' Empty or non-numeric values are ignored and the previous rate is kept. Numeric
                ' ones are stored through FormatNumber with two decimals, e.g. "19" becomes
                ' "19.00" under a culture that uses a period. Passing Nothing throws on Length.
                If value.Length > 0 Then
                    If IsNumeric(value) Then
                        _MwSt = (FormatNumber(value, 2)).ToString
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Formatting is left to OPFunktionen.DisplayDate.
        ''' </summary>
        Public Function Date_ToString(Value As Date) As String
            Return OPFunktionen.DisplayDate(Value)
        End Function

        <DisplayName("Betreff Mandant")>
        Public Property Betreff_Mandant() As String
            Get
                Return _Betreff_Mandant
            End Get
            Set(value As String)
                If value IsNot Nothing Then
                    _Betreff_Mandant = value.Trim
                End If
            End Set
        End Property

        <DisplayName("Betreff Gegner")>
        Public Property Betreff_Gegner() As String
            Get
                Return _Betreff_Gegner
            End Get
            Set(value As String)
                If value IsNot Nothing Then
                    _Betreff_Gegner = value.Trim
                End If
            End Set
        End Property

        <DisplayName("Versandweg")> Public Property Fax As String
            Get
                Return _Fax
            End Get
            Set(value As String)
                _Fax = value.Trim
            End Set
        End Property
        <DisplayName(" ")> Public Property Mark As Boolean
            Get
                Return _Mark
            End Get
            Set(value As Boolean)
                _Mark = value
            End Set
        End Property


        <Browsable(False)> Public Property Status As OPStatus Implements IOpliste.Status
            Get
                Return _Status
            End Get
            Set(value As OPStatus)
                _Status = value
            End Set
        End Property
        ''' <summary>
        ''' Uses the same pattern as CCommon.MONEYFORMAT but as a literal, so it doesn't follow
        ''' run-time changes to that field.
        ''' </summary>
        <Browsable(False)> Public ReadOnly Property RechnungsBetrag As String
            Get
                Return _RgBetrag.ToString("#,##0.00")
            End Get
        End Property
        <Browsable(False)> Public ReadOnly Property Forderung As String
            Get
                Return _BetragOffen.ToString("#,##0.00")
            End Get
        End Property
        <Browsable(False)> Public Property AuslagenOffen As Decimal Implements IOpliste.AuslagenOffen
            Get
                Return _AuslagenOffen
            End Get
            Set(value As Decimal)
                _AuslagenOffen = value
            End Set
        End Property
        <Browsable(False)> Public Property RGAuslagen As Decimal Implements IOpliste.RGAuslagen
            Get
                Return _RgAuslagen
            End Get
            Set(value As Decimal)
                _RgAuslagen = value
            End Set
        End Property
        <Browsable(False)> Public Property Stornobetrag As Decimal Implements IOpliste.Stornobetrag
            Get
                Return _StornoBetrag
            End Get
            Set(value As Decimal)
                _StornoBetrag = value
            End Set
        End Property
        ''' <summary>
        ''' Reads narrow the Decimal field to Byte.
        ''' </summary>
        <Browsable(False)> Public Property Empfart As Byte Implements IOpliste.Empfart
            Get
                Return _Empfart
            End Get
            Set(value As Byte)
                _Empfart = value
            End Set
        End Property
        <Browsable(False)> Public Property Mahnung1 As String Implements IOpliste.Mahnung1
            Get
                Return _Mahnung1
            End Get
            Set(value As String)
                _Mahnung1 = value
            End Set
        End Property
        <Browsable(False)> Public Property Mahnung2 As String Implements IOpliste.Mahnung2
            Get
                Return _Mahnung2
            End Get
            Set(value As String)
                _Mahnung2 = value
            End Set
        End Property
        <Browsable(False)> Public Property SortRGNr As Integer Implements IOpliste.SortRGNr
            Get
                Return _SortRGNr
            End Get
            Set(value As Integer)
                _SortRGNr = value
            End Set
        End Property
        <Browsable(False)> Public ReadOnly Property SortAdresse As Long
            Get
                ' The address text is converted with RAToInteger(0) and widened to Long, so
                ' sorting is numeric rather than by text.
                SortAdresse = Adresse.RAToInteger(0)
            End Get
        End Property
        <Browsable(False)> Public Property TeilsatzID As Integer Implements IOpliste.TeilsatzID
            Get
                Return _TeilsatzID
            End Get
            Set(value As Integer)
                _TeilsatzID = value
            End Set
        End Property
        <Browsable(False)> Public Property Typ As OPTyp Implements IOpliste.Typ
            Get
                Return _Typ
            End Get
            Set(value As OPTyp)
                _Typ = value
            End Set
        End Property
        <Browsable(False)> Public ReadOnly Property dtLetzteMahnung As Date
            Get
                Dim lM As Date
                ' CDate parses with the current culture, and text it can't parse throws
                ' InvalidCastException. An empty value gives DateTime.MinValue, so an item that
                ' was never dunned sorts before any dated one. The two date properties below
                ' follow the same rule.
                If LetzteMahnung <> "" Then
                    lM = CDate(LetzteMahnung)
                Else
                    lM = DateTime.MinValue
                End If
                Return lM
            End Get
        End Property
        <Browsable(False)> Public ReadOnly Property dtRechnungsdatum As Date
            Get
                Dim lM As Date
                If RgDatum <> "" Then
                    lM = CDate(RgDatum)
                Else
                    lM = DateTime.MinValue
                End If
                Return lM
            End Get
        End Property
        <Browsable(False)> Public ReadOnly Property dtFälligkeit As Date
            Get
                Dim lM As Date
                ' The Fälligkeit getter falls back to RgDatum, so this returns the invoice date
                ' when no due date was set.
                If Fälligkeit <> "" Then
                    lM = CDate(Fälligkeit)
                Else
                    lM = DateTime.MinValue
                End If
                Return lM
            End Get
        End Property
        <Browsable(False)> Public Property SortAkte As Decimal Implements IOpliste.SortAkte
            Get
                Return _SortAkte
            End Get
            Set(value As Decimal)
                _SortAkte = value
            End Set
        End Property
        <Browsable(False)> Public Property Abzugsbetrag As Decimal Implements IOpliste.Abzugsbetrag
            Get
                Return Me.m_Abzugsbetrag
            End Get
            Set(value As Decimal)
                Me.m_Abzugsbetrag = value
            End Set
        End Property

        ''' <summary>
        ''' Like Aktenbezeichnung, Adressdaten, SB, Ref, Empfart, Fax, Mark and the Betreff texts,
        ''' this value is never written by Save_Rechnung.
        ''' </summary>
        Public Property Korr As String
            Get
                Return _Korrespondenzkuerzel
            End Get
            Set(value As String)
                _Korrespondenzkuerzel = value
            End Set
        End Property


#Region "File I/O"

        ''' <summary>
        ''' Returns True once the main record is written, even when saving a part fails; that case
        ''' only shows a message. Returns False after showing the error when a number can't be
        ''' parsed, the file can't be opened or a write fails. On success, RgNr holds the record's
        ''' number in the year file it was written to.
        ''' </summary>
        Friend Function Save_Rechnung() As Boolean
            Save_Rechnung = False
            Try

                'über Datum getrennt speichern
                Dim iYear As Integer
                Dim oRgNr As New CRgNr
                Dim operation As FileMode = FileMode.Append
                Dim dtNow As DateTime = Now
                iYear = Year(dtNow.Date)
                ' A saved number picks its own year's file and Open mode to rewrite the record in
                ' place. An unsaved record goes to the year of RgDatum, or the current year when
                ' there's no date, and is appended. If Split_RgNr returns Nothing, reading Jahr
                ' throws and the outer handler returns False.
                If Me.RgNr.Trim <> RGNR_DEFAULT Then
                    iYear = CRgNr.Split_RgNr(Me.RgNr.Trim).Jahr
                    operation = FileMode.Open
                ElseIf RgDatum <> "" Then
                    iYear = Year(CDate(Me.RgDatum))
                End If
                ' One file per year, e.g. pr\OPliste\op-2021 below the pool path. Append mode
                ' creates a missing file; Open mode requires the file to exist.
                Dim fs As New FileStream(RARuntime.Instance.RAPlatz.sPoolPath & "\pr\OPliste\op-" & iYear.ToString, operation, FileAccess.Write)
                Dim bw As New BinaryWriter(fs)
                Dim fPosition As Long = 0
                Dim noError As Boolean
                noError = True

                'Blankabstand um Teilrechnnungszugehörigkeit anzuzeigen
                Dim TeilmerkmalAbstand As String = Space(3)
                Dim hasOPTeile As Boolean = False

                ' When there are parts, the three-space gap written into the record becomes "RSV"
                ' and a TeilsatzID of 0 is raised to 1. A record with parts is therefore never
                ' written with TeilsatzID 0.
                If listTeilsatz IsNot Nothing AndAlso listTeilsatz.Count > 0 Then
                    hasOPTeile = True
                    TeilmerkmalAbstand = "RSV"
                    If TeilsatzID = 0 Then TeilsatzID += 1
                End If


                With bw
                    Try ' rewrite corresponding record and add additional data
                        If RgNr <> RGNR_DEFAULT Then 'laufende nummer der < 30000 er RGNUMMER errechnen
                            'Bei neu aufgenommenen Rechnungen hat die RgNr 5 Stellen
                            fPosition = CLng(Me.RgNr.Trim.Substring(2, 5))
                            ' Slots are numbered from 1. For example, RgNr "2100042" gives "00042"
                            ' from index 2, so writing starts at (42 − 1) × 128 = 5248 and
                            ' replaces that record.
                            .BaseStream.Position = CLng(fPosition - 1) * 128
                        End If

                        ' The field order and byte widths form the record layout. Together they
                        ' must fill exactly 128 bytes, because slot numbers are worked out by
                        ' multiplying and dividing stream positions by 128; changing a width
                        ' shifts every later record.
                        .Write(OPFunktionen.convertDateString_toBinaryDouble(RgDatum))
                        .Write(Decimal.ToOACurrency(RgBetrag))
                        .Write(Decimal.ToOACurrency(BetragOffen))
                        .Write(CByte(Status))
                        .Write(CByte(Typ))
                        .Write(CByte(Asc("0")))
                        .Write(OPFunktionen.ConvertString_ToByteArray(Kennzeichen.Trim, 1))
                        ' CInt throws on a non-numeric Adresse, which ends in the inner handler
                        ' and returns False.
                        .Write(CInt(Adresse))
                        .Write(OPFunktionen.ConvertString_ToByteArray(Akte.Trim, 12))
                        .Write(OPFunktionen.ConvertString_ToByteArray(TeilmerkmalAbstand, 3))
                        .Write(OPFunktionen.ConvertString_ToByteArray(Space(5), 5))
                        .Write(OPFunktionen.ConvertString_ToByteArray(Mahnstufe.Trim, 1))
                        .Write(OPFunktionen.ConvertString_ToByteArray(Space(3), 3))
                        .Write(OPFunktionen.convertDateString_toBinaryDouble(LetzteMahnung))
                        .Write(OPFunktionen.convertDateString_toBinaryDouble(Mahnung1))
                        .Write(OPFunktionen.convertDateString_toBinaryDouble(Mahnung2))
                        .Write(Decimal.ToOACurrency(Stornobetrag))
                        ' The getter's fallback means a record with no due date is stored with its
                        ' invoice date here.
                        .Write(OPFunktionen.convertDateString_toBinaryDouble(Fälligkeit))
                        .Write(Decimal.ToOACurrency(RGAuslagen))
                        .Write(Decimal.ToOACurrency(AuslagenOffen))
                        .Write(OPFunktionen.ConvertString_ToByteArray(MwSt.Trim, 4))
                        .Write(TeilsatzID)
                        .Write(OPFunktionen.ConvertString_ToByteArray(Space(4 * 2), 8))
                        .Flush()


                        'Rgnr und laufende Nummer festlegen
                        fPosition = CLng(.BaseStream.Position / 128)
                        ' After the write, the position lies at the end of the slot, so dividing
                        ' by 128 gives its 1-based number. Appending to a file of 10 records ends
                        ' at 1408, which gives 11, and for the year 2021 RgNr becomes "2100011".
                        ' Because "/" yields a Double that CLng rounds, the result is exact only
                        ' while the file holds whole slots.
                        Me.RgNr = iYear.ToString.Substring(2, 2) & fPosition.ToString("00000")

                        'Teilsätzeverarbeiten
                        If hasOPTeile Then
                            Dim tam As New OPTeil
                            For Each tam In listTeilsatz

                                ' Each part is written with the invoice's slot number as its link
                                ' and with its own TeilsatzID. A TeilsatzID of 0 appends the part;
                                ' a positive one overwrites that slot in the part file.
                                noError = tam.Save_Teilrechnung(iYear, CInt(fPosition), tam.TeilsatzID)
                            Next
                        End If

                        ' A failed part only shows a warning; True is still returned because the
                        ' main record is already on disk.
                        If Not noError Then
                            MsgBox("Die Rechnung wurde nicht vollständig gespeichert. Bitte kontrollieren Sie die Daten.")
                        End If
                        Return True

                    Catch ex As Exception
                        MsgBox(ex.ToString)
                        Return False
                    Finally
                        ' Runs on both return paths above, so the writer and stream are closed
                        ' after success and after an error.
                        .Close()
                        fs.Close()
                    End Try
                End With

            Catch ex As Exception
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Funktion: Save_OP", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End Function

#End Region


    End Class
    ''' <summary>
    ''' A part of an invoice, written to 60-byte slots of its own per-year file and linked to the
    ''' main record by that record's slot number.
    ''' </summary>
    Public Class OPTeil : Implements IOPTeil
        Private _RgNr As Integer
        Private _Adresse As String
        Private _Mahnstufe As String
        Private _LetzteMahnung As String
        Private _Mahnung1 As String
        Private _Mahnung2 As String
        Private _Empfart As Byte
        Private _TeilsatzID As Integer
        Private _BetragOffen As Decimal
        Private _Status As OPStatus

        ''' <summary>
        ''' Adresse starts empty, and CInt("") throws, so Save_Teilrechnung fails unless an address
        ''' number has been set.
        ''' </summary>
        Private Sub Init()
            _RgNr = 0
            _Adresse = ""
            _Mahnstufe = ""
            _LetzteMahnung = ""
            _Mahnung1 = ""
            _Mahnung2 = ""
            _Empfart = 0
            _TeilsatzID = 0
            _BetragOffen = 0
            _Status = OPStatus.offen

        End Sub

        Sub New()
            Init()
        End Sub

        Public Property Adresse As String Implements IOPTeil.Adresse
            Get
                Return _Adresse
            End Get
            Set(value As String)
                _Adresse = value
            End Set
        End Property
        Public Property Empfart As Byte Implements IOPTeil.Empfart
            Get
                Return _Empfart
            End Get
            Set(value As Byte)
                _Empfart = value
            End Set
        End Property
        Public Property LetzteMahnung As String Implements IOPTeil.LetzteMahnung
            Get
                Return _LetzteMahnung
            End Get
            Set(value As String)
                _LetzteMahnung = value
            End Set
        End Property
        Public Property Mahnstufe As String Implements IOPTeil.Mahnstufe
            Get
                Return _Mahnstufe
            End Get
            Set(value As String)
                _Mahnstufe = value
            End Set
        End Property
        Public Property Mahnung1 As String Implements IOPTeil.Mahnung1
            Get
                Return _Mahnung1
            End Get
            Set(value As String)
                _Mahnung1 = value
            End Set
        End Property
        Public Property Mahnung2 As String Implements IOPTeil.Mahnung2
            Get
                Return _Mahnung2
            End Get
            Set(value As String)
                _Mahnung2 = value
            End Set
        End Property
        Public Property TeilsatzID As Integer Implements IOPTeil.TeilsatzID
            Get
                Return _TeilsatzID
            End Get
            Set(value As Integer)
                _TeilsatzID = value
            End Set
        End Property
        ''' <summary>
        ''' Save_Teilrechnung doesn't read this value; it writes the running number passed to it
        ''' instead.
        ''' </summary>
        Public Property RgNr As Integer Implements IOPTeil.RgNr
            Get
                Return _RgNr
            End Get
            Set(value As Integer)
                _RgNr = value
            End Set

        End Property
        Public Property BetragOffen As Decimal Implements IOPTeil.BetragOffen
            Get
                Return _BetragOffen
            End Get
            Set(value As Decimal)
                _BetragOffen = value
            End Set
        End Property

        Public Property Status As OPStatus Implements IOPTeil.Status
            Get
                Return _Status
            End Get
            Set(value As OPStatus)
                _Status = value
            End Set
        End Property

        ''' <summary>
        ''' Accepts only a number that Split_RgNr rebuilds unchanged. "2100042" passes with the year
        ''' from "21" and lfdNr 42. "21042" also parses to lfdNr 42 but rebuilds as "2100042", so
        ''' nothing is written and False is returned.
        ''' </summary>
        Public Function Save_Teilrechnung(RgNr As String, Satz_ID As Integer) As Boolean
            Dim TeilRNr As CRgNr = CRgNr.Split_RgNr(RgNr)
            If TeilRNr IsNot Nothing Then
                If TeilRNr.RGNummer.Trim = RgNr.Trim Then
                    Return Save_Teilrechnung(TeilRNr.Jahr, TeilRNr.lfdNr, Satz_ID)
                End If
            End If
            Return False
        End Function


        Friend Function Save_Teilrechnung(Jahr As Integer, lfdNr_Rgnr As Integer, Optional Satz_ID As Integer = 0) As Boolean

            ' Satz_ID 0 appends a new slot, while a positive ID opens the existing file and
            ' overwrites slot Satz_ID. The FileStream is created before the Try, so a missing file
            ' in Open mode, or any other open error, reaches the caller as an exception rather
            ' than a False result.
            Dim huu As System.IO.FileMode = FileMode.Append
            If Satz_ID > 0 Then huu = FileMode.Open
            Dim fst As New FileStream(RARuntime.Instance.RAPlatz.sPoolPath & "\pr\OPliste\EX\opEx-" & Jahr.ToString, huu, FileAccess.Write)
            Dim binaryWriter1 As New BinaryWriter(fst)
            Save_Teilrechnung = False

            Try
                With binaryWriter1
                    If Satz_ID > 0 Then
                        ' For example, Satz_ID 3 starts at (3 − 1) × 60 = 120.
                        .BaseStream.Position = CLng((Satz_ID - 1) * 60)
                    End If
                    ' These fields must fill exactly 60 bytes, because slot positions and the
                    ' TeilsatzID set below are found by multiplying and dividing by 60.
                    .Write(lfdNr_Rgnr)
                    .Write(CInt(Adresse))
                    .Write(Decimal.ToOACurrency(BetragOffen))
                    .Write(OPFunktionen.convertDateString_toBinaryDouble(LetzteMahnung))
                    .Write(OPFunktionen.convertDateString_toBinaryDouble(Mahnung1))
                    .Write(OPFunktionen.convertDateString_toBinaryDouble(Mahnung2))
                    .Write(OPFunktionen.ConvertString_ToByteArray(Mahnstufe.Trim, 1))
                    .Write(CByte(Status))
                    .Write(OPFunktionen.ConvertString_ToByteArray(Space(9 * 2), 18))
                    .Flush()
                    ' Dividing the end position by 60 gives the slot's 1-based number. Overwriting
                    ' ID 3 ends at 180 and keeps 3; appending to a file of 5 parts ends at 360 and
                    ' assigns 6.
                    TeilsatzID = CInt(.BaseStream.Position / 60)
                    Save_Teilrechnung = True
                End With
            Catch ex As Exception
                ' A write error is shown and the result stays False; Finally closes the writer and
                ' stream either way.
                MsgBox(ex.ToString)
            Finally
                binaryWriter1.Close()
                fst.Close()
            End Try
        End Function

    End Class
End Namespace

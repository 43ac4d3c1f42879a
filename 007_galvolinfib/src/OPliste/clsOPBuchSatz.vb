' Represents an open-items invoice (Rechnung) as one OPBuchSatz whose list of part records holds
' the main record at index 0 and further sub-records after it. Loading reads fixed-length binary
' records from per-year files under the pool path: a 128-byte main record, then every matching
' 60-byte record from the extension file. Saving and updating go to the OPData object chosen in
' the constructor. Booking methods (Zahlung, Mahnung, Gutschrift, Vollgutschrift, Clear) change
' BetragOffen, Status or dunning fields and then persist. A booking call succeeds when the save
' result differs from RGNR_DEFAULT.
Imports System.IO
Imports System.Text
Imports galvolin.common.ramain
Imports galvolin.common.contracts
Imports System.Windows.Forms

Namespace OPliste

    ''' <summary>
    ''' Orders COPSatz items ascending by SortAkte with the type's own &gt; and &lt; operators,
    ''' returning 0 when neither is greater, so equal keys keep no defined order under List.Sort.
    ''' </summary>
    Friend Class OPlisteComparer
        Implements IComparer(Of COPSatz)
        Public Function Compare(x As COPSatz, y As COPSatz) As Integer _
                               Implements System.Collections.Generic.IComparer(Of COPSatz).Compare
            If x.SortAkte > y.SortAkte Then
                Return 1
            ElseIf x.SortAkte < y.SortAkte Then
                Return -1
            Else
                Return 0
            End If
        End Function
    End Class
    ''' <summary>
    ''' Klasse für einen Teilbetrag
    ''' </summary>
    ''' <remarks></remarks>
    Public Class OPBuchSatz
        ''' <summary>
        ''' Sentinel that save results are compared against: Gutschrift starts with it as its
        ''' result, and Clear, Mahnung and Vollgutschrift treat any other returned number as a
        ''' successful save.
        ''' </summary>
        Public Shared RGNR_DEFAULT As String = "2111111111"

        Private Property _RgNr As String = ""
        Public Property RgNr As String
            Get
                Return _RgNr
            End Get
            Set(value As String)
                _RgNr = value
            End Set
        End Property
        Private Property _RGDatum As String = ""
        Public Property RgDatum As String
            Get
                Return _RGDatum
            End Get
            Set(value As String)
                _RGDatum = value
            End Set
        End Property
        Private Property _Fälligkeit As String = String.Empty
        Public Property Fälligkeit As String
            Get
                ' An empty due date falls back to RgDatum and stores it, so once read it stays
                ' fixed even if RgDatum changes later; for example, RgDatum "01.02.03" with no due
                ' date set makes Fälligkeit "01.02.03" from then on.
                If _Fälligkeit = "" Then _Fälligkeit = RgDatum
                Return _Fälligkeit
            End Get
            Set(value As String)
                _Fälligkeit = value
            End Set
        End Property
        Private Property _Kennzeichen As String = String.Empty
        Public Property Kennzeichen As String
            Get
                Return _Kennzeichen
            End Get
            Set(value As String)
                _Kennzeichen = value
            End Set
        End Property
        Private Property _MwSt As String = String.Empty
        Public Property MwSt As String
            Get
                Return _MwSt
            End Get
            Set(value As String)
                _MwSt = value
            End Set
        End Property
        Private Property _RgBetrag As Decimal
        Public Property RgBetrag As Decimal
            Get
                Return _RgBetrag
            End Get
            Set(value As Decimal)
                _RgBetrag = value
            End Set
        End Property
        Private Property _RgAuslagen As Decimal
        Public Property RGAuslagen As Decimal
            Get
                Return _RgAuslagen
            End Get
            Set(value As Decimal)
                _RgAuslagen = value
            End Set
        End Property
        Private Property _StornoBetrag As Decimal
        Public Property Stornobetrag As Decimal
            Get
                Return _StornoBetrag
            End Get
            Set(value As Decimal)
                _StornoBetrag = value
            End Set
        End Property
        Private Property _Typ As OPTyp
        Public Property Typ As OPTyp
            Get
                Return _Typ
            End Get
            Set(value As OPTyp)
                _Typ = value
            End Set
        End Property
        ''' <summary>
        ''' Index 0 is the main record (TeilsatzID 0, Empfart 1 after loading); later entries come
        ''' from the extension file or NewOPBuchTeilSatz, and Zahlung, Mahnung and Gutschrift
        ''' address them either by index or by TeilsatzID.
        ''' </summary>
        Public listOPBuchTeilSatz As New List(Of OPBuchTeilSatz)
        Private _Messagetext As String = ""
        Public Property Messagetext As String
            Get
                Return _Messagetext
            End Get
            Set(value As String)
                _Messagetext = value
            End Set
        End Property

#Region "Daten lesen / schreiben"
        ''' <summary>
        ''' Kept out of XML serialization, so a deserialized instance has no data backend unless one
        ''' of the constructors has run.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public clsOPData As OPData
#End Region

#Region "Konstruktoren/Destruktoren"
        ''' <summary>
        ''' Seeds the list with an empty main record so index 0 always exists, then picks the SQL
        ''' backend when the runtime reports the Konv_SQL conversion state, otherwise the file
        ''' backend.
        ''' </summary>
        Public Sub New()
            listOPBuchTeilSatz = New List(Of OPBuchTeilSatz)
            listOPBuchTeilSatz.Add(New OPBuchTeilSatz)
            If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Konv_SQL) Then
                clsOPData = New OPSQLData
            Else
                clsOPData = New OPFileData()
            End If
        End Sub
        ''' <summary>
        ''' Same setup as the parameterless constructor, then loads the record for RgNr; the load
        ''' result is discarded, so an unknown number leaves the empty defaults in place.
        ''' </summary>
        Public Sub New(ByVal RgNr As String)
            listOPBuchTeilSatz = New List(Of OPBuchTeilSatz)
            listOPBuchTeilSatz.Add(New OPBuchTeilSatz)
            If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Konv_SQL) Then
                clsOPData = New OPSQLData
            Else
                clsOPData = New OPFileData()
            End If
            Get_OPsatz(RgNr)
        End Sub
#End Region
#Region "Methoden"
#Region "Buchung Creditor/Debitor"
        ''' <summary>
        ''' Neuen Rechnungsausgang aufbauen für oBUList();
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function NewOPBuchTeilSatz() As Integer
            ' Returns the new record's index, not its TeilsatzID; after construction the count is
            ' 1, so the first call returns 1. TeilsatzID is left at whatever OPBuchTeilSatz
            ' defaults to.
            listOPBuchTeilSatz.Add(New OPBuchTeilSatz)
            Return listOPBuchTeilSatz.Count - 1
        End Function
        ''' <summary>
        ''' RgNr wird ermittelt und gesetzt und der API-Aufruft weitergegeben.
        ''' </summary>
        Public Function Save_NewRechnung() As String
            ' Both arguments are ignored by Save_Rechnung, so this is the same SaveNew_OP call
            ' that every other save uses.
            Return (Save_Rechnung(-1, True))
        End Function
        Public Function Update_Rechnung(ByVal EmpfartID As Integer) As Boolean
            ' EmpfartID is 1-based into the list: 3 updates the sub-record at index 2, while 1 or
            ' less (including 0 and negatives) updates the main record through Update_OPHauptsatz.
            If EmpfartID > 1 Then
                Return (clsOPData.Update_TeilOP(RgNr, listOPBuchTeilSatz(EmpfartID - 1)))
            Else
                Return (clsOPData.Update_OPHauptsatz(Me))
            End If
        End Function
#End Region
#Region "Buchungen: Zahlung, Mahnung, Gutschrift"
        ''' Die Zahlungsbuchung. In der Regel häufig: Immer für den Creditor und Debitor.
        ''' <param name="OPTeilsatzNr">Satznummer des Teilsatzes</param>
        ''' <param name="Gesamtbetrag">Betrag. Siehe zudem: DavonAuslagen</param>
        ''' <param name="DavonAuslagen">Sind Davon-Auslagen</param>
        Public Function Zahlung(ByVal OPTeilsatzNr As Integer, ByVal Gesamtbetrag As Decimal, ByVal DavonAuslagen As Decimal) As Boolean
            Dim OPSatz As OPBuchTeilSatz
            Zahlung = False
            ' Only constructed, never used afterwards; per its comment the constructor validates
            ' the number, so any exception it throws stops the booking before amounts change.
            Dim BNrClass As New CRgNr(Me.RgNr)    ' Konstruktor zum Validieren

            Try
                ' Number 0 books directly on the main record by index; positive numbers are
                ' matched by TeilsatzID instead of by position.
                If OPTeilsatzNr = 0 Then
                    With Me.listOPBuchTeilSatz(0)
                        .BetragOffen -= Gesamtbetrag
                        .AuslagenOffen -= DavonAuslagen
                        ' Only an exact zero counts as paid: open 100 minus 100 gives bezahlt,
                        ' minus 60 leaves 40 offen, and an overpayment of 120 leaves -20 and still
                        ' offen.
                        If .BetragOffen = 0 Then .Status = OPStatus.bezahlt Else .Status = OPStatus.offen
                    End With
                    Zahlung = Me.listOPBuchTeilSatz(0).Save_Teilrechnung(Me.RgNr, 0)
                ElseIf OPTeilsatzNr > 0 Then
                    ' Every sub-record whose TeilsatzID matches is booked and saved; the function
                    ' returns the result of the last matching save, and False if none matches.
                    For Each OPSatz In Me.listOPBuchTeilSatz
                        If OPSatz.TeilsatzID = OPTeilsatzNr Then
                            With OPSatz
                                .BetragOffen -= Gesamtbetrag
                                .AuslagenOffen -= DavonAuslagen
                                If .BetragOffen = 0 Then .Status = OPStatus.bezahlt Else .Status = OPStatus.offen
                            End With
                            Zahlung = OPSatz.Save_Teilrechnung(Me.RgNr, OPTeilsatzNr)
                        End If
                    Next
                Else
                    ' Negative numbers only raise the message event and return False without
                    ' touching any amounts.
                    RaiseEvent message("Rechnung existiert noch nicht oder eine falsche TeilsatzID ist übergeben worden.", MessageBoxIcon.Information)
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        Public Function Mahnung(ByVal OPTeilsatzNr As Integer) As Boolean
            ' Neuer MahnSatz
            Dim SchuldnerSatz As OPBuchTeilSatz
            'Validieren der RgNr!
            Dim BNrClass As New CRgNr(Me.RgNr)    ' Konstruktor zum Validieren

            Try
                ' A positive number raises the dunning level and dates on the main record at index
                ' 0, and saves the whole invoice; 0 or a negative number goes to the TeilsatzID
                ' lookup below.
                If OPTeilsatzNr > 0 Then
                    ' Mahnstufe
                    Me.listOPBuchTeilSatz(0).Mahnstufe = (StringExtensions.RAToInteger(Me.listOPBuchTeilSatz(0).Mahnstufe, 0) + 1).ToString()
                    Me.listOPBuchTeilSatz(0).LetzteMahnung = Today
                    If listOPBuchTeilSatz(0).Mahnstufe = "1" Then Me.listOPBuchTeilSatz(0).Mahnung1 = Today
                    If listOPBuchTeilSatz(0).Mahnstufe = "2" Then Me.listOPBuchTeilSatz(0).Mahnung2 = Today
                    If RGNR_DEFAULT <> Save_Rechnung(0, False) Then
                    End If
                Else
                    ' Search_OPBuchTeilSatz returns the last list entry when no ID matches, so
                    ' with a non-empty list this branch always finds some record to update.
                    SchuldnerSatz = Search_OPBuchTeilSatz(OPTeilsatzNr)
                    If SchuldnerSatz IsNot Nothing Then
                        SchuldnerSatz.Mahnstufe = (StringExtensions.RAToInteger(SchuldnerSatz.Mahnstufe, 0) + 1).ToString()
                        SchuldnerSatz.LetzteMahnung = Today
                        ' The first and second dunning dates are written to the main record even
                        ' though the level comes from the sub-record, and only levels "1" and "2"
                        ' set a date.
                        If SchuldnerSatz.Mahnstufe = "1" Then Me.listOPBuchTeilSatz(0).Mahnung1 = Today
                        If SchuldnerSatz.Mahnstufe = "2" Then Me.listOPBuchTeilSatz(0).Mahnung2 = Today
                        SchuldnerSatz.Save_Teilrechnung(Me.RgNr, OPTeilsatzNr)
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' Man legt eine Gutschrift an
        ''' <param name="Betrag">Gibt den gutzuschreibenden Betrag an</param>
        ''' <param name="OPTeilsatzNr">Gibt die Teilsatznr an. Ab hier wird die Gutschrift verrechnet. 0, wenn auf Hauptsatz abgebucht.</param>
        ''' <returns>Returns neue RgNr</returns>
        Public Function Gutschrift(ByVal Betrag As Decimal, ByVal OPTeilsatzNr As Integer) As String
            Dim AbzurechnenderBetrag As Decimal
            AbzurechnenderBetrag = 0
            Gutschrift = RGNR_DEFAULT
            Try
                Me.Stornobetrag = Betrag
                ' Subtracts the full Betrag from each record from OPTeilsatzNr onward. For
                ' example, with open amounts [500, 80, 100], number 1 and Betrag 100: index 1
                ' drops to -20, is zeroed and set to korrigiert, and the remainder 20 is kept.
                ' Index 2 drops to 0, is corrected, the remainder becomes 0 and the loop ends.
                For i As Integer = OPTeilsatzNr To Me.listOPBuchTeilSatz.Count - 1 ' Start bei 0. 
                    Me.listOPBuchTeilSatz(i).BetragOffen -= Betrag
                    ' A positive balance means the credit is used up on this record, so later
                    ' records stay untouched.
                    If Me.listOPBuchTeilSatz(i).BetragOffen > 0 Then ' Seitdem man einige mehr zaht, verbleiben positive Beträge 
                        ' Weitere zinslose Buchungen auf den offenen Posten vollziehen
                        Exit For
                    Else ' Endabrechnung ist dann hier, weil man Beträge im Negativ zum ersten Teilsatz führen müssen. 
                        ' AbzurechnenderBetrag nimmt von der letzten Satznummer den negativen Stand auf.
                        AbzurechnenderBetrag = Math.Abs(Me.listOPBuchTeilSatz(i).BetragOffen)
                        ' Zinsloses Korrigieren
                        Me.listOPBuchTeilSatz(i).BetragOffen = 0
                        Me.listOPBuchTeilSatz(i).Status = OPStatus.korrigiert
                        If AbzurechnenderBetrag = 0 Then
                            Exit For ' Braucht nicht weiter gegangen werden, da die Gutschrift sich verrechnet hat...
                            'ansonsten geht man immer alle Teilsätze durch und verändert alles Stati auf Korrigiert.
                        End If
                    End If
                Next
                ' Deshalb muss:
                If OPTeilsatzNr > 0 And AbzurechnenderBetrag > 0 Then '  - wenn der HS nicht berücksichtigt worden ist- Verrechnung auf HS, 
                    ' so als ob gar nicht schon geschehen:
                    Me.listOPBuchTeilSatz(0).BetragOffen -= AbzurechnenderBetrag
                    If Me.listOPBuchTeilSatz(0).BetragOffen <= 0 Then
                        ' Zinsloses Korrigieren
                        Me.listOPBuchTeilSatz(0).Status = OPStatus.korrigiert
                    End If
                End If

            Catch ex As Exception
                Throw ex
            End Try

            Try
                ' The credit note is built from a copy of this invoice (negative RgBetrag, type
                ' optGutschrift) and saved as a new invoice; its returned number becomes the
                ' result.
                Gutschrift = New_Gutschriftsrechnung.Save_NewRechnung()
                Exit Function
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        Public Function Vollgutschrift() As String
            Vollgutschrift = ""
            Dim strGutschrift As String = ""
            Try
                ' Writes off the whole invoice amount: every record, main record included, gets
                ' zero open amount and status korrigiert before the credit note is created from
                ' them.
                Me.Stornobetrag = Me.RgBetrag
                'Neue zinslose Gutschriftsbuchungen
                For i As Integer = 0 To Me.listOPBuchTeilSatz.Count - 1
                    Me.listOPBuchTeilSatz(i).BetragOffen = 0
                    Me.listOPBuchTeilSatz(i).Status = OPStatus.korrigiert
                Next
            Catch ex As Exception
                Throw ex
            End Try

            Try
                ' The original invoice is saved only when the credit note save succeeded; the
                ' credit note number is returned whether or not that second save succeeds.
                strGutschrift = New_Gutschriftsrechnung.Save_NewRechnung()
                If strGutschrift <> RGNR_DEFAULT Then
                    If RGNR_DEFAULT <> Save_Rechnung(0, True) Then
                        Return strGutschrift
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try
            Return strGutschrift
        End Function
        ''' <summary>
        ''' Each visited record is kept as the return value, so an unmatched ID yields the last
        ''' record in the list, and Nothing only when the list is empty.
        ''' </summary>
        Private Function Search_OPBuchTeilSatz(ByVal TeilsatzID As Integer) As OPBuchTeilSatz
            Dim BuchTeilSatz As OPBuchTeilSatz
            Search_OPBuchTeilSatz = Nothing
            For Each BuchTeilSatz In listOPBuchTeilSatz
                Search_OPBuchTeilSatz = BuchTeilSatz
                If BuchTeilSatz.TeilsatzID = TeilsatzID Then
                    Return BuchTeilSatz
                End If
            Next
        End Function
        Public Function Clear(ByVal Rgnummer As String) As [Boolean]
            ' Works on a freshly loaded copy chosen by Rgnummer, not on this instance, so this
            ' object's amounts stay unchanged.
            Dim OPSatz As New OPBuchSatz()
            Dim BuchTeilsatz As OPBuchTeilSatz
            Clear = False
            Try
                If (OPSatz.Get_OPsatz(Rgnummer.Trim())) Then
                    For Each BuchTeilsatz In OPSatz.listOPBuchTeilSatz
                        BuchTeilsatz.AuslagenOffen = 0
                        BuchTeilsatz.BetragOffen = 0
                        BuchTeilsatz.Status = OPStatus.verrechnet
                    Next
                    ' True only when the invoice was found and the save returned something other
                    ' than RGNR_DEFAULT; an unknown number returns False without saving.
                    Clear = (RGNR_DEFAULT <> OPSatz.Save_Rechnung(0, True))
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Speichert die Rechnung immer in DB.
        ''' </summary>
        ''' <returns>Die neue Buchnummer</returns>
        ''' <remarks>Wird nur noch auf SQL gearbeitet.</remarks>
        Private Function Save_Rechnung(ByVal TeilsatzID As Integer, ByVal bGesamte As Boolean) As String
            ' Always passes the whole object to SaveNew_OP, whatever TeilsatzID and bGesamte hold;
            ' callers read the returned string as the resulting invoice number.
            Return clsOPData.SaveNew_OP(Me)
        End Function
        Private Function New_Gutschriftsrechnung() As OPBuchSatz
            ' The credit note gets RGNR_DEFAULT as its number so the save assigns a new one, and
            ' today's date as its invoice date; its amount is the negated Stornobetrag, e.g.
            ' Stornobetrag 100 gives RgBetrag -100.
            Dim currOPSatz As OPBuchSatz = Copy_OPRechnung()
            currOPSatz.Typ = OPTyp.optGutschrift
            currOPSatz.RgNr = OPBuchSatz.RGNR_DEFAULT
            currOPSatz.RgBetrag = CDec(-Stornobetrag)
            ' The list is shared with this invoice (see Copy_OPRechnung), so this also zeroes the
            ' main record's open amount on the original object.
            currOPSatz.listOPBuchTeilSatz(0).BetragOffen = 0
            ' Gutschriftsbelegrechnungsdatum 
            currOPSatz.RgDatum = Today.ToShortDateString()
            Return (currOPSatz)
        End Function
        Private Function Copy_OPRechnung() As OPBuchSatz
            Dim NeueRg As OPBuchSatz
            NeueRg = New OPBuchSatz()
            NeueRg.RgNr = Me.RgNr
            NeueRg.RgDatum = Me.RgDatum
            NeueRg.RgBetrag = Me.RgBetrag
            NeueRg.Stornobetrag = Me.Stornobetrag
            NeueRg.MwSt = MwSt
            NeueRg.RGAuslagen = Me.RGAuslagen
            NeueRg.Kennzeichen = Me.Kennzeichen
            NeueRg.Fälligkeit = Me.Fälligkeit
            ' Assigns the same list instance, not a copy, so changes to sub-records through either
            ' object are visible in both; the list the constructor built for the copy is
            ' discarded.
            NeueRg.listOPBuchTeilSatz = Me.listOPBuchTeilSatz
            Return (NeueRg)
        End Function
#End Region
#Region "Funktionen:Fill_Data, Get_OPsatz bzw. interne Get_OPRechnung und Get_TeilOP "
        Public Function Fill_Data(ByVal RgNr As String) As Boolean
            Return (Get_OPsatz(RgNr))
        End Function

        Private Function Get_OPsatz(ByVal Rgnummer As String) As Boolean
            ' Numbers shorter than 7 characters fail at once. Otherwise "R" and "V" are stripped
            ' and the first 7 characters kept; for example "R0700042" becomes "0700042". That
            ' value is split into year and serial number for the binary lookup.
            If Rgnummer.Trim.Length >= 7 Then
                Rgnummer = Rgnummer.Replace("R", "").Trim()
                Rgnummer = Rgnummer.Replace("V", "").Trim()
                Rgnummer = StringExtensions.RALeft(Rgnummer, 7)
                Try
                    ' Any string of 3 to 7 characters is handed to Split_RgNr; a Nothing result
                    ' leaves the function's default value of False.
                    If Rgnummer.Trim.Length <= 7 And Rgnummer.Trim.Length > 2 Then
                        Dim _BNr As CRgNr = CRgNr.Split_RgNr(Rgnummer.Trim())
                        If _BNr IsNot Nothing Then
                            Get_OPsatz = Get_OPRechnung(_BNr.Jahr, _BNr.lfdNr)
                        End If
                    End If
                Catch ex As Exception
                    Throw New Exception(ex.Message)
                End Try
            Else
                Get_OPsatz = False
            End If
        End Function

        'liest einen OP-Satz 
        Private Function Get_OPRechnung(ByVal Jahr As Integer, ByVal lfdNr As Integer) As Boolean
            ' Reads one 128-byte record from the year file. It holds 8-byte OLE dates and currency
            ' values (scaled Int64 via FromOACurrency), single status and type bytes, and code
            ' page 850 text fields. Slots marked as skipped are read into buffers only to move the
            ' position forward.
            Dim buffer(8) As Byte        ' 8 Bytes für Datum, Mahnungen, Beträge
            Dim lngBuffer As Byte()
            Dim rgNrSTr As String
            Dim OBRSatz As New OPBuchTeilSatz

            Try
                ' The year file is opened with FileShare.ReadWrite so other processes may keep
                ' writing to it while it is read.
                If File.Exists(RARuntime.Instance.RAPlatz.sPoolPath & "\PR\OPListe\OP-" & Jahr) Then
                    Dim Stream As New FileStream(RARuntime.Instance.RAPlatz.sPoolPath & "\PR\OPListe\OP-" & Jahr, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    Dim Reader As New BinaryReader(Stream)

                    ' Records are numbered from 1: a 1280-byte file holds 10 records, so lfdNr 10
                    ' is accepted and starts at byte (10-1)*128 = 1152, while lfdNr 11 is skipped.
                    If Stream.Length >= 128 And lfdNr <= Stream.Length / 128 Then
                        If Reader.BaseStream.CanRead Then

                            Reader.BaseStream.Position = CInt(((lfdNr - 1) * 128))
                            'datum: lesen
                            Me.RgDatum = OPFunktionen.DisplayDate(DateTime.FromOADate(Reader.ReadDouble()))

                            'zahlbetrag
                            buffer = Reader.ReadBytes(8)
                            Me.RgBetrag = Decimal.FromOACurrency(BitConverter.ToInt64(buffer, 0))
                            buffer = Reader.ReadBytes(8)
                            ' The constructors already add a main record, so usually the existing
                            ' index-0 object is filled rather than OBRSatz.
                            If (Me.listOPBuchTeilSatz.Count = 0) Then
                                Me.listOPBuchTeilSatz.Add(OBRSatz)
                            End If
                            Me.listOPBuchTeilSatz(0).BetragOffen = Decimal.FromOACurrency(BitConverter.ToInt64(buffer, 0))

                            'status
                            Me.listOPBuchTeilSatz(0).Status = CType(Reader.ReadByte(), OPStatus)

                            'typ
                            Me.Typ = CType(Reader.ReadByte(), OPTyp)

                            'selfpadding
                            lngBuffer = Reader.ReadBytes(1)

                            'kennzeichen
                            Me.Kennzeichen = System.Text.Encoding.GetEncoding(850).GetString(Reader.ReadBytes(1)).Trim()

                            'dynPAdresse
                            Me.listOPBuchTeilSatz(0).Adresse = Reader.ReadInt32().ToString


                            'akte
                            Me.listOPBuchTeilSatz(0).Akte = Encoding.GetEncoding(850).GetString(Reader.ReadBytes(12)).Trim()

                            'Bearbeiter
                            buffer = Reader.ReadBytes(3)

                            'RGNR
                            buffer = Reader.ReadBytes(5)
                            'Mahnstufe
                            Me.listOPBuchTeilSatz(0).Mahnstufe = Encoding.GetEncoding(850).GetString(Reader.ReadBytes(1)).Trim()
                            'padding
                            lngBuffer = Reader.ReadBytes(3)
                            'letzte Mahnung
                            Me.listOPBuchTeilSatz(0).LetzteMahnung = DateTime.FromOADate(Reader.ReadDouble())
                            '1. Mahnung
                            Me.listOPBuchTeilSatz(0).Mahnung1 = DateTime.FromOADate(Reader.ReadDouble())
                            '2. Mahnung
                            Me.listOPBuchTeilSatz(0).Mahnung2 = DateTime.FromOADate(Reader.ReadDouble())

                            'zinslose
                            '3. Mahnung  -- jetzt für ZinsloseKorrekturSumme gebraucht - sie muss vom Zinslosen Betrag zuzüglich oder abzüglich gemacht werden
                            lngBuffer = Reader.ReadBytes(8)
                            ' The slot labelled as the third dunning date is read as a currency
                            ' value into Stornobetrag.
                            Me.Stornobetrag = Decimal.FromOACurrency(BitConverter.ToInt64(lngBuffer, 0))

                            'Fälligkeit
                            Me.Fälligkeit = OPFunktionen.DisplayDate(DateTime.FromOADate(Reader.ReadDouble()))

                            'AuslagenBetrag
                            buffer = Reader.ReadBytes(8)
                            'in Objekt übernehmen
                            Me.RGAuslagen = Decimal.FromOACurrency(BitConverter.ToInt64(buffer, 0))
                            buffer = Reader.ReadBytes(8)
                            Me.listOPBuchTeilSatz(0).AuslagenOffen = Decimal.FromOACurrency(BitConverter.ToInt64(buffer, 0))

                            'mwst
                            Me.MwSt = Encoding.GetEncoding(850).GetString(Reader.ReadBytes(4)).Trim()

                            'RgNr (Readbytes überspringt hier die RgNr)
                            buffer = Reader.ReadBytes(4)
                            ' Marks index 0 as the main record; Get_TeilOP numbers sub-records
                            ' from 1 upward, so the two never collide.
                            Me.listOPBuchTeilSatz(0).TeilsatzID = 0
                            rgNrSTr = Encoding.GetEncoding(850).GetString(Reader.ReadBytes(8)).Trim()

                            ' The number is rebuilt from the lookup keys rather than from the
                            ' stored text: a year ending in 07 and lfdNr 42 give "0700042".
                            Me.RgNr = Right(Jahr.ToString, 2).ToString & lfdNr.ToString("00000")

                            Me.listOPBuchTeilSatz(0).Empfart = 1
                            ' An empty file reference is replaced with a visible marker so
                            ' listings never show a blank Akte.
                            If Me.listOPBuchTeilSatz(0).Akte = "" Then Me.listOPBuchTeilSatz(0).Akte = "<Fehler>"

                            ' Sub-records from the extension file are appended after the main
                            ' record; the reader and stream are closed only after this call.
                            Call Get_TeilOP(Jahr, lfdNr)
                            Reader.Close()
                            Stream.Close()
                        End If
                    End If
                    ' Returns True whenever the year file exists, even if lfdNr was out of range
                    ' and nothing was read.
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                ' Read errors are shown to the user and reported as False, so callers see them as
                ' "not found".
                MessageBox.Show(ex.ToString)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Scans the year's extension file, in 60-byte records, for every record whose leading
        ''' Int32 equals the main record's serial number. Each match is appended to the list.
        ''' Returns the number appended, or -1 after a read error.
        ''' </summary>
        Private Function Get_TeilOP(ByVal vonJahr As Integer, ByVal Opsatznr As Integer) As Integer
            Dim _OPTeilSatz As OPBuchTeilSatz
            Dim Stream As FileStream
            Dim Reader As BinaryReader

            Get_TeilOP = 0
            If File.Exists(RARuntime.Instance.RAPlatz.sPoolPath & "\PR\OPListe\Ex\OPEx-" & vonJahr) Then
                Stream = New FileStream(RARuntime.Instance.RAPlatz.sPoolPath & "\PR\OPListe\Ex\OPEx-" & vonJahr, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Reader = New BinaryReader(Stream)
                Dim buffer(8) As Byte        ' 8 Bytes für Datum, Mahnungen, Beträge
                Dim nextRec As Integer = 0
                Try
                    Reader.BaseStream.Position = 0

                    ' Each record is 60 bytes, so the loop continues while at least one full
                    ' record still fits before the end of the file.
                    While Reader.BaseStream.Position <= Reader.BaseStream.Length - 60 '- 1 Satz 60 Zeichen lang.

                        ' Jumps to the start of the next record explicitly, because a non-matching
                        ' record reads only its first 4 bytes and a matching one reads 50.
                        Reader.BaseStream.Position = CInt((nextRec * 60))
                        If Reader.BaseStream.CanRead Then
                            _OPTeilSatz = New OPBuchTeilSatz()
                            With _OPTeilSatz
                                .OPsatzID = Reader.ReadInt32
                                ' Only the leading ID is read for records belonging to other
                                ' invoices; all further fields are read only for matches.
                                If Opsatznr = _OPTeilSatz.OPsatzID Then
                                    .Adresse = Reader.ReadInt32
                                    'offenerBetrag
                                    buffer = Reader.ReadBytes(8)
                                    .BetragOffen = Decimal.FromOACurrency(BitConverter.ToInt64(buffer, 0))
                                    ' Letzte Mahnung 8 
                                    .LetzteMahnung = DateTime.FromOADate(Reader.ReadDouble())
                                    .Mahnung1 = DateTime.FromOADate(Reader.ReadDouble())
                                    .Mahnung2 = DateTime.FromOADate(Reader.ReadDouble())
                                    .Mahnstufe = Encoding.GetEncoding(850).GetString(Reader.ReadBytes(1)).Trim()
                                    .Status = CType(Reader.ReadByte(), OPStatus)
                                    Dim strKennzeichen As String = Encoding.GetEncoding(850).GetString(Reader.ReadBytes(8)).Trim()
                                    ' TeilsatzID is the 1-based position in the whole extension
                                    ' file, not a count per invoice: matches at record indices 3
                                    ' and 7 get IDs 4 and 8. Zahlung and Mahnung look records up
                                    ' by this value.
                                    .TeilsatzID = nextRec + 1
                                    listOPBuchTeilSatz.Add(_OPTeilSatz)
                                    Get_TeilOP += 1
                                End If
                            End With
                        End If
                        nextRec += 1
                    End While
                    Stream.Close()
                    Reader.Close()
                Catch ex As Exception
                    MessageBox.Show(ex.ToString, "Offene Posten", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    ' On a read error the stream stays open and the caller ignores the -1, so any
                    ' sub-records added before the error remain in the list.
                    Get_TeilOP = -1
                End Try
            End If
        End Function
#End Region
#End Region
#Region "Events"
        ''' <summary>
        ''' Raised by Zahlung to report an invalid part-record number together with the icon to
        ''' show; nothing is raised when no listener is attached.
        ''' </summary>
        Public Event message(ByVal text As String, ByVal msgIcon As MessageBoxIcon)

#End Region
    End Class
End Namespace

' Reads and writes open-item invoice data kept in per-year fixed-length binary files under the
' pool path. Main records are 128 bytes each in OP-<year> and are numbered by their position.
' Sub-records are 60 bytes each in Ex\OPEx-<year> and point back to an invoice by its running
' number. Read_OPliste stores the display mode in _Anzeigeart and then runs one of three
' Get_OPliste scans per year (by address, by file number or by number range); each scan appends to
' listOPItem a main row plus one row suffixed " R" per sub-record. Get_OPRechnung builds an
' OPBuchSatz whose slot 0 holds the main record's per-recipient fields and whose later slots hold
' sub-records, and the save and update methods write such objects back at (n - 1) * 128 or (id -
' 1) * 60, then derive RgNr and TeilsatzID from the stream position.
Imports System.Text
Imports System.Windows.Forms
Imports Newtonsoft.Json
Imports talrevik.business.stammdaten
Imports talrevik.central.common.base
Imports galvolin.common.ramain
Imports galvolin.fib.Fibu
Imports talrevik.central.fib
Imports talrevik.business.finanz
Imports talrevik.central.global

''' <summary>
''' Realisiert den Zugriff auf die OPDaten aus der LRL Datei
''' </summary>
''' <remarks></remarks>
Namespace OPliste
    Partial Public Class OPFileData : Inherits OPData

        ''' <summary>
        ''' Raised when a split invoice is saved incompletely, when appending a sub-record throws,
        ''' or when an invoice number and a sub-record's OPsatzID disagree.
        ''' </summary>
        Public Event messagefile(text As String, msgIcon As MessageBoxIcon)
        ''' <summary>
        ''' Read_OPliste sets this before it calls the list overloads of Get_OPliste, which read it
        ''' to decide whether only items with an open amount are listed. A direct call to those
        ''' overloads uses the mode stored last, which starts as OffenePosten.
        ''' </summary>
        Private _Anzeigeart As OPFunktionen.eAnzeigeart = OPFunktionen.eAnzeigeart.OffenePosten

        Sub New()
        End Sub

        ''' <summary>
        ''' CRgNr splits the number into year and running number. Only an exception from that
        ''' parsing reaches this Catch and yields Nothing, because Get_OPRechnung catches its own
        ''' read errors, shows them and returns Nothing itself.
        ''' </summary>
        Public Overrides Function Get_OPsatz(RgNr As String) As OPBuchSatz
            Dim opsatz As New OPBuchSatz
            Try
                Dim CRgNr As New CRgNr(RgNr)
                opsatz = Get_OPRechnung(CRgNr.Jahr, CRgNr.lfdNr)
            Catch ex As Exception
                Return Nothing
            End Try
            Return opsatz
        End Function

        ''' <summary>
        ''' Collects the rows for every year in the filter's year range into one list, choosing for
        ''' each year a scan by single address, by single file number or by number range.
        ''' </summary>
        Friend Overrides Function Read_OPliste(Filter As clsFilter, Anzeigeart As OPFunktionen.eAnzeigeart) As List(Of COPSatz)
            Dim iRgNrVon = 1
            Dim iRgNrBis = 99999
            _Anzeigeart = Anzeigeart
            ' Raising the start year to at least 1950 writes back into the caller's filter object,
            ' so the caller sees the adjusted value afterwards.
            Filter.iJahrgang.von = Math.Max(1950, Filter.iJahrgang.von)
            Try
                ' One year file per pass. Each overload appends to listOPItem and returns it, so
                ' rows of all years accumulate in the single list returned at the end.
                For Jahr As Integer = Filter.iJahrgang.von To Filter.iJahrgang.bis
                    ' iRgNrVon is set only in the first year and keeps that value for later years,
                    ' while iRgNrBis stays 99999 until the last year. Example: years Y to Y + 2
                    ' with lfdRgNr 50 to 200 scan 50..99999 in Y and Y + 1, and 50..200 in Y + 2.
                    If Jahr = Filter.iJahrgang.von Then iRgNrVon = Math.Max(1, Filter.Rechnung.lfdRgNr.von)
                    If Jahr = Filter.iJahrgang.bis Then iRgNrBis = Math.Min(Filter.Rechnung.lfdRgNr.bis, 99999)
                    ' A single address (von set, bis empty or equal) takes precedence over a
                    ' single file number, and anything else falls back to the number-range scan.
                    ' The address scan ignores the number range, and the file-number scan receives
                    ' only the lower bound.
                    If Filter.iAdressNr.von > 0 And (Filter.iAdressNr.bis = 0 Or Filter.iAdressNr.von = Filter.iAdressNr.bis) Then
                        listOPItem = Get_OPliste(Filter.iAdressNr.von.ToString, Jahr)
                    ElseIf Filter.sAktenNr.von.Length > 0 And (Filter.sAktenNr.bis.Length = 0 Or Filter.sAktenNr.von = Filter.sAktenNr.bis) Then
                        listOPItem = Get_OPliste(Filter.sAktenNr.von, Jahr, iRgNrVon)
                    Else
                        listOPItem = Get_OPliste(Jahr, iRgNrVon, iRgNrBis, Filter.Optionen.bMitLeerenEinträgen)
                    End If

                Next
            Catch ex As Exception
            End Try

            ' If any scan throws, the Catch above ends the year loop without reporting, and the
            ' rows collected up to then are returned.
            Return listOPItem
        End Function

        ''' <summary>
        ''' Save_NewRechnung takes the record ByRef and writes the assigned number into OPSatz.RgNr,
        ''' which is returned here. EmpfartID 0 keeps Save_NewRechnung from writing sub-records, so
        ''' only the main record is stored.
        ''' </summary>
        Public Overrides Function SaveNew_OP(OPSatz As OPBuchSatz) As String
            If Me.Save_NewRechnung(OPSatz, 0) Then
                Return OPSatz.RgNr
            Else
                Return OPBuchSatz.RGNR_DEFAULT
            End If
        End Function

        ''' <summary>
        ''' Empfart above 1 means a sub-record, which is appended to the Ex file. Empfart 1 is the
        ''' main record's slot: the invoice is reread, slot Empfart - 1 (index 0) is replaced and
        ''' the main record is rewritten in place.
        ''' </summary>
        Public Overrides Function SaveNew_TeilOP(RgNr As String, OPTeilsatz As OPBuchTeilSatz) As Boolean
            If OPTeilsatz.Empfart > 1 Then
                Return Me.Save_NewTeilrechnung(RgNr, OPTeilsatz)
            Else
                Dim Rechnung As New OPBuchSatz
                ' Get_OPRechnung returns its own object, which replaces the one created on the
                ' line above.
                Rechnung = Me.Get_OPRechnung(RgNr)
                Rechnung.listOPBuchTeilSatz.Item(OPTeilsatz.Empfart - 1) = OPTeilsatz
                ' EmpfartID 1 keeps withTeilbuchungen False in Save_NewRechnung, so the
                ' sub-records already in the Ex file are not appended a second time.
                Return Me.Save_NewRechnung(Rechnung, 1)
            End If
        End Function

        ''' <summary>
        ''' Rewrites only the 128-byte main record, passing the first entry's Empfart as EmpfartID.
        ''' It returns False without touching the file when the record or its list is Nothing.
        ''' </summary>
        Public Overrides Function Update_OPHauptsatz(opsatz As OPBuchSatz) As Boolean
            If Not opsatz Is Nothing AndAlso Not opsatz.listOPBuchTeilSatz Is Nothing Then
                Dim Empfart As Integer = opsatz.listOPBuchTeilSatz(0).Empfart
                Return Me.Update_Hauptsatz(opsatz, Empfart)
            End If
            Return False
        End Function

        ''' <summary>
        ''' A zero OPsatzID routes the item to the main record. Get_TeilOP fills OPsatzID with the
        ''' invoice's running number from the Ex record, so entries read that way go to
        ''' Update_OPTeil instead.
        ''' </summary>
        Public Overrides Function Update_TeilOP(RgNr As String, OPTeilsatz As OPBuchTeilSatz) As Boolean
            If OPTeilsatz.OPsatzID = 0 Then
                ' OPBuchSatz(RgNr) supplies the number that Update_Hauptsatz needs. Slot 0 is then
                ' overwritten with the given item, so the per-recipient fields written to the main
                ' record come from OPTeilsatz.
                Dim opBS As New OPBuchSatz(RgNr)
                opBS.listOPBuchTeilSatz(0) = OPTeilsatz
                Return Me.Update_OPHauptsatz(opBS)
            Else
                ' Update_OPTeil checks the invoice number against OPsatzID and then overwrites the
                ' 60-byte record at TeilsatzID.
                Return Me.Update_OPTeil(RgNr, OPTeilsatz)
            End If
        End Function

        Private Sub OPFileData_messagefile(Text As String, msgIcon As MessageBoxIcon) Handles Me.messagefile

        End Sub

        ''' <summary>
        ''' VB array declarations give the upper bound, so Dimension 8 yields 9 bytes, all zero as
        ''' in any new Byte array.
        ''' </summary>
        Private Function Bytearray_Init(Dimension As Integer) As Byte()
            Dim myArray(Dimension) As Byte
            For Each item As Byte In myArray
            Next
            Return myArray
        End Function

        ''' <summary>
        ''' Reads every 60-byte sub-record of a year's Ex file in file order, without filtering.
        ''' Layout: invoice running number (Int32), address (Int32), open amount (OA currency),
        ''' three dunning dates (OA doubles), Mahnstufe (1 byte), status (1 byte), then padding.
        ''' </summary>
        Private Function Read_TeilOP(vonJahr As Integer) As List(Of OPBuchTeilSatz)
            Dim TeilOpliste As New List(Of OPBuchTeilSatz)

            ' A missing Ex file means the year has no sub-records, and the empty list is returned.
            If System.IO.File.Exists(RARuntime.Instance.RAPlatz.sPoolPath & "\PR\OPListe\Ex\OPEx-" & vonJahr) Then

                ' FileShare.ReadWrite allows other handles to keep writing the file while it is
                ' being read here.
                Dim file As New System.IO.FileStream(RARuntime.Instance.RAPlatz.sPoolPath & "\PR\OPListe\Ex\OPEx-" & vonJahr, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
                Dim reader As New System.IO.BinaryReader(file)
                Dim binarray(8) As Byte
                Dim opTeil As OPBuchTeilSatz
                Dim i As Integer = 0
                reader.BaseStream.Position = 0
                ' The test uses the position left by the previous read, 50 bytes into that record,
                ' which still lies before the next record. With a 120-byte file: 0 <= 60 reads
                ' record 1, 50 <= 60 reads record 2, and 110 <= 60 stops the loop.
                While reader.BaseStream.Position <= reader.BaseStream.Length - 60

                    ' Repositioning to i * 60 on every pass skips the 10 trailing bytes that are
                    ' left unread, so each pass starts on a record boundary.
                    reader.BaseStream.Position = i * 60
                    If reader.BaseStream.CanRead Then
                        opTeil = New OPBuchTeilSatz
                        With opTeil
                            ' The invoice's running number goes into RgNr; Search_OpTeil matches
                            ' sub-records to invoices through it.
                            .RgNr = reader.ReadInt32
                            .Adresse = reader.ReadInt32
                            binarray = reader.ReadBytes(8)
                            ' Amounts are stored as OLE Automation currency, an Int64 scaled by
                            ' 10,000, so a stored 123450000 becomes 12345.
                            .BetragOffen = Decimal.FromOACurrency(BitConverter.ToInt64(binarray, 0))
                            .LetzteMahnung = DateTime.FromOADate(reader.ReadDouble)
                            .Mahnung1 = DateTime.FromOADate(reader.ReadDouble)
                            .Mahnung2 = DateTime.FromOADate(reader.ReadDouble)
                            ' Code page 850 maps each byte to one character, so the single stored
                            ' byte yields a one-character Mahnstufe.
                            .Mahnstufe = System.Text.Encoding.GetEncoding(850).GetString(reader.ReadBytes(1)).Trim
                            .Status = CType(reader.ReadByte, OPStatus)
                            ' The eight bytes after Status are consumed without being stored;
                            ' together with the ten unread bytes they make up the padding to 60.
                            System.Text.Encoding.GetEncoding(850).GetString(reader.ReadBytes(8)).Trim()
                            ' TeilsatzID is the 1-based position in the Ex file, the same index
                            ' Update_OPTeil uses as (TeilsatzID - 1) * 60.
                            .TeilsatzID = i + 1
                        End With
                        TeilOpliste.Add(opTeil)
                    End If
                    i = i + 1
                End While
                file.Close()
                reader.Close()
            End If
            Return TeilOpliste
        End Function


        ''' <summary>
        ''' Ersetzt die Adressnummern der OP Teilliste 
        ''' mit Akteninformationen
        ''' </summary>
        ''' <param name="RgNr">RgNummer</param>
        ''' <param name="listOPteilbuch">Liste der Teilnummern</param>
        ''' <returns></returns>
        ''' <remarks>Pos. 2 bis n Offene Posten</remarks>
        Private Function Search_OpTeil(RgNr As Integer, ByRef listOPteilbuch As List(Of OPBuchTeilSatz)) As List(Of OPBuchTeilSatz)
            ' Returns the sub-records whose RgNr equals the given running number, each marked with
            ' Empfart 2. The comparison is textual, so it relies on RgNr holding the plain digits
            ' of an Int32, as Read_TeilOP stores them: running number 42 matches "42" but not
            ' "00042".
            Dim teilListe As New List(Of OPBuchTeilSatz)
            Dim ItemNr As Integer = 2
            teilListe = (From R As OPBuchTeilSatz In listOPteilbuch Where R.RgNr = RgNr.ToString Select R).ToList
            For Each teil As OPBuchTeilSatz In teilListe
                If CDbl(teil.RgNr) = RgNr Then
                    teil.Empfart = 2
                    ItemNr += 1
                End If
            Next
            Return teilListe
        End Function

        ''' <summary>
        ''' Copies the invoice-level fields of a row into a new COPSatz. BetragOffen, Mahnstufe, the
        ''' dunning dates, Adresse, TeilsatzID, Empfart and Korr are left as a new COPSatz has them.
        ''' The sub-row builders then fill all of these except Korr from the sub-record.
        ''' </summary>
        Friend Function Copy_Rechnung(OP As COPSatz) As COPSatz
            Dim COPsaz1 As New COPSatz
            With COPsaz1
                .RgNr = OP.RgNr
                .SortRGNr = OP.SortRGNr
                .RgDatum = OP.RgDatum
                .Akte = OP.Akte
                .SortAkte = OP.SortAkte
                .RgBetrag = OP.RgBetrag
                .Stornobetrag = OP.Stornobetrag
                .MwSt = OP.MwSt
                .Status = OP.Status
                .Typ = OP.Typ
                .RGAuslagen = OP.RGAuslagen
                .AuslagenOffen = OP.AuslagenOffen
                .Kennzeichen = OP.Kennzeichen
                .Fälligkeit = OP.Fälligkeit
            End With
            Return COPsaz1
        End Function

        ''' <summary>
        ''' Looks up one invoice from a displayed number. The " R" marker of sub rows is removed,
        ''' CRgNr.Split_RgNr splits the text into year and running number, and the main record is
        ''' read. Text outside 3 to 7 characters, or text that Split_RgNr rejects, returns the blank
        ''' COPSatz; an exception returns Nothing.
        ''' </summary>
        Friend Function Get_OPItem(Rgnummer As String) As COPSatz
            Dim OPsatz1 As New COPSatz
            ' Example: "0700042 R" becomes "0700042". The K, V and S markers are not removed here.
            Rgnummer = Rgnummer.Replace("R", "").Trim
            Rgnummer = StringExtensions.RALeft(Rgnummer, 7)
            Try
                ' VB's And evaluates both length tests; both must hold for the lookup to run.
                If Rgnummer.Trim.Length <= 7 And Rgnummer.Trim.Length > 2 Then
                    Dim crg As CRgNr = CRgNr.Split_RgNr(Rgnummer.Trim)
                    Dim RgJahr As Integer
                    Dim RgNr As Integer
                    If crg IsNot Nothing Then
                        RgJahr = crg.Jahr
                        RgNr = crg.lfdNr
                        ' Get_OPliste returns Nothing for a missing year file or for a number past
                        ' the end, and that Nothing is passed on to the caller.
                        OPsatz1 = Me.Get_OPliste(RgJahr, RgNr)
                    End If
                End If
            Catch ex As Exception
                Return Nothing
            End Try
            Return OPsatz1
        End Function

        ''' <summary>
        ''' With a pattern made only of digits, Like works as an exact comparison. This keeps every
        ''' sub-record of the year whose address equals Adresse, whichever invoice it belongs to.
        ''' </summary>
        Private Function Find_OpTeil(Adresse As Integer, listOPteilbuch As List(Of OPBuchTeilSatz)) As List(Of OPBuchTeilSatz)
            Dim teilListe As New List(Of OPBuchTeilSatz)
            teilListe = (From R As OPBuchTeilSatz In listOPteilbuch Where R.Adresse Like Adresse.ToString Select R).ToList
            Return teilListe
        End Function

        ''' <summary>
        ''' Reads a single main record by year and 1-based running number, and fills in RgNr and
        ''' SortRGNr from its position. It returns Nothing for a missing file, a number past the
        ''' record count, or any exception.
        ''' </summary>
        Private Function Get_OPliste(Jahr As Integer, lfdNr As Integer) As COPSatz
            Dim op As COPSatz = Nothing
            Dim listOPTeil As List(Of OPBuchTeilSatz)
            Dim iOPSatzStart As Long = 0
            Try
                If System.IO.File.Exists(RARuntime.Instance.RAPlatz.sPoolPath & "\PR\OPListe\OP-" & Jahr) Then

                    Dim file As New System.IO.FileStream(RARuntime.Instance.RAPlatz.sPoolPath & "\PR\OPListe\OP-" & Jahr, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
                    Dim reader As New System.IO.BinaryReader(file)
                    If file.Length() >= 128 Then
                        ' file.Length / 128 is a floating division: a 1000-byte file gives 7.8125,
                        ' so lfdNr 1 to 7 pass and the partial record at the end is excluded.
                        If lfdNr <= file.Length() / 128 Then
                            If reader.BaseStream.CanRead Then
                                ' Record n starts at (n - 1) * 128; for example, record 3 starts
                                ' at byte 256.
                                iOPSatzStart = (lfdNr - 1) * 128
                                reader.BaseStream.Position = iOPSatzStart
                                'LRL-Hasusatz  lesen
                                op = Me.Get_OPsatzFromStream(reader)
                                If op IsNot Nothing Then
                                    ' iOPSatzStart \ 128 + 1 recovers lfdNr. Record 42 of a year
                                    ' ending in 07 becomes RgNr 0700042.
                                    op.RgNr = Right(Jahr.ToString, 2).ToString & Format(iOPSatzStart \ 128 + 1, "00000").ToString
                                    ' Year times 1,000,000 plus the running number, so all records
                                    ' of one year sort together and in file order.
                                    op.SortRGNr = CInt(Jahr * 1000000 + iOPSatzStart \ 128 + 1)
                                End If
                                'Alle Teilsätze lesen
                                listOPTeil = Me.Read_TeilOP(Jahr)
                                If Not listOPTeil Is Nothing AndAlso listOPTeil.Count > 0 Then
                                    listOPTeil = Search_OpTeil(lfdNr, listOPTeil)
                                End If
                                reader.Close()
                                file.Close()
                            End If
                        End If
                    End If
                    ' When lfdNr lies past the end, op is still Nothing at this point and is
                    ' returned that way.
                    Return op
                End If
                Return Nothing
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Reads one 128-byte main record into a new COPSatz, starting at the reader's current
        ''' position, which must be a record start. RgNr and SortRGNr are left to the caller, which
        ''' knows the record index. An exception stops reading and returns the row filled so far.
        ''' </summary>
        Private Function Get_OPsatzFromStream(ByRef binstream As System.IO.BinaryReader) As COPSatz
            Dim op As COPSatz = Nothing
            Dim binarray(8) As Byte
            Try
                'LRL-Hasusatz  lesen
                op = New COPSatz
                ' Offsets 0..7 hold the invoice date as an OA double; RgBetrag at 8 and
                ' BetragOffen at 16 follow as OA currency.
                op.RgDatum = OPFunktionen.DisplayDate(DateTime.FromOADate(binstream.ReadDouble))
                binarray = binstream.ReadBytes(8)
                op.RgBetrag = Decimal.FromOACurrency(BitConverter.ToInt64(binarray, 0))
                binarray = binstream.ReadBytes(8)
                op.BetragOffen = Decimal.FromOACurrency(BitConverter.ToInt64(binarray, 0))
                'STATUS
                op.Status = CType(binstream.ReadByte, OPStatus)
                op.Typ = CType(binstream.ReadByte, OPTyp)
                ' Byte 26 is skipped; the writers store the character 0 there.
                binstream.ReadByte()
                op.Kennzeichen = System.Text.Encoding.GetEncoding(850).GetString(binstream.ReadBytes(1)).Trim
                ' The address is at 28..31, the same offset the address scan reads directly.
                op.Adresse = binstream.ReadInt32.ToString
                ' Akte is at 32..43, the field the file-number search checks its text hits
                ' against.
                op.Akte = System.Text.Encoding.GetEncoding(850).GetString(binstream.ReadBytes(12)).Trim
                op.SortAkte = OPFunktionen.Aktennummerrevers(op.Akte)
                ' Offsets 44..46 are where the writers store RSV for invoices with sub-records and
                ' spaces otherwise.
                op.Korr = System.Text.Encoding.GetEncoding(850).GetString(binstream.ReadBytes(3)).Trim
                ' Offsets 47..51 are skipped, Mahnstufe follows at 52, and 53..55 are skipped
                ' before the dates.
                binarray = binstream.ReadBytes(5)
                op.Mahnstufe = System.Text.Encoding.GetEncoding(850).GetString(binstream.ReadBytes(1)).Trim
                binarray = binstream.ReadBytes(3)
                ' The three dunning dates are at offsets 56, 64 and 72.
                op.LetzteMahnung = OPFunktionen.DisplayDate(DateTime.FromOADate(binstream.ReadDouble))
                op.Mahnung1 = OPFunktionen.DisplayDate(DateTime.FromOADate(binstream.ReadDouble))
                op.Mahnung2 = OPFunktionen.DisplayDate(DateTime.FromOADate(binstream.ReadDouble))
                binarray = binstream.ReadBytes(8)
                ' Stornobetrag is at 80, Fälligkeit at 88, RGAuslagen at 96 and AuslagenOffen at
                ' 104.
                op.Stornobetrag = Decimal.FromOACurrency(BitConverter.ToInt64(binarray, 0))
                op.Fälligkeit = OPFunktionen.DisplayDate(DateTime.FromOADate(binstream.ReadDouble))
                binarray = binstream.ReadBytes(8)
                op.RGAuslagen = Decimal.FromOACurrency(BitConverter.ToInt64(binarray, 0))
                binarray = binstream.ReadBytes(8)
                op.AuslagenOffen = Decimal.FromOACurrency(BitConverter.ToInt64(binarray, 0))
                ' MwSt occupies 112..115, and TeilsatzID follows as an Int32 at 116.
                op.MwSt = System.Text.Encoding.GetEncoding(850).GetString(binstream.ReadBytes(4)).Trim
                binarray = binstream.ReadBytes(4)
                op.TeilsatzID = BitConverter.ToInt32(binarray, 0)
                ' The last 8 bytes are consumed so that the reader ends exactly at the next record
                ' boundary.
                System.Text.Encoding.GetEncoding(850).GetString(binstream.ReadBytes(8)).Trim()
                ' Empfart 1 marks the row as the main record of its invoice.
                op.Empfart = 1
                ' The <Div.> replacement comes before the empty check, so a Sammelabrechnung never
                ' shows <Fehler>.
                If op.Typ = OPTyp.optSammelabrechnung Then
                    op.Akte = "<Div.>"
                End If
                ' VB's = treats vbNullString and an empty string as equal, so an all-blank Akte
                ' field becomes <Fehler>.
                If op.Akte = vbNullString Then
                    op.Akte = "<Fehler>"
                Else
                    op.SortAkte = OPFunktionen.Aktennummerrevers(op.Akte)
                End If
            Catch ex As Exception
            End Try
            Return op
        End Function

        ''' <summary>
        ''' Builds the display row of a sub-record. The invoice fields of OP are copied; the
        ''' per-recipient fields and status come from opteil, and Empfart is set to ItemNr. If
        ''' copying fails, the blank COPSatz created first is returned.
        ''' </summary>
        Private Function Get_OPsatzFromOPTeil(OP As COPSatz, opteil As OPBuchTeilSatz, ItemNr As Byte) As COPSatz
            Dim COPsaz1 As New COPSatz
            Try
                COPsaz1 = Me.Copy_Rechnung(OP)
                ' The " R" suffix marks sub rows, and Get_OPItem strips it again when a row is
                ' looked up.
                COPsaz1.RgNr = COPsaz1.RgNr & " R"
                COPsaz1.BetragOffen = opteil.BetragOffen
                COPsaz1.Mahnstufe = opteil.Mahnstufe
                COPsaz1.LetzteMahnung = OPFunktionen.DisplayDate(opteil.LetzteMahnung)
                COPsaz1.Mahnung1 = OPFunktionen.DisplayDate(opteil.Mahnung1)
                COPsaz1.Mahnung2 = OPFunktionen.DisplayDate(opteil.Mahnung2)
                COPsaz1.Adresse = opteil.Adresse
                COPsaz1.TeilsatzID = opteil.TeilsatzID
                COPsaz1.Empfart = ItemNr
                COPsaz1.Status = opteil.Status
            Catch ex As Exception
            End Try
            Return COPsaz1
        End Function

        ''' <summary>
        ''' Lists the main records RgNrVon to RgNrBis of one year in file order, together with their
        ''' sub-records. The display mode decides which main rows and sub rows are appended to
        ''' listOPItem.
        ''' </summary>
        Private Function Get_OPliste(VonJahr As Integer, RgNrVon As Integer, RgNrBis As Integer, With_EmptyRG As Boolean) As List(Of COPSatz)

            Dim binarray(8) As Byte
            Dim op As COPSatz
            Dim listOPTeil As List(Of OPBuchTeilSatz)
            Dim RgNummer As Integer = 1
            Dim Opento As Boolean = False
            Dim offeneRG As Boolean = False
            Dim AnzeigeOP As Boolean = False
            Dim iOPSatzStart As Long = 128
            Dim ItemNr As Byte = 0
            Dim OPopen As Boolean = False

            ' Comparisons bind tighter than Or, so Opento is True in OffenePosten mode and in
            ' Mahnung mode.
            Opento = _Anzeigeart = OPFunktionen.eAnzeigeart.OffenePosten Or _Anzeigeart = OPFunktionen.eAnzeigeart.Mahnung
            ' Not binds tighter than And, which binds tighter than Or, so this reads (Not Opento
            ' And With_EmptyRG) Or Suchen mode. Empty entries are therefore included only outside
            ' the open-item modes, and Suchen mode lists every record in range.
            offeneRG = Not Opento And With_EmptyRG Or _Anzeigeart = OPFunktionen.eAnzeigeart.Suchen
            Try

                If System.IO.File.Exists(RARuntime.Instance.RAPlatz.sPoolPath & "\PR\OPListe\OP-" & VonJahr) Then
                    ' A zero upper bound is raised to 1, so the scan covers at least the first
                    ' record.
                    If RgNrBis = 0 Then RgNrBis = 1
                    Dim file As New System.IO.FileStream(RARuntime.Instance.RAPlatz.sPoolPath & "\PR\OPListe\OP-" & VonJahr, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
                    Dim reader As New System.IO.BinaryReader(file)
                    reader.BaseStream.Position = 0
                    If file.Length() >= 128 Then
                        ' The whole Ex file of the year is loaded once here and searched again for
                        ' every record.
                        listOPTeil = Me.Read_TeilOP(VonJahr)
                        ' For RgNrVon 1 or less, the scan starts at the first record with RgNummer
                        ' 1.
                        If RgNrVon > 1 Then
                            reader.BaseStream.Position = (RgNrVon - 1) * 128
                            RgNummer = RgNrVon
                        End If
                        RgNrBis = CType(RARuntime.Instance.RAMinimum(RgNrBis, (file.Length() / 128)), Integer)
                        ' iOPSatzStart becomes the end offset of record RgNrBis, and the loop runs
                        ' while the position is at or before that record's start.
                        If RgNrBis > 1 Then
                            iOPSatzStart = RgNrBis * 128
                        Else
                            iOPSatzStart = 128
                        End If
                        'get all Teilrechungen for the actual Rg
                        Dim listOPFound As New List(Of OPBuchTeilSatz)
                        ' The previous pass leaves the position between 26 and 128 bytes past its
                        ' record's start, never beyond the next record's start. For RgNrVon 1 and
                        ' RgNrBis 3 the limit is 256: records 1, 2 and 3 are read, and after
                        ' record 3 the position is at least 282, which ends the loop.
                        Do While reader.BaseStream.Position <= iOPSatzStart - 128
                            If reader.BaseStream.CanRead Then
                                op = New COPSatz
                                ' The position is reset on every pass because the previous record
                                ' may have been read only up to offset 26.
                                reader.BaseStream.Position = (RgNummer - 1) * 128
                                op.RgDatum = OPFunktionen.DisplayDate(DateTime.FromOADate(reader.ReadDouble))
                                binarray = reader.ReadBytes(8)
                                op.RgBetrag = Decimal.FromOACurrency(BitConverter.ToInt64(binarray, 0))
                                ' AnzeigeOP is True when DisplayDate produced a non-empty text for
                                ' the invoice date. It feeds the visibility test used outside the
                                ' open-item modes.
                                AnzeigeOP = op.RgDatum <> vbNullString

                                binarray = reader.ReadBytes(8)
                                op.BetragOffen = Decimal.FromOACurrency(BitConverter.ToInt64(binarray, 0))
                                op.Status = CType(reader.ReadByte, OPStatus)
                                op.Typ = CType(reader.ReadByte, OPTyp)
                                ' A credit note always gets status Korrektur in the listing,
                                ' whatever status byte is stored.
                                If op.Typ = OPTyp.optGutschrift Then
                                    op.Status = OPStatus.Korrektur
                                End If
                                ' In OffenePosten or Mahnung mode, a main row is shown only with
                                ' an open amount above 0. In other modes it is shown when it has a
                                ' date and is not deaktiviert, and it is always shown when
                                ' offeneRG is set. Example: in Suchen mode, a record with
                                ' BetragOffen 0 and no date is still listed.
                                OPopen = Opento And op.BetragOffen > 0
                                OPopen = OPopen Or offeneRG Or (Not Opento And AnzeigeOP And op.Status <> OPStatus.deaktiviert)
                                'Get_Teilrechnungen  to Pos. 1
                                listOPFound = Search_OpTeil(RgNummer, listOPTeil)

                                ' The rest of the record is read only when the main row is shown
                                ' or sub-records exist. Otherwise the reader stays 26 bytes into
                                ' the record and the next pass repositions it.
                                If OPopen Or listOPFound.Count > 0 Then
                                    ' Byte 26 is skipped, as in Get_OPsatzFromStream.
                                    reader.ReadByte()
                                    op.Kennzeichen = System.Text.Encoding.GetEncoding(850).GetString(reader.ReadBytes(1)).Trim
                                    op.Adresse = reader.ReadInt32.ToString
                                    op.Akte = System.Text.Encoding.GetEncoding(850).GetString(reader.ReadBytes(12)).Trim
                                    op.SortAkte = OPFunktionen.Aktennummerrevers(op.Akte)
                                    op.Korr = System.Text.Encoding.GetEncoding(850).GetString(reader.ReadBytes(3)).Trim
                                    binarray = reader.ReadBytes(5)
                                    op.Mahnstufe = System.Text.Encoding.GetEncoding(850).GetString(reader.ReadBytes(1)).Trim
                                    binarray = reader.ReadBytes(3)
                                    op.LetzteMahnung = OPFunktionen.DisplayDate(DateTime.FromOADate(reader.ReadDouble))
                                    op.Mahnung1 = OPFunktionen.DisplayDate(DateTime.FromOADate(reader.ReadDouble))
                                    op.Mahnung2 = OPFunktionen.DisplayDate(DateTime.FromOADate(reader.ReadDouble))
                                    binarray = reader.ReadBytes(8)
                                    op.Stornobetrag = Decimal.FromOACurrency(BitConverter.ToInt64(binarray, 0))
                                    op.Fälligkeit = OPFunktionen.DisplayDate(DateTime.FromOADate(reader.ReadDouble))
                                    binarray = reader.ReadBytes(8)
                                    op.RGAuslagen = Decimal.FromOACurrency(BitConverter.ToInt64(binarray, 0))
                                    binarray = reader.ReadBytes(8)
                                    op.AuslagenOffen = Decimal.FromOACurrency(BitConverter.ToInt64(binarray, 0))
                                    binarray = reader.ReadBytes(4)
                                    op.MwSt = System.Text.Encoding.GetEncoding(850).GetString(binarray).Trim
                                    binarray = reader.ReadBytes(4)
                                    ' Main rows in this listing always carry TeilsatzID 0; the
                                    ' value stored at offset 116 goes only into the local OPSatz.
                                    op.TeilsatzID = 0
                                    Dim OPSatz As Long = BitConverter.ToInt32(binarray, 0)
                                    op.Empfart = 1

                                    'bei Teilsätzen wird der Rahmen als Empfartitem initialisiert 
                                    ItemNr = 1
                                    ' Consuming the final 8 bytes leaves the reader at the next
                                    ' record start.
                                    System.Text.Encoding.GetEncoding(850).GetString(reader.ReadBytes(8)).Trim()
                                    ' Record 42 of a year ending in 07 gives 0700042; a credit
                                    ' note then shows 0700042 K, an advance 0700042 V and a
                                    ' Sammelabrechnung 0700042 S.
                                    op.RgNr = Right(VonJahr.ToString, 2).ToString & Format(RgNummer, "00000").ToString
                                    If op.Typ = OPTyp.optGutschrift Then
                                        op.RgNr = op.RgNr & " K"
                                    End If
                                    If op.Typ = OPTyp.optVorschuss Then
                                        op.RgNr = op.RgNr & " V"
                                    End If
                                    If op.Typ = OPTyp.optSammelabrechnung Then
                                        op.RgNr = op.RgNr & " S"
                                    End If
                                    ' Check for empty OP 
                                    If op.RgDatum = vbNullString And op.Akte = vbNullString Then
                                        op.Status = OPStatus.nicht_definiert
                                    End If
                                    If op.Typ = OPTyp.optSammelabrechnung Then
                                        op.Akte = "<Div.>"
                                    End If
                                    If op.Akte = vbNullString Then
                                        op.Akte = "<Fehler>"
                                    Else
                                        op.SortAkte = OPFunktionen.Aktennummerrevers(op.Akte)
                                    End If

                                    ' SortRGNr is the year times 1,000,000 plus the running
                                    ' number, so record 42 sorts as the year followed by 000042.
                                    op.SortRGNr = VonJahr * 1000000 + RgNummer
                                    ' A main row that fails the visibility test is left out, but
                                    ' its sub rows can still be added below.
                                    If OPopen Then
                                        listOPItem.Add(op)
                                    End If
                                    If listOPTeil.Count > 0 Then
                                        If listOPFound.Count > 0 Then
                                            Dim OPsatz1 As New COPSatz
                                            For Each opteil As OPBuchTeilSatz In listOPFound
                                                ' Each sub row starts as a copy of the fully read
                                                ' main row, so it shares the number, Akte, dates and
                                                ' amounts of the invoice.
                                                OPsatz1 = Me.Copy_Rechnung(op)
                                                ItemNr += 1
                                                ' OPopen still holds the previous pass's value here:
                                                ' the main record's for the first sub-record, and
                                                ' the preceding sub-record's for later ones. When it
                                                ' is True, the copy shows RgBetrag 0.
                                                If OPopen Then OPsatz1.RgBetrag = 0
                                                OPsatz1.RgNr = OPsatz1.RgNr & " R"
                                                OPsatz1.BetragOffen = opteil.BetragOffen
                                                OPsatz1.Mahnstufe = opteil.Mahnstufe
                                                OPsatz1.LetzteMahnung = OPFunktionen.DisplayDate(opteil.LetzteMahnung)
                                                OPsatz1.Mahnung1 = OPFunktionen.DisplayDate(opteil.Mahnung1)
                                                OPsatz1.Mahnung2 = OPFunktionen.DisplayDate(opteil.Mahnung2)
                                                OPsatz1.Adresse = opteil.Adresse
                                                OPsatz1.TeilsatzID = opteil.TeilsatzID
                                                ' ItemNr was reset to 1 for the main row, so the sub
                                                ' rows are numbered 2, 3 and so on.
                                                OPsatz1.Empfart = ItemNr
                                                OPsatz1.Status = opteil.Status
                                                ' The visibility of each sub row uses its own open
                                                ' amount and status, but AnzeigeOP still comes from
                                                ' the main record's date.
                                                OPopen = Opento And opteil.BetragOffen > 0
                                                OPopen = OPopen Or offeneRG Or (Not Opento And AnzeigeOP And opteil.Status <> OPStatus.deaktiviert)
                                                If OPopen Then
                                                    listOPItem.Add(OPsatz1)
                                                End If
                                                OPsatz1 = Nothing
                                            Next
                                        End If
                                    End If
                                End If
                                ' RgNummer advances for skipped records as well, so it always
                                ' equals the 1-based index of the record being read.
                                RgNummer += 1
                            End If
                        Loop
                        reader.Close()
                        file.Close()
                    End If
                End If
                Return listOPItem
            Catch ex As Exception
                ' Rethrows as a plain Exception whose text adds the year and the record number
                ' reached; Read_OPliste's Catch then ends its year loop.
                Throw New Exception(ex.ToString & " Jahr: " & VonJahr & " Nr: " & RgNummer.ToString)
            End Try
        End Function

        ''' <summary>
        ''' Finds every main record of one year whose Akte field equals sAkte, by searching the
        ''' whole file as text and confirming each hit against the field. Each match adds its main
        ''' row, followed by all of its sub-records as " R" rows.
        ''' </summary>
        Private Function Get_OPliste(sAkte As String, VonJahr As Integer, lfdRgNr As Integer) As List(Of COPSatz)
            Dim Opento As Boolean = False
            Dim op As COPSatz
            Dim sLine As String = ""
            Dim lStartpos As Long = 0
            Dim lEndpos As Long = 0
            Dim listOPTeil As List(Of OPBuchTeilSatz)
            Dim lItemNummer As Long = 0
            ' Only OffenePosten mode restricts this search to open amounts, so in Mahnung mode all
            ' matching invoices are listed, unlike in the range scan.
            Opento = _Anzeigeart = OPFunktionen.eAnzeigeart.OffenePosten
            Dim listOPFound As New List(Of OPBuchTeilSatz)
            Try
                If System.IO.File.Exists(RARuntime.Instance.RAPlatz.sPoolPath & "\PR\OPListe\OP-" & VonJahr) Then

                    Dim file As New System.IO.FileStream(RARuntime.Instance.RAPlatz.sPoolPath & "\PR\OPListe\OP-" & VonJahr, System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
                    Dim reader As New System.IO.BinaryReader(file)
                    ' Code page 850 is a single-byte encoding, so every character index in sLine
                    ' equals the byte offset in the file; this is what lets a text hit be mapped
                    ' to a record.
                    sLine = System.IO.File.ReadAllText(RARuntime.Instance.RAPlatz.sPoolPath & "\PR\OPListe\OP-" & VonJahr, System.Text.Encoding.GetEncoding(850))
                    If lfdRgNr = 0 Then lfdRgNr = 1
                    reader.BaseStream.Position = (lfdRgNr - 1) * 128
                    listOPTeil = Me.Read_TeilOP(VonJahr)
                    ' Each pass finds the next occurrence of sAkte from lStartpos and confirms it
                    ' against the Akte field before building rows.
                    Do While lStartpos < sLine.Length
                        lItemNummer = sLine.IndexOf(sAkte, CInt(lStartpos))
                        ' IndexOf returns -1 when no further occurrence exists; a hit at offset 0
                        ' also ends the search.
                        If lItemNummer <= 0 Then
                            Exit Do
                        End If
                        lEndpos = lItemNummer
                        ' A hit exactly at the search start also ends the loop.
                        If lEndpos = CInt(lStartpos) Then Exit Do
                        ' Integer division maps the hit to its record, and the Akte field starts
                        ' at offset 32. Example: a hit at 290 lies in zero-based record 290 \ 128
                        ' = 2, so the field is read at 256 + 32 = 288.
                        reader.BaseStream.Position = (lEndpos \ 128) * 128 + 32
                        ' The trimmed field must equal sAkte. This drops hits inside other fields
                        ' and partial matches, such as a search text that is only the start of a
                        ' longer file number.
                        If System.Text.Encoding.GetEncoding(850).GetString(reader.ReadBytes(12)).Trim = sAkte Then
                            ' The reader goes back to the record start, because
                            ' Get_OPsatzFromStream reads from there.
                            reader.BaseStream.Position = lEndpos \ 128 * 128
                            lEndpos = reader.BaseStream.Position
                            If reader.BaseStream.CanRead Then
                                'LRL-Hasusatz  lesen
                                op = Me.Get_OPsatzFromStream(reader)
                                If op IsNot Nothing Then
                                    ' The zero-based record index plus 1 gives the running number:
                                    ' zero-based record 2 from the example becomes number 3.
                                    op.RgNr = Right(VonJahr.ToString, 2).ToString & Format((lEndpos \ 128) + 1, "00000").ToString
                                    If op.Typ = OPTyp.optGutschrift Then
                                        op.RgNr = op.RgNr & " K"
                                    End If
                                    If op.Typ = OPTyp.optVorschuss Then
                                        op.RgNr = op.RgNr & " V"
                                    End If
                                    If op.Typ = OPTyp.optSammelabrechnung Then
                                        op.RgNr = op.RgNr & " S"
                                    End If
                                    ' In OffenePosten mode, only invoices with an open amount
                                    ' above 0 are added; every other mode adds each match.
                                    If (Opento = True And op.BetragOffen > 0) Or Opento = False Then
                                        op.SortRGNr = CInt(VonJahr * 1000000 + (lEndpos \ 128) + 1)
                                        listOPItem.Add(op)
                                    End If

                                    'Get_Teilrechnungen  
                                    listOPFound = Search_OpTeil(CInt(lEndpos \ 128) + 1, listOPTeil)
                                    If listOPFound.Count > 0 Then
                                        Dim OPsatz1 As New COPSatz
                                        ' Sub rows are numbered from 2 and added without the
                                        ' open-amount filter, even when their main row was left
                                        ' out.
                                        Dim ItemNr As Integer = 2
                                        For Each opteil As OPBuchTeilSatz In listOPFound
                                            OPsatz1 = Me.Get_OPsatzFromOPTeil(op, opteil, CByte(ItemNr))
                                            ItemNr += 1
                                            If OPsatz1 IsNot Nothing Then
                                                listOPItem.Add(OPsatz1)
                                            End If
                                            OPsatz1 = Nothing
                                        Next
                                    End If

                                End If
                            End If
                        End If
                        ' The next search starts at the following record boundary (384 in the
                        ' example), so a record is reported at most once even if the text occurs
                        ' in it several times.
                        lStartpos = (lEndpos \ 128 + 1) * 128
                    Loop
                    reader.Close()
                    file.Close()
                End If
                Return listOPItem
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
        End Function

        ''' <summary>
        ''' Scans every main record of a year for the address given in sAdresse and adds each match
        ''' as a main row. Afterwards it adds one " R" row for each sub-record with that address,
        ''' combined with the header of the sub-record's invoice.
        ''' </summary>
        Private Function Get_OPliste(sAdresse As String, VonJahr As Integer) As List(Of COPSatz)
            Dim binarray(8) As Byte
            Dim op As COPSatz
            Dim iOPSatzStart As Long
            Dim listOPTeil As List(Of OPBuchTeilSatz)
            Dim ok As Boolean = False
            ' ok is True only in OffenePosten mode, where main rows need an open amount above 0.
            ok = _Anzeigeart = OPFunktionen.eAnzeigeart.OffenePosten
            Try
                If System.IO.File.Exists(RARuntime.Instance.RAPlatz.sPoolPath & "\PR\OPListe\OP-" & VonJahr) Then

                    Dim file As New System.IO.FileStream(RARuntime.Instance.RAPlatz.sPoolPath & "\PR\OPListe\OP-" & VonJahr, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
                    Dim reader As New System.IO.BinaryReader(file)
                    reader.BaseStream.Position = 0
                    listOPTeil = Me.Read_TeilOP(VonJahr)

                    ' Each pass handles one record and ends at the next record start, so the test
                    ' admits every record whose full 128 bytes are in the file.
                    Do While reader.BaseStream.Position <= reader.BaseStream.Length - 128
                        ' This skips to offset 28, the address field of the current record.
                        reader.BaseStream.Position += 28
                        ' The position is now record start + 28, and dividing by 128 gives n +
                        ' 0.21875, which CLng rounds down to the zero-based index n. Example: 668
                        ' / 128 = 5.21875 gives 5.
                        iOPSatzStart = CLng(reader.BaseStream.Position / 128)

                        ' After ReadInt32 the position is record start + 32, so the Mod test holds
                        ' for aligned records. Val turns sAdresse into a number, and non-numeric
                        ' text gives 0.
                        If reader.ReadInt32 = Val(sAdresse) And reader.BaseStream.Position Mod 128 = 32 Then

                            ' The reader returns to the record start, because Get_OPsatzFromStream
                            ' reads from there.
                            reader.BaseStream.Position = (iOPSatzStart * 128)
                            If reader.BaseStream.CanRead Then
                                'LRL-Hauptsatz  lesen
                                op = Me.Get_OPsatzFromStream(reader)
                                If op IsNot Nothing Then
                                    ' iOPSatzStart is zero-based, so adding 1 gives the running
                                    ' number shown in RgNr.
                                    op.RgNr = Right(VonJahr.ToString, 2).ToString & Format(iOPSatzStart + 1, "00000").ToString
                                    If (ok = True And op.BetragOffen > 0) Or ok = False Then
                                        op.SortRGNr = CInt(VonJahr * 1000000 + iOPSatzStart + 1)
                                        listOPItem.Add(op)
                                    End If
                                End If
                            End If
                            ' Both branches move to the next record start, which keeps the loop
                            ' aligned to 128-byte records.
                            reader.BaseStream.Position = (iOPSatzStart + 1) * 128
                        Else
                            reader.BaseStream.Position = (iOPSatzStart + 1) * 128
                        End If
                    Loop
                    reader.Close()
                    file.Close()

                    ' Sub-records are matched by address across the whole year, whether or not
                    ' their invoice matched in the main scan.
                    If listOPTeil.Count > 0 Then
                        Dim listOPFound As New List(Of OPBuchTeilSatz)
                        listOPFound = Me.Find_OpTeil(CInt(sAdresse), listOPTeil)
                        If listOPFound.Count > 0 Then
                            Dim OPsatz1 As New COPSatz
                            Dim OP2 As New COPSatz
                            Dim ItemNr As Integer = 0
                            For Each opteil As OPBuchTeilSatz In listOPFound
                                ' For each sub-record, the year file is opened again to fetch the
                                ' invoice whose running number is stored in opteil.RgNr.
                                OP2 = Me.Get_OPliste(VonJahr, CInt(opteil.RgNr))
                                ' ItemNr starts at 0 here, so these rows get Empfart 0, 1, 2 and
                                ' so on, while the range scan and the file-number scan number
                                ' their sub rows from 2.
                                OPsatz1 = Me.Get_OPsatzFromOPTeil(OP2, opteil, CByte(ItemNr))
                                ItemNr += 1
                                If OPsatz1 IsNot Nothing Then
                                    listOPItem.Add(OPsatz1)
                                End If
                                OPsatz1 = Nothing
                                OP2 = Nothing
                            Next
                        End If
                    End If

                End If
                Return listOPItem
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
        End Function

        ''' <summary>
        ''' Parses the number with CRgNr and delegates to the year-and-number overload, which
        ''' reports its own read errors.
        ''' </summary>
        Private Function Get_OPRechnung(RgNr As String) As OPBuchSatz
            Dim crg As New CRgNr(RgNr)
            Dim oppsatz As New OPBuchSatz
            Try
                oppsatz = Me.Get_OPRechnung(crg.Jahr, crg.lfdNr)
                Return oppsatz
            Catch ex As Exception
                Return oppsatz
            End Try

        End Function

        ''' <summary>
        ''' Builds the OPBuchSatz of one invoice. Header fields such as date, amount, type,
        ''' Stornobetrag and Fälligkeit go to the object itself. The main record's per-recipient
        ''' fields (open amount, status, address, Akte, dunning data, AuslagenOffen, TeilsatzID) go
        ''' to slot 0, and the sub-record from Get_TeilOP follows in a later slot.
        ''' </summary>
        Private Function Get_OPRechnung(Jahr As Integer, lfdNr As Integer) As OPBuchSatz
            Dim binarray(8) As Byte
            Dim opTeilsatz As New OPBuchTeilSatz
            Dim listOPTeil As New List(Of OPBuchTeilSatz)
            Dim opRGbuch As New OPBuchSatz
            Dim ItemNr As Integer = 1
            Try
                If System.IO.File.Exists(RARuntime.Instance.RAPlatz.sPoolPath & "\PR\OPListe\OP-" & Jahr) Then
                    Dim file As New System.IO.FileStream(RARuntime.Instance.RAPlatz.sPoolPath & "\PR\OPListe\OP-" & Jahr, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
                    Dim reader As New System.IO.BinaryReader(file)
                    With opRGbuch
                        If file.Length >= 128 Then
                            ' For a number past the record count, nothing from the file is filled
                            ' in. The floating division means a partial record at the end does not
                            ' count.
                            If lfdNr <= file.Length / 128 Then
                                If reader.BaseStream.CanRead Then
                                    ' Record n starts at (n - 1) * 128; for example, record 3
                                    ' starts at byte 256.
                                    reader.BaseStream.Position = (lfdNr - 1) * 128
                                    .RgDatum = OPFunktionen.DisplayDate(DateTime.FromOADate(reader.ReadDouble))
                                    binarray = reader.ReadBytes(8)
                                    .RgBetrag = Decimal.FromOACurrency(BitConverter.ToInt64(binarray, 0))
                                    binarray = reader.ReadBytes(8)
                                    ' Slot 0 is added only when the newly constructed object has
                                    ' no entry yet, so this works whether or not the constructor
                                    ' pre-fills one.
                                    If .listOPBuchTeilSatz.Count = 0 Then .listOPBuchTeilSatz.Add(opTeilsatz)
                                    .listOPBuchTeilSatz(0).BetragOffen = Decimal.FromOACurrency(BitConverter.ToInt64(binarray, 0))
                                    .listOPBuchTeilSatz(0).Status = CType(reader.ReadByte, OPStatus)
                                    .Typ = CType(reader.ReadByte, OPTyp)
                                    reader.ReadByte()
                                    .Kennzeichen = System.Text.Encoding.GetEncoding(850).GetString(reader.ReadBytes(1)).Trim
                                    .listOPBuchTeilSatz(0).Adresse = reader.ReadInt32.ToString
                                    .listOPBuchTeilSatz(0).Akte = System.Text.Encoding.GetEncoding(850).GetString(reader.ReadBytes(12)).Trim
                                    ' The 3-byte field at offset 44, which the list readers store
                                    ' as Korr, is skipped here.
                                    binarray = reader.ReadBytes(3)
                                    binarray = reader.ReadBytes(5)
                                    .listOPBuchTeilSatz(0).Mahnstufe = System.Text.Encoding.GetEncoding(850).GetString(reader.ReadBytes(1)).Trim
                                    binarray = reader.ReadBytes(3)
                                    ' The dunning dates stay raw DateTime values here rather than
                                    ' going through DisplayDate as in the list readers; the save
                                    ' methods format them again with ToShortDateString.
                                    .listOPBuchTeilSatz(0).LetzteMahnung = DateTime.FromOADate(reader.ReadDouble)
                                    .listOPBuchTeilSatz(0).Mahnung1 = DateTime.FromOADate(reader.ReadDouble)
                                    .listOPBuchTeilSatz(0).Mahnung2 = DateTime.FromOADate(reader.ReadDouble)
                                    binarray = reader.ReadBytes(8)
                                    .Stornobetrag = Decimal.FromOACurrency(BitConverter.ToInt64(binarray, 0))
                                    .Fälligkeit = OPFunktionen.DisplayDate(DateTime.FromOADate(reader.ReadDouble))
                                    binarray = reader.ReadBytes(8)
                                    .RGAuslagen = Decimal.FromOACurrency(BitConverter.ToInt64(binarray, 0))
                                    binarray = reader.ReadBytes(8)
                                    .listOPBuchTeilSatz(0).AuslagenOffen = Decimal.FromOACurrency(BitConverter.ToInt64(binarray, 0))
                                    .MwSt = System.Text.Encoding.GetEncoding(850).GetString(reader.ReadBytes(4)).Trim
                                    binarray = reader.ReadBytes(4)
                                    .listOPBuchTeilSatz(0).TeilsatzID = BitConverter.ToInt32(binarray, 0)
                                    System.Text.Encoding.GetEncoding(850).GetString(reader.ReadBytes(8)).Trim()
                                    ' RgNr carries no type suffix here, unlike the list rows.
                                    .RgNr = Right(Jahr.ToString, 2).ToString & lfdNr.ToString("00000")
                                    .listOPBuchTeilSatz(0).Empfart = 1
                                    If .listOPBuchTeilSatz(0).Akte = vbNullString Then
                                        .listOPBuchTeilSatz(0).Akte = "<Fehler>"
                                    End If

                                    ' The sub-record inherits the main record's Akte and gets
                                    ' Empfart 2 and upward, following slot 0 with Empfart 1.
                                    listOPTeil = Me.Get_TeilOP(Jahr, lfdNr)
                                    If Not listOPTeil Is Nothing AndAlso listOPTeil.Count > 0 Then
                                        ItemNr += 1
                                        For Each bt As OPBuchTeilSatz In listOPTeil
                                            bt.Akte = .listOPBuchTeilSatz(0).Akte
                                            bt.Empfart = CByte(ItemNr)
                                            ItemNr += 1
                                            .listOPBuchTeilSatz.Add(bt)
                                        Next
                                    End If
                                End If
                                reader.Close()
                                file.Close()
                            End If
                        End If
                    End With

                End If
                ' When the year file is missing or too short, or lfdNr is past its end, the object
                ' is returned as constructed, with no data from the file.
                Return opRGbuch
            Catch ex As Exception
                ' Read errors are shown to the user and reported to callers as Nothing.
                MessageBox.Show(ex.ToString)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Searches a year's Ex file for a sub-record whose first Int32 equals Opsatznr and returns
        ''' it with TeilsatzID set to its 1-based position. The Exit While stops at the first match,
        ''' so the list holds at most one entry; a missing file gives an empty list.
        ''' </summary>
        Private Function Get_TeilOP(vonJahr As Integer, Opsatznr As Integer) As List(Of OPBuchTeilSatz)
            Dim ItemNr As Integer = 2
            Dim TeilOpliste As New List(Of OPBuchTeilSatz)

            If System.IO.File.Exists(RARuntime.Instance.RAPlatz.sPoolPath & "\PR\OPListe\Ex\OPEx-" & vonJahr) Then

                Dim file As New System.IO.FileStream(RARuntime.Instance.RAPlatz.sPoolPath & "\PR\OPListe\Ex\OPEx-" & vonJahr, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
                Dim reader As New System.IO.BinaryReader(file)
                Dim binarray(8) As Byte
                Dim opTeil As OPBuchTeilSatz
                Dim i As Integer = 0
                Try


                    reader.BaseStream.Position = 0
                    While reader.BaseStream.Position <= reader.BaseStream.Length - 60
                        reader.BaseStream.Position = i * 60
                        If reader.BaseStream.CanRead Then
                            opTeil = New OPBuchTeilSatz
                            With opTeil
                                ' The first field of an Ex record is the running number of the
                                ' invoice it belongs to.
                                .OPsatzID = reader.ReadInt32
                                ' Only the first four bytes of a non-matching record are read; the
                                ' next pass repositions to i * 60.
                                If Opsatznr = .OPsatzID Then
                                    .Adresse = reader.ReadInt32
                                    ' Empfart starts at 2 because slot 0 of an invoice is the main
                                    ' record with Empfart 1; Get_OPRechnung sets the number again
                                    ' itself.
                                    .Empfart = CByte(ItemNr)
                                    binarray = reader.ReadBytes(8)
                                    .BetragOffen = Decimal.FromOACurrency(BitConverter.ToInt64(binarray, 0))
                                    .LetzteMahnung = DateTime.FromOADate(reader.ReadDouble)
                                    .Mahnung1 = DateTime.FromOADate(reader.ReadDouble)
                                    .Mahnung2 = DateTime.FromOADate(reader.ReadDouble)
                                    .Mahnstufe = System.Text.Encoding.GetEncoding(850).GetString(reader.ReadBytes(1)).Trim
                                    .Status = CType(reader.ReadByte, OPStatus)
                                    System.Text.Encoding.GetEncoding(850).GetString(reader.ReadBytes(8)).Trim()
                                    ' TeilsatzID is the 1-based position in the Ex file, the index
                                    ' that Update_OPTeil writes back to.
                                    .TeilsatzID = i + 1
                                    TeilOpliste.Add(opTeil)
                                    ItemNr += 1
                                    Exit While
                                End If
                            End With
                        End If
                        i = i + 1
                    End While

                    file.Close()
                    reader.Close()
                Catch ex As Exception
                    Throw ex
                End Try
            End If
            Return TeilOpliste
        End Function

        ''' <summary>
        ''' Fügt eine neue Rechnung am Ende der Rechnungsliste ein 
        ''' </summary>
        ''' <param name="OpSatz">Kopfdaten</param>
        ''' <returns>Satz gespeichert </returns>
        ''' <remarks></remarks>
        Private Function Save_NewRechnung(ByRef OpSatz As OPBuchSatz, EmpfartID As Integer) As Boolean
            ' With the default number, the record is appended to the year file of its RgDatum;
            ' otherwise it overwrites the record at the number's position in that year's file.
            ' OpSatz.RgNr is then rebuilt from the stream position. For an existing invoice saved
            ' with EmpfartID above 1, the entries after slot 0 are also appended to the Ex file.
            Dim FehlerOn As Boolean = True
            Dim jahr As Integer = Now.Date.Year
            Dim rgnummer As New CRgNr(OpSatz.RgNr.Trim)
            Dim ModFile As System.IO.FileMode = System.IO.FileMode.Append
            ' A real number means an in-place rewrite: year and position come from the number, and
            ' FileMode.Open requires the file to exist.
            If OpSatz.RgNr.Trim <> OPBuchSatz.RGNR_DEFAULT Then
                jahr = rgnummer.Jahr
                ModFile = IO.FileMode.Open
            Else
                ' For a new invoice, the year file is chosen by the invoice date; CDate throws on
                ' an empty or unparsable RgDatum.
                jahr = CDate(OpSatz.RgDatum).Year
            End If
            ' Append places the stream at the end of the file, so a new record follows the last
            ' one. Append permits only write access, which matches FileAccess.Write.
            Dim file As New System.IO.FileStream(RARuntime.Instance.RAPlatz.sPoolPath & "\pr\OPliste\op-" & jahr.ToString, ModFile, IO.FileAccess.Write)
            Dim writer As New System.IO.BinaryWriter(file)
            Dim lLfdNr As Integer = 0
            Dim SpeichernOK As Boolean = False
            Dim checkteilrechnung As Boolean = True
            Dim withTeilbuchungen As Boolean = False
            Dim sAdresse As String = Space(3)
            With OpSatz
                ' More than one entry means the invoice has sub-records. The marker text RSV then
                ' goes into the 3-byte field at offset 44, and sub-records are saved only when an
                ' existing invoice is rewritten with EmpfartID above 1.
                If .listOPBuchTeilSatz IsNot Nothing AndAlso .listOPBuchTeilSatz.Count > 1 Then
                    withTeilbuchungen = ModFile = IO.FileMode.Open And EmpfartID > 1
                    sAdresse = "RSV"
                End If
            End With

            With writer
                Try
                    If OpSatz.RgNr <> OPBuchSatz.RGNR_DEFAULT Then
                        lLfdNr = CInt(rgnummer.lfdNr)
                        ' Record n is overwritten at (n - 1) * 128; for a new invoice, the Append
                        ' position at the end of the file is kept.
                        .BaseStream.Position = (lLfdNr - 1) * 128
                    End If
                    .Write(OPFunktionen.convertDateString_toBinaryDouble(OpSatz.RgDatum))      ' Rg-Datum als Double
                    .Write(Decimal.ToOACurrency(OpSatz.RgBetrag))                  ' Rg-Betrag 
                    .Write(Decimal.ToOACurrency(OpSatz.listOPBuchTeilSatz(0).BetragOffen))  ' offener Betrag = Rg-Betrag 
                    If OpSatz.RgNr = OPBuchSatz.RGNR_DEFAULT Then
                        ' A new invoice with nothing left open but a positive amount is stored as
                        ' bezahlt. This must come before the status byte is written two lines
                        ' further on.
                        If OpSatz.listOPBuchTeilSatz(0).BetragOffen = 0 And OpSatz.RgBetrag > 0 Then
                            OpSatz.listOPBuchTeilSatz(0).Status = OPStatus.bezahlt
                        End If
                    End If
                    .Write(CByte(OpSatz.listOPBuchTeilSatz(0).Status))             ' offen 
                    .Write(CByte(OpSatz.Typ))
                    ' Byte 26 always holds the character 0, and the readers skip it.
                    .Write(CByte(Asc("0")))
                    .Write(OPFunktionen.ConvertString_ToByteArray(OpSatz.Kennzeichen.Trim, 1))
                    ' The address is written as an Integer at offsets 28..31, the field that the
                    ' address scan compares.
                    .Write(CType(OpSatz.listOPBuchTeilSatz(0).Adresse, Integer))              ' Adresse
                    .Write(OPFunktionen.ConvertString_ToByteArray(OpSatz.listOPBuchTeilSatz(0).Akte.Trim, 12)) ' Akte (8-stellig + 1 (Blank) + 2-stellig + 1 (Blank) + 3 = 15-stellig 
                    'Die KOrr wurde rausgenommen; blieben 3 Leerstellen 
                    .Write(OPFunktionen.ConvertString_ToByteArray(sAdresse, 3))
                    ' Offsets 47..51 are written as five spaces.
                    .Write(OPFunktionen.ConvertString_ToByteArray(Space(5), 5))

                    .Write(OPFunktionen.ConvertString_ToByteArray(OpSatz.listOPBuchTeilSatz(0).Mahnstufe.Trim, 1)) ' Mahnstufe 
                    .Write(OPFunktionen.ConvertString_ToByteArray(Space(3), 3))
                    ' With Mahnstufe "0", empty date strings are written for all three dunning
                    ' dates, whatever slot 0 holds.
                    If OpSatz.listOPBuchTeilSatz(0).Mahnstufe = "0" Then
                        .Write(OPFunktionen.convertDateString_toBinaryDouble(""))      ' Datum der letzten Mahnung 
                        .Write(OPFunktionen.convertDateString_toBinaryDouble(""))      ' Datum letzte Mahnung 2 
                        .Write(OPFunktionen.convertDateString_toBinaryDouble(""))      ' Datum letzte Mahnung 3 
                    Else
                        .Write(OPFunktionen.convertDateString_toBinaryDouble(OpSatz.listOPBuchTeilSatz(0).LetzteMahnung.ToShortDateString))      ' Datum der letzten Mahnung 
                        .Write(OPFunktionen.convertDateString_toBinaryDouble(OpSatz.listOPBuchTeilSatz(0).Mahnung1.ToShortDateString))      ' Datum letzte Mahnung 2 
                        .Write(OPFunktionen.convertDateString_toBinaryDouble(OpSatz.listOPBuchTeilSatz(0).Mahnung2.ToShortDateString))      ' Datum letzte Mahnung 3 
                    End If
                    ' Offsets 80..111 hold Stornobetrag, Fälligkeit, RGAuslagen and AuslagenOffen,
                    ' 8 bytes each.
                    .Write(Decimal.ToOACurrency(OpSatz.Stornobetrag))             'Skontobetrag
                    .Write(OPFunktionen.convertDateString_toBinaryDouble(OpSatz.Fälligkeit))
                    .Write(Decimal.ToOACurrency(OpSatz.RGAuslagen))                ' Rg-Auslagen
                    .Write(Decimal.ToOACurrency(OpSatz.listOPBuchTeilSatz(0).AuslagenOffen))               ' offener Betrag = Rg-Betrag 
                    ' MwSt takes 4 bytes and TeilsatzID the next 4, and 8 spaces close the record.
                    ' The field widths add up to 128, matching what Get_OPsatzFromStream reads.
                    .Write(OPFunktionen.ConvertString_ToByteArray(OpSatz.MwSt.Trim, 4))
                    .Write(OpSatz.listOPBuchTeilSatz(0).TeilsatzID)
                    .Write(OPFunktionen.ConvertString_ToByteArray(Space(8), 8))
                    .Flush()
                    ' After the write, the position is the end of this record, so dividing by 128
                    ' gives its 1-based number. Example: appended to a file of 41 records, the
                    ' position is 42 * 128 = 5376 and lLfdNr is 42.
                    lLfdNr = CInt(.BaseStream.Position / 128)
                    ' Substring(2, 2) keeps the last two digits of a four-digit year, so record 42
                    ' of a year ending in 07 becomes 0700042.
                    OpSatz.RgNr = jahr.ToString.Substring(2, 2) & lLfdNr.ToString("00000")
                    If withTeilbuchungen Then
                        Dim listero As Integer = 0
                        checkteilrechnung = checkteilrechnung
                        Dim Teilbuchung As New OPBuchTeilSatz
                        For Each Teilbuchung In OpSatz.listOPBuchTeilSatz
                            ' The first entry is the main record and is skipped. And evaluates
                            ' both operands, so every later entry is still saved after an earlier
                            ' failure, and a single False leaves checkteilrechnung False. Entries
                            ' refused by Save_NewTeilrechnung's guard also count as failures.
                            If listero > 0 Then checkteilrechnung = checkteilrechnung And Save_NewTeilrechnung(OpSatz.RgNr, Teilbuchung)
                            listero += 1
                        Next
                    End If
                    ' An incomplete save is reported through messagefile and also makes the method
                    ' return False.
                    If checkteilrechnung = False Then
                        RaiseEvent messagefile("Die Rechnung wurde nicht vollständig gespeichert. Bitte überprüfen Sie die Daten.", MessageBoxIcon.Error)
                    End If
                    SpeichernOK = FehlerOn And checkteilrechnung
                Catch ex As Exception
                    ' Only the message survives in the rethrown exception; the Finally below still
                    ' closes the writer and the file.
                    Throw New Exception(ex.Message)
                Finally
                    writer.Close()
                    file.Close()
                End Try
            End With
            Return SpeichernOK
        End Function

        ''' <summary>
        ''' Overwrites the 128-byte main record of an existing invoice in place, using the same
        ''' layout as Save_NewRechnung, and never touches the Ex file.
        ''' </summary>
        Private Function Update_Hauptsatz(ByRef OpSatz As OPBuchSatz, EmpfartID As Integer) As Boolean
            Dim jahr As Integer = Now.Date.Year
            Dim rgnummer As New CRgNr(OpSatz.RgNr.Trim)
            Dim ModFile As System.IO.FileMode = System.IO.FileMode.Open
            If OpSatz.RgNr.Trim = OPBuchSatz.RGNR_DEFAULT Then Return False
            ' The year file is chosen from RgDatum rather than from the number, so the record
            ' lands in the number's year file only when the invoice date falls in that year.
            jahr = CDate(OpSatz.RgDatum).Year
            Dim file As New System.IO.FileStream(RARuntime.Instance.RAPlatz.sPoolPath & "\pr\OPliste\op-" & jahr.ToString, ModFile, IO.FileAccess.Write)
            Dim writer As New System.IO.BinaryWriter(file)
            Dim lLfdNr As Integer = 0
            Dim SpeichernOK As Boolean = False
            Dim sAdresse As String = Space(3)
            With OpSatz
                If .listOPBuchTeilSatz IsNot Nothing AndAlso .listOPBuchTeilSatz.Count > 1 Then
                    sAdresse = "RSV"
                End If
            End With
            With writer
                Try
                    lLfdNr = rgnummer.lfdNr
                    ' The record is overwritten at (lfdNr - 1) * 128, taking lfdNr from the
                    ' number.
                    .BaseStream.Position = (lLfdNr - 1) * 128
                    .Write(OPFunktionen.convertDateString_toBinaryDouble(OpSatz.RgDatum))      ' Rg-Datum als Double
                    .Write(Decimal.ToOACurrency(OpSatz.RgBetrag))                  ' Rg-Betrag 
                    .Write(Decimal.ToOACurrency(OpSatz.listOPBuchTeilSatz(0).BetragOffen))  ' offener Betrag = Rg-Betrag 
                    ' Unlike Save_NewRechnung, any zero open amount marks the record bezahlt here,
                    ' whatever RgBetrag is.
                    If OpSatz.listOPBuchTeilSatz(0).BetragOffen = 0 Then
                        OpSatz.listOPBuchTeilSatz(0).Status = OPStatus.bezahlt
                    End If
                    .Write(CByte(OpSatz.listOPBuchTeilSatz(0).Status))             ' offen 
                    .Write(CByte(OpSatz.Typ))
                    .Write(CByte(Asc("0")))
                    .Write(OPFunktionen.ConvertString_ToByteArray(OpSatz.Kennzeichen.Trim, 1))
                    .Write(CType(OpSatz.listOPBuchTeilSatz(0).Adresse, Integer))              ' Adresse
                    .Write(OPFunktionen.ConvertString_ToByteArray(OpSatz.listOPBuchTeilSatz(0).Akte.Trim, 12)) ' Akte (8-stellig + 1 (Blank) + 2-stellig + 1 (Blank) + 3 = 15-stellig 
                    'Die KOrr wurde rausgenommen; blieben 3 Leerstellen 
                    .Write(OPFunktionen.ConvertString_ToByteArray(sAdresse, 3))
                    .Write(OPFunktionen.ConvertString_ToByteArray(Space(5), 5))

                    .Write(OPFunktionen.ConvertString_ToByteArray(OpSatz.listOPBuchTeilSatz(0).Mahnstufe.Trim, 1)) ' Mahnstufe 
                    .Write(OPFunktionen.ConvertString_ToByteArray(Space(3), 3))
                    If OpSatz.listOPBuchTeilSatz(0).Mahnstufe = "0" Then
                        .Write(OPFunktionen.convertDateString_toBinaryDouble(""))      ' Datum der letzten Mahnung 
                        .Write(OPFunktionen.convertDateString_toBinaryDouble(""))      ' Datum letzte Mahnung 2 
                        .Write(OPFunktionen.convertDateString_toBinaryDouble(""))      ' Datum letzte Mahnung 3 
                    Else
                        .Write(OPFunktionen.convertDateString_toBinaryDouble(OpSatz.listOPBuchTeilSatz(0).LetzteMahnung.ToShortDateString))      ' Datum der letzten Mahnung 
                        .Write(OPFunktionen.convertDateString_toBinaryDouble(OpSatz.listOPBuchTeilSatz(0).Mahnung1.ToShortDateString))      ' Datum letzte Mahnung 2 
                        .Write(OPFunktionen.convertDateString_toBinaryDouble(OpSatz.listOPBuchTeilSatz(0).Mahnung2.ToShortDateString))      ' Datum letzte Mahnung 3 
                    End If
                    .Write(Decimal.ToOACurrency(OpSatz.Stornobetrag))             'Skontobetrag
                    .Write(OPFunktionen.convertDateString_toBinaryDouble(OpSatz.Fälligkeit))
                    .Write(Decimal.ToOACurrency(OpSatz.RGAuslagen))                ' Rg-Auslagen
                    .Write(Decimal.ToOACurrency(OpSatz.listOPBuchTeilSatz(0).AuslagenOffen))               ' offener Betrag = Rg-Betrag 
                    .Write(OPFunktionen.ConvertString_ToByteArray(OpSatz.MwSt.Trim, 4))
                    .Write(OpSatz.listOPBuchTeilSatz(0).TeilsatzID)
                    .Write(OPFunktionen.ConvertString_ToByteArray(Space(8), 8))
                    .Flush()
                    ' The end of the record just written divided by 128 gives its number again.
                    ' Because the year comes from RgDatum, the rebuilt RgNr takes that date's
                    ' two-digit year.
                    lLfdNr = CInt(.BaseStream.Position / 128)
                    OpSatz.RgNr = jahr.ToString.Substring(2, 2) & lLfdNr.ToString("00000")
                    SpeichernOK = True
                Catch ex As Exception
                    Throw New Exception(ex.Message)
                Finally
                    writer.Close()
                    file.Close()
                End Try
            End With
            Return SpeichernOK
        End Function

        ''' <summary>
        ''' Speichern neuer Teilbuchungen eines Buchungssatzes
        ''' </summary>
        ''' <param name="RgNummer"></param>
        ''' <param name="OPteil"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function Save_NewTeilrechnung(RgNummer As String, OPteil As OPBuchTeilSatz) As Boolean
            ' Entries that already have a TeilsatzID with Empfart above 1 count as stored, and
            ' Empfart 1 is the main record's slot; both are refused with False. Other entries,
            ' including those with Empfart 0, are appended.
            If OPteil.TeilsatzID > 0 And OPteil.Empfart > 1 Then
                Return False
            ElseIf OPteil.Empfart = 1 Then
                'Hier ist etas schief gelaufen - nochmal auslesen
                Return False
            End If

            Dim ModFile As System.IO.FileMode = System.IO.FileMode.Append
            Dim CRgNr1 As New CRgNr(RgNummer)
            ' This is the Ex file of the invoice number's year; Append creates it if it does not
            ' exist yet.
            Dim file As New System.IO.FileStream(RARuntime.Instance.RAPlatz.sPoolPath & "\pr\OPliste\EX\opEx-" & CRgNr1.Jahr.ToString, ModFile, IO.FileAccess.Write)
            Dim writer As New System.IO.BinaryWriter(file)
            Dim Success As Boolean = False
            Try
                With writer
                    'lfd. Nummer der Rechnung
                    .Write(CRgNr1.lfdNr)                                                            ' writes  4  Bytes
                    'Betroffener
                    .Write(CType(OPteil.Adresse, Integer))                                      ' writes  4  Bytes
                    'Offener Betrag Teilrechnung
                    .Write(Decimal.ToOACurrency(OPteil.BetragOffen))                            ' writes  8  Bytes
                    '1. letzte Mahnung
                    .Write(OPFunktionen.convertDateString_toBinaryDouble(OPteil.LetzteMahnung.ToShortDateString)) ' writes  8  Bytes
                    '2. Mahndatum 1. Mahnung
                    .Write(OPFunktionen.convertDateString_toBinaryDouble(OPteil.Mahnung1.ToShortDateString)) ' writes  8  Bytes
                    '3. Mahndatum 2. Mahnung 
                    .Write(OPFunktionen.convertDateString_toBinaryDouble(OPteil.Mahnung2.ToShortDateString)) ' writes  8  Bytes
                    '4. Mahnstufe
                    .Write(OPFunktionen.ConvertString_ToByteArray(OPteil.Mahnstufe.Trim, 1))                 ' writes  1  Byte
                    '5. Status des Teilsatzes
                    .Write(CType(OPteil.Status, Byte))                                          ' writes  1  Byte
                    ' Eighteen spaces pad the 42 bytes written so far to the 60-byte record size
                    ' that Read_TeilOP and Get_TeilOP step through.
                    .Write(OPFunktionen.ConvertString_ToByteArray(Space(18), 18))
                    .Flush()

                    ' The end position divided by 60 is the new record's 1-based index: appended
                    ' to a file of 5 records, it is 360 / 60 = 6.
                    OPteil.TeilsatzID = CInt(.BaseStream.Position / 60)
                    Success = True
                End With
            Catch ex As Exception
                ' Failures are reported through messagefile, and the result stays False.
                RaiseEvent messagefile(ex.ToString, MessageBoxIcon.Exclamation)
            Finally
                writer.Close()
                file.Close()
            End Try

            Return Success

        End Function

        ''' <summary>
        ''' Overwrites one existing 60-byte Ex record in place. The number's running part must equal
        ''' OPteil.OPsatzID, and TeilsatzID must lie between 1 and the record count; otherwise
        ''' nothing is written and False is returned.
        ''' </summary>
        Private Function Update_OPTeil(RgNummer As String, OPteil As OPBuchTeilSatz) As Boolean
            Dim CRgNr As New CRgNr(RgNummer)
            ' Get_TeilOP fills OPsatzID from the record's first field, so this check stops a
            ' sub-record from being written under another invoice's number.
            If CRgNr.lfdNr <> OPteil.OPsatzID Then
                RaiseEvent messagefile("Die Daten sind inkonsistent.", MessageBoxIcon.Exclamation)
                Return False
            End If
            Dim ModFile As System.IO.FileMode = System.IO.FileMode.Open
            Dim file As New System.IO.FileStream(RARuntime.Instance.RAPlatz.sPoolPath & "\pr\OPliste\EX\opEx-" & CRgNr.Jahr.ToString, ModFile, IO.FileAccess.Write)
            Dim writer As New System.IO.BinaryWriter(file)
            Dim Success As Boolean = False
            Try
                With writer
                    ' Length / 60 is the record count, so a TeilsatzID of 0 or one past the end is
                    ' refused.
                    If OPteil.TeilsatzID > 0 And OPteil.TeilsatzID <= .BaseStream.Length / 60 Then
                        .BaseStream.Position = (OPteil.TeilsatzID - 1) * 60
                        'lfd. Nummer der Rechnung
                        .Write(CRgNr.lfdNr)                                                            ' writes  4  Bytes
                        'Betroffener
                        .Write(CType(OPteil.Adresse, Integer))                                      ' writes  4  Bytes
                        'Offener Betrag Teilrechnung
                        .Write(Decimal.ToOACurrency(OPteil.BetragOffen))                            ' writes  8  Bytes
                        '1. letzte Mahnung
                        .Write(OPFunktionen.convertDateString_toBinaryDouble(OPteil.LetzteMahnung.ToShortDateString)) ' writes  8  Bytes
                        '2. Mahndatum 1. Mahnung
                        .Write(OPFunktionen.convertDateString_toBinaryDouble(OPteil.Mahnung1.ToShortDateString)) ' writes  8  Bytes
                        '3. Mahndatum 2. Mahnung 
                        .Write(OPFunktionen.convertDateString_toBinaryDouble(OPteil.Mahnung2.ToShortDateString)) ' writes  8  Bytes
                        '4. Mahnstufe
                        .Write(OPFunktionen.ConvertString_ToByteArray(OPteil.Mahnstufe.Trim, 1))                 ' writes    1  Byte
                        '5. Status des Teilsatzes
                        .Write(CType(OPteil.Status, Byte))                                          ' writes  1  Byte
                        .Write(OPFunktionen.ConvertString_ToByteArray(Space(18), 18))
                        .Flush()

                        ' Writing record TeilsatzID ends at TeilsatzID * 60, so the value stays
                        ' the same.
                        OPteil.TeilsatzID = CInt(.BaseStream.Position / 60)
                        Success = True
                    End If
                End With
            Catch ex As Exception
                ' Errors are shown directly rather than through messagefile, and the result stays
                ' False.
                MessageBox.Show(ex.ToString, "Offene Posten", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Finally
                writer.Close()
                file.Close()
            End Try
            Return Success
        End Function

        ''' <summary>
        ''' Reverts a dunning run by writing back each history entry's saved Mahnstufe and dunning
        ''' dates, either to the main record (TeilsatzID 0) or to the sub-record with that
        ''' TeilsatzID. The history file is deleted only when all entries are processed without an
        ''' exception.
        ''' </summary>
        Public Overrides Function Mahnlauf_Undo() As Boolean
            Dim history As New clsMahnhistory
            Dim history_item As New clsMahnhistoryItem
            Dim opsatz As OPBuchSatz = Nothing
            Dim oppostsatz As OPBuchTeilSatz = Nothing
            history = history.Read("")
            If history.Count > 0 Then
                Try
                    For Each history_item In history
                        If history_item.TeilsatzID = 0 Then
                            'Hauptsatz
                            opsatz = New OPBuchSatz(history_item.RgNr)
                            opsatz.listOPBuchTeilSatz(0).Mahnstufe = history_item.MS
                            opsatz.listOPBuchTeilSatz(0).LetzteMahnung = OPFunktionen.GetDateValue(history_item.LastMahndate)
                            opsatz.listOPBuchTeilSatz(0).Mahnung1 = OPFunktionen.GetDateValue(history_item.Mahndate1)
                            opsatz.listOPBuchTeilSatz(0).Mahnung2 = OPFunktionen.GetDateValue(history_item.Mahndate2)
                            ' Passing 0 as the ID sends the restored slot 0 values to the
                            ' invoice's main record.
                            opsatz.listOPBuchTeilSatz(0).Save_Teilrechnung(opsatz.RgNr, 0)
                        Else
                            opsatz = New OPBuchSatz(history_item.RgNr)
                            ' Sub-records are located by TeilsatzID, and a history entry whose
                            ' sub-record is not in the invoice's list is skipped.
                            oppostsatz = opsatz.listOPBuchTeilSatz.Find(Function(x) x.TeilsatzID = history_item.TeilsatzID)
                            If Not oppostsatz Is Nothing Then
                                oppostsatz.Mahnstufe = history_item.MS
                                oppostsatz.Mahnung1 = OPFunktionen.GetDateValue(history_item.Mahndate1)
                                oppostsatz.Mahnung2 = OPFunktionen.GetDateValue(history_item.Mahndate2)
                                oppostsatz.LetzteMahnung = OPFunktionen.GetDateValue(history_item.LastMahndate)
                                oppostsatz.Save_Teilrechnung(opsatz.RgNr, history_item.TeilsatzID)
                            End If
                        End If
                    Next
                Catch ex As Exception
                    ' The exception text is shown only when RADat(270) contains ERR; in either
                    ' case the history is kept and False is returned.
                    If RARuntime.Instance.RADat(270).Contains("ERR") Then MessageBox.Show(ex.Message)
                    Return False
                End Try

                ' The history is removed only after every entry has been written back, so a failed
                ' run can be repeated.
                history.Delete_File("")
                Return True
            End If
            ' An empty history returns Nothing, which a Boolean function turns into False.
            Return Nothing
        End Function

        ''' <summary>
        ''' Serializes an OPProtocol built from the record and EmpfartID to a fixed file through
        ''' SerializedToBinaryFile, and returns False on any failure.
        ''' </summary>
        Private Function Write_Protokoll(opsatz As OPBuchSatz, EmpfartID As Integer) As Boolean
            Try
                Dim opsatz1 As New COPSatz
                Dim opProt As New OPProtocol(opsatz, EmpfartID)
                If SerializedToBinaryFile(Of OPProtocol)(opProt, "D:\ra\pr\opliste\Prottest.dat") Then
                    Return True
                End If
            Catch ex As Exception
                Return False
            End Try
            Return False
        End Function

        ' serialize 
        Public Shared Function SerializedToBinaryFile(Of T)(serializableObject As T, fileName As String) As Boolean
            ' Despite the name, this writes the object as JSON text with Json.NET, and
            ' FileMode.Create overwrites any existing file. Any error returns False instead of
            ' throwing.
            Try
                Dim serializer As New JsonSerializer()
                Using stream As IO.FileStream = IO.File.Open(fileName, IO.FileMode.Create)
                    Dim writer As New IO.StreamWriter(stream)
                    serializer.Serialize(writer, serializableObject)
                    ' The StreamWriter buffers text and is not disposed, so this Flush is what
                    ' moves the JSON into the file before the stream closes.
                    writer.Flush()
                    stream.Close()
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
        ' deserialize
        Public Shared Function DeSerializeFromBinaryFile(Of T)(fileName As String) As T
            ' Reads JSON written by SerializedToBinaryFile back into T. A missing or unreadable
            ' file gives Nothing, which for a value type T means its default value.
            Try
                Dim serializer As New JsonSerializer()
                Using stream As IO.FileStream = IO.File.Open(fileName, IO.FileMode.Open, IO.FileAccess.Read)
                    Using reader As New IO.StreamReader(stream)
                        Return CType(serializer.Deserialize(reader, GetType(T)), T)
                    End Using
                End Using
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

    End Class
End Namespace

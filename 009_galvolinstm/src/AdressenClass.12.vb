' Stores the bank connections of an address in a shared text file that is guarded by a lock.
' AnsprechpartnerLöschen and BankLöschen delete by passing an empty collection marked as changed
' to the matching write routine with the delete flag set. BankSchreiben uses BankSchreibenADONET
' when G.IsNewDataAccessHandler is set, otherwise an ADODB recordset, and both follow the same
' steps. Each takes the lock for the address's file, loads all of the file's rows, drops the
' address's rows, appends the collection's entries unless deleting, and rewrites the whole file
' through a temporary file. The lock is released only after the new file is in place.
Option Explicit On 

Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.common.rastring

Partial Public Class AdressenClass
    'Partielle Klasse mit Teilfunktionen zur Klasse "AdressenClass"

    Public Function AnsprechpartnerLöschen(ByVal lAdressNr As Integer, ByVal sCurrentPath As String) As Boolean
        ' Deletes all contact persons of an address by writing an empty collection with the delete
        ' flag set to True.
        Try
            Dim colAnsp As New colAnsprechpartner
            colAnsp.bGeändert = True
            AnsprechpartnerLöschen = AnsprechpartnerSchreiben(lAdressNr, colAnsp, sCurrentPath, True)
        Catch ex As Exception
            ' On any exception the message and stack trace are shown, and the function returns its
            ' default value False.
            MsgBox(ex.Message.ToString & vbCrLf & ex.StackTrace.ToString, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation + MsgBoxStyle.SystemModal, "Funktion: AnsprechpartnerLöschen")
        End Try
    End Function
    ''' <summary>
    ''' Deletes all bank connections of an address by writing an empty collection with the delete
    ''' flag set to True.
    ''' </summary>
    Private Function BankLöschen(ByVal lAdressNr As Integer) As Boolean
        Try
            Dim colBank As New colBankverbindung
            ' BankSchreiben does nothing unless bGeändert is True, so without this flag the delete
            ' would be silently skipped.
            colBank.bGeändert = True
            BankLöschen = BankSchreiben(lAdressNr, colBank, True)
        Catch ex As Exception
            MsgBox(ex.Message.ToString & vbCrLf & ex.StackTrace.ToString, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation + MsgBoxStyle.SystemModal, "Funktion: BankLöschen")
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the lock was taken and the file rewritten; returns False when the
    ''' preconditions fail or the user cancels the lock wait.
    ''' </summary>
    Private Function BankSchreiben(lAdressNr As Long, colBanken As colBankverbindung, Optional bDelete As Boolean = False) As Boolean
        ' Both branches produce the same file layout, so a file written by one can be read by the
        ' other.
        If G.IsNewDataAccessHandler Then
            Return BankSchreibenADONET(lAdressNr, colBanken, bDelete)
        Else
            Dim rst As ADODB.Recordset
            Dim BankCls As clsBankverbindung
            Dim sPath As String
            Dim lErrZahl As Integer
            Dim SperrDatei As SperrenClass
            Dim iSperrzähler As Integer
            Dim iFoxaktAnzahl As Integer, iFoxAktZähler As Integer
            Dim sFeld As String
            Dim sKopie As String = String.Empty
            Dim sKopieAlt As String = String.Empty
            Dim sStatus As String
            Dim sRS As String
            Dim sDatei, sZeile As String
            Dim sBank As String
            Dim iCounter As Integer
            Dim iCounter2 As Integer
            Dim iVeränderung As Integer
            Const iMaxFehlerzahl As Integer = 0
            BankSchreiben = False
            ' Writes only when bank connections are enabled, the address is not temporary, the
            ' collection is flagged as changed, and either the data conversion level is reached or
            ' the firm-data path contains the given marker text.
            If gbBankverbindung = True _
            And Not gbTemporäreAdr _
                And (RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.ADR_STM_CHANGE20100327JUE) _
                    Or InStr(RARuntime.Instance.RADat(Datenpfad.Kanzleidaten), "Jurasoft") > 0) _
                And colBanken.bGeändert Then
                'wenn Stand Juro
                sBank = Right("0" & lAdressNr, 2)
                ' sBank holds the last two digits of the address number, zero-padded: 12345
                ' becomes "012345" and then "45", and 7 becomes "07". All addresses with the same
                ' last two digits therefore share one file and one lock.
                SperrDatei = New SperrenClass
                SperrDatei.bMitEigenemUnterverzeichnis = True
                ' Numbers from 89001 to 99999 (both bounds excluded) are global addresses, whose
                ' lock and file are under RAPLATZ.sDatPath instead of the pool path.
                If lAdressNr > 89000 And lAdressNr < 100000 Then
                    ' Globaladresse
                    SperrDatei.sAlternativerPath = RAPLATZ.sDatPath
                End If
                SperrDatei.sAlternativerText = TextSperrMeldungBank(lAdressNr)
                ' The lock name follows the file bucket. For example, 12345 gives "Bank45", and
                ' the global address 90045 gives "GOBank45", so global and local files are locked
                ' separately.
                sStatus = "Bank" & sBank
                If lAdressNr > 89000 And lAdressNr < 100000 Then
                    sStatus = "GO" & sStatus
                End If
                iSperrzähler = 0
                ' The loop retries the lock until it is obtained or the user cancels, and it
                ' leaves through Exit Do in both cases.
                Do
                    If SperrDatei.Sperren(sStatus) Then
                        rst = New ADODB.Recordset
                        BankBeschreibung(rst)
                        rst.Open()
                        ' A non-empty msNeuerDatenPath takes precedence over both the global and
                        ' the pool path.
                        If msNeuerDatenPath.Length > 0 Then
                            sDatei = RARuntime.Instance.RAAddBackSlash(msNeuerDatenPath)
                        Else
                            If lAdressNr > 89000 And lAdressNr < 100000 Then
                                sKopie = RAPLATZ.sDatPath
                            Else
                                sKopie = RAPLATZ.sPoolPath
                            End If
                            sDatei = RARuntime.Instance.RAAddBackSlash(sKopie)
                        End If
                        If gbTemporäreAdr Then
                            sDatei = sDatei & "Z"
                            If Not System.IO.Directory.Exists(sKopie & "\zadr" & "\bank") Then
                                System.IO.Directory.CreateDirectory(sKopie & "\zadr" & "\bank")
                            End If
                        End If
                        If lAdressNr > 89000 And lAdressNr < 100000 Then
                            sDatei = sDatei & "GO"
                        End If

                        ' For example, with pool path P and address 12345 the file is
                        ' P\ADR\Bank\45.txt; for 90045 it is the data path plus
                        ' "GOADR\Bank\45.txt".
                        sDatei = sDatei & "ADR\Bank\" & sBank & ".txt"

                        ' Loads every record of the bucket file, including other addresses'
                        ' records. They must be present because the file is later rewritten
                        ' entirely from this recordset.
                        BankDateiLesen(sDatei, rst, -1)
                        Try
                            With rst
                                ' The filter limits the delete loop to this address's records.
                                ' MoveNext after each Delete advances through the filtered set
                                ' until EOF.
                                .Filter = "lAdrNr=" & lAdressNr
                                Do While Not .EOF
                                    .Delete(ADODB.AffectEnum.adAffectCurrent)
                                    .MoveNext()
                                Loop
                                ' The filter must be cleared before serialising; otherwise only
                                ' this address's rows would be written, and all other addresses in
                                ' the bucket would be lost.
                                .Filter = ADODB.FilterGroupEnum.adFilterNone
                            End With
                        Catch ex As Exception
                            MsgBox(ex.Message & vbCrLf & "Adressnummer: " & lAdressNr,
                                   MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Löschen Bankverbindung aus Recordset")
                        End Try
                        ' When deleting, the address's old records are removed and no new ones are
                        ' added, so it disappears from the file.
                        If bDelete = False Then
                            For Each BankCls In colBanken
                                Try
                                    rst.AddNew()
                                    With rst.Fields
                                        .Item("lAdrNr").Value = lAdressNr
                                        .Item("bStandardBank").Value = BankCls.bStandardwert
                                        .Item("sBankleitzahl").Value = BankCls.sBankleitzahl
                                        .Item("sBankname").Value = BankCls.sBankname
                                        .Item("sKontonummer").Value = BankCls.sKontonummer
                                        .Item("sBankOrt").Value = BankCls.sBankOrt
                                        .Item("sKontoinhaber").Value = BankCls.sKontoinhaber
                                        .Item("sIBAN").Value = BankCls.sIBAN
                                        .Item("sBIC").Value = BankCls.sBIC
                                        .Item("sBemerkung").Value = BankCls.sBemerkung
                                        .Item("sMandatsDatum").Value = BankCls.sMandatsDatum
                                        .Item("sMandatsRefNr").Value = BankCls.sMandatsRefNr
                                        .Item("bFirmenlastschrift").Value = BankCls.bFirmenlastschrift
                                    End With
                                    rst.Update()
                                Catch ex As Exception
                                    MsgBox(ex.Message & vbCrLf &
                                           "Adressnummer: " & lAdressNr,
                                           MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Übernahme Bankverbindung in Recordset")
                                End Try

                            Next
                        End If
                        ' The file starts with three header lines separated by "|": the field
                        ' names, the numeric ADODB type codes, and the defined sizes, in field
                        ' order.
                        sZeile = String.Empty
                        iFoxaktAnzahl = rst.Fields.Count - 1
                        For iFoxAktZähler = 0 To iFoxaktAnzahl
                            sZeile = sZeile & rst.Fields(iFoxAktZähler).Name & "|"
                        Next iFoxAktZähler
                        ' Each loop leaves a trailing "|", so the line is passed to
                        ' RARechtsEinsKuerzer before the line break is appended.
                        RARuntime.Instance.RARechtsEinsKuerzer(sZeile)
                        sZeile = sZeile & vbCrLf
                        For iFoxAktZähler = 0 To iFoxaktAnzahl
                            sZeile = sZeile & CType(rst.Fields(iFoxAktZähler).Type, Integer) & "|"
                        Next iFoxAktZähler
                        RARuntime.Instance.RARechtsEinsKuerzer(sZeile)
                        sZeile = sZeile & vbCrLf
                        For iFoxAktZähler = 0 To iFoxaktAnzahl
                            sZeile = sZeile & CType(rst.Fields(iFoxAktZähler).DefinedSize, Integer) & "|"
                        Next iFoxAktZähler
                        RARuntime.Instance.RARechtsEinsKuerzer(sZeile)
                        sZeile = sZeile & vbCrLf
                        ' On an empty recordset EOF and BOF are both True, so MoveFirst is called
                        ' only when at least one record exists.
                        If rst.EOF = False Or rst.BOF = False Then
                            rst.MoveFirst()
                        End If
                        ' Writes one line per record, with the fields in the same order as the
                        ' header lines.
                        While rst.EOF = False
                            For iFoxAktZähler = 0 To iFoxaktAnzahl
                                Select Case rst.Fields(iFoxAktZähler).Type
                                    Case ADODB.DataTypeEnum.adInteger
                                        sFeld = CType(rst.Fields(iFoxAktZähler).Value, String)
                                    ' Booleans are written as "-1" for True and "0" for False.
                                    Case ADODB.DataTypeEnum.adBoolean
                                        If CType(rst.Fields(iFoxAktZähler).Value, Boolean) Then
                                            sFeld = CType(-1, String)
                                        Else
                                            sFeld = "0"
                                        End If
                                    Case Else
                                        sFeld = rst.Fields(iFoxAktZähler).Value.ToString.Trim
                                        ' Carriage returns, line feeds and "|" inside text are
                                        ' replaced by "_13", "_10" and "_124". This keeps each
                                        ' record on one line and prevents text from creating extra
                                        ' fields.
                                        sFeld = Replace(sFeld, vbCr, "_13")
                                        sFeld = Replace(sFeld, vbLf, "_10")
                                        sFeld = Replace(sFeld, "|", "_124")
                                End Select
                                sZeile = sZeile & sFeld & "|"
                            Next iFoxAktZähler
                            RARuntime.Instance.RARechtsEinsKuerzer(sZeile)
                            sZeile = sZeile & vbCrLf
                            rst.MoveNext()
                        End While
                        rst.Close()
                        rst = Nothing
                        ' The new content goes first to a ".tmp" file built from the target path
                        ' via RAStripExtension. The real file is replaced only after this write
                        ' succeeds.
                        sRS = RARuntime.Instance.RAStripExtension(sDatei) & ".tmp"
                        iCounter2 = 0
                        ' Tries up to 10 times with a RABSleep(100) pause between attempts. After
                        ' the tenth failure the user chooses: Retry resets the counter for another
                        ' 10 attempts, and Cancel leaves it at 10 so the loop ends.
                        Do While iCounter2 < 10
                            Try
                                FileIO.FileSystem.WriteAllText(sRS, sZeile, False, System.Text.Encoding.Default)
                                iCounter2 = 10
                            Catch ex As Exception
                                iCounter2 = iCounter2 + 1
                                If iCounter2 < 10 Then
                                    RARuntime.Instance.RABSleep(100)
                                Else
                                    If MsgBox(ex.Message.ToString & vbCrLf & ex.StackTrace.ToString, MsgBoxStyle.RetryCancel + MsgBoxStyle.SystemModal, "Bankdaten schreiben") = MsgBoxResult.Retry Then iCounter2 = 0
                                End If
                            End Try
                        Loop
                        iCounter2 = 0
                        ' Deletes the existing target, repeating until it no longer exists, and
                        ' then renames the temporary file to the target name. Success is
                        ' recognised by the target existing afterwards.
                        Do While iCounter2 < 10
                            Try
                                If RARuntime.Instance.RAFileExist(sDatei) Then
                                    iCounter2 = 0
                                    Do
                                        Kill(sDatei)
                                    Loop While RARuntime.Instance.RAFileExist(sDatei)
                                End If
                                Rename(sRS, sDatei)
                                If RARuntime.Instance.RAFileExist(sDatei) Then iCounter2 = 10
                            Catch ex As Exception
                                iCounter2 = iCounter2 + 1
                                If iCounter2 < 10 Then
                                    RARuntime.Instance.RABSleep(100)
                                Else
                                    ' Same Retry/Cancel handling as for writing the temporary
                                    ' file.
                                    If MsgBox(ex.Message.ToString & vbCrLf & ex.StackTrace.ToString, MsgBoxStyle.RetryCancel + MsgBoxStyle.SystemModal, "Bankdaten schreiben") = MsgBoxResult.Retry Then iCounter2 = 0
                                End If
                            End Try
                        Loop

                        ' The lock is released only after the file has been replaced, so no other
                        ' writer can read the bucket between the load and the rename.
                        SperrDatei.Entsperren(sStatus)
                        BankSchreiben = True
                        Exit Do
                    Else
                        ' When the lock is held elsewhere, it is retried 29 more times with short
                        ' pauses before the user is asked.
                        iSperrzähler = iSperrzähler + 1
                        If iSperrzähler < 30 Then
                            RARuntime.Instance.RABSleep(100)
                        ElseIf MsgBox(SperrDatei.SperrInfoLesen(sStatus), vbRetryCancel + MsgBoxStyle.SystemModal, "Bankdaten schreiben") = MsgBoxResult.Retry Then
                            iSperrzähler = 0
                        Else
                            ' On Cancel nothing is written, and the function returns False.
                            Exit Do
                        End If
                    End If
                Loop
            End If
        End If
    End Function
    ''' <summary>
    ''' Same algorithm and file format as the ADODB branch of BankSchreiben, with the file loaded
    ''' into a DataTable whose columns are defined by BankBeschreibung.
    ''' </summary>
    Private Function BankSchreibenADONET(lAdressNr As Long, colBanken As colBankverbindung, Optional bDelete As Boolean = False) As Boolean
        Dim BankCls As clsBankverbindung
        Dim dt As DataTable
        Dim sPath As String
        Dim lErrZahl As Integer
        Dim SperrDatei As SperrenClass
        Dim iSperrzähler As Integer
        Dim iFoxaktAnzahl As Integer, iFoxAktZähler As Integer
        Dim sFeld As String
        Dim sKopie As String = String.Empty
        Dim sKopieAlt As String = String.Empty
        Dim sStatus As String
        Dim sRS As String
        Dim sDatei, sZeile As String
        Dim sBank As String
        Dim iCounter As Integer
        Dim iCounter2 As Integer
        Dim iVeränderung As Integer
        Dim dbRow As DataRow
        Const iMaxFehlerzahl As Integer = 0
        BankSchreibenADONET = False
        ' Same preconditions as the ADODB branch; when any of them fails the function returns
        ' False without locking or writing.
        If gbBankverbindung = True _
            And Not gbTemporäreAdr _
                And (RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.ADR_STM_CHANGE20100327JUE) _
                    Or InStr(RARuntime.Instance.RADat(Datenpfad.Kanzleidaten), "Jurasoft") > 0) _
                And colBanken.bGeändert Then
            'wenn Stand Juro
            sBank = Right("0" & lAdressNr, 2)
            SperrDatei = New SperrenClass
            SperrDatei.bMitEigenemUnterverzeichnis = True
            If lAdressNr > 89000 And lAdressNr < 100000 Then
                ' Globaladresse
                SperrDatei.sAlternativerPath = RAPLATZ.sDatPath
            End If
            SperrDatei.sAlternativerText = TextSperrMeldungBank(lAdressNr)
            sStatus = "Bank" & sBank
            If lAdressNr > 89000 And lAdressNr < 100000 Then
                sStatus = "GO" & sStatus
            End If
            iSperrzähler = 0
            Do
                ' Lock name, global range (89001–99999) and path building match the ADODB branch
                ' exactly, so both variants work on the same file under the same lock.
                If SperrDatei.Sperren(sStatus) Then
                    dt = New DataTable
                    BankBeschreibung(dt)
                    If msNeuerDatenPath.Length > 0 Then
                        sDatei = RARuntime.Instance.RAAddBackSlash(msNeuerDatenPath)
                    Else
                        If lAdressNr > 89000 And lAdressNr < 100000 Then
                            sKopie = RAPLATZ.sDatPath
                        Else
                            sKopie = RAPLATZ.sPoolPath
                        End If
                        sDatei = RARuntime.Instance.RAAddBackSlash(sKopie)
                    End If
                    If gbTemporäreAdr Then
                        sDatei = sDatei & "Z"
                        If Not System.IO.Directory.Exists(sKopie & "\zadr" & "\bank") Then
                            System.IO.Directory.CreateDirectory(sKopie & "\zadr" & "\bank")
                        End If
                    End If
                    If lAdressNr > 89000 And lAdressNr < 100000 Then
                        sDatei = sDatei & "GO"
                    End If

                    sDatei = sDatei & "ADR\Bank\" & sBank & ".txt"

                    ' Loads all rows of the bucket file so that other addresses' entries are
                    ' written back unchanged.
                    BankDateiLesen(sDatei, dt, -1)
                    Try
                        ' Select returns only this address's rows.
                        Dim aRows() As DataRow = dt.Select("lAdrNr=" & lAdressNr)
                        For iCounter = 0 To aRows.Length - 1
                            aRows(iCounter).Delete()
                        Next
                        ' AcceptChanges removes the deleted rows from dt.Rows. Without it they
                        ' would stay in the collection in Deleted state, and reading their values
                        ' in the serialisation loop would throw.
                        dt.AcceptChanges()
                    Catch ex As Exception
                        MsgBox(ex.Message & vbCrLf & "Adressnummer: " & lAdressNr,
                               MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Löschen Bankverbindung aus Recordset")
                    End Try
                    If bDelete = False Then
                        For Each BankCls In colBanken
                            Try
                                ' Each entry becomes a new row. AcceptChanges after each Add
                                ' leaves every row Unchanged.
                                dbRow = dt.NewRow

                                dbRow.Item("lAdrNr") = lAdressNr
                                dbRow.Item("bStandardBank") = BankCls.bStandardwert
                                dbRow.Item("sBankleitzahl") = BankCls.sBankleitzahl
                                dbRow.Item("sBankname") = BankCls.sBankname
                                dbRow.Item("sKontonummer") = BankCls.sKontonummer
                                dbRow.Item("sBankOrt") = BankCls.sBankOrt
                                dbRow.Item("sKontoinhaber") = BankCls.sKontoinhaber
                                dbRow.Item("sIBAN") = BankCls.sIBAN
                                dbRow.Item("sBIC") = BankCls.sBIC
                                dbRow.Item("sBemerkung") = BankCls.sBemerkung
                                dbRow.Item("sMandatsDatum") = BankCls.sMandatsDatum
                                dbRow.Item("sMandatsRefNr") = BankCls.sMandatsRefNr
                                dbRow.Item("bFirmenlastschrift") = BankCls.bFirmenlastschrift

                                dt.Rows.Add(dbRow)
                                dt.AcceptChanges()
                            Catch ex As Exception
                                MsgBox(ex.Message & vbCrLf &
                                       "Adressnummer: " & lAdressNr,
                                       MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Übernahme Bankverbindung in Recordset")
                            End Try

                        Next
                    End If
                    sZeile = String.Empty
                    ' Columns stand in for the recordset's fields; the header uses the column
                    ' names.
                    iFoxaktAnzahl = dt.Columns.Count - 1
                    For iFoxAktZähler = 0 To iFoxaktAnzahl
                        sZeile = sZeile & dt.Columns(iFoxAktZähler).ColumnName & "|"
                    Next iFoxAktZähler
                    RARuntime.Instance.RARechtsEinsKuerzer(sZeile)
                    sZeile = sZeile & vbCrLf
                    For iFoxAktZähler = 0 To iFoxaktAnzahl
                        ' ParseDataType converts the column's .NET type into the numeric type code
                        ' written in the second header line.
                        sZeile &= ParseDataType(dt.Columns(iFoxAktZähler)).ToString & "|"
                    Next iFoxAktZähler
                    RARuntime.Instance.RARechtsEinsKuerzer(sZeile)
                    sZeile = sZeile & vbCrLf
                    For iFoxAktZähler = 0 To iFoxaktAnzahl
                        ' The third header line takes each size from the column's "Size" extended
                        ' property.
                        sZeile = sZeile & dt.Columns(iFoxAktZähler).ExtendedProperties("Size") & "|"
                    Next iFoxAktZähler
                    RARuntime.Instance.RARechtsEinsKuerzer(sZeile)
                    sZeile = sZeile & vbCrLf

                    ' Unlike the recordset, the row collection needs no positioning; an empty
                    ' table yields only the three header lines.
                    For Each dr As DataRow In dt.Rows
                        For iFoxAktZähler = 0 To iFoxaktAnzahl
                            Dim iColType As System.Type
                            iColType = dt.Columns(iFoxAktZähler).DataType

                            Select Case iColType
                                Case GetType(Integer)
                                    sFeld = CType(dr(iFoxAktZähler).ToString, String)
                                Case GetType(Boolean)
                                    ' A DBNull boolean is written as "0", just like False; True is
                                    ' written as "-1".
                                    If Not IsDBNull(dr(iFoxAktZähler)) AndAlso dr(iFoxAktZähler) Then
                                        sFeld = CType(-1, String)
                                    Else
                                        sFeld = "0"
                                    End If
                                Case Else
                                    ' DBNull values become empty text. Escaping matches the ADODB
                                    ' branch so that both branches write the same format.
                                    sFeld = dr(iFoxAktZähler).ToString.Trim
                                    sFeld = Replace(sFeld, vbCr, "_13")
                                    sFeld = Replace(sFeld, vbLf, "_10")
                                    sFeld = Replace(sFeld, "|", "_124")
                            End Select
                            sZeile = sZeile & sFeld & "|"
                        Next iFoxAktZähler
                        RARuntime.Instance.RARechtsEinsKuerzer(sZeile)
                        sZeile = sZeile & vbCrLf
                    Next

                    ' Same temporary-file write and replace sequence as the ADODB branch, with the
                    ' same retry limits and Retry/Cancel dialogs.
                    sRS = RARuntime.Instance.RAStripExtension(sDatei) & ".tmp"
                    iCounter2 = 0
                    Do While iCounter2 < 10
                        Try
                            FileIO.FileSystem.WriteAllText(sRS, sZeile, False, System.Text.Encoding.Default)
                            iCounter2 = 10
                        Catch ex As Exception
                            iCounter2 = iCounter2 + 1
                            If iCounter2 < 10 Then
                                RARuntime.Instance.RABSleep(100)
                            Else
                                If MsgBox(ex.Message.ToString & vbCrLf & ex.StackTrace.ToString, MsgBoxStyle.RetryCancel + MsgBoxStyle.SystemModal, "Bankdaten schreiben") = MsgBoxResult.Retry Then iCounter2 = 0
                            End If
                        End Try
                    Loop
                    iCounter2 = 0
                    Do While iCounter2 < 10
                        Try
                            If RARuntime.Instance.RAFileExist(sDatei) Then
                                iCounter2 = 0
                                Do
                                    Kill(sDatei)
                                Loop While RARuntime.Instance.RAFileExist(sDatei)
                            End If
                            Rename(sRS, sDatei)
                            If RARuntime.Instance.RAFileExist(sDatei) Then iCounter2 = 10
                        Catch ex As Exception
                            iCounter2 = iCounter2 + 1
                            If iCounter2 < 10 Then
                                RARuntime.Instance.RABSleep(100)
                            Else
                                If MsgBox(ex.Message.ToString & vbCrLf & ex.StackTrace.ToString, MsgBoxStyle.RetryCancel + MsgBoxStyle.SystemModal, "Bankdaten schreiben") = MsgBoxResult.Retry Then iCounter2 = 0
                            End If
                        End Try
                    Loop

                    ' Releases the lock only after the replacement, then reports success.
                    SperrDatei.Entsperren(sStatus)
                    BankSchreibenADONET = True
                    Exit Do
                Else
                    iSperrzähler = iSperrzähler + 1
                    If iSperrzähler < 30 Then
                        RARuntime.Instance.RABSleep(100)
                    ElseIf MsgBox(SperrDatei.SperrInfoLesen(sStatus), vbRetryCancel + MsgBoxStyle.SystemModal, "Bankdaten schreiben") = MsgBoxResult.Retry Then
                        iSperrzähler = 0
                    Else
                        ' The user cancelled waiting for the lock: the file stays unchanged, and
                        ' the result stays False.
                        Exit Do
                    End If
                End If
            Loop
        End If
    End Function

End Class

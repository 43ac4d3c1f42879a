' Reads the bank connections of an address and supplies small text and file helpers. BankLesen
' takes the connections either from SQL Server through MSSQLAdressen or from bucket files
' ADR\Bank\<last two digits>.txt. For a file it takes a SperrenClass lock, lets BankDateiLesen
' append the rows to a recordset shaped by BankBeschreibung, filters that to the address and
' copies each row into a clsBankverbindung. In bulk mode (gbAlleBankenLesen) the rows collect in
' the shared gRstBanken, and gbBankDateiGelesen records the buckets already loaded so each file is
' parsed once. TryRepeatedly drives LiefereAdrDateiWithRetry; the other helpers stand alone.
Imports System.Math
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Partial Module modmain_adressen

#Region "DEKLARATIONEN VON VARIABLEN"

    ' Variable: Hinweistext, wenn sich eine Person ueber den Sperrmechanismus Eintrett.

    Public Function TextSperrMeldungBank(AdressNr As Integer) As String
        ' BankLesen gives this text to the lock as sAlternativerText. It names the current user by
        ' number and name and the time of the call.
        TextSperrMeldungBank = "Die Bankverbindungen zur Adresse " & AdressNr.ToString & " werden zur Zeit vom Benutzer " & RARuntime.Instance.RABenutzer.lNummer.ToString & " (" & RARuntime.Instance.RABenutzer.sName & ") seit dem " & Date.Now.ToString("dd.MM.yyyy HH:mm:ss") & " Uhr bearbeitet."
    End Function

#End Region

#Region "FUNKTIONEN BANKDATEN"

    ''' <summary>
    ''' Fills colBanken with the bank connections of one address. Existing entries are kept and the
    ''' new ones appended. On the file path True is returned once the rows are copied.
    ''' </summary>
    Public Function BankLesen(lAdressNr As Integer, ByRef colBanken As colBankverbindung, sCurrentPath As String, bLesenSQLAdressenAbschalten As Boolean) As Boolean
        Dim lTimeOut As Integer
        Dim adoRs As ADODB.Recordset
        Dim clsBank As clsBankverbindung
        Dim LG_Sperre As SperrenClass = New SperrenClass()
        Dim bDateiLesen As Boolean
        Dim bGesperrt As Boolean
        Dim lFileIndex As Integer
        Dim sFileName As String = String.Empty
        Dim sNr As String = String.Empty
        Dim sSperrName As String = String.Empty
        Dim sMsg As String = String.Empty

        On Error GoTo Err_BankLesen
        Err.Clear()
        BankLesen = False
        ' Bank data is read only when gbBankverbindung is on and either the ADR_GM_Passworte stage
        ' is reached or RADat(23) contains a fixed marker text.
        If gbBankverbindung And (RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.ADR_GM_Passworte) Or InStr(RARuntime.Instance.RADat(23), "Jurasoft") > 0) Then
            ' A Nothing collection is created; an existing one is appended to.
            If colBanken Is Nothing Then colBanken = New colBankverbindung()

            ' SQL path for non-temporary addresses from the ADR_SQL stage on, unless SQL reading
            ' is switched off. Errors are collected through On Error Resume Next and shown as
            ' information.
            If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.ADR_SQL) And Not bLesenSQLAdressenAbschalten And Not gbTemporäreAdr Then
                On Error Resume Next
                Err.Clear()
                If mMSSQLAdressen Is Nothing Then mMSSQLAdressen = New MSSQLAdressen()
                If Err.Number = 0 Then
                    mMSSQLAdressen.leseBankverbindungenMSSQL(colBanken, CStr(lAdressNr))
                    If Err.Number <> 0 Then
                        sMsg = "Fehler: " & Err.Number & vbCr & Err.Description & vbCr & "Zeile: " & Erl() & vbCr & "Adressnr.: " & lAdressNr
                        MsgBox(sMsg, MsgBoxStyle.Information Or MsgBoxStyle.SystemModal, "Bankverbindungen vom SQL-Server lesen")
                    End If
                End If
            Else
                ' Addresses share bucket files by their last two digits: 7 gives "07" and 1234
                ' gives "34".
                sNr = Right("0" & CStr(lAdressNr), 2)
                bDateiLesen = True
                If gbAlleBankenLesen Then
                    ' Bulk-mode bucket index: the last two digits, plus 100 for numbers
                    ' 89001–99999, which have their own GO files. Example: 4711 gives 11 and 89123
                    ' gives 123, which is why gbBankDateiGelesen has 200 slots.
                    lFileIndex = lAdressNr Mod 100
                    If lAdressNr > 89000 And lAdressNr < 100000 Then lFileIndex += 100
                    ' A bucket already loaded into gRstBanken is not read again and needs no lock.
                    If gbBankDateiGelesen(lFileIndex) Then bDateiLesen = False
                Else
                    lFileIndex = -1
                End If

                If bDateiLesen Then
                    ' Numbers 89001–99999 always use the Dat path, sDatPath for temporary
                    ' addresses and WorkingDatPath otherwise, and ignore sCurrentPath. Other
                    ' numbers use sCurrentPath or fall back to sPoolPath or WorkingPoolPath.
                    If lAdressNr > 89000 And lAdressNr < 100000 Then
                        If gbTemporäreAdr Then
                            sCurrentPath = RAPLATZ.sDatPath
                        Else
                            sCurrentPath = RAPLATZ.WorkingDatPath
                        End If
                    ElseIf sCurrentPath.Length = 0 Then
                        If gbTemporäreAdr Then
                            sCurrentPath = RAPLATZ.sPoolPath
                        Else
                            sCurrentPath = RAPLATZ.WorkingPoolPath
                        End If
                    End If
                    LG_Sperre = New SperrenClass()
                    LG_Sperre.sAlternativerPath = sCurrentPath
                    LG_Sperre.sAlternativerText = TextSperrMeldungBank(lAdressNr)
                    LG_Sperre.bMitEigenemUnterverzeichnis = True
                    sSperrName = "Bank" & sNr
                    ' The GO range also has its own lock names, e.g. GOBank23 instead of Bank23.
                    If lAdressNr > 89000 And lAdressNr < 100000 Then sSperrName = "GO" & sSperrName
                    lTimeOut = 0
                End If

                ' Without a file to read, the loop passes at once; otherwise it keeps trying the
                ' lock.
                Do
                    If bDateiLesen Then
                        bGesperrt = LG_Sperre.Sperren(sSperrName)
                    Else
                        bGesperrt = False
                    End If
                    If bGesperrt Or Not bDateiLesen Then
                        If gbAlleBankenLesen Then
                            ' Bulk mode reuses the shared gRstBanken. Its filter is cleared so
                            ' BankDateiLesen appends to the whole set, and it stays open
                            ' afterwards.
                            adoRs = gRstBanken
                            adoRs.Filter = ADODB.FilterGroupEnum.adFilterNone
                        Else
                            ' Single mode builds a private in-memory recordset with the bank
                            ' fields and closes it again below.
                            adoRs = New ADODB.Recordset()
                            BankBeschreibung(adoRs)
                            adoRs.Open()
                        End If
                        If bDateiLesen Then
                            sFileName = RARuntime.Instance.RAAddBackSlash(sCurrentPath)
                            ' The file name is <path>[Z][GO]ADR\Bank\<nn>.txt, with Z for
                            ' temporary addresses and GO for the 89001–99999 range. Example: a
                            ' temporary address 89507 reads <path>ZGOADR\Bank\07.txt.
                            If gbTemporäreAdr Then sFileName &= "Z"
                            If lAdressNr > 89000 And lAdressNr < 100000 Then sFileName &= "GO"
                            sFileName = sFileName & "ADR\Bank\" & sNr & ".txt"
                            BankDateiLesen(sFileName, adoRs, lFileIndex)
                        End If
                        ' State And 1 tests adStateOpen. A recordset that is not open yields no
                        ' entries but still ends with True.
                        If (adoRs.State And 1) = 1 Then
                            ' The bucket holds all addresses with the same last two digits, so the
                            ' filter keeps only this address.
                            adoRs.Filter = "lAdrNr=" & CStr(lAdressNr)
                            If Not adoRs.EOF Then
                                With colBanken
                                    Do While Not adoRs.EOF
                                        clsBank = New clsBankverbindung()
                                        With clsBank
                                            ' Columns are read by name here, so these names must
                                            ' stay in line with BankBeschreibung.
                                            .bStandardwert = CBool(adoRs.Fields("bStandardBank").Value)
                                            .sBankleitzahl = CStr(adoRs.Fields("sBankleitzahl").Value)
                                            .sBankname = CStr(adoRs.Fields("sBankname").Value)
                                            .sKontonummer = CStr(adoRs.Fields("sKontonummer").Value)
                                            .sBankOrt = CStr(adoRs.Fields("sBankOrt").Value)
                                            .sKontoinhaber = CStr(adoRs.Fields("sKontoinhaber").Value)
                                            .sIBAN = CStr(adoRs.Fields("sIBAN").Value)
                                            ' German IBANs are stored without blanks; other IBANs
                                            ' keep their spacing.
                                            If .sIBAN.RASubString(0, 2) = "DE" Then .sIBAN = .sIBAN.Replace(" ", "")
                                            .sBIC = CStr(adoRs.Fields("sBIC").Value)
                                            .sBemerkung = CStr(adoRs.Fields("sBemerkung").Value)
                                            ' ToString turns a Null mandate date or reference into
                                            ' an empty string where CStr would fail.
                                            .sMandatsDatum = adoRs.Fields("sMandatsDatum").Value.ToString()
                                            .sMandatsRefNr = adoRs.Fields("sMandatsRefNr").Value.ToString()
                                            .bFirmenlastschrift = CBool(adoRs.Fields("bFirmenlastschrift").Value)
                                            ' Loaded entries and the collection are flagged
                                            ' unchanged, so only later edits count as
                                            ' modifications.
                                            .bGeändert = False
                                        End With
                                        .AddCls(clsBank)
                                        adoRs.MoveNext()
                                    Loop
                                    .bGeändert = False
                                End With
                            End If
                            ' Only the private recordset is closed; gRstBanken stays open for
                            ' further buckets.
                            If Not gbAlleBankenLesen Then adoRs.Close()
                        End If
                        adoRs = Nothing
                        If bGesperrt Then LG_Sperre.Entsperren(sSperrName)
                        BankLesen = True
                        Exit Do
                    End If
                    lTimeOut += 1
                    ' Up to BANK_MAXTIMEOUTCOUNTER (30) attempts: 29 pauses of 100 ms, about 2.9
                    ' s, before the lock holder is shown with Retry/Cancel. Cancel leaves with
                    ' False.
                    If lTimeOut < BANK_MAXTIMEOUTCOUNTER Then
                        RARuntime.Instance.RABSleep(100)
                    ElseIf MsgBox(LG_Sperre.SperrInfoLesen(sSperrName), MsgBoxStyle.RetryCancel Or MsgBoxStyle.SystemModal, "Bankdaten lesen") = MsgBoxResult.Retry Then
                        lTimeOut = 0
                    Else
                        Exit Do
                    End If
                Loop
            End If
        End If
9900:   Exit Function

' Errors on the file path show the number, description and Erl(), close an open recordset, and
' leave BankLesen at False.
Err_BankLesen:
        sMsg = "Fehler: " & Err.Number & vbCr & Err.Description & vbCr & "Zeile: " & Erl()
        MsgBox(sMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, "Funktion: Bankdaten lesen")
        If adoRs IsNot Nothing Then
            If (adoRs.State And 1) = 1 Then adoRs.Close()
            adoRs = Nothing
        End If
    End Function

    ''' <summary>
    ''' Field order here is the column order of the bank files, because BankDateiLesen assigns
    ''' values by position. The 13 fields must keep that order. Sizes cap the text lengths, and a
    ''' longer value makes BankDateiLesen report the offending line.
    ''' </summary>
    Public Function BankBeschreibung(ByRef adoRS As ADODB.Recordset) As Boolean
        With adoRS.Fields
            .Append("lAdrNr", ADODB.DataTypeEnum.adInteger)
            .Append("sBankname", ADODB.DataTypeEnum.adVarChar, 60)
            .Append("sBankleitzahl", ADODB.DataTypeEnum.adVarChar, 10)
            .Append("sBankort", ADODB.DataTypeEnum.adVarChar, 35)
            .Append("sKontonummer", ADODB.DataTypeEnum.adVarChar, 15)
            .Append("bStandardBank", ADODB.DataTypeEnum.adBoolean)
            .Append("sKontoInhaber", ADODB.DataTypeEnum.adVarChar, 40)
            .Append("sIBAN", ADODB.DataTypeEnum.adVarChar, 34)
            .Append("sBIC", ADODB.DataTypeEnum.adVarChar, 11)
            .Append("sBemerkung", ADODB.DataTypeEnum.adVarChar, 64)
            .Append("sMandatsRefNr", ADODB.DataTypeEnum.adVarChar, 50)
            .Append("sMandatsDatum", ADODB.DataTypeEnum.adVarChar, 10)
            .Append("bFirmenlastschrift", ADODB.DataTypeEnum.adBoolean)
        End With
    End Function

    ''' <summary>
    ''' Same 13 columns as the recordset version, for DataTable callers. Each column keeps its size
    ''' as text under ExtendedProperties("Size"), and dt is replaced by the new table.
    ''' </summary>
    Public Function BankBeschreibung(ByRef dt As DataTable) As Boolean
        Dim dtBank As New DataTable()
        Dim dc As New DataColumn("lAdrNr", GetType(Integer))
        dc.ExtendedProperties.Add("Size", "4")
        dtBank.Columns.Add(dc)
        dc = New DataColumn("sBankname", GetType(String))
        dc.ExtendedProperties.Add("Size", "60")
        dtBank.Columns.Add(dc)
        dc = New DataColumn("sBankleitzahl", GetType(String))
        dc.ExtendedProperties.Add("Size", "10")
        dtBank.Columns.Add(dc)
        dc = New DataColumn("sBankort", GetType(String))
        dc.ExtendedProperties.Add("Size", "35")
        dtBank.Columns.Add(dc)
        dc = New DataColumn("sKontonummer", GetType(String))
        dc.ExtendedProperties.Add("Size", "15")
        dtBank.Columns.Add(dc)
        dc = New DataColumn("bStandardBank", GetType(Boolean))
        dc.ExtendedProperties.Add("Size", "2")
        dtBank.Columns.Add(dc)
        dc = New DataColumn("sKontoInhaber", GetType(String))
        dc.ExtendedProperties.Add("Size", "40")
        dtBank.Columns.Add(dc)
        dc = New DataColumn("sIBAN", GetType(String))
        dc.ExtendedProperties.Add("Size", "34")
        dtBank.Columns.Add(dc)
        dc = New DataColumn("sBIC", GetType(String))
        dc.ExtendedProperties.Add("Size", "11")
        dtBank.Columns.Add(dc)
        dc = New DataColumn("sBemerkung", GetType(String))
        dc.ExtendedProperties.Add("Size", "64")
        dtBank.Columns.Add(dc)
        dc = New DataColumn("sMandatsRefNr", GetType(String))
        dc.ExtendedProperties.Add("Size", "50")
        dtBank.Columns.Add(dc)
        dc = New DataColumn("sMandatsDatum", GetType(String))
        dc.ExtendedProperties.Add("Size", "10")
        dtBank.Columns.Add(dc)
        dc = New DataColumn("bFirmenlastschrift", GetType(Boolean))
        dc.ExtendedProperties.Add("Size", "2")
        dtBank.Columns.Add(dc)
        dt = dtBank
    End Function

    ''' <summary>
    ''' Appends the rows of one bucket file to RS. The first three lines are header and skipped.
    ''' Every further line is split at | and each value converted by the type of the field at the
    ''' same position.
    ''' </summary>
    Public Sub BankDateiLesen(FileName As String, ByRef RS As ADODB.Recordset, Optional FileIndex As Integer = -1)
        Dim sFunktion As String = "BankDateiLesen (Recordset)"
        Dim sMsg As String
        Try
            If IO.File.Exists(FileName) Then
                Dim lErrCount As Integer = 0
                Dim sInhalt As String = String.Empty
                Dim sZeilen() As String
                Do
                    Try
                        ' Code page 1252 is fixed here, while the DataTable overload uses the
                        ' system default encoding.
                        sInhalt = IO.File.ReadAllText(FileName, System.Text.Encoding.GetEncoding(1252))
                        Exit Do
                    Catch ex As IO.IOException
                        lErrCount += 1
                        If lErrCount < 10 Then
                            RARuntime.Instance.RABSleep(100)
                        Else
                            sMsg = "Die Datei " & FileName.ToLower() & " wird gerade von einem anderen Benutzer bearbeitet."
                            If MsgBox(sMsg, MsgBoxStyle.RetryCancel Or MsgBoxStyle.SystemModal, sFunktion) = MsgBoxResult.Retry Then
                                lErrCount = 0
                            Else
                                Exit Do
                            End If
                        End If
                    Catch ex As Exception
                        Throw
                    End Try
                Loop

                ' RemoveEmptyEntries drops blank lines before counting, so the header is the first
                ' three non-empty lines and data starts at index 3. A file needs at least four
                ' such lines to yield rows.
                sZeilen = sInhalt.Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
                If sZeilen.GetUpperBound(0) > 2 Then
                    Dim lWert As Integer
                    ' CR and LF characters for undoing the _13 and _10 escapes; _124 turns back
                    ' into |. Example: "Zeile1_13_10Zeile2" becomes a two-line value.
                    Dim sLF As String = System.Text.Encoding.GetEncoding(850).GetString(New Byte() {10})
                    Dim sCR As String = System.Text.Encoding.GetEncoding(850).GetString(New Byte() {13})
                    Dim sFelder() As String
                    For lZeile As Integer = 3 To sZeilen.GetUpperBound(0)
                        sZeilen(lZeile) = sZeilen(lZeile).Trim()
                        If sZeilen(lZeile).Length > 0 Then
                            RS.AddNew()
                            sFelder = sZeilen(lZeile).Split("|".ToCharArray())
                            For lFeld As Integer = 0 To sFelder.GetUpperBound(0)
                                ' Fields beyond the recordset's field count are ignored.
                                If lFeld >= RS.Fields.Count Then Exit For
                                sFelder(lFeld) = sFelder(lFeld).Replace("_13", sCR).Replace("_10", sLF).Replace("_124", "|").Trim()
                                Try
                                    Select Case RS.Fields(lFeld).Type
                                        Case ADODB.DataTypeEnum.adInteger
                                            ' Non-numeric integer fields become 0.
                                            If Not Integer.TryParse(sFelder(lFeld), lWert) Then lWert = 0
                                            RS.Fields(lFeld).Value = lWert
                                        Case ADODB.DataTypeEnum.adBoolean
                                            If Not Integer.TryParse(sFelder(lFeld), lWert) Then lWert = 0
                                            ' Any non-zero number counts as True, so both 1 and -1
                                            ' give True.
                                            If lWert <> 0 Then
                                                RS.Fields(lFeld).Value = True
                                            Else
                                                RS.Fields(lFeld).Value = False
                                            End If
                                        Case Else
                                            RS.Fields(lFeld).Value = sFelder(lFeld)
                                    End Select
                                Catch ex As Exception
                                    ' A value the field rejects, for example one longer than
                                    ' DefinedSize, ends the whole file. The message names the line
                                    ' (1-based among the non-empty lines) and its content. The
                                    ' method then returns before UpdateBatch, and the bucket is
                                    ' not marked as read.
                                    sMsg = "Beim Lesen der Bankverbindungen wurde in der Datei" & Environment.NewLine & FileName.ToLower() & " ein Problem in Zeile " & (lZeile + 1).ToString() & " mit dem Inhalt" & Environment.NewLine & """" & sFelder(lFeld) & """ festgestellt."
                                    If sFelder(lFeld).Length > RS.Fields(lFeld).DefinedSize Then
                                        sMsg = sMsg & " Die zulässige Anzahl der Zeichen beträgt " & RS.Fields(lFeld).DefinedSize.ToString() & ", gespeichert sind " & sFelder(lFeld).Length.ToString() & " Zeichen."
                                    End If
                                    sMsg = sMsg & Environment.NewLine & sZeilen(lZeile) & Environment.NewLine & Environment.NewLine & "Zur Reparatur der Datei bitte mit dem SELVOLIO Support Kontakt aufnehmen und bitte keine Adressen ändern, deren Adressnummer mit " & IO.Path.GetFileNameWithoutExtension(FileName) & " endet."
                                    MsgBox(sMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, sFunktion)
                                    Return
                                End Try
                            Next
                        End If
                    Next
                    ' UpdateBatch commits all rows added in this call to the in-memory recordset.
                    RS.UpdateBatch(ADODB.AffectEnum.adAffectAll)
                End If
                ' The bucket is marked as loaded only in bulk mode with a real index, and only
                ' when the file exists.
                If gbAlleBankenLesen And FileIndex > -1 Then
                    gbBankDateiGelesen(FileIndex) = True
                End If
            End If
        Catch ex As Exception
            sMsg = "Datei: " & FileName.ToLower() & Environment.NewLine & Environment.NewLine & ex.Message & Environment.NewLine & ex.StackTrace
            MsgBox(sMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, sFunktion)
        End Try
    End Sub

    ''' <summary>
    ''' DataTable twin of the recordset reader, with the same header rule and escapes. It reads with
    ''' Encoding.Default and splits on CRLF without dropping empty lines, so the header is the first
    ''' three raw lines. Values are converted by column type.
    ''' </summary>
    Public Sub BankDateiLesen(sFileName As String, ByRef dataTable As DataTable, Optional lFileIndex As Integer = -1)
        Dim lFehler As Integer
        Dim lErrCount As Integer
        Dim lZeile As Integer
        Dim lFeld As Integer
        Dim sInhalt As String = String.Empty

        Try
            If RARuntime.Instance.RAFileExist(sFileName) <> 0 Then
                Dim sZeilen() As String
                Dim sFelder() As String
                Do
                    Try
                        sInhalt = FileIO.FileSystem.ReadAllText(sFileName, System.Text.Encoding.Default)
                        Exit Do
                    Catch ex As Exception
                        lErrCount += 1
                        ' Any exception is retried. Ten 100 ms pauses come first, and the eleventh
                        ' failure brings a Retry/Cancel prompt.
                        If lErrCount > 10 Then
                            If MsgBox("Die Datei " & sFileName & " wird gerade von einem anderen Benutzer bearbeitet.", MsgBoxStyle.RetryCancel Or MsgBoxStyle.SystemModal, "BankDateiLesen") = MsgBoxResult.Retry Then
                                lErrCount = 0
                            Else
                                Exit Do
                            End If
                        Else
                            RARuntime.Instance.RABSleep(100)
                        End If
                    End Try
                Loop

                If lFehler = 0 Then
                    lErrCount = 0
                    ' Blank lines stay in the array and are skipped by the Trim test below.
                    sZeilen = Split(sInhalt, vbCrLf)
                    If UBound(sZeilen) > 2 Then
                        For lZeile = 3 To UBound(sZeilen)
                            If Len(Trim(sZeilen(lZeile))) > 0 Then
                                Dim dr As DataRow = dataTable.NewRow()
                                sFelder = Split(sZeilen(lZeile), "|")
                                For lFeld = 0 To UBound(sFelder)
                                    sFelder(lFeld) = Replace(sFelder(lFeld), "_13", vbCr)
                                    sFelder(lFeld) = Replace(sFelder(lFeld), "_10", vbLf)
                                    sFelder(lFeld) = Replace(sFelder(lFeld), "_124", "|")
                                    Dim colType As Type = dataTable.Columns(lFeld).DataType
                                    If colType Is GetType(Integer) Then
                                        ' Val reads a leading number, so "12abc" is stored as 12
                                        ' and text without a number as 0.
                                        dr(lFeld) = Val(sFelder(lFeld))
                                    ElseIf colType Is GetType(Boolean) Then
                                        sFelder(lFeld) = Trim(sFelder(lFeld))
                                        ' Non-zero values give True after trimming, as in the
                                        ' recordset reader.
                                        If Val(sFelder(lFeld)) <> 0 Then
                                            dr(lFeld) = True
                                        Else
                                            dr(lFeld) = False
                                        End If
                                    Else
                                        dr(lFeld) = Trim(sFelder(lFeld))
                                    End If
                                Next
                                dataTable.Rows.Add(dr)
                            End If
                        Next
                        ' AcceptChanges leaves the new rows in the Unchanged state.
                        dataTable.AcceptChanges()
                    End If
                    If gbAlleBankenLesen And lFileIndex > -1 Then
                        gbBankDateiGelesen(lFileIndex) = True
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message.ToString & vbCrLf & ex.StackTrace.ToString, MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, "BankDateiLesen")
        End Try
    End Sub

    ''' <summary>
    ''' Runs action until it succeeds. After each failure shouldRetry receives the 1-based attempt
    ''' number and the exception. True sleeps retrySleepTimeMs and tries again; False rethrows the
    ''' exception unchanged. With the rule attemptNr &lt;= 5 used below, attempts 1–5 are retried
    ''' and the sixth failure is rethrown, giving six tries and five pauses.
    ''' </summary>
    Public Sub TryRepeatedly(action As Action, shouldRetry As Func(Of Integer, Exception, Boolean), Optional retrySleepTimeMs As Integer = 100)

        Dim retryCounter As Integer = 0

        Do

            Try
                retryCounter += 1
                action.Invoke()
                Exit Do
            Catch ex As Exception
                If shouldRetry.Invoke(retryCounter, ex) Then
                    System.Threading.Thread.Sleep(retrySleepTimeMs)
                Else
                    Throw
                End If
            End Try

        Loop

    End Sub

#End Region

#Region "HILFSFUNKTIONEN"

    ''' <summary>
    ''' Returns the whole file as text in the system default encoding, or an empty string when it is
    ''' missing or unreadable. Read errors are shown to the user.
    ''' </summary>
    Public Function LiefereAdrDatei(sPath As String) As String
        Try
            If IO.File.Exists(sPath) Then
                Return FileIO.FileSystem.ReadAllText(sPath, System.Text.Encoding.Default)
            End If
            Return String.Empty
        Catch ex As Exception
            MsgBox(ex.Message.ToString & vbCrLf & ex.StackTrace.ToString, MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, "liefereadrdatei")
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Quiet variant: the read is tried up to six times, 100 ms apart. If all fail, the failure is
    ''' only logged and an empty string is returned.
    ''' </summary>
    Friend Function LiefereAdrDateiWithRetry(sPath As String) As String
        Dim shouldRetry = Function(attemptNr As Integer, ex As Exception) attemptNr <= 5
        Dim sResult As String = String.Empty
        Try
            ' The lambda writes into the captured sResult, so the text of a successful try is
            ' visible after TryRepeatedly returns.
            TryRepeatedly(Sub() sResult = If(IO.File.Exists(sPath), FileIO.FileSystem.ReadAllText(sPath, System.Text.Encoding.Default), String.Empty), shouldRetry, 100)
        Catch ex As Exception
            LogDatei("LiefereAdrDatei", LogDateien.Stammdaten, AktionLog.Kopieren, StatusLog.Fehler, Nothing)
        End Try
        Return sResult
    End Function

    ''' <summary>
    ''' Returns the index key for a name: the upper-case first letter or digit, with ä, å and æ
    ''' folded to AA, ö and ø to OO, and ü to UU. Leading characters that are not accepted are
    ''' skipped, and NeuerText receives the text from the first accepted character on. Examples:
    ''' "'Müller" gives "M" and "Müller"; "Özdemir" gives "OO"; text without any accepted character
    ''' gives an empty key and an empty NeuerText.
    ''' </summary>
    Public Function DateinameFürNam(QuellText As String, ByRef NeuerText As String) As String
        Dim sText As String = String.Empty
        Dim lChar As Integer
        Dim lNextChar As Integer
        Dim sErstes As String

        NeuerText = String.Empty
        DateinameFürNam = String.Empty
        sText = QuellText.Trim()
        If Len(sText) = 0 Then
            DateinameFürNam = ""
        Else
            lChar = Asc(LCase(Mid(sText, 1, 1)) & String.Empty)
            ' Codes 48–57 and 97–122 are the digits and a–z after LCase. The six other codes are
            ' the accented letters that the Select Case below maps.
            If (lChar < 48 OrElse lChar > 57) AndAlso (lChar < 97 OrElse lChar > 122) AndAlso
               lChar <> 228 AndAlso lChar <> 229 AndAlso lChar <> 230 AndAlso lChar <> 246 AndAlso lChar <> 248 AndAlso lChar <> 252 Then
                Do While Len(sText) <> 0
                    sText = Trim(Mid(sText, 2))
                    ' vbNullChar keeps Asc from failing once the text is used up. Code 0 is not
                    ' accepted, and the loop then ends on the empty text.
                    lNextChar = Asc(LCase(sText & vbNullChar))
                    If (lNextChar >= 48 AndAlso lNextChar <= 57) OrElse (lNextChar >= 97 AndAlso lNextChar <= 122) OrElse
                       lNextChar = 228 OrElse lNextChar = 229 OrElse lNextChar = 230 OrElse lNextChar = 246 OrElse lNextChar = 248 OrElse lNextChar = 252 Then
                        Exit Do
                    End If
                Loop
            End If

            sErstes = LCase(Mid(sText, 1, 1))
            Select Case sErstes
                Case "ü"
                    NeuerText = sText
                    DateinameFürNam = "UU"
                Case "ø", "ö"
                    NeuerText = sText
                    DateinameFürNam = "OO"
                Case "ä", "å", "æ"
                    NeuerText = sText
                    DateinameFürNam = "AA"
                Case Else
                    If Len(sText) = 0 Then
                        DateinameFürNam = ""
                    Else
                        NeuerText = sText
                        DateinameFürNam = UCase(Mid(sText, 1, 1))
                    End If
            End Select
        End If
    End Function

    ''' <summary>
    ''' Finds a name prefix from chr_array at the start of chr_name. Mode 0 moves the prefix behind
    ''' the name, and any other mode drops it. Example with an entry "von": "von Goethe" gives
    ''' "Goethe von" in mode 0 and "Goethe" otherwise. With no match, the lines of
    ''' Standard\ADRadel.txt are searched anywhere in the name. If nothing matches at all, the name
    ''' is returned unchanged.
    ''' </summary>
    Public Function namenszusatz(chr_name As String, chr_zusatz As String, chr_mode As Integer) As String
        Dim sResult As String = String.Empty
        Dim i As Integer
        Dim lPos As Integer
        Dim sAdel() As String
        Dim sDatei As String
        Dim sInhalt As String
        Dim j As Integer

        ' When RADat(260) contains a fixed marker, the whole name is lower-cased first, so the
        ' result is lower-case too.
        If InStr(RARuntime.Instance.RADat(260), "AOCX") > 0 Then chr_name = LCase(chr_name)

        For i = 0 To UBound(chr_array)
            ' Only the start of the name, as long as the entry and in lower case, is compared, so
            ' array entries match at the beginning only.
            lPos = InStr(Left(LCase(chr_name), Len(chr_array(i))), chr_array(i))
            If lPos > 0 Then
                If chr_mode = 0 Then
                    sResult = Trim(Mid(chr_name, lPos + Len(chr_array(i)))) & " " & chr_array(i)
                Else
                    sResult = Trim(Mid(chr_name, lPos + Len(chr_array(i))))
                End If
                chr_zusatz = chr_array(i)
                Exit For
            End If
        Next

        ' When the loop ran through without Exit For, i stands at 46 and the fallback file is
        ' searched.
        If i > 40 Then
            ' The pool copy of ADRadel.txt has priority; the Dat copy is used only when the pool
            ' has none.
            sDatei = RARuntime.Instance.RAAddBackSlash(RAPLATZ.sPoolPath) & "Standard\ADRadel.txt"
            If Not IO.File.Exists(sDatei) Then
                sDatei = RARuntime.Instance.RAAddBackSlash(RAPLATZ.sDatPath) & "Standard\ADRadel.txt"
            End If
            If IO.File.Exists(sDatei) Then
                sInhalt = FileIO.FileSystem.ReadAllText(sDatei, System.Text.Encoding.Default)
                If sInhalt.Length > 0 Then
                    ' One lower-cased entry per CRLF line; blank lines are skipped below.
                    sAdel = Split(sInhalt.ToString().ToLower(), vbCrLf)
                    If UBound(sAdel) > -1 Then
                        For j = 0 To UBound(sAdel)
                            If Len(sAdel(j)) > 0 Then
                                lPos = InStr(LCase(chr_name), sAdel(j))
                                If lPos > 0 Then
                                    If chr_mode = 0 Then
                                        sResult = Trim(Mid(chr_name, lPos + Len(sAdel(j)))) & " " & sAdel(j)
                                    Else
                                        sResult = Trim(Mid(chr_name, lPos + Len(sAdel(j))))
                                    End If
                                    chr_zusatz = sAdel(j)
                                    ' i = 40 marks the match, so the final check does not reset
                                    ' the result.
                                    i = 40
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        End If

        ' No match anywhere: the name is returned as given, with an empty prefix.
        If i > 40 Then
            sResult = chr_name
            chr_zusatz = String.Empty
        End If
        Return sResult
    End Function

    ''' <summary>
    ''' Returns the last non-empty segment of a backslash path, e.g. "C:\Daten\Pool1\" gives
    ''' "Pool1". An empty path gives an empty string.
    ''' </summary>
    Public Function PoolNamenExtrahiren(sPath As String) As String
        Dim sPoolName As String = String.Empty
        Dim sTeile() As String = Split(Trim(sPath), "\")
        If UBound(sTeile) <> -1 Then
            For i As Integer = UBound(sTeile) To 0 Step -1
                If Len(sTeile(i)) > 0 Then
                    sPoolName = sTeile(i)
                    Exit For
                End If
            Next
        End If
        Return sPoolName
    End Function

    ''' <summary>
    ''' Returns the file text in the system default encoding, or an empty string for a missing file
    ''' or any read error. Errors are not reported.
    ''' </summary>
    Public Function LeseNamDatei(Path_u_Name As String) As String
        Try
            If RARuntime.Instance.RAFileExist(Path_u_Name) = 0 Then
                Return String.Empty
            End If
            Return FileIO.FileSystem.ReadAllText(Path_u_Name, System.Text.Encoding.Default)
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Writes one entry to the address protocol through AddressProtocolWriterFactory. Any failure
    ''' is logged to the Stammdaten log and never reaches the caller.
    ''' </summary>
    Friend Sub AppendToAddressProtocol(addressNrStr As String, comment As String, Optional isTemporaryAddress As Boolean = False)
        Try
            Dim AddressProtocolFactory = New AddressProtocolWriterFactory()
            Dim addressProtocolEntry = New AddressProtocolEntry(addressNrStr, comment) With {.IsTemporaryAddress = isTemporaryAddress}
            AddressProtocolFactory.Instance.Write(addressProtocolEntry)
        Catch ex As Exception
            LogDatei($"Fehler beim Schreiben ins Adressprotokoll: AdressNr {addressNrStr}, Kommentar: {comment}, Fehler {ex}", LogDateien.Stammdaten, AktionLog.Ändern, StatusLog.Fehler, Nothing)
        End Try
    End Sub

    Friend Sub AppendToAddressProtocol(address As Adresse, comment As String, Optional isTemporaryAddress As Boolean = False)
        ' A Nothing address forwards Nothing as the number instead of throwing.
        AppendToAddressProtocol(address?.Nr, comment, isTemporaryAddress)
    End Sub

    ''' <summary>
    ''' Finds Find in Source from position start, and accepts only hits whose character before and
    ''' after counts as a separator under spacesSymbolsCtrlAndDigits. It returns the 1-based
    ''' position or 0. Letters A–Z are never separators, so "TUER" in "HAUSTUER" is rejected because
    ''' of the S before it, and the result is 0.
    ''' </summary>
    Friend Function InstrWord(ByRef start As Integer, ByRef Source As String, ByRef Find As String) As Integer
        Dim bRc As Integer
        Dim lPos As Integer
        Dim usSepType As Volltextsuchen.sepType
        Dim lChar As Integer  'Zeichen, das auf seine Gültigkeit hin untersucht werden soll
        Dim sTrennzeichen As String

        usSepType = Volltextsuchen.sepType.spacesSymbolsCtrlAndDigits
        sTrennzeichen = String.Empty
        bRc = 0
        lPos = start - 1

        Do
            lPos = InStr(lPos + 1, Source, Find, CompareMethod.Binary)
            If lPos = 0 Then
                Exit Do
            End If

            ' At the start of Source the missing neighbour counts as a blank.
            If lPos > 1 Then
                lChar = Asc(UCase(Mid(Source, lPos - 1, 1))) ' Zeichen vor dem gefundenen Text
            Else
                lChar = Asc(" ")
            End If

            If IsValidChar(lChar, usSepType, sTrennzeichen) = True Then
                ' The appended blank makes the end of Source count as a blank too, since Mid then
                ' returns an empty string.
                lChar = Asc(UCase(Mid(Source, lPos + Len(Find), 1)) & " ") ' Zeichen hinter dem gefundenen Text
                If IsValidChar(lChar, usSepType, sTrennzeichen) = True Then
                    Exit Do
                End If
            End If
        Loop
        bRc = lPos

        InstrWord = bRc

    End Function

    Private Function IsValidChar(ByRef char_Renamed As Integer, ByRef separatorType As Volltextsuchen.sepType,
                                 ByRef Separator As String) As Boolean

        '- SELVOLIO Volltextsuche .NET ------------------------------------
        '- Eigenschaften:
        '-                   Private Function IsValidChar
        '-                   Determines if the entered character is valid
        '-                   according to the current separatortype (Space,
        '-                   Special Character or Punctuation Mark etc.)
        '- Aufbau:
        '-  Input:  Byval char_Renamed As Integer                    ' the character to test
        '-          ByVal separatorType As RAVolltextsuchen.sepType  ' the separatortype
        '-
        '-  Output: IsValidChar                                      ' TRUE, if character is
        '-                                                               a validchar
        '------------------------------------------------

        Dim linputType As Integer

        ' With a user-defined separator, only that single character counts, compared after UCase.
        If separatorType = Volltextsuchen.sepType.userDefined Then
            ' This only works if the Seperator is a one-byte-char
            IsValidChar = (char_Renamed = Asc(UCase(Separator)))
            Exit Function
        End If

        ' Determine character type
        Select Case char_Renamed
            ' Classes in order: below 32 control, 32 blank, below 48 or above 90 symbol, 48–57
            ' digit, 58–64 symbol, 65–90 letter. The letter class is 0 and never a separator.
            ' Codes above 90, such as accented capitals, are symbols. Example: "5" (53) is a digit
            ' and ":" (58) a symbol.
            Case Is < 32
                linputType = Volltextsuchen.sepType.ctrlCharacters
            Case 32
                linputType = Volltextsuchen.sepType.spaces
            Case Is < 48, Is > 90
                linputType = Volltextsuchen.sepType.symbols
            Case Is < 58
                linputType = Volltextsuchen.sepType.digits
            Case Is < 65
                linputType = Volltextsuchen.sepType.symbols
            Case Else
                linputType = 0  'Buchstaben
        End Select

        ' Check if the character is wanted
        IsValidChar = ((linputType And separatorType) <> 0)
    End Function

    ''' <summary>
    ''' Keeps (PassThru True) or removes (PassThru False) every character of Text that occurs in
    ''' Chars, compared per Compare, which defaults to case-insensitive text comparison. Example:
    ''' FilterText("A-1 b", "ab") gives "-1 ", and with PassThru it gives "Ab".
    ''' </summary>
    Friend Function FilterText(Text As String, Chars As String, Optional PassThru As Boolean = False, Optional Compare As Microsoft.VisualBasic.CompareMethod = CompareMethod.Text) As String

        Dim lPos As Integer
        Dim lEnd As Integer
        Dim sRC As String

        FilterText = String.Empty
        sRC = String.Empty
        If PassThru Then
            lEnd = Len(Text)
            For lPos = 1 To lEnd
                If InStr(1, Chars, Mid(Text, lPos, 1), Compare) > 0 Then
                    sRC = sRC & Mid(Text, lPos, 1)
                End If
            Next lPos

        Else 'Passthru = false
            lEnd = Len(Text)
            For lPos = 1 To lEnd
                If InStr(1, Chars, Mid(Text, lPos, 1), Compare) = 0 Then
                    sRC = sRC & Mid(Text, lPos, 1)
                End If
            Next lPos
        End If

        FilterText = sRC

    End Function

#End Region


End Module

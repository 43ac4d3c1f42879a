' Keeps the change history of addresses, one entry per change with street, postal code, town, PO
' box, remark, time stamp and user code, either in SQL Server through an MSSQLAdressen object or
' in pooled files on disk. OpenTheRecordset builds the recordset from whichever store applies,
' DeleteHistorie and AddHistorie change it, and SaveTheRecordset writes it back under a lock. On
' the file side, every address whose number ends in the same two digits shares one bucket file, so
' a read returns the rows of all those addresses and each save rewrites the whole bucket. Text
' bucket files are produced by GetHistorieStringFromRecordset and read back by HisDateiLesen,
' which must agree on three header lines and on the escapes for CR, LF and the pipe separator. The
' SQL-off flag, the alternative pool path and the local-path flag are shared state that decide
' which store and which directory every later call uses.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Threading
Imports ADODB
Imports galvolin.common.ramain
Imports galvolin.common.contracts

Public Class clsAdressHistorie

    ''' <summary>
    ''' Title of the message box shown when copying between recordsets fails.
    ''' </summary>
    Private Const EMA_CAPTION = "Adresshistorie"

    ''' <summary>
    ''' When True, OpenTheRecordset, OpenTheLastEntrySQL, DeleteHistorie and SaveTheRecordset skip
    ''' SQL Server and use the pool files instead; AddHistorie does not check it.
    ''' </summary>
    Private mbLesenSQLHistorieAbschalten As Boolean

    ''' <summary>
    ''' Read only in the text-file branch of OpenTheRecordset, and only when no alternative pool is
    ''' set; it then picks the working pool instead of the main pool.
    ''' </summary>
    Private _ReadFromLocalRAPath As Boolean = False

    ''' <summary>
    ''' When non-empty, redirects bucket file paths to this directory instead of the main pool.
    ''' </summary>
    Private msAlternativerDatenpool As String = String.Empty

    ''' <summary>
    ''' Write-only because IsHistory sets and clears the backing field itself; a value set here
    ''' stays in force for every later OpenTheRecordset call until changed.
    ''' </summary>
    Public WriteOnly Property ReadFromLocalRAPath As Boolean
        Set(ByVal value As Boolean)
            _ReadFromLocalRAPath = value
        End Set
    End Property

    ' Löscht alle Zeitlinge einer Adresse
    Public Function DeleteHistorie(ByVal sAdressnummer As String) As Boolean
        ' Removes every entry of one address and returns True on success. In file mode it loads
        ' the shared bucket, deletes the matching rows and saves the rest back; any unexpected
        ' error jumps to L1, so the result stays False.
        On Error GoTo L1

        ' SQL mode returns straight away with the result of the SQL deletion; the file code below
        ' runs only when SQL mode is off or the SQL history flag is set.
        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.MSSQL) And mbLesenSQLHistorieAbschalten = False Then
            ' Fehler kommen bei Runtimer dll zurecht, bei Citrix aber nicht...
            On Error Resume Next

            ' 155:
            Err.Clear()
            ' 156:
            If mMSSQLAdressen Is Nothing Then
                ' 157:
                mMSSQLAdressen = New MSSQLAdressen
                ' 158:
            End If
            ' 159:
            If Err.Number = 0 Then
                ' The flag chooses between the two DeleteHistorie overloads; one of them also
                ' takes the active database manager.
                If G.IsNewDataAccessHandler Then
                    DeleteHistorie = mMSSQLAdressen.DeleteHistorie(mMSSQLAdressen.ActiveDbManager, sAdressnummer)
                Else
                    DeleteHistorie = mMSSQLAdressen.DeleteHistorie(sAdressnummer)
                End If
                ' 161:
            Else
                ' 162:
                MsgBox("Fehler: " & Err.Number & Chr(13) & Err.Description & Chr(13) & "Zeile: " & Erl, MsgBoxStyle.Information + MsgBoxStyle.SystemModal, "DeleteHistorie")
                ' 163:
            End If
            ' 164:
            Exit Function
            ' 165:
        End If

        Dim rst As ADODB.Recordset

        ' 166:
        rst = OpenTheRecordset(CInt(Val(sAdressnummer)))
        ' 167:
        With rst
            ' The bucket also holds other addresses with the same last two digits, so only the
            ' rows of this address are visible while deleting.
            .Filter = "sAdressnummer='" & sAdressnummer & "'"
            ' If the address has no entries, nothing is written back and the function still
            ' returns True.
            If Not .EOF Then
                While Not .EOF
                    .Delete(ADODB.AffectEnum.adAffectCurrent)
                    .MoveNext()
                    ' 173:
                End While
                ' Clears the filter so the surviving rows of the other addresses in the bucket are
                ' written back with the save.
                .Filter = ADODB.FilterGroupEnum.adFilterNone
                ' 175:
                If Not SaveTheRecordset(CInt(Val(sAdressnummer)), rst) Then
                    ' A failed or cancelled save leaves the result False.
                    .Close()
                    Exit Function
                End If
                ' 176:
            End If
            .Close()
            ' 178:
        End With
        rst = Nothing
        ' 180:
        DeleteHistorie = True
        ' 181:
        Exit Function
' Shows the error with the line number from Erl; the function returns its default False.
L1:
        MsgBox("DeleteHistorie:" & vbNewLine & Err.Description & Str(Err.Number) & vbNewLine & Erl, MsgBoxStyle.Exclamation)
        Exit Function
    End Function

    ' Hängt eine Historieinformation an die bestehende dBase an.sBemerkung ist rein informaltiv ("geaendert")
    Public Function AddHistorie(ByVal tAdresse As Adresse, ByVal sBemerkung As String) As Boolean
        ' Appends one entry for the given address and returns True once it is stored. The remark
        ' is stored as given, cut to 255 characters.
        Dim rst As ADODB.Recordset
        Dim ss As String

        ' Address numbers that are not numeric or are zero are ignored, and the result is False.
        If Val(tAdresse.Nr) = 0 Then Exit Function

        ' In SQL mode the entry is written to SQL Server and the file code below is skipped.
        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.MSSQL) Then
            On Error Resume Next

            ' 119:
            Err.Clear()
            ' 120:
            If mMSSQLAdressen Is Nothing Then
                ' 121:
                mMSSQLAdressen = New MSSQLAdressen
                ' 122:
            End If
            ' 123:
            If Err.Number = 0 Then
                ' Looks up the GUID of the address, which is then passed to the SQL insert
                ' together with the address and remark.
                ss = mMSSQLAdressen.GUIDZurAdresse(tAdresse.Nr)
                AddHistorie = mMSSQLAdressen.AddHistorie(tAdresse, sBemerkung, ss)
                ' 126:
            Else
                ' 127:
                MsgBox("Fehler: " & Err.Number & Chr(13) & Err.Description & Chr(13) & "Zeile: " & Erl, MsgBoxStyle.Information + MsgBoxStyle.SystemModal, "AddHistorie")
                ' 128:
            End If
            ' 129:
            Exit Function
            ' 130:
        End If

        ' From here on, errors go to L1 and no longer run on silently.
        On Error GoTo L1

        rst = OpenTheRecordset(CInt(Val(tAdresse.Nr)))
        ' 132:
        With rst
            ' Each value is cut to a fixed length before assignment, e.g. the address number to 7
            ' characters, matching the sAdressnummer column width of 7.
            .AddNew()
            .Fields("sAdressnummer").Value = Left(tAdresse.Nr, 7)
            .Fields("sStrasse").Value = Left(tAdresse.Stra, 50)
            .Fields("sLKz").Value = Left(tAdresse.Alkz, 3)
            ' Removes NUL characters from the postal code, so a fixed-length value padded with
            ' Chr(0) is stored without padding.
            .Fields("sPLZ").Value = Replace(Left(tAdresse.PLZ, 8), Chr(0), "")
            .Fields("sOrt").Value = Left(tAdresse.OrtNam, 50)
            .Fields("sPostfachNr").Value = Left(tAdresse.Postfach_Nr, 8)
            .Fields("sPostfachOrt").Value = Left(tAdresse.Postfach_Ort, 24)
            .Fields("sPOstfachPLZ").Value = Replace(Left(tAdresse.Postfach_PLZ, 10), Chr(0), "")
            .Fields("sBemerkung").Value = Left(sBemerkung, 255)
            ' The time stamp is the local time at which the entry is added, not a time taken from
            ' the address.
            .Fields("dtDatum").Value = Now
            .Fields("sDiktatzeichen").Value = Replace(Left(rabenutzer.sDiktatzeichen, 5), Chr(0), "")
            .Update()
            ' The whole bucket, with the new row, is written back; if the lock is refused or the
            ' write fails, the result stays False.
            If Not SaveTheRecordset(CInt(Val(tAdresse.Nr)), rst) Then
                .Close()
                Exit Function
            End If
            .Close()
            ' 148:
        End With
        rst = Nothing
        ' 150:
        AddHistorie = True
        ' 151:
        Exit Function
' After the message, Resume Next carries on with the statement after the one that failed.
L1:
        MsgBox("AddHistorie:" & vbNewLine & Err.Description & Str(Err.Number) & vbNewLine & Erl, MsgBoxStyle.Exclamation)
        Resume Next
        Exit Function
    End Function

    ' Mittels dieser Funktion wird festgestellt ob die gewünschte Adresse in der dBase ADRHIS vorkommt
    Public Function IsHistory(ByVal lAdressnummer As Integer) As Integer
        ' Returns how many history rows exist for the address, or 0 when reading fails.
        Dim rst As ADODB.Recordset

        On Error GoTo L0

        ' Egal ob NEW oder OLD -> Historie nur am Standort aufzeichnen
        _ReadFromLocalRAPath = True
        ' 107:
        rst = OpenTheRecordset(lAdressnummer)
        ' Flag-Property nach st benutzung gleich wieder zuücksetzen
        _ReadFromLocalRAPath = False

        ' 108:
        rst.Filter = "sAdressnummer = '" & lAdressnummer & "'"
        ' RecordCount reflects the filtered rows because HistorieRecordset uses a client-side
        ' cursor.
        With rst
            IsHistory = .RecordCount
            .Close()
            ' 112:
        End With
        rst = Nothing
        ' 114:
        Exit Function
' On error the message is shown and the function returns 0.
L0:
        MsgBox("IsHistory:" & vbNewLine & Err.Description & Str(Err.Number) & vbNewLine & Erl, MsgBoxStyle.Exclamation)
        Exit Function
    End Function

    ' Öffnet das Recordset, in dem alle Zeitlinge einer Adresse enthalten sind
    Public Function OpenTheRecordset(ByVal lAdressnummer As Integer) As ADODB.Recordset
        ' Returns a recordset with all entries of the address's bucket. It starts from the empty
        ' structure of HistorieRecordset, then fills it from SQL Server, an XML file or a text
        ' file, in that order of precedence.
        Dim sFileName As String
        Dim bGelesen As Boolean

        ' 72:
        OpenTheRecordset = HistorieRecordset()
        ' 74:
        bGelesen = False
        ' In SQL mode the empty structure is handed to the SQL reader, which returns the filled
        ' recordset.
        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.MSSQL) And mbLesenSQLHistorieAbschalten = False Then
            ' Fehler kommen bei Runtimer dll zurecht, bei Citrix aber nicht...
            On Error Resume Next

            ' 75:
            Err.Clear()
            ' 76:
            If mMSSQLAdressen Is Nothing Then
                ' 77:
                mMSSQLAdressen = New MSSQLAdressen
                ' 78:
            End If
            ' 79:
            If Err.Number = 0 Then
                ' The SQL path reads only the given address number; it does not use the bucket
                ' files.
                OpenTheRecordset = mMSSQLAdressen.GetAdressHistorieMSSQL(CStr(lAdressnummer), OpenTheRecordset)
                bGelesen = True
                ' 81:
            Else
                ' 82:
                MsgBox("Fehler: " & Err.Number & Chr(13) & Err.Description & Chr(13) & "Zeile: " & Erl, MsgBoxStyle.Information + MsgBoxStyle.SystemModal, "OpenTheRecordset")
                ' Marked as read even after an error, so a failing SQL setup never falls back to
                ' the files; the caller then gets the empty structure.
                bGelesen = True
                ' 83:
            End If
            On Error GoTo L0
            ' 85:
        End If
        Dim tRs As New ADODB.Recordset
        If bGelesen = False Then
            ' When RADat(240) contains "b", the bucket is an XML file persisted by ADO instead of
            ' a text file.
            If RARuntime.Instance.RADat(240).Contains("b") Then
                ' 860:
                sFileName = GetTheFileName(lAdressnummer)
                If Len(msAlternativerDatenpool) > 0 Then
                    ' Keeps only the file name from GetTheFileName and puts it under adr\his in
                    ' the alternative pool.
                    sFileName = RARuntime.Instance.RAAddBackSlash(msAlternativerDatenpool) & "adr\his\" & RARuntime.Instance.RAStripPath(sFileName)
                End If
                ' 86:
                With OpenTheRecordset
                    .CacheSize = 1024
                    ' A missing file yields an opened empty recordset, so callers can add rows and
                    ' save it to create the file.
                    If RARuntime.Instance.RAFileExist(sFileName) Then
                        ' 89:
                        OpenTheRecordset = ADORsLesen(sFileName)
                        ' 90:
                    Else
                        .Open()
                        ' 92:
                    End If
                    ' 93:
                End With
                ' A file written with older column sizes is copied into a fresh HistorieRecordset,
                ' so later saves use the current sizes, e.g. a sPLZ column stored with size 8 is
                ' replaced by one with size 10.
                If OpenTheRecordset.Fields("sPLZ").DefinedSize <> 10 Then
                    ' 95:
                    tRs = HistorieRecordset()
                    ' 96:
                    KopiereRecordSetANachB(OpenTheRecordset, tRs)
                    ' 97:
                    OpenTheRecordset = tRs
                    ' 98:
                End If
                ' Same upgrade for the address number column, whose current width is 7.
                If OpenTheRecordset.Fields("sAdressnummer").DefinedSize <> 7 Then
                    ' 100:
                    tRs = HistorieRecordset()
                    ' 101:
                    KopiereRecordSetANachB(OpenTheRecordset, tRs)
                    ' 102:
                    OpenTheRecordset = tRs
                    ' 103:
                End If
            Else
                ' Text mode: opens the empty structure, then appends the rows parsed from the
                ' bucket file.
                With OpenTheRecordset
                    .CacheSize = 1024
                    .Open()
                    ' pruefen, ob AlternativerDatenpool eingestellt ist
                    ' in diesem Fall die Datei dort einlesen
                    Dim sDatenpool = ""
                    ' Directory precedence: the alternative pool wins, then the local working pool
                    ' if requested, else the main pool.
                    If msAlternativerDatenpool.Length > 0 Then
                        sDatenpool = msAlternativerDatenpool
                    ElseIf _ReadFromLocalRAPath Then
                        sDatenpool = RAPLATZ.WorkingPoolPath
                    Else
                        sDatenpool = RAPLATZ.sPoolPath
                    End If

                    ' The bucket is the last two digits of the number, padded with a zero, e.g.
                    ' 12345 gives his45.txt and 7 gives his07.txt.
                    sFileName = RARuntime.Instance.RAAddBackSlash(sDatenpool) & "adr\his\his" & Right("0" & CStr(lAdressnummer), 2) & ".txt"
                    ' Loads only rows whose address number ends in the bucket digits, so the
                    ' result holds every address of that bucket.
                    HisDateiLesen(sFileName, OpenTheRecordset)
                End With
            End If
            ' 104:
        End If
        ' 105:
        Exit Function
L0:
        MsgBox("OpenTheRecordset:" & vbNewLine & Err.Description & Str(Err.Number) & vbNewLine & Erl, MsgBoxStyle.Exclamation)
    End Function

    ''' <summary>
    ''' Offnet das Recordset nur mit dem letzten Eintrag einer Adresse
    ''' </summary>
    ''' <returns>Recordset mit dem letzten Eintrag</returns>
    Public Function OpenTheLastEntrySQL(ByVal lAdressnummer As Integer) As ADODB.Recordset
        ' 72:
        OpenTheLastEntrySQL = HistorieRecordset()

        ' Only SQL mode is supported; with SQL off or the SQL history flag set, the call throws.
        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.MSSQL) And mbLesenSQLHistorieAbschalten = False Then
            ' Fehler kommen bei Runtimer dll zurecht, bei Citrix aber nicht...
            On Error Resume Next

            ' 75:
            Err.Clear()
            ' 76:
            If mMSSQLAdressen Is Nothing Then
                ' 77:
                mMSSQLAdressen = New MSSQLAdressen
                ' 78:
            End If
            ' 79:
            If Err.Number = 0 Then
                ' If creating the SQL object fails, the empty structure from HistorieRecordset is
                ' returned instead.
                OpenTheLastEntrySQL = mMSSQLAdressen.GetLastHistorieEntryMSSQL(CStr(lAdressnummer), OpenTheLastEntrySQL)
                ' 83:
            End If
        Else
            Throw New Exception("not implemented")
            ' 85:
        End If

    End Function


    ''' <summary>
    ''' Builds the bucket file path under the main pool, creating the adr\his directory first if it
    ''' is missing. A .txt name is used unless no .txt file exists and no alternative pool is set,
    ''' or RADat(240) contains "b"; in those cases .xml is used.
    ''' </summary>
    Private Function GetTheFileName(ByVal lAdressnummer As Integer) As String
        On Error GoTo L0
        If Len(Dir(RAPLATZ.sPoolPath & "\adr\his", FileAttribute.Directory)) = 0 Then
            MkDir(RAPLATZ.sPoolPath & "\Adr\His")
        End If
        ' The number is padded to six digits and its last two are taken, e.g. 7 becomes 000007 and
        ' so His07.
        GetTheFileName = RAPLATZ.sPoolPath & "\Adr\His\His" & Right(lAdressnummer.ToString("000000"), 2) & ".txt"
        If Len(Dir(GetTheFileName)) = 0 And Len(msAlternativerDatenpool) = 0 Then
            GetTheFileName = RAPLATZ.sPoolPath & "\Adr\His\His" & Right(lAdressnummer.ToString("000000"), 2) & ".xml"
            ' 68:
        End If
        If InStr(RARuntime.Instance.RADat(240), "b") > 0 Then
            GetTheFileName = RAPLATZ.sPoolPath & "\Adr\His\His" & Right(lAdressnummer.ToString("000000"), 2) & ".xml"
        End If
        ' 70:
        Exit Function
L0:
        MsgBox("GetTheFileName:" & vbNewLine & Err.Description & Str(Err.Number) & vbNewLine & Erl, MsgBoxStyle.Exclamation, My.Application.Info.Title)
    End Function

    ' Speichert "Zeitlinge" in den Datenpool zurück!
    Public Function SaveTheRecordset(ByVal lAdressNummer As Long, ByVal adoRS As Recordset) As Boolean

        ' Writes the recordset back to its store and returns True only after a complete write. In
        ' file mode the bucket is locked first, written through a temp file and unlocked in any
        ' case; a user who cancels a retry prompt gets False without a further message.
        Dim sFileName As String
        Dim sSperrID As String = String.Empty
        Dim oSperren As SperrenClass
        Dim sHisNummer As String
        Dim sSperrSubPath As String
        Dim i As Integer

        Try
            SaveTheRecordset = False
            ' zuerst sperren!

            sSperrID = lAdressNummer

            ' SQL mode hands the whole recordset to the SQL save with the address number as the
            ' key.
            If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.MSSQL) And mbLesenSQLHistorieAbschalten = False Then
                ' Fehler kommen bei Runtimer dll zurecht, bei Citrix aber nicht...

                If mMSSQLAdressen Is Nothing Then
                    mMSSQLAdressen = New MSSQLAdressen
                End If
                If Err.Number = 0 Then
                    SaveTheRecordset = mMSSQLAdressen.SaveAdressHistorieMSSQL(sSperrID, adoRS)
                End If


            Else


                ' The lock is taken in the lock-file directory, with a text naming this user that
                ' other users see while they wait.
                oSperren = New SperrenClass

                ' definieren, in welchem Pfad die Sperre gesetzt werden soll
                oSperren.sAlternativerPath = RAPLATZ.LockFilePath
                ' sperrinformation anzeigen
                oSperren.sAlternativerText = "Die Adresshistorie zur Adresse " & sSperrID & " wird gerade vom Benutzer " & CStr(rabenutzer.lNummer) & " (" & rabenutzer.sName & ") seit dem " & Format(Now, "dd.MM.yyyy HH:mm:ss") & " Uhr bearbeitet."
                oSperren.bMitEigenemUnterverzeichnis = True
                i = 0

                ' das eigentliche Sperren ist am Standardverzeichnis-ende angekommen...
                sHisNummer = Right("0" & sSperrID, 2)
                ' Locks cover a bucket rather than one address, e.g. addresses 12345 and 345 both
                ' lock his45, because they share one file.
                sSperrSubPath = "his" & sHisNummer
                ' Tries the lock every 100 ms; after 10 failures, about one second, the user is
                ' shown the current lock holder and can retry or cancel.
                Do

                    If oSperren.Sperren(sSperrSubPath) Then
                        Try
                            ' Saves every row of the bucket even if the caller left a filter on,
                            ' so other addresses' rows are not dropped from the file.
                            adoRS.Filter = ADODB.FilterGroupEnum.adFilterNone

                            ' XML mode deletes the old file and persists the recordset with ADO.
                            If InStr(RARuntime.Instance.RADat(240), "b") > 0 Then
                                sFileName = GetTheFileName(CInt(lAdressNummer))
                                If IO.File.Exists(sFileName) Then
                                    IO.File.Delete(sFileName)
                                End If
                                ADORsSpeichern(sFileName, adoRS, PersistFormatEnum.adPersistXML)
                            Else

                                '=== Goal 1 : make a whole row a string
                                '=== Convert recordset to CSV string
                                Dim sTemp As String = GetHistorieStringFromRecordset(adoRS)

                                '=== Goal 2 : Write a string to a file
                                If Len(msAlternativerDatenpool) > 0 Then
                                    sFileName = RARuntime.Instance.RAAddBackSlash(msAlternativerDatenpool) & "adr\his\his" & sHisNummer & ".txt"
                                Else
                                    sFileName = RARuntime.Instance.RAAddBackSlash(RAPLATZ.sPoolPath) & "adr\his\his" & sHisNummer & ".txt"
                                End If

                                '=== Goal 3 : Safe write
                                Dim sTempfile As String = RARuntime.Instance.RAStripExtension(sFileName) & ".tmp"
                                ' The full text is written to a .tmp file first, so the real
                                ' bucket file is replaced only by a complete write; file I/O
                                ' errors are retried using the predicate from
                                ' GetFileIOShouldRetryFunc.
                                TryRepeatedly(Sub() IO.File.WriteAllText(sTempfile, sTemp, System.Text.Encoding.Default), GetFileIOShouldRetryFunc(sTempfile, "SaveTheRecordset"), 100)

                                ' The old file is removed before the move because File.Move fails
                                ' when the target already exists.
                                If System.IO.File.Exists(sFileName) = True Then TryRepeatedly(Sub() IO.File.Delete(sFileName), GetFileIOShouldRetryFunc(sFileName, "SaveTheRecordset"), 100)

                                TryRepeatedly(Sub() IO.File.Move(sTempfile, sFileName), GetFileIOShouldRetryFunc(sTempfile, "SaveTheRecordset"), 100)

                            End If
                        Finally
                            ' The lock is released even when writing throws; the exception then
                            ' goes to the outer handlers and the result stays False.
                            oSperren.Entsperren(sSperrSubPath)
                        End Try

                        SaveTheRecordset = True
                        Exit Do
                    End If

                    i = i + 1
                    ' Every tenth failed attempt asks the user; Retry restarts the count, anything
                    ' else leaves the loop with the result False.
                    If i >= 10 Then
                        Dim Antwort As MsgBoxResult = MsgBox(oSperren.SperrInfoLesen(sSperrSubPath), MsgBoxStyle.RetryCancel + MsgBoxStyle.SystemModal, "Adresshistorie schreiben")
                        If Antwort <> MsgBoxResult.Retry Then Exit Do

                        i = 0
                    Else
                        Thread.Sleep(100)
                    End If


                Loop

            End If


        Catch ex As UserKnownException
            'Exceptions die vom Anwender bereits verarbeitet worden sind werden hier geschluckt.
        Catch ex As Exception
            ' Any other error is shown with the address number and the function returns False.
            MsgBox("Fehler: Adressnummer: " & sSperrID & Environment.NewLine & ex.ToString, MsgBoxStyle.Exclamation + MsgBoxStyle.SystemModal, "clsAdressHistorie.SaveTheRecordset")
        End Try

    End Function

    ''' <summary>
    ''' Serializes the recordset into the text bucket format read by HisDateiLesen: a line of field
    ''' names, a line of ADO type codes, a line of defined sizes, then one line per row, with values
    ''' separated by "|" and lines ended by CRLF.
    ''' </summary>
    Private Shared Function GetHistorieStringFromRecordset(ByVal adoRS As ADODB.Recordset) As String

        ' 30 Dec 1899 is the zero date of OLE Automation; dates not after it are written as empty
        ' fields.
        Dim dtDefaultDatum As New DateTime(1899, 12, 30)
        Dim i As Integer
        Dim sZeile As String = String.Empty
        Dim sTemp As String
        Dim lLetzteSpalte As Integer = adoRS.Fields.Count - 1

        For i = 0 To lLetzteSpalte
            'First line names
            sZeile &= adoRS.Fields(i).Name & "|"
        Next
        RARuntime.Instance.RARechtsEinsKuerzer(sZeile)
        sZeile &= vbCrLf

        For i = 0 To lLetzteSpalte
            'Second line types
            sZeile &= adoRS.Fields(i).Type & "|"
        Next
        RARuntime.Instance.RARechtsEinsKuerzer(sZeile)
        sZeile &= vbCrLf

        For i = 0 To lLetzteSpalte
            'Third line sizes
            sZeile &= adoRS.Fields(i).DefinedSize & "|"
        Next
        RARuntime.Instance.RARechtsEinsKuerzer(sZeile)
        sZeile &= vbCrLf

        ' An empty recordset yields only the three header lines, which HisDateiLesen reads as a
        ' bucket with no rows.
        If adoRS.EOF And adoRS.BOF Then Return sZeile

        ' Rewinds because callers may leave the cursor anywhere, e.g. at EOF after a delete loop.
        adoRS.MoveFirst()

        Do Until adoRS.EOF
            For i = 0 To lLetzteSpalte
                Select Case adoRS.Fields(i).Type
                    Case DataTypeEnum.adDate
                        Dim output As Date = adoRS.Fields(i).Value
                        ' Non-empty dates are written in the general date format, with date and
                        ' time.
                        If output > dtDefaultDatum Then
                            sTemp = FormatDateTime(output, DateFormat.GeneralDate)
                        Else
                            sTemp = String.Empty
                        End If
                    Case Else
                        sTemp = Trim(adoRS.Fields(i).Value)

                        ' Escapes CR, LF and the separator so a value cannot split a line or a
                        ' field; e.g. "a|b" is written as "a_124b". ReplaceSpecialMarkers undoes
                        ' this.
                        If InStr(sTemp, vbCr) > 0 Then sTemp = Replace(sTemp, vbCr, "_13")
                        If InStr(sTemp, vbLf) > 0 Then sTemp = Replace(sTemp, vbLf, "_10")
                        If InStr(sTemp, "|") > 0 Then sTemp = Replace(sTemp, "|", "_124")
                End Select
                sZeile &= sTemp & "|"

            Next
            RARuntime.Instance.RARechtsEinsKuerzer(sZeile)
            sZeile &= vbCrLf

            adoRS.MoveNext()
        Loop

        Return sZeile
    End Function

    ''' <summary>
    ''' Builds the retry predicate passed to TryRepeatedly. It returns True, retry, only for a plain
    ''' IOException; every other exception type returns False. On attempts 10, 20 and so on it asks
    ''' the user first.
    ''' </summary>
    Public Function GetFileIOShouldRetryFunc(filename As String, msgBoxTitle As String) As Func(Of Integer, Exception, Boolean)
        Return Function(currentAttempt, ex)
                   If ex.GetType Is GetType(IO.IOException) Then
                       ' Only multiples of ten prompt, so short locks by other processes are
                       ' retried silently.
                       If (currentAttempt Mod 10) = 0 Then 'bei 10, 20 ... acutal tries (nicht bei 11, 12 ...)
                           If MsgBox("Die Datei " & filename & " wird gerade von einem anderen Benutzer / Prozess bearbeitet. Wählen Sie bitte ""Wiederholen"", um die Datei erneut zu lesen.", MsgBoxStyle.RetryCancel + MsgBoxStyle.Information + MsgBoxStyle.SystemModal, msgBoxTitle) = MsgBoxResult.Retry Then
                               Return True
                           Else
                               ' A refusal throws UserKnownException, which SaveTheRecordset
                               ' catches without a second message.
                               Throw New UserKnownException("user declined retry", ex)
                           End If
                       Else
                           Return True
                       End If
                   Else
                       ' A derived exception type, such as FileNotFoundException, does not match
                       ' the exact type test and is not retried.
                       Return False
                   End If
               End Function
    End Function

    ' Liefert eine Recordsetstruktur zurück. der Funktion OpenTheRecordset liefert leider keine Attribute zurück auf die man
    ' einfach mittels rs.Recordcount zugreifen kann. Dieser Wert ist ja in ADO leider immer -1. Daher liefern wir hier dieses
    ' gekapselt zurück. So kann man auch leicht Erweiterungen in der Recordsetstruktur vornehmen, bzw. will man Attribute woanders
    ' sicherstellen. Man braucht obendrein nur diese Funktion zu verändern.
    Public Function HistorieRecordset() As ADODB.Recordset
        ' Builds the empty in-memory structure of a history entry used by every read and save;
        ' OpenTheRecordset compares loaded files against these sizes to decide whether to copy
        ' them over. The column order also fixes the order of fields in the text files.
        Dim rst As ADODB.Recordset


        rst = New ADODB.Recordset
        With rst
            .CursorLocation = CursorLocationEnum.adUseClient
            .CursorType = CursorTypeEnum.adOpenForwardOnly
            With .Fields
                .Append("sAdressnummer", DataTypeEnum.adVarChar, 7)
                .Append("sStrasse", DataTypeEnum.adVarChar, 50)
                .Append("sLKZ", DataTypeEnum.adVarChar, 10)
                .Append("sPLZ", DataTypeEnum.adVarChar, 10)
                .Append("sOrt", DataTypeEnum.adVarChar, 50)
                .Append("sPostfachNr", DataTypeEnum.adVarChar, 12)
                .Append("sPostfachPLZ", DataTypeEnum.adVarChar, 10)
                .Append("sPostfachOrt", DataTypeEnum.adVarChar, 50)
                .Append("sBemerkung", DataTypeEnum.adVarChar, 255)
                .Append("dtDatum", DataTypeEnum.adDate)
                .Append("sDiktatzeichen", DataTypeEnum.adVarChar, 10)
            End With
        End With
        HistorieRecordset = rst
        rst = Nothing
    End Function

    ' Alternative Funktion, welche das DataSet liefert. Man braucht im ersten Moment dann noch etwas mehr Arbeit. Liefert aber, da
    ' wir eine Basisklasse für die Funktionalität bräuchten ein DataTable zurück. Also genau das, was man letzlich arbeitet. So kann
    ' man aber bei allen Datentabellen, auch der Historie die UI anderst aufbauen und über eine gemeinsame Basisklasse aufrufen.
    Public Function HistorieDataTable() As DataTable
        ' Builds a DataTable with the same column names as HistorieRecordset, storing each column
        ' width as a string in the extended property "Size".
        Dim oTable As DataTable
        Dim oColumn As DataColumn


        oTable = New DataTable

        oColumn = New DataColumn("sAdressnummer", GetType(String))
        oColumn.ExtendedProperties.Add("Size", "7")
        oTable.Columns.Add(oColumn)

        oColumn = New DataColumn("sStrasse", GetType(String))
        oColumn.ExtendedProperties.Add("Size", "50")
        oTable.Columns.Add(oColumn)

        oColumn = New DataColumn("sLKZ", GetType(String))
        oColumn.ExtendedProperties.Add("Size", "10")
        oTable.Columns.Add(oColumn)

        oColumn = New DataColumn("sPLZ", GetType(String))
        oColumn.ExtendedProperties.Add("Size", "10")
        oTable.Columns.Add(oColumn)

        oColumn = New DataColumn("sOrt", GetType(String))
        oColumn.ExtendedProperties.Add("Size", "50")
        oTable.Columns.Add(oColumn)

        oColumn = New DataColumn("sPostfachNr", GetType(String))
        oColumn.ExtendedProperties.Add("Size", "12")
        oTable.Columns.Add(oColumn)
        oColumn = New DataColumn("sPostfachPLZ", GetType(String))
        oColumn.ExtendedProperties.Add("Size", "10")
        oTable.Columns.Add(oColumn)

        oColumn = New DataColumn("sPostfachOrt", GetType(String))
        oColumn.ExtendedProperties.Add("Size", "5")
        oTable.Columns.Add(oColumn)

        oColumn = New DataColumn("sBemerkung", GetType(String))
        oColumn.ExtendedProperties.Add("Size", "255")
        oTable.Columns.Add(oColumn)

        oColumn = New DataColumn("dtDatum", GetType(Date))
        oColumn.ExtendedProperties.Add("Size", "8")
        oTable.Columns.Add(oColumn)
        oColumn = New DataColumn("sDiktatzeichen", GetType(String))
        oColumn.ExtendedProperties.Add("Size", "10")
        oTable.Columns.Add(oColumn)
        HistorieDataTable = oTable
    End Function

    ''' <summary>
    ''' Appends every row of A to B, matching fields by name, and builds B's fields from A's when B
    ''' is Nothing. Since B's own field definitions apply, copying into a fresh HistorieRecordset
    ''' converts a file to the current column sizes.
    ''' </summary>
    Private Sub KopiereRecordSetANachB(ByRef adoRSA As ADODB.Recordset, ByRef adoRsB As ADODB.Recordset)
        Dim oField As ADODB.Field

        On Error GoTo L0
        ' 2:
        If adoRsB Is Nothing Then
            ' 3:
            adoRsB = New ADODB.Recordset
            For Each oField In adoRSA.Fields
                adoRsB.Fields.Append(oField.Name, oField.Type, oField.DefinedSize, oField.Attributes, oField.Value)
                ' 6:
            Next
            ' 7:
        End If
        ' State 0 means closed; a recordset built from appended fields must be opened before rows
        ' can be added.
        If adoRsB.State = 0 Then
            adoRsB.Open()
        End If
        ' Clears A's filter and rewinds, so all of A's rows are copied, not just a filtered
        ' subset.
        adoRSA.Filter = ADODB.FilterGroupEnum.adFilterNone
        adoRSA.MoveFirst()
        While Not adoRSA.EOF
            ' 12:
            With adoRsB
                .AddNew()
                For Each oField In adoRSA.Fields
                    ' A field of A that B lacks raises an error, which jumps to L0 and stops the
                    ' copy part-way.
                    .Fields(oField.Name).Value = oField.Value
                    ' 16:
                Next
                .Update()
                ' 18:
            End With
            adoRSA.MoveNext()
            ' 20:
        End While
        ' 21:
        Exit Sub
L0:
        MsgBox("Historie KopiereRecordSetANachB:" & vbNewLine & Err.Description & Str(Err.Number) & vbNewLine & Erl, MsgBoxStyle.Exclamation, EMA_CAPTION)
        Exit Sub
    End Sub

    ''' <summary>
    ''' Turns the SQL path off for reading, deleting and saving, so the pool files are used even in
    ''' SQL mode.
    ''' </summary>
    Public Property bLesenSQLHistorieAbschalten() As Boolean
        Get
            bLesenSQLHistorieAbschalten = mbLesenSQLHistorieAbschalten
        End Get

        Set(ByVal Value As Boolean)


            mbLesenSQLHistorieAbschalten = Value

        End Set
    End Property

    ''' <summary>
    ''' Sets or reads the alternative pool directory; an empty string means the main pool is used.
    ''' </summary>
    Public Property sAlternativerDatenpool() As String
        Get
            sAlternativerDatenpool = msAlternativerDatenpool
        End Get

        Set(ByVal Value As String)


            msAlternativerDatenpool = Value

        End Set
    End Property

    ''' <summary>
    ''' Restores the defaults: SQL history on and no alternative pool.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()

        mbLesenSQLHistorieAbschalten = False
        msAlternativerDatenpool = ""

    End Sub

    Private Sub HisDateiLesen(ByVal fileName As String, ByVal adoRS As Recordset)
        Try
            ' Datei einlesen; 10 Versuche mit 100 ms pause dazwischen
            Dim sZeilen = ReadFileIntoLinesWithRetry(fileName, 10, 100)
            ' A missing, unreadable or header-only file adds no rows.
            If sZeilen Is Nothing OrElse sZeilen.Length < 4 Then Exit Sub
            ' Dateiname parsen um sAdressnummer global zu ermitteln
            Dim sAdressnummer As String = Mid(RARuntime.Instance.RAStripPath(RARuntime.Instance.RAStripExtension(fileName)), 4)
            ' Länge der Adressnummer
            Dim iLenAdresse As Integer = Len(sAdressnummer)
            ' The expected suffix comes from the file name after its three-letter prefix, e.g.
            ' his45.txt gives "45", so only rows whose address number ends in 45 are kept.
            For z As Integer = 3 To sZeilen.Length - 1
                Dim sLine = sZeilen(z)?.Trim()
                If String.IsNullOrEmpty(sLine) Then Continue For

                Dim sSpalten As String() = sLine.Split("|"c)
                If sSpalten.Length - 1 = -1 Then Continue For
                ' Pruefung auf korrekte sAdressnummer, entweder "12345" oder "0012345"
                sSpalten(0) = Trim(ReplaceSpecialMarkers(sSpalten(0)))
                Dim s3 As String = sSpalten(0)
                ' Pads a one-digit number so it can match the two-digit suffix, e.g. "5" becomes
                ' "05" in bucket his05.
                If Len(s3) = 1 Then s3 = "0" & s3
                If Right(s3, iLenAdresse) <> sAdressnummer Then Continue For
                adoRS.AddNew()
                For i = 0 To sSpalten.Length - 1
                    ' Extra columns in the file beyond the recordset's fields are ignored.
                    If i >= adoRS.Fields.Count Then
                        'when we have a list of Types written in the file we can import but keep this to not break some compability
                        Exit For
                    End If
                    If i > 0 Then
                        sSpalten(i) = Trim(ReplaceSpecialMarkers(sSpalten(i)))
                    End If
                    Select Case adoRS.Fields(i).Type
                        Case DataTypeEnum.adDate
                            ' Accepts a value in date-and-time form, such as one written by
                            ' FormatDateTime; an empty or invalid value is stored as 0, the OLE
                            ' zero date, which GetHistorieStringFromRecordset writes back as
                            ' empty.
                            If RARuntime.Instance.RAIsDatum(sSpalten(i)) Then
                                adoRS.Fields(i).Value = DateValue(sSpalten(i)) + TimeValue(sSpalten(i)).TimeOfDay
                            Else
                                adoRS.Fields(i).Value = 0
                            End If
                        Case Else
                            adoRS.Fields(i).Value = sSpalten(i)
                    End Select
                Next i
            Next z
            ' Commits all rows added in the loop at once; on an error the message names the file
            ' and the rows added so far stay in the recordset.
            adoRS.UpdateBatch()
        Catch ex As Exception
            MsgBox("Fehler: Datei: " & fileName & Environment.NewLine & ex.ToString, MsgBoxStyle.Exclamation + MsgBoxStyle.SystemModal, "clsAdressHistorie.HisDateiLesen")
        End Try
    End Sub
    ''' <summary>
    ''' Reads all lines of a file, returning Nothing when it is missing. On an IOException it waits
    ''' and tries again up to maxReadAttempts times; on the last attempt the user may retry, which
    ''' resets the loop counter, or cancel, which returns Nothing.
    ''' </summary>
    Private Function ReadFileIntoLinesWithRetry(fileName As String, Optional maxReadAttempts As Integer = 10, Optional retrySleepTimeMs As Integer = 100) As String()
        If Not IO.File.Exists(fileName) Then
            Return Nothing
        End If

        Dim sZeilen As String() = Nothing
        For i = 1 To maxReadAttempts
            Try
                sZeilen = IO.File.ReadAllLines(fileName, System.Text.Encoding.Default)

                'again: File was read
                Exit For
            Catch ex As System.IO.IOException
                ' Only the final failed attempt prompts; earlier ones just sleep for
                ' retrySleepTimeMs.
                If i = maxReadAttempts Then
                    Dim Hinweis As String = "Die Datei " & fileName & " wird gerade von einem anderen Benutzer / Prozess bearbeitet. Wählen Sie bitte ""Wiederholen"", um die Datei erneut zu lesen."

                    If MsgBox(Hinweis, MsgBoxStyle.RetryCancel + MsgBoxStyle.Information + MsgBoxStyle.SystemModal, "Adresshistorie lesen") = MsgBoxResult.Retry Then
                        'read again
                        i = 1
                    Else
                        Exit For
                    End If
                End If
                Thread.Sleep(retrySleepTimeMs)
                Continue For
            Catch ex As Exception
                'just in case of fire, MsgBox above should usw System.IO.IOException already!
                Exit For
            End Try
        Next

        Return sZeilen
    End Function
    ''' <summary>
    ''' Reverses the escapes written by GetHistorieStringFromRecordset, e.g. "a_124b" becomes "a|b"
    ''' and "_13" becomes CR.
    ''' </summary>
    Private Function ReplaceSpecialMarkers(input As String) As String

        Dim newString As String = input

        If InStr(newString, "_13") > 0 Then newString = Replace(newString, "_13", vbCr)
        If InStr(newString, "_10") > 0 Then newString = Replace(newString, "_10", vbLf)
        If InStr(newString, "_124") > 0 Then newString = Replace(newString, "_124", "|")


        Return newString

    End Function

End Class

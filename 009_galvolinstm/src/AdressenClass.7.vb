' Adds, replaces or deletes one address's line in a shared, pipe-separated name-list file, and
' checks 11-digit identification numbers. The file name comes from the start of the address name:
' fixed names for court and tax-office prefixes, otherwise DateinameFürNam. Writers are serialised
' through a SperrenClass lock named after that file plus "-DAT". The record then takes one of two
' routes. In the read-modify-write route it is found by its number and replaced or removed, and
' the file is rewritten through a ".tmp" copy. In the other route the packed line is appended,
' either through a freshly opened file or through a file number held open across calls. Names
' containing "Oberlandesgericht" after their first character are written a second time to the file
' "o" in the same folder.
#If DEBUG Then
#Enable Warning
#End If

Imports talrevik.definitions
Imports talrevik.central.user.interface.components.classes
Imports talrevik.common
Imports galvolin.common.ramain

Partial Public Class AdressenClass







#Region "Namensliste ( NAM )"

    '*******************************************************************
    '*  Dateistruktur der Namensdatei FILE-DATE.NAM:
    '*
    '*  OFPOS|NR(KOPFNUMMER)|NAM(Firma/Name)|ORT2|STR|ORT(Ort+PLZ)\n
    '*
    '*  Ein Satz in Namensliste:
    '*
    '*  00001126|00042|<Name>|<PLZ Ort>|<Straße>|\n
    '*
    '*  mind. 8 Stellen : RAK-FORMAT.NAM 
    '*
    '*******************************************************************
    Public Sub schreibe_nam_datei(ByRef ADR As Adresse, Optional ByRef Löschen As Boolean = False)

        On Error GoTo fehler

        Dim Z0 As String
        Dim PFADNAM_alterDatei As String
        Dim Dateiname As String
        Dim Erg As Integer

        Dim fnr1 As Integer
        Dim fnr2 As Integer
        Dim fnr20 As Integer
        Dim Anzahl_Fehlversuche As Integer
        Dim lIn As Integer

        Dim tmpStr As String
        Dim tmpStr2 As String
        Dim NRPos As Integer
        Dim ZEndePos As Integer
        Dim sDateiInhalt As String
        Dim sTMPDateiname As String
        Dim sTMPDateiname2 As String
        Dim fTMPNr2 As Integer


        Dim FREND As Integer

        Dim OGSperre As SperrenClass
        Dim msgtext As String
        Dim Res As Integer
        Dim fErg As Boolean


        ' Null characters are removed so they are neither written into the text file nor able to
        ' spoil the prefix tests below.
        ADR.Nam = Replace(ADR.Nam, vbNullChar, String.Empty)

        Dim NAM_inhalt As String = ADR.Nam
        ' The prefix tests compare against lowercase literals, so lowercasing Z0 makes them
        ' case-insensitive.
        Z0 = namenszusatz(ADR.Nam, "", 0)

        Z0 = LCase(Z0)


        Dateiname = String.Empty

        'Überprüfung auf finanzamt nam-file
        If Left(Z0, 11) = "amtsgericht" Then Dateiname = "AAA"
        If Left(Z0, 11) = "landgericht" Then Dateiname = "LL"
        If Left(Z0, 9) = "finanzamt" Then Dateiname = "FF"
        ' The literal is LCase'd to match the lowercased Z0, and 37 is exactly its length. The
        ' four prefixes differ, so at most one of these fixed names applies.
        If Left(Z0, 37) = LCase("Gutachterausschuß f. Grundstückswerte") Then Dateiname = "GG"
        If Len(Dateiname) = 0 Then
            ' Any other name gets its file from DateinameFürNam. An empty result means there is no
            ' list to write, and the method leaves before any lock is taken.
            Dateiname = DateinameFürNam(Z0, Z0)
            If Len(Dateiname) = 0 Then Exit Sub
        End If
1434:

        OGSperre = New SperrenClass

        ' A non-empty msNeuerDatenPath replaces the pool path both for the file and for the lock,
        ' so the two always refer to the same folder.
        If msNeuerDatenPath.Length > 0 Then
            PFADNAM_alterDatei = msNeuerDatenPath
            OGSperre.sAlternativerPath = msNeuerDatenPath
        Else
            PFADNAM_alterDatei = RAPLATZ.sPoolPath
        End If
        ' The list lives at <base>\NAM\<Dateiname>, for example <base>\NAM\FF for names starting
        ' with "finanzamt".
        PFADNAM_alterDatei = System.IO.Path.Combine(PFADNAM_alterDatei, "NAM\" & Dateiname)
        OGSperre.bMitEigenemUnterverzeichnis = True
        Dim neueFreigabeVersucht As Boolean = False

versuche:
        ' Conversion runs skip locking entirely. Otherwise a failed lock falls to the retry branch
        ' at the bottom, which loops back to this label.
        If mbKonvertierung OrElse OGSperre.Sperren(Dateiname & "-DAT") Then

            If Not mbSchnellesSchreiben Then

                ' The temp-file rewrite route is chosen by configuration flags, or forced on the
                ' second "o" pass.
                If InStr(RARuntime.Instance.RADat(273), "HH") > 0 Or InStr(RARuntime.Instance.RADat(635), "208") > 0 Or neueFreigabeVersucht = True Then

                    On Error GoTo fehler_2

                    Err.Clear()
                    ' tmpStr receives the packed record line that replaces or extends the file
                    ' content.
                    packe_nam(ADR, tmpStr)

                    Anzahl_Fehlversuche = 0
                    fErg = False
                    Dim bGeändert As Boolean = False
                    Dim bNamenAngehängt As Boolean = False

                    sDateiInhalt = String.Empty
                    sTMPDateiname = PFADNAM_alterDatei
                    sTMPDateiname2 = String.Empty
                    fTMPNr2 = 0
                    Dim sMessage As String


                    If fnr20 = 0 Then fnr20 = FreeFile()

oeffnen:

                    ' The file is opened for exclusive binary read/write, so other writers cannot
                    ' change it between the read and the rewrite.
                    FileOpen(fnr20, sTMPDateiname, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)


                    Select Case Err.Number

                        Case 0 'Alles okay
                            Exit Select

                        ' Permission errors are retried every 100 ms. After more than ten
                        ' failures, about 1.1 seconds, the user is asked instead.
                        Case 70 'Permission denied
                            If Anzahl_Fehlversuche > 10 Then
                                sMessage = "Die Datei " & sTMPDateiname & " wird gerade von einem anderen Benutzer bearbeitet."

                                If MsgBox(sMessage, MsgBoxStyle.OkCancel Or MsgBoxStyle.YesNo Or MsgBoxStyle.SystemModal, "RAAdressen.AdressenClass.schreibe_nam_datei") = MsgBoxResult.Retry Then
                                    Anzahl_Fehlversuche = 0
                                    GoTo oeffnen
                                Else
                                    Exit Select

                                End If
                            Else

                                RARuntime.Instance.RABSleep(100)
                                Anzahl_Fehlversuche = Anzahl_Fehlversuche + 1
                                GoTo oeffnen

                            End If


                        Case Else 'Ein Unbekannter Fehler
                            sMessage = "Fehler " & Erg & " beim Öffnen der Datei " & sTMPDateiname & "."

                            MsgBox(sMessage, CType(MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.SystemModal, MsgBoxStyle), "RAAdressen.AdressenClass.schreibe_nam_datei")

                    End Select

                    If Erg = 0 Then

                        Dim lDateilänge As Integer = LOF(fnr20)

                        If lDateilänge > 0 Then
                            ' The buffer is sized to the file length, so FileGet reads the whole
                            ' file in one call.
                            sDateiInhalt = Space(CType(lDateilänge, Int32))
                            'einlesen in einen String. 
                            FileGet(fnr20, sDateiInhalt, 1, False)
                            'Prüfen ob in der Datei bereits ein Eintrag mit gleicher Nummer enthalten ist.

                            Dim sNummer As String = ADR.Nr.Trim
                            ' Val gives 0 for a non-numeric number, so lNummer is 0 in that case.
                            Dim lNummer As Integer = CInt(Val(sNummer))

                            If InStr(RARuntime.Instance.RADat(260), "AOCX") = 0 Then

                                ' A CRLF is put in front of the content so a record on the first
                                ' line matches like any other. The match then lands exactly on the
                                ' record's start in the original content. For "AB" CRLF "   42|x",
                                ' the record is found at position 5.
                                NRPos = InStr(vbCrLf & sDateiInhalt, vbCrLf & sNummer & "|")
                            Else
                                NRPos = 0
                            End If

                            ' If the unpadded "Nr|" form is not found, or the AOCX flag is set,
                            ' the search tries the stored key form: right-aligned to five
                            ' characters ("42" becomes "   42"), or "X" plus RAMakeStringFromLong
                            ' for numbers above 99999.
                            If InStr(RARuntime.Instance.RADat(260), "AOCX") > 0 Or NRPos = 0 Then

                                If lNummer > 99999 Then
                                    'Die Nummer ist mehr als 99999, also muss mit einem X gespeichert werden.
                                    sNummer = "X" & RARuntime.Instance.RAMakeStringFromLong(lNummer)
                                Else

                                    sNummer = Space(5 - Len(sNummer)) & sNummer

                                End If
                                NRPos = InStr(vbCrLf & sDateiInhalt, vbCrLf & sNummer)

                            End If

                            If (NRPos > 0) Then
                                'Eintrag gefunden.
                                ZEndePos = InStr(NRPos + Len(sNummer), sDateiInhalt, vbCrLf)
                                If ZEndePos > 0 Then
                                    ZEndePos = ZEndePos + 2
                                Else
                                    ZEndePos = Len(sDateiInhalt) + 1
                                End If
                                NRPos = NRPos - 1

                                If Löschen Then
                                    ' The prefix Mid(…,1,4) keeps "AB" CRLF, and Mid(…,14) keeps
                                    ' everything after the old record. Deleting joins the two;
                                    ' replacing puts the new line and a CRLF between them.
                                    sDateiInhalt = Mid(sDateiInhalt, 1, NRPos) & Mid(sDateiInhalt, ZEndePos)
                                Else
                                    sDateiInhalt = Mid(sDateiInhalt, 1, NRPos) & tmpStr & vbCrLf & Mid(sDateiInhalt, ZEndePos)
                                End If

                                bGeändert = True


                            Else
                                If Not Löschen Then
                                    'String anhängen


                                    sDateiInhalt = sDateiInhalt & tmpStr 'Adresse anhängen
                                    bGeändert = True
                                End If
                            End If

                        Else
                            If Not Löschen Then
                                ' For an empty file, the line is written directly at byte 1
                                ' through the open handle. No temp file or rename is needed.
                                FilePut(fnr20, tmpStr & vbCrLf, 1, False)
                            End If


                        End If


                        If bGeändert Then

                            Dim intLen As Int32 = Len(sDateiInhalt)
                            ' All trailing CRLFs are trimmed because PrintLine adds exactly one,
                            ' which keeps the file from growing blank lines.
                            While Right(sDateiInhalt, 2) = vbCrLf
                                intLen = intLen - 2
                                sDateiInhalt = Left(sDateiInhalt, intLen)
                            End While

                            ' If nothing is left, because the last record was deleted, no temp
                            ' file is written. fErg alone lets the original file be deleted below
                            ' without a rename, so the list file disappears.
                            If intLen > 0 Then
                                sTMPDateiname2 = sTMPDateiname & ".tmp"
                                fTMPNr2 = FreeFile()
                                FileOpen(fTMPNr2, sTMPDateiname2, OpenMode.Output, OpenAccess.Default, OpenShare.LockReadWrite)

                                If Erg = 0 Then

                                    PrintLine(fTMPNr2, sDateiInhalt)
                                    FileClose(fTMPNr2)
                                    fTMPNr2 = 0
                                    bNamenAngehängt = True
                                    fErg = True
                                End If
                            Else
                                fErg = True
                            End If
                        End If

                        If fnr20 > 0 Then
                            ' The original must be closed before it can be deleted and replaced.
                            FileClose(fnr20)
                            fnr20 = 0
                        End If

                        If bNamenAngehängt Or fErg Then

                            If RARuntime.Instance.RAFileExist(sTMPDateiname) Then
                                Anzahl_Fehlversuche = 0
                                While True

                                    ' If the file survives Kill, error 70 is raised and handled by
                                    ' fehler_2's wait-and-retry logic.
                                    Kill(sTMPDateiname)

                                    If RARuntime.Instance.RAFileExist(sTMPDateiname) <> 0 Then
                                        Err.Raise(70, , "Zugriff verweigert")

                                    Else
                                        Exit While

                                    End If
                                End While

                            End If

                            If bNamenAngehängt Then
                                'Datei umbenennen
                                Rename(sTMPDateiname2, sTMPDateiname)
                                ' A missing target after the rename raises error 53. fehler_2
                                ' reports it with the source and target names.
                                If RARuntime.Instance.RAFileExist(sTMPDateiname) = 0 Then Err.Raise(53, , , , )
                            End If

                        End If
                    End If

                Else

                    ' In this route, errors are ignored, and a failed open skips the whole write
                    ' via ende.
                    On Error Resume Next

                    fnr1 = FreeFile()

                    FileOpen(fnr1, PFADNAM_alterDatei, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)

                    If Err.Number = 0 Then
                        lIn = LOF(fnr1)

                        sDateiInhalt = New String(" "c, lIn)
                        FileGet(fnr1, sDateiInhalt, 1, False)

                        packe_nam(ADR, tmpStr)

                        tmpStr2 = ADR.Nr.Trim
                        ' The lookup is the same two-step search as above: first the unpadded
                        ' "Nr|", then the five-wide right-aligned or "X" form.
                        If InStr(RARuntime.Instance.RADat(260), "AOCX") = 0 Then NRPos = InStr(vbCrLf & sDateiInhalt, vbCrLf & tmpStr2 & "|")
                        If InStr(RARuntime.Instance.RADat(260), "AOCX") > 0 Or NRPos = 0 Then

                            If CType(Val(tmpStr2), Double) > 99999 Then
                                'Die Nummer ist mehr als 99999, also muss mit einem X gespeichert werden.
                                tmpStr2 = "X" & RARuntime.Instance.RAMakeStringFromLong(CInt(Val(tmpStr2)))
                            End If

                            NRPos = InStr(vbCrLf & sDateiInhalt, vbCrLf & New String(" "c, 5 - Len(tmpStr2)) & tmpStr2)

                        End If

                        If NRPos > 0 Then
                            FREND = NRPos
                            ' FREND points at the old record's CRLF, not past it. The new line is
                            ' inserted without its own CRLF and reuses the old terminator.
                            FREND = InStr(FREND + 1, sDateiInhalt, vbCrLf)

                            If Löschen Then
                                'Adresse löschen
                                sDateiInhalt = Mid(sDateiInhalt, 1, NRPos - 1) & Mid(sDateiInhalt, FREND)

                            Else
                                sDateiInhalt = Mid(sDateiInhalt, 1, NRPos - 1) & tmpStr & Mid(sDateiInhalt, FREND)

                            End If

                        Else
                            If Not Löschen Then
                                'String anhängen
                                sDateiInhalt = sDateiInhalt & tmpStr & vbCrLf
                            End If
                        End If

                        fnr2 = FreeFile()

                        FileOpen(fnr2, PFADNAM_alterDatei & ".tmp", OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)

                        If Res = 0 Then
                            FilePut(fnr2, sDateiInhalt, 1, False)
                            FileClose(fnr2)
                            fErg = True
                        End If

                        FileClose(fnr1)

                        If fErg Then
                            If RARuntime.Instance.RAFileExist(PFADNAM_alterDatei) <> 0 Then Kill(PFADNAM_alterDatei & ".")
                            Rename(PFADNAM_alterDatei & ".tmp", PFADNAM_alterDatei)
                        End If
                    Else
                        GoTo ende
                    End If
                End If


                If Not neueFreigabeVersucht Then
                    ' InStr > 1 means "Oberlandesgericht" occurs after the first character. The
                    ' current lock is released, and the method restarts at versuche for the file
                    ' "o" in the same folder. neueFreigabeVersucht forces the temp-file route and
                    ' blocks a third pass.
                    If InStr(NAM_inhalt, "Oberlandesgericht") > 1 Then
                        OGSperre.Entsperren(Dateiname & "-DAT")
                        Dateiname = "o"
                        PFADNAM_alterDatei = System.IO.Path.Combine(RARuntime.Instance.RAStripFilename(PFADNAM_alterDatei), Dateiname)
                        neueFreigabeVersucht = True
                        GoTo versuche
                    End If
                End If
            End If

            ' In the append route, the packed line is written to the end of the list at the data
            ' path, or at msNamenslistenPath & Dateiname when that path is set.
            packe_nam(ADR, tmpStr)

            If Not mbNamenslistenSchnellschreiben Then
                fnr1 = FreeFile()

                If Len(msNamenslistenPath) = 0 Then
                    FileOpen(fnr1, PFADNAM_alterDatei, OpenMode.Append)
                Else
                    'Namensliste in adresspfad öffnen.
                    FileOpen(fnr1, msNamenslistenPath & Dateiname, OpenMode.Append)
                End If
                'Zeile in Namensliste schreiben
                PrintLine(fnr1, tmpStr)
                FileClose(fnr1)

                ' The same "Oberlandesgericht" rule as above applies here. The line is also
                ' appended to "o", under its own lock "o-DAT", with the same 100 ms / ten-failure
                ' retry scheme.
                If InStr(NAM_inhalt, "Oberlandesgericht") > 1 Then

                    Dim anzVersuche As Int32 = 0
                    Dim OGLockFile As String
                    Dim OLGSperre As SperrenClass

                    sTMPDateiname = "o"
                    OGLockFile = sTMPDateiname & "-DAT"
                    sTMPDateiname = System.IO.Path.Combine(RARuntime.Instance.RAStripFilename(PFADNAM_alterDatei), sTMPDateiname)

                    OLGSperre = New SperrenClass

                    OLGSperre.bMitEigenemUnterverzeichnis = True
                    ' The text records the current user and the time, for display to anyone who
                    ' finds the lock taken.
                    OLGSperre.sAlternativerText = "Die Datei " & sTMPDateiname & " wird zur Zeit vom Benutzer " & rabenutzer.lNummer & " (" & rabenutzer.sName & ") " & "seit dem " & Format(Now, "dd.MM.yyyy HH:mm:ss") & " Uhr bearbeitet."

                    If Len(msNeuerDatenPath) > 0 Then
                        OLGSperre.sAlternativerPath = msNeuerDatenPath
                    End If

og_sperren:

                    If OLGSperre.Sperren(OGLockFile) Then

                        fnr20 = FreeFile()
                        FileOpen(fnr20, sTMPDateiname, OpenMode.Append, OpenAccess.Write, OpenShare.LockReadWrite)
                        PrintLine(fnr20, tmpStr)
                        FileClose(fnr20)

                        OLGSperre.Entsperren(OGLockFile)
                        GoTo bereich_ende

                    Else

                        If anzVersuche > 10 Then
                            msgtext = OLGSperre.SperrInfoLesen(OGLockFile)

                            If (MsgBox(msgtext, MsgBoxStyle.OkCancel Or MsgBoxStyle.YesNo Or MsgBoxStyle.SystemModal, "RAAdressen.AdressenClass.schreibe_nam_datei") = MsgBoxResult.Retry) Then

                                anzVersuche = 0
                                GoTo og_sperren

                            Else
                                GoTo bereich_ende

                            End If
                        Else

                            RARuntime.Instance.RABSleep(100)
                            anzVersuche = anzVersuche + 1

                            GoTo og_sperren

                        End If

                    End If

                Else
                    GoTo bereich_ende

                End If

            End If

            ' In fast mode, one file number stays open in mlNamensListenFileNr across calls. It is
            ' closed and reopened only when the target file changes.
            If msAlterdateiname <> Dateiname Then
                msAlterdateiname = Dateiname
                FileClose(mlNamensListenFileNr)
                mlNamensListenFileNr = 0
                mlNamensListenFileNr = FreeFile()
                FileOpen(mlNamensListenFileNr, msNamenslistenPath & Dateiname, OpenMode.Binary, OpenAccess.Default, OpenShare.Default)
            End If

            ' Binary positions are 1-based, so LOF+1 writes just after the last byte. This amounts
            ' to an append without reopening the file.
            If LOF(mlNamensListenFileNr) = 0 Then
                FilePut(mlNamensListenFileNr, tmpStr & vbCrLf, 1)
            Else
                FilePut(mlNamensListenFileNr, tmpStr & vbCrLf, LOF(mlNamensListenFileNr) + 1)
            End If
            GoTo bereich_ende
        Else
            ' A failed lock is retried every 100 ms. From the twelfth attempt on, the lock
            ' holder's information is shown, and only Retry continues trying.
            If Anzahl_Fehlversuche > 10 Then

                If (RARuntime.Instance.RAMsgBoxEx(OGSperre.SperrInfoLesen(Dateiname & "-DAT"), CType(MsgBoxStyle.OkCancel Or MsgBoxStyle.YesNo, MsgBoxStyle), "32Adress.DLL Funktion: schreibe_nam_datei", "", 0)) = MsgBoxResult.Retry Then
                    Anzahl_Fehlversuche = 0
                    GoTo versuche
                Else
                    GoTo ende
                End If
            Else

                RARuntime.Instance.RABSleep(100)
                Anzahl_Fehlversuche = Anzahl_Fehlversuche + 1
                GoTo versuche

            End If
        End If

bereich_ende:

        ' The lock is released and ADR.Nam is set back to the value it had after null removal, so
        ' the caller gets the name unchanged.
        OGSperre.Entsperren(Dateiname & "-DAT")
        OGSperre = Nothing
        ADR.Nam = NAM_inhalt

ende:
1516:
        Exit Sub


fehler:

        ' Clearing msAlterdateiname and closing the held file number makes the next fast-mode
        ' write reopen its file.
        msAlterdateiname = String.Empty
        FileClose(mlNamensListenFileNr)
        mlNamensListenFileNr = 0

        ' Error 53 (file not found) creates the list file empty and resumes the failing statement.
        ' A path ending in a backslash is a folder, so the method gives up instead.
        If Err.Number = 53 Then
            fnr1 = FreeFile()
            If Right(PFADNAM_alterDatei, 1) <> "\" Then
                FileOpen(fnr1, PFADNAM_alterDatei, OpenMode.Output, OpenAccess.Default, OpenShare.LockReadWrite)
                FileClose(fnr1)
                Resume
            End If

            OGSperre = Nothing
            Exit Sub

        ElseIf Err.Number = 70 Then
            msgtext = "Die Datei " & PFADNAM_alterDatei & vbCrLf
            msgtext = msgtext & "wird gerade von einem anderem Benutzer bearbeitet." & vbCrLf
            msgtext = msgtext & "Es ist deshalb nicht möglich, Ihre Daten in" & vbCrLf
            msgtext = msgtext & "dieser Datei zu speichern. Wählen Sie >wiederholen<" & vbCrLf
            msgtext = msgtext & "um eine erneute Speicherung zu versuchen."

            ' Retry repeats the failing statement, and any other answer leaves through ende.
            Res = MsgBox(msgtext, CType(MsgBoxStyle.OkCancel Or MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, MsgBoxStyle), "Information")

            If Res = MsgBoxResult.Retry Then
                Resume
            Else
                Resume ende

            End If

        ElseIf (Err.Number = 55) Then

        Else


            MsgBox("Schreibe_Nam_Datei: " & Err.Description & Str(Err.Number) & vbCr & "Zeile: " & Erl() & vbCr & "Dateinummern: " & CStr(fnr1) & " " & CStr(fnr2) & vbCr & "Datei: " & PFADNAM_alterDatei, CType(MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, MsgBoxStyle))

        End If

        Resume ende

fehler_2:

        msgtext = "Fehler: " & Err.Number & vbCr & Err.Description & vbCr & "Zeile: " & Erl()

        Select Case Err.Number

            ' Open and permission conflicts in the rewrite route are retried after 100 ms. After
            ' more than ten failures the user decides, and declining falls through to the cleanup
            ' below.
            Case 55, 70
                If Anzahl_Fehlversuche > 10 Then
                    If MsgBox(msgtext, CType(MsgBoxStyle.OkCancel Or MsgBoxStyle.YesNo Or MsgBoxStyle.SystemModal, MsgBoxStyle), "RAAdressen.AdressenClass.schreibe_nam_datei") = MsgBoxResult.Retry Then
                        Anzahl_Fehlversuche = 0
                        Resume

                    End If
                Else

                    RARuntime.Instance.RABSleep(100)
                    Anzahl_Fehlversuche = Anzahl_Fehlversuche + 1
                    Resume

                End If

            ' Errors 53 and 58 come from the temp-file delete and rename, so the message names
            ' both files.
            Case 53, 58
                msgtext = msgtext & vbCr & "Quelle: " & sTMPDateiname2 & vbCr & "Ziel: " & sTMPDateiname
                MsgBox(msgtext, CType(MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, MsgBoxStyle), "RAAdressen.AdressenClass.schreibe_nam_datei")

            Case Else
                MsgBox(msgtext, CType(MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, MsgBoxStyle), "RAAdressen.AdressenClass.schreibe_nam_datei")

        End Select

aendung_ende:

        ' The handles are reset to 0 after a normal close, so only handles left open by an error
        ' are closed here.
        If fnr20 > 0 Then FileClose(fnr20)
        If fTMPNr2 > 0 Then FileClose(fTMPNr2)

    End Sub

#End Region

    ''' <summary>
    ''' Accepts an empty string as valid. Otherwise it requires eleven characters with a non-zero
    ''' first digit and numeric digits 1 to 10. At least one digit must occur more than once among
    ''' the first ten, and the product-chain check digit must equal digit 11. Each failure shows a
    ''' message and returns False.
    ''' </summary>
    Public Function AdressDLL_check_UST_Identifikationsnummer(ByVal lsUST_IDNr As String) As Boolean
        Dim StellenProd() As Short
        Dim Stelle As Integer
        Dim tmpStr As Short
        Dim tmpNum As Short
        Dim Produkt As Short
        Dim i As Integer
        Dim CharCode As Integer

        ' StellenProd(d) counts how often digit d occurs in positions 1 to 10.
        ReDim StellenProd(9)

        Produkt = 10

        AdressDLL_check_UST_Identifikationsnummer = False

        '    123456789 0
        'CH(X) _ _ _ _ _ _ _ _ _ P

        If Len(lsUST_IDNr) = 0 Then
            ' An empty number counts as valid, so an optional field can be left blank.
            AdressDLL_check_UST_Identifikationsnummer = True
            Exit Function
        End If

        If Len(lsUST_IDNr) <> 11 Then
            MsgBox("Identifikationsnummer muss 11-stellig sein.", MsgBoxStyle.Information)
            Exit Function
        End If

        If Mid(lsUST_IDNr, 1, 1) = "0" Then
            MsgBox("Identifikationsnummer falsch (1.Stelle muss ungleich Null sein).", MsgBoxStyle.Information)
            Exit Function
        End If

        For Stelle = 1 To 10
            CharCode = Asc(Mid(lsUST_IDNr, Stelle, 1))

            If CharCode < 48 Or CharCode > 57 Then
                MsgBox("Identifikationsnummer falsch (Nur numerische Eingaben zulässig).", MsgBoxStyle.Information)
                Exit Function
            End If
            ' tmpStr holds the digit value, already proven to be 0 to 9 by the character-code test
            ' above.
            tmpStr = CType(Mid(lsUST_IDNr, Stelle, 1), Int16)
            StellenProd(tmpStr) = CType(StellenProd(tmpStr) + 1, Int16)

            ' Each step adds the digit to the running value mod 10, with 0 taken as 10, then
            ' doubles it mod 11. Starting from 10, digit 8 gives (8+10) mod 10 = 8 and 16 mod 11 =
            ' 5. A following 6 gives 11 mod 10 = 1 and 2 mod 11 = 2.
            tmpNum = CType((tmpStr + Produkt) Mod 10, Int16)

            If tmpNum = 0 Then tmpNum = 10
            Produkt = CType((2 * tmpNum Mod 11), Int16)
        Next Stelle

        'Test ob eine Ziffer doppelt vorhanden ist.

        For i = 0 To 9
            ' The loop exits early at the first digit seen more than once. If none repeats, i ends
            ' at 10.
            If StellenProd(i) > 1 Then Exit For
        Next i
        'Wenn I größer als 9 ist, dann wurde alles durchlaufen.

        If i > 9 Then
            ' With i past 9, all ten digits differ. That is rejected, because a repeated digit is
            ' required.
            MsgBox("Identifikationsnummer falsch (An 1. bis 10 Stelle muss eine Ziffer doppelt vorhanden sein).", MsgBoxStyle.Information)
            Exit Function
        End If

        ' The check digit is (11 − final value) mod 10. A final value of 2 gives 9, and a final
        ' value of 1 gives 10 mod 10 = 0.
        tmpNum = CType((CType(11 - Produkt, Int16)) Mod 10, Int16)

        If tmpNum <> CType(Mid(lsUST_IDNr, 11, 1), Int16) Then
            MsgBox("Identifikationsnummer falsch (Prüfziffer falsch).", MsgBoxStyle.Information)
            Exit Function
        End If

        AdressDLL_check_UST_Identifikationsnummer = True

    End Function

End Class

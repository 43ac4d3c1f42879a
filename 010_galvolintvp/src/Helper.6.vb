' Helpers that resolve one DMS document record for a file path, start an external address-search
' program, pack attachment files into a temporary zip with a matching notice text, turn plain text
' into HTML, collect sub-file numbers and run small text checks. The largest routine,
' GetEAkteDokument, queries all records for a path and picks one by file number, document date and
' record ID. It then handles each remaining record: it lists its ID, re-saves it against a temp
' copy of its print file, or archives and deletes it, and it reports the totals in one message
' box. The zip builders and the notice-text builders come in pairs, one for plain paths and one
' for attachment objects, and the notice names the same archivName + ".zi_" file that the zip
' builder writes. Trace output is written only when the passed trace object's debug flag allows
' it.
Imports galvolin.common.contracts
Imports galvolin.stm

Partial Public Class Helper

    ''' <summary>
    ''' Returns Nothing for an empty Dateiname. When either parameter check passes, several hits for
    ''' one path are narrowed to one winner and the other records are cleaned up. Otherwise the
    ''' first hit is returned as is. sOutIds receives the comma-separated IDs of the other records
    ''' that share the winner's date, and it is assigned only in the parameter branch.
    ''' </summary>
    Public Shared Function GetEAkteDokument(ByRef oXPTrace As galvolin.common.xptrace.XPTrace, _
                                                 ByVal Dateiname As String, _
                                                 ByVal sAktenNr As String, _
                                        Optional ByRef sOutIds As String = Nothing) As bu.dms.Data.DMSDocument
        Dim oEAkte As bu.dms.Data.DMSDocument
        Dim i As Integer

        Dim lRecordID As Integer
        Dim oDMSdoc As bu.dms.Data.DMSDocumentFields
        Dim bVerglChildAkte As Boolean
        Dim bFlgWeiter As Boolean
        Dim dDatum As DateTime
        Dim sNeueAkte As String = String.Empty
        ' These counters and i feed the closing message. lEinAkteOK counts records re-saved
        ' against a temp copy, lEinAkteDel counts records removed, and i counts other records that
        ' share the winner's date.
        Dim lEinAkteOK As Integer
        Dim lEinAkteDel As Integer
        Dim sMsg As String
        Dim bFlgSaveVorlage As Boolean
        Dim sPDFPath As String
        Dim sPDFDocPfad As String
        Dim colPDF As List(Of String)

        ' Archivierungsdaten feststellen, die noch gelöscht werden müssen
        Dim sDocName As String
        ' Ergebnisse holds the hit count and is reused in the message text after the Using block
        ' ends.
        Dim Ergebnisse As Integer

        oEAkte = Nothing

        If String.IsNullOrEmpty(Dateiname) Then Return oEAkte

        ' The winner selection and cleanup run only when one of these two parameter checks passes;
        ' the Else branch just takes the first hit.
        If (AufParameterAktiv(20999, 0)) OrElse (AufParameterAktiv(20078, 0)) Then
            Using oList As New bu.dms.Data.DMSDocumentList
                Try
                    Ergebnisse = oList.QueryDocuments(Dateiname)
                Catch ex As Exception
                    If oXPTrace.RADebugFlag(XPtraceSysDebug.Exception) Then oXPTrace.Monitor("GetEAkteDokument", "QueryDocuments", ex.Message)
                    ' A failing query counts as zero hits, so the method returns Nothing instead
                    ' of throwing.
                    Ergebnisse = 0
                End Try
                Select Case Ergebnisse
                    Case 0
                        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("GetEAkteDokument", "kein Eintrag")
                    Case 1
                        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("GetEAkteDokument", "Eintrag gefunden")
                        ' The single hit is wrapped in a new DMSDocument, so the returned object
                        ' stays usable after oList is disposed.
                        oEAkte = New bu.dms.Data.DMSDocument(oList(0))
                    Case Is > 1
                        ' es wurden mehrere DMSDocument-Datensätze zu einem Pfad gefunden
                        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("GetEAkteDokument", Ergebnisse.ToString & " EINTRÄGE GEFUNDEN!")

                        ' lRecordID 0 means no candidate yet, so the first record in the loop is
                        ' always taken.
                        lRecordID = 0
                        If sAktenNr Is Nothing Then
                            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("GetEAkteDokument", "Akte nicht übergeben")
                            ' Nothing becomes an empty string so the Aktennummer comparisons below
                            ' can run; a record with an empty file number then counts as the
                            ' requested file.
                            sAktenNr = String.Empty
                        Else
                            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("GetEAkteDokument", "Akte: " & sAktenNr)
                        End If
                        ' A record of the requested file beats any record of another file. Within
                        ' the same group a later Dokumentdatum wins, and on equal dates the higher
                        ' RecordID wins. Example with sAktenNr "A" and records (5, A, day 1), (7,
                        ' B, day 2), (9, A, day 1): 5 is taken first, 7 is skipped because a
                        ' matching file is already held, and 9 wins on the date tie. With sAktenNr
                        ' "B", 7 replaces 5 and 9 is skipped.
                        For Each oDMSdoc In oList
                            If oXPTrace.RADebugFlag() Then
                                oXPTrace.Monitor("GetEAkteDokument", "Eintrag zur Akte " & oDMSdoc.Aktennummer)
                                oXPTrace.Monitor("GetEAkteDokument", "Dokumentdatum =" & oDMSdoc.Dokumentdatum.ToString)
                            End If

                            If lRecordID = 0 Then
                                ' eigener Fall (1. Durchgang)
                                bFlgWeiter = True
                                ' bVerglChildAkte records whether the current candidate belongs to
                                ' the requested file; once it is True, records of other files can
                                ' no longer win.
                                bVerglChildAkte = (oDMSdoc.Aktennummer = sAktenNr)

                                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("GetEAkteDokument", "nimm ersten: ID" & oDMSdoc.RecordID.ToString & " - " & oDMSdoc.Aktennummer)

                            ElseIf oDMSdoc.Aktennummer = sAktenNr Then
                                ' richtige Akte
                                If bVerglChildAkte = False Then
                                    bFlgWeiter = True
                                    bVerglChildAkte = True
                                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("GetEAkteDokument", "nimm besseren: ID" & oDMSdoc.RecordID.ToString & " (richtige Akte)")

                                ElseIf oDMSdoc.Dokumentdatum > dDatum Then
                                    bFlgWeiter = True
                                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("GetEAkteDokument", "nimm neueren: ID" & oDMSdoc.RecordID.ToString & " (richtige Akte)")
                                ElseIf oDMSdoc.RecordID > lRecordID AndAlso oDMSdoc.Dokumentdatum = dDatum Then
                                    bFlgWeiter = True
                                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("GetEAkteDokument", "nimm höheren: ID" & oDMSdoc.RecordID.ToString & " (richtige Akte)")
                                End If
                            Else
                                If bVerglChildAkte = False Then
                                    ' nicht die richtige Akte, jedoch richtige Akte noch nicht gefunden
                                    If oDMSdoc.Dokumentdatum > dDatum Then
                                        bFlgWeiter = True
                                        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("GetEAkteDokument", "nimm neueren: ID" & oDMSdoc.RecordID.ToString & " - " & oDMSdoc.Aktennummer)
                                    ElseIf oDMSdoc.RecordID > lRecordID AndAlso oDMSdoc.Dokumentdatum = dDatum Then
                                        bFlgWeiter = True
                                        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("GetEAkteDokument", "nimm höheren: ID" & oDMSdoc.RecordID.ToString & " - " & oDMSdoc.Aktennummer)
                                    End If
                                End If
                            End If

                            ' The winner is copied at once, and its ID and date become the bar
                            ' that later records must beat.
                            If bFlgWeiter Then
                                oEAkte = New bu.dms.Data.DMSDocument(oDMSdoc)
                                lRecordID = oEAkte.RecordID
                                dDatum = oEAkte.Dokumentdatum
                                bFlgWeiter = False
                            End If
                        Next

                        ' The second pass visits every record except the winner. A record with the
                        ' winner's date only has its ID collected. Any other record gets its print
                        ' file copied into the temp folder: the record is re-saved against that
                        ' copy when the copy succeeds, and archived and deleted when it does not.
                        For Each oDMSalt In oList
                            If lRecordID <> oDMSalt.RecordID Then
                                If dDatum = oDMSalt.Dokumentdatum Then
                                    sNeueAkte = sNeueAkte & "," & oDMSalt.RecordID.ToString
                                    i = i + 1
                                Else
                                    sDocName = oDMSalt.DateinameDruck
                                    sPDFDocPfad = Nothing
                                    If String.IsNullOrEmpty(sDocName) = False Then
                                        With galvolin.common.ramain.RARuntime.Instance
                                            ' A name without a drive colon is treated as relative
                                            ' and resolved against the data path.
                                            If sDocName.Contains(":") = False Then
                                                sDocName = .RAAddBackSlash(.RAPlatz.sDatPath) & sDocName
                                            End If
                                            If .RAFileExist(sDocName) Then
                                                sPDFDocPfad = .RAAddBackSlash(.RATempPath) & IO.Path.GetFileName(sDocName).ToUpper
                                                ' The temp target is deleted first, and the path is
                                                ' kept only if both the delete and the copy return
                                                ' 0. Kept paths go into colPDF for removal at the
                                                ' end.
                                                If clsPDF.LoescheDatei(sPDFDocPfad, "") = 0 Then
                                                    If BetterFileCopy(sDocName, sPDFDocPfad) <> 0 Then
                                                        sPDFDocPfad = Nothing
                                                    Else
                                                        If colPDF Is Nothing Then colPDF = New List(Of String)
                                                        colPDF.Add(sPDFDocPfad)
                                                    End If
                                                Else
                                                    sPDFDocPfad = Nothing
                                                End If
                                            End If
                                        End With
                                    End If
                                    ' With a temp copy, the record is pointed at it, marked as
                                    ' Vorlage source and saved. Without one, it is deleted in
                                    ' Archivieren mode and, if it then reports Deleted, finally
                                    ' removed. lEinAkteDel counts a successful Delete even when
                                    ' the final removal does not happen.
                                    Using oDMSnachher As New bu.dms.Data.DMSDocument(oDMSalt)
                                        If String.IsNullOrEmpty(sPDFDocPfad) = False Then
                                            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("GetEAkteDokument", "Save: PDF to Archiv", sPDFDocPfad)
                                            oDMSnachher.Dateiname = sPDFDocPfad
                                            oDMSnachher.Quelle = bu.dms.Data.DMSDocument.EnumQuelle.Vorlage
                                            Try
                                                oDMSnachher.Save()
                                                lEinAkteOK = lEinAkteOK + 1
                                            Catch exc As Exception
                                                If oXPTrace.RADebugFlag(XPtraceSysDebug.Exception) Then oXPTrace.Monitor("GetEAkteDokument", "DMSDoc.Save", exc.Message)
                                            End Try
                                        Else
                                            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("GetEAkteDokument", "lösche Eintrag")
                                            If oDMSnachher.Delete(bu.dms.Data.DMSDocument.DeleteMode.Archivieren, False) Then
                                                lEinAkteDel = lEinAkteDel + 1
                                                If oDMSnachher.Deleted Then
                                                    oDMSnachher.FinalDelete()
                                                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("GetEAkteDokument", "Eintrag gelöscht")
                                                Else
                                                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("GetEAkteDokument", "löschen fehl", "Deleted = FALSE")
                                                End If
                                            Else
                                                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("GetEAkteDokument", "löschen fehl", "Delete = FALSE")
                                            End If
                                        End If
                                    End Using
                                End If
                            End If
                        Next

                    ' Reached only for a negative count.
                    Case Else
                        ' neu zur Sicherheit
                        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("GetEAkteDokument", "kein Eintrag (" & Ergebnisse.ToString & ")")
                End Select
            End Using

            ' The IDs were collected with a leading comma, so ",12,15" becomes "12,15".
            If sNeueAkte.Length > 0 Then sNeueAkte = sNeueAkte.Substring(1)
            sOutIds = sNeueAkte

            ' The message is shown only when the second pass touched at least one record. Example:
            ' lEinAkteOK 2, lEinAkteDel 1 and i 0 give "...2 wurden in eine Endfassung
            ' umgewandelt, einer wurde gelöscht (...), ", and the trailing ", " is then replaced
            ' by ".".
            If (lEinAkteOK + lEinAkteDel + i) > 0 Then
                'Aktenliste wurde ermittelt und wird gelöscht
                sMsg = "Es wurden mehrere Datensätze (" & Ergebnisse.ToString & ") zu diesem Dokument gefunden. "
                If lEinAkteOK > 0 Then
                    If lEinAkteOK > 1 Then
                        sMsg = sMsg & lEinAkteOK.ToString & " wurden"
                    Else
                        sMsg = sMsg & "Einer wurde"
                    End If
                    sMsg = sMsg & " in eine Endfassung umgewandelt, "
                    bFlgSaveVorlage = True
                End If
                If lEinAkteDel > 0 Then
                    If lEinAkteDel > 1 Then
                        sMsg = sMsg & lEinAkteDel.ToString & " wurden gelöscht (weil zugehörige Dokumente nicht mehr vorhanden sind), "
                    Else
                        ' The lowercase "e" is used when a converted-records clause already
                        ' precedes this one in the sentence.
                        sMsg = sMsg & IIf(bFlgSaveVorlage, "e", "E").ToString & "iner wurde gelöscht (weil das zugehörige Dokument nicht mehr vorhanden ist), "
                    End If
                    bFlgSaveVorlage = True
                End If
                If i > 0 Then
                    ' i + 1 counts the winner together with the records that share its date.
                    sMsg = sMsg & CStr(i + 1) & " davon verweisen auf dieses geöffnete Dokument."
                    ' This clause already ends with a period, so the comma trimming below must be
                    ' skipped.
                    bFlgSaveVorlage = False
                End If
                If bFlgSaveVorlage Then
                    ' Cuts the trailing ", " left by the last clause and closes the sentence.
                    sMsg = sMsg.Substring(0, sMsg.Length - 2) & "."
                End If

                ZeigeRAMsgBox(sMsg, True, "Dokument überspeichern")
            End If
        Else
            ' Exceptions from QueryDocuments are not caught in this branch, and the sOutIds
            ' argument is left as the caller passed it.
            Using oList As New bu.dms.Data.DMSDocumentList
                oList.QueryDocuments(Dateiname)
                If (oList.Count > 0) Then oEAkte = New bu.dms.Data.DMSDocument(oList(0))
            End Using
        End If

        ' Temp copies are deleted only after all saves have run. colPDF is filled only in the
        ' parameter branch, so it is Nothing after the Else branch.
        If colPDF IsNot Nothing Then
            For Each sPDFPath In colPDF
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("GetEAkteDokument", "Lösche Datei:", sPDFPath)
                clsPDF.LoescheDatei(sPDFPath, "")
            Next
        End If

        Return oEAkte
    End Function

    ''' <summary>
    ''' Returns False only when starting the program throws. When neither the direct-version check
    ''' nor an existing launcher path succeeds, nothing is started and the result is still True.
    ''' </summary>
    Public Shared Function StartBeaAdresssuche(oXPTrace As galvolin.common.xptrace.XPTrace) As Boolean
        Dim bFlgOK As Boolean
        bFlgOK = False
        Dim AktuelisDirectVersion = RAisRunningAsDirectVersion()
        Dim sFileName As String = Nothing
        If oXPTrace.RADebugFlag(XPtraceSysDebug.FunctionCall) Then oXPTrace.Monitor("StartBeaAdresssuche")

        If AktuelisDirectVersion = True Then
            bFlgOK = True
        Else
            sFileName = GetPathExeRa(True)
            If (String.IsNullOrEmpty(sFileName) = False) AndAlso (IO.File.Exists(sFileName)) Then
                bFlgOK = True
            End If
        End If
        If bFlgOK Then
            Dim oProcess As Process
            ' The tool is looked up in the program directory returned by GetRANETProgramDir.
            Dim sStarter = IO.Path.Combine(GetRANETProgramDir(), "Selvolio.Bea.Adresssuche.Wpf.exe")
            Dim oStartInfo As System.Diagnostics.ProcessStartInfo
            Try
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("StartBeaAdresssuche", "Selvolio.Bea.Adresssuche.Wpf.exe")
                oStartInfo = New System.Diagnostics.ProcessStartInfo()
                ' If the tool exists, it is started directly and hidden. In a non-direct version,
                ' the launcher from GetPathExeRa is started instead, with the tool path passed in
                ' the /XShellEx argument. In a direct version without the tool, only the message
                ' is shown; the following Start then has no file name and throws, and the catch
                ' returns False.
                If IO.File.Exists(sStarter) Then
                    oStartInfo.UseShellExecute = True
                    oStartInfo.FileName = sStarter
                    oStartInfo.CreateNoWindow = True
                    oStartInfo.WindowStyle = ProcessWindowStyle.Hidden
                Else
                    If AktuelisDirectVersion = True Then
                        ZeigeRAMsgBox(String.Concat("Funktion kann nicht ausgeführt werden, weil die Exe ", sStarter, " nicht vorhanden ist."), True, "Start Bea-Adresssuche")
                    Else
                        oStartInfo.Arguments = " /XShellEx=""" & sStarter & """"
                        oStartInfo.UseShellExecute = True
                        oStartInfo.FileName = sFileName
                        oStartInfo.CreateNoWindow = True
                        oStartInfo.WindowStyle = ProcessWindowStyle.Hidden
                    End If
                End If
                oProcess = New Process()
                oProcess.StartInfo = oStartInfo
                oProcess.Start()
                ' WaitForExit blocks the caller until the started program ends.
                oProcess.WaitForExit()
                If Not (oProcess Is Nothing) Then
                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("StartBeaAdresssuche", "Start initiated")
                Else
                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("StartBeaAdresssuche", "Selvolio.Bea.Adresssuche.Wpf.exe", "Start failed")
                    Return False
                End If
            Catch ex As Exception
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("StartBeaAdresssuche", "Start failed completely", ex.Message)
                Return False
            End Try
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns an empty string for Nothing. Otherwise it writes archivName + ".zi_" into a fresh
    ''' folder under the temp path, named by an uppercase hyphen-free GUID, so CreateNew does not
    ''' collide with an existing file. Entries keep only the file name, and an empty list still
    ''' produces an empty archive. Deleting the file and its folder is left to the caller.
    ''' </summary>
    Public Shared Function GetTempZipFileArchiv(anlagen As List(Of String), archivName As String) As String
        If anlagen Is Nothing Then Return String.Empty
        Dim ziTempFile As String = System.IO.Path.GetTempPath + Guid.NewGuid.ToString("N").ToUpper
        System.IO.Directory.CreateDirectory(ziTempFile)
        ziTempFile = System.IO.Path.Combine(ziTempFile, archivName + ".zi_")
        Using stream As New System.IO.FileStream(ziTempFile, IO.FileMode.CreateNew)
            Using archive As New IO.Compression.ZipArchive(stream, IO.Compression.ZipArchiveMode.Create)
                For Each anlage In anlagen
                    IO.Compression.ZipFileExtensions.CreateEntryFromFile(archive, anlage, IO.Path.GetFileName(anlage))
                Next
            End Using
        End Using
        Return ziTempFile
    End Function

    ''' <summary>
    ''' Same as the overload for plain paths, with each entry read from the attachment's Dateipfad.
    ''' </summary>
    Public Shared Function GetTempZipFileArchiv(anlagen As List(Of Selvolio.beA.Export.Anlage), archivName As String) As String
        If anlagen Is Nothing Then Return String.Empty
        Dim ziTempFile As String = IO.Path.GetTempPath + Guid.NewGuid().ToString("N").ToUpper()
        System.IO.Directory.CreateDirectory(ziTempFile)
        ziTempFile = System.IO.Path.Combine(ziTempFile, archivName + ".zi_")
        Using stream As New System.IO.FileStream(ziTempFile, IO.FileMode.CreateNew)
            Using archive As New IO.Compression.ZipArchive(stream, IO.Compression.ZipArchiveMode.Create)
                For Each anlage In anlagen
                    IO.Compression.ZipFileExtensions.CreateEntryFromFile(archive, anlage.Dateipfad, IO.Path.GetFileName(anlage.Dateipfad))
                Next
            End Using
        End Using
        Return ziTempFile
    End Function

    ''' <summary>
    ''' Builds the notice matching GetTempZipFileArchiv: the archive name, one "- name" line per
    ''' attachment and a hint to rename .zi_ to .zip. Returns an empty string for Nothing, so it can
    ''' be appended to a text unconditionally.
    ''' </summary>
    Public Shared Function GetTempZipFileArchivHinweisText(anlagen As List(Of String), archivName As String) As String
        Dim text As String = String.Empty
        If anlagen IsNot Nothing Then
            text = Environment.NewLine + Environment.NewLine + "Folgende Datei ist als Anlage beigefügt: " + archivName + ".zi_" + Environment.NewLine + Environment.NewLine
            text = text + "Inhalt:" + Environment.NewLine
            For Each anlage In anlagen
                text = text + "- " + System.IO.Path.GetFileName(anlage) + Environment.NewLine
            Next
            text = text + Environment.NewLine + "Damit das ZIP-Archiv (komprimierte Dateien) entpackt und die darin enthaltenen Dokumente gelesen werden können, ist die Anlage *.zi_ zu speichern und in *.zip umzubenennen."
        End If
        Return text
    End Function

    Public Shared Function GetTempZipFileArchivHinweisText(anlagen As List(Of Selvolio.beA.Export.Anlage), archivName As String) As String
        Dim text As String = String.Empty
        If anlagen IsNot Nothing Then
            text = Environment.NewLine + Environment.NewLine + "Folgende Datei ist als Anlage beigefügt: " + archivName + ".zi_" + Environment.NewLine + Environment.NewLine
            text = text + "Inhalt:" + Environment.NewLine
            For Each anlage In anlagen
                text = text + "- " + System.IO.Path.GetFileName(anlage.Dateipfad) + Environment.NewLine
            Next
            text = text + Environment.NewLine + "Damit das ZIP-Archiv (komprimierte Dateien) entpackt und die darin enthaltenen Dokumente gelesen werden können, ist die Anlage *.zi_ zu speichern und in *.zip umzubenennen."
        End If
        Return text
    End Function

    Public Shared Function TextToHtml(ByVal text As String) As String
        ' Encoding first keeps the <br> and &nbsp; added below from being escaped.
        text = System.Web.HttpUtility.HtmlEncode(text)
        ' All line endings are folded to CR first so each one becomes exactly one <br>. Example:
        ' "a" CRLF "b" LF "c" becomes "a<br>" CRLF "b<br>" CRLF "c".
        text = text.Replace(Chr(13) & Chr(10), Chr(13))    ' CR + LF durch CR ersetzen
        text = text.Replace(Chr(10), Chr(13))        ' LF durch CR ersetzen
        text = text.Replace(Chr(13), "<br>" & Chr(13) & Chr(10))
        ' Replacement does not overlap: three spaces become " &nbsp; ", so runs of spaces keep
        ' their width in HTML.
        text = text.Replace("  ", " &nbsp;")
        Return text
    End Function

    ''' <summary>
    ''' Sub-file numbers are built from the main file number, a dash and the 1-based position in
    ''' colUnterAkteAlteStruktur, not from the entry's own sAktenNr. Only numbers that load as a
    ''' file with a non-empty number are returned. If an exception stops the loop, the numbers found
    ''' so far are still returned.
    ''' </summary>
    Public Shared Function GetUnterAkten(ByRef oAktenroutinen As clsAktenroutinen, _
                                          ByRef oHauptAkte As clsAkte, _
                                          ByRef oXPTrace As galvolin.common.xptrace.XPTrace) As String()

        Dim colUnterAkten As List(Of String) = Nothing

        Dim oUnterAkte As clsAkte
        Dim oUnterAkteEintrag As clsUnterakte
        Dim colAkt As System.Collections.Generic.List(Of clsUnterakte)
        Dim sNextAktenNr As String
        Dim lIndex As Integer
        Dim oLoadAkte As AktenLesenMitVertrauensstellung = Nothing
        Try
            If oHauptAkte.colUnterAkteAlteStruktur IsNot Nothing Then
                ' Without an oAktenroutinen instance, a new AktenLesenMitVertrauensstellung loads
                ' the files instead.
                If oAktenroutinen Is Nothing Then oLoadAkte = New AktenLesenMitVertrauensstellung

                colUnterAkten = New List(Of String)
                colAkt = oHauptAkte.colUnterAkteAlteStruktur
                lIndex = 0

                For Each oUnterAkteEintrag In colAkt
                    ' The index also advances for empty entries so positions stay aligned. With
                    ' main number "100" and entries [X, empty, Y], "100-1" and "100-3" are probed.
                    lIndex = lIndex + 1

                    If (oUnterAkteEintrag IsNot Nothing) AndAlso (String.IsNullOrEmpty(oUnterAkteEintrag.sAktenNr) = False) Then
                        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("GetUnterAkten", "Next: " + oUnterAkteEintrag.sAktenNr)
                        sNextAktenNr = oHauptAkte.sAktennummer & "-" & lIndex.ToString
                        If oLoadAkte IsNot Nothing Then
                            oUnterAkte = oLoadAkte.GetAkte(sNextAktenNr)
                        Else
                            oUnterAkte = oAktenroutinen.getakte_net(sNextAktenNr, clsAktenroutinen.raEnumlleseart.RaAlleDatenLesen, False)
                        End If

                        If (oUnterAkte IsNot Nothing) AndAlso (String.IsNullOrEmpty(oUnterAkte.sAktennummer) = False) Then
                            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("GetUnterAkten", "Add: " + sNextAktenNr)
                            colUnterAkten.Add(sNextAktenNr)
                        Else
                            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("GetUnterAkten", sNextAktenNr & " nicht angelegt!")
                        End If
                    Else
                        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("GetUnterAkten", oHauptAkte.sAktennummer & "-" & lIndex.ToString & " fehlt!")
                    End If
                Next
                oUnterAkte = Nothing
            End If
        Catch exc As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Exception) Then oXPTrace.Monitor("GetUnterAkten", "ERR", exc.Message)
        End Try

        ' An empty result comes back as Nothing rather than an empty array, so callers must check
        ' for Nothing.
        Dim sAkten() As String = Nothing
        If (colUnterAkten IsNot Nothing) AndAlso (colUnterAkten.Count > 0) Then
            sAkten = colUnterAkten.ToArray
            colUnterAkten.Clear()
            colUnterAkten = Nothing
        End If

        Return sAkten
    End Function

    Public Shared Function AnredeMitKommaOderAusrufezeichen() As String
        ' Returns "!" when runtime value 146 contains "100", otherwise ",".
        Return IIf(galvolin.common.ramain.RARuntime.Instance.RADat(146).Contains("100"), "!", ",").ToString
    End Function

    Public Shared Function GetStandardAnrede() As String
        ' The greeting takes its closing punctuation from the setting checked above.
        Return "Sehr geehrte Damen und Herren" & AnredeMitKommaOderAusrufezeichen()
    End Function

    ''' <summary>
    ''' Returns False for an empty name even when sNotiz carries the marker. The name is compared in
    ''' lowercase: "gericht", "sanwaltschaft" or "bundesfinanzhof" anywhere in it, or "olg " or "gbh
    ''' " only at its start. Example: "OLG Mitte" gives True, "Das OLG" gives False.
    ''' </summary>
    Public Shared Function HandeltEsSichUmEinGerichtOderSo(ByVal sName As String, Optional sNotiz As String = "") As Boolean
        HandeltEsSichUmEinGerichtOderSo = False

        If String.IsNullOrEmpty(sName) = False Then
            sName = sName.ToLower

            If (sName.Contains("gericht")) Then Return True

            If (sName.Contains("sanwaltschaft")) Then Return True

            If (sName.IndexOf("olg ") = 0) OrElse (sName.IndexOf("gbh ") = 0) Then
                Return True
            End If

            If (sName.Contains("bundesfinanzhof")) Then Return True

            ' CompareMethod.Text makes this marker search case-insensitive.
            If (InStr(1, sNotiz, "ERV-Gerichtskennzahl:", CompareMethod.Text) > 0) Then Return True
        End If
    End Function


    ''' <summary>
    ''' Parses the whole string, or else the part before the first comma or period: "12,7" gives 12
    ''' and "3.9" gives 3. When every parse fails, TryParse leaves result at 0. defaultValue is
    ''' returned only on an exception, for example for Nothing, where Contains throws after TryParse
    ''' has returned False.
    ''' </summary>
    Private Shared Function ParseInteger(value As String, defaultValue As Integer) As Integer
        Try
            Dim result = -1
            If Integer.TryParse(value, result) = False Then
                If value.Contains(",") Then
                    Integer.TryParse(value.Split(CChar(","))(0), result)
                ElseIf value.Contains(".") Then
                    Integer.TryParse(value.Split(CChar("."))(0), result)
                End If
            End If
            Return result
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function


End Class

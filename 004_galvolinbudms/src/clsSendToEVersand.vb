Imports System.Threading
Imports galvolin.bu.dms.Data
Imports galvolin.common.ramain
Imports galvolin.common.[out].General.FileSystem

''' <summary>
''' Versand von Dokumenten bzw. Akte an eVersand FTP Tresor
''' </summary>
Public Class clsSendToEVersand

    Private _AutoResetContentAfterSend As Boolean = True
    Private _KeepFilesAfterSend As Boolean = False
    Private _SendFileFormat As DMSDocument.FileCopyType = DMSDocument.FileCopyType.PDF

    Private _bSendResult As Boolean = False

    Private _aktenNr As Aktennummer = Nothing
    Private _lstDocs As New List(Of DMSDocumentFields)

    Private Shared _tracer As New clsTraceNet("clsSendToEVersand")

    Public Sub New(sPoolpath As String, sAkte As String)
        _aktenNr = New Aktennummer(sPoolpath, sAkte)
    End Sub

    Public Sub New(aktenNr As Aktennummer)
        _aktenNr = aktenNr
    End Sub

    ''' <summary>
    ''' Wenn True, wird die Liste der zu versendenden Dokumente nach dem Senden rucksetzt (Versand jedes Dokuments einzeln möglich);
    ''' ohne Reset besteht die Liste 'ewig' bis zum Reset 'ResetDocList()' fort (Versand mehrerer Dokument- bzw. Aktenbestandteile).
    ''' </summary>        
    Public Property AutoResetContentAfterSend As Boolean
        Get
            Return _AutoResetContentAfterSend
        End Get
        Set(value As Boolean)
            _AutoResetContentAfterSend = value
        End Set
    End Property

    ''' <summary>
    ''' Wenn True, werden die Versandkopien der zu versendenden Dokumente nach dem Senden nicht wieder entfernt 
    ''' (um im Weiteren mehrfach verwendet zu werden). Nichtlöschung also u.U. z.B. bei Fehlern durch die eVersand-Schnittstelle.
    ''' </summary>
    Public Property KeepFilesAfterSend As Boolean
        Get
            Return _KeepFilesAfterSend
        End Get
        Set(value As Boolean)
            _KeepFilesAfterSend = value
        End Set
    End Property

    ''' <summary>
    ''' Festlegung des Dateiformats für versandt Dateien;
    ''' z.B.: v.a. technisch bedingt [aktuell keine Unterstützung der Office-Formate] PDF, alternativ Original
    ''' </summary>
    ''' <remarks>
    ''' Empfehlung: die 'original' zu versendenden Inhalte immer an die jeweilige Schnittstellenkapsel zusätzlich bereitstellen (wenn möglich, nicht erzwingen, nicht überflüssig)
    ''' </remarks>
    Public Property SendFileFormat As DMSDocument.FileCopyType
        Get
            Return _SendFileFormat
        End Get
        Set(value As DMSDocument.FileCopyType)
            _SendFileFormat = value
        End Set
    End Property

    ''' <summary>
    ''' True (und KeepFilesAfterSend=False): Versand erfolgreich und alle Versand-Dateien wurden gelöscht
    ''' </summary>        
    Public ReadOnly Property SendResult As Boolean       'ggf. halten wir es so (Durchleitung Status), besser Callback;
        Get
            Return _bSendResult
        End Get
    End Property

    ''' <summary>
    ''' Festgelegte Akte
    ''' </summary>
    Public Property TheAktenNr As Aktennummer
        Get
            Return _aktenNr
        End Get
        Set(value As Aktennummer)
            _aktenNr = value
        End Set
    End Property

    ''' <summary>
    ''' Hinzufügen eines Dokuments zur Liste der Dokumente, die mit der ausgewählte Akte versandt werden.
    ''' </summary>
    ''' <param name="doc"></param>
    Public Sub addDocument(doc As DMSDocumentFields)
        ' Contains uses the equality of DMSDocumentFields, so adding an equal document again
        ' has no effect.
        If Not _lstDocs.Contains(doc) Then
            _lstDocs.Add(doc)
        End If
    End Sub

    ''' <summary>
    ''' Zurücksetzen der Liste der gewählen Dokumente für eine Akte, wenn AutoResetContentAfterSend false.
    ''' </summary>
    Public Sub resetDocList()
        _lstDocs.Clear()
    End Sub

    ''' <summary>
    ''' Send Versand
    ''' </summary>
    Public Function send() As Boolean
        ' The result is whatever sendViaExe left in _bSendResult. sendViaExe resets it to
        ' False first.
        sendViaExe()
        Return _bSendResult                         'besser Callback
    End Function

    ''' <summary>
    ''' The result of send is discarded here, so callers cannot see whether the send worked.
    ''' </summary>
    Public Sub sendAsync()
        ' A new Thread is a foreground thread by default, so it keeps the process alive until
        ' send returns.
        Dim oThread As New System.Threading.Thread(AddressOf send)
        oThread.Start()
        ' Blocks the calling thread, possibly the UI thread, for one second.
        Threading.Thread.Sleep(1000)                'ggf. anpassen
    End Sub

    ''' <summary>
    ''' This is called by a '32DMS event to enforce the process is being run outside of the spooned environment.
    ''' </summary>
    Friend Shared Sub __outSourcedSend(aktenNr As Aktennummer, lstDocs As IEnumerable(Of DMSDocumentFields))
        Try
            _tracer.funcIn("Akte: {0}", aktenNr.Akte)

            ' Example: ids 12 and 15 give "/recordids:12,15". An empty list gives
            ' "/recordids:" and the program is still started.
            Dim r = String.Join(",", lstDocs.Select(Function(doc As DMSDocumentFields) doc.RecordID))
            Dim strExe As String = RARuntime.Instance.RAPlatz.sNETProgramDir.CombinePath("32dms.exe")
            ' Only the record ids are passed; the external program loads the documents itself.
            Dim p = String.Format("/p:SendToEVersand /akte:{0} /recordids:{1}", aktenNr.Akte, r)
            _tracer.logInfo("Param: {0}", p)
            StartExecutableInSpoonEnvironment(strExe, p)

            _tracer.funcOut("Akte: {0}", aktenNr.Akte)
        Catch ex As Exception
            ' Errors are only logged; the caller gets no signal.
            _tracer.logErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Vorbereitung des Parameters für die WCF-Versand-Exe; Erzeugung der Aktien
    ''' </summary>
    Private Function prepareSendParameter() As String
        ' Stays empty when an exception occurs, and sendViaExe then starts nothing.
        Dim result As String = String.Empty
        Try
            _tracer.funcIn("Akte: {0}, Pool: {1}, Dokumente: {2}", TheAktenNr.Akte, TheAktenNr.PoolPath, _lstDocs.Count)

            Dim sDataFileArea As String = String.Empty
            Dim theClonedDoc As DMSDocument
            Dim sDMSFile As String
            Dim sFriendlyName As String
            Using doc As New DMSDocument
                For Each cdoc As DMSDocumentFields In _lstDocs
                    ' Both names refer to the same single instance, which is overwritten by
                    ' Copy on every pass.
                    theClonedDoc = doc         'keine Clonen/Kopien -> "Aktie" ist einfache Referenz
                    theClonedDoc.Copy(cdoc)    'Kapselung der Kopien, die "richtige" Dokumentinstanz ermitteln
                    sFriendlyName = theClonedDoc.GetFriendlyFileName()
                    sDMSFile = theClonedDoc.GetDMSFile(SendFileFormat, sFriendlyName)   'ein Key/Akte kommt, der hinzuziehbar sein muß!
                    ' When the chosen SendFileFormat is not available, the original file is
                    ' requested under the same friendly name.
                    If String.IsNullOrEmpty(sDMSFile) OrElse Not IO.File.Exists(sDMSFile) Then
                        _tracer.logInfo("Doc: {0}, {1}, liefert keine Datei zurück (format: {2}), Original wird angefordert.", cdoc.RecordID, cdoc.Bemerkung, SendFileFormat)

                        sDMSFile = theClonedDoc.GetDMSFile(DMSDocument.FileCopyType.OrgFileCopy, sFriendlyName)
                    End If
                    ' Documents with no file in either format are logged and left out. The
                    ' rest are still sent.
                    If String.IsNullOrEmpty(sDMSFile) OrElse Not IO.File.Exists(sDMSFile) Then
                        _tracer.logErr("Doc: {0}, {1}, liefert keine Datei zurück (format: {2})", cdoc.RecordID, cdoc.Bemerkung, SendFileFormat)
                    Else
                        ' Paths are separated by "|". Example: -AktenNr=123
                        ' -Files="a.pdf|b.pdf" -KeepFiles=False
                        If sDataFileArea <> String.Empty Then
                            sDataFileArea &= "|"
                        End If
                        sDataFileArea &= sDMSFile
                    End If
                Next
            End Using
            ' The string is never empty on success, even with no files, so the exe is started
            ' with -Files="".
            result = String.Format("-AktenNr={0} -Files=""{1}"" -KeepFiles={2}", TheAktenNr.Akte, sDataFileArea, KeepFilesAfterSend)
        Catch ex As Exception
            _tracer.logErr(ex)
        Finally
            _tracer.funcOut("Akte: {0}, Pool: {1}, Param: {2}", TheAktenNr.Akte, TheAktenNr.PoolPath, result)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' hier als Arbeitsprozess realisiert -> STA Appartments ungünstig!
    ''' </summary>
    Private Sub sendViaExe()
        ' Resolved against the .NET program directory, not the working directory.
        Dim sPrgPath As String = "Selvolio.Central.EVersand.exe"                 ' Business = '7X', Central = '32' (Korrektur?)

        Try
            _tracer.funcIn("Akte: {0}, Pool: {1}, Dokumente: {2}", TheAktenNr.Akte, TheAktenNr.PoolPath, _lstDocs.Count)

            Dim sParam As String

            ' Reset before each attempt, so a value from an earlier send is never returned.
            _bSendResult = False
            sParam = prepareSendParameter()
            If Not String.IsNullOrEmpty(sParam) Then
                StartExecutableInSpoonEnvironment(
                    RARuntime.Instance.RAPlatz.sNETProgramDir.CombinePath(sPrgPath), sParam)
            Else
                _tracer.logInfo("Parameterfehler! Akte: {0}, Pool: {1}, Dokumente: {2}, Result: {3}", TheAktenNr.Akte, TheAktenNr.PoolPath, _lstDocs.Count, _bSendResult, sParam)
            End If

        Catch ex As Exception
            _tracer.logErr(ex)
            _tracer.logErr("Fehler! Akte: {0}, Pool: {1}, Dokumente: {2}, Result: {3}", TheAktenNr.Akte, TheAktenNr.PoolPath, _lstDocs.Count, _bSendResult)
        Finally
            _tracer.funcOut("Akte: {0}, Pool: {1}, Dokumente: {2}, Result: {3}", TheAktenNr.Akte, TheAktenNr.PoolPath, _lstDocs.Count, _bSendResult)
        End Try
    End Sub

End Class

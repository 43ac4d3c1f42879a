Imports galvolin.bu.dms.Data
Imports galvolin.common.out
Imports galvolin.common.out.General
Imports galvolin.common.out.FileConversion
Imports galvolin.bu.dms.Exceptions
Imports galvolin.bu.dms.DMSBlacklist
Imports System.Threading
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.common.ramain
Namespace DMSPreviewCreation
''' <summary>
''' 07.06.2014
''' Eine Hilfsklasse, damit wir den PDF Preview (für mehr Eigensschaftsbereiche, 
''' in unterschiedlichen Akten z.B.) leichter erstellen können.
''' Der PDFErstellungsprozess unterstützt jetzt ein Abbruch (per CancellationToken aber
''' auch per IsOnRunning Eigenschaft).
''' </summary>
''' <remarks></remarks>
Public Class CProAktePreviewCreator

    Public Event OnProgress As ProgressEventHandler
    Public Event OnInfo As InfoEventHandler
    Public Event OnError As ErrorEventHandler
    Public Event OnTaskComplete As InfoEventHandler

    Public Event OnPDFCreationSuccess As InfoEventHandler
    ''' <summary>
    ''' Convenience method for asynchronously invoking an event.  Automatically
    ''' calls EndInvoke to avoid leaking resources.
    ''' </summary>
    ''' <param name="[event]">Event to invoke.</param>
    ''' <param name="args">Event argument.</param>
    Public Shared Sub postEvent(eventRaiser As TEventRaiser,
                                args As EventArgs)
        ' BeginInvoke runs the raiser on a thread-pool thread, so handlers never run on the
        ' caller's or the UI thread, and Windows Forms handlers must marshal to the UI themselves.
        ' The args object is passed by reference: progress always posts the same _theProgressArgs
        ' instance, so a handler may see values already changed by later steps.
        eventRaiser.BeginInvoke(args, AddressOf DummyAsyncCallback, eventRaiser)
    End Sub

    Private Shared Sub DummyAsyncCallback(ar As IAsyncResult)
        ' EndInvoke must be called on the delegate that started the call. AsyncState carries that
        ' delegate for this reason.
        TryCast(ar.AsyncState, TEventRaiser).EndInvoke(ar)
    End Sub

    ''' <summary>
    ''' The raisers take EventArgs so they match TEventRaiser. Each one DirectCasts to its concrete
    ''' type, so posting the wrong args type throws InvalidCastException on the pool thread.
    ''' </summary>
    Protected Sub InfoEventRaiser(args As EventArgs)
        RaiseEvent OnInfo(Me, DirectCast(args, InfoEventArgs))
    End Sub

    Protected Sub ProgressEventRaiser(args As EventArgs)
        RaiseEvent OnProgress(Me, DirectCast(args, ProgressEventArgs))
    End Sub

    Protected Sub ErrorEventRaiser(args As EventArgs)
        Me._tracer.funcIn()
        RaiseEvent OnError(Me, DirectCast(args, ErrorEventArgs))
        Me._tracer.funcOut()
    End Sub

    Protected Sub TaskCompleteRaiser(args As EventArgs)
        RaiseEvent OnTaskComplete(Me, DirectCast(args, InfoEventArgs))
    End Sub

    Protected Sub PDFCreationSuccessRaiser(args As EventArgs)
        RaiseEvent OnPDFCreationSuccess(Me, DirectCast(args, InfoEventArgs))
    End Sub



    ''' <summary>
    ''' This is the shared signature that lets postEvent BeginInvoke any of the raisers.
    ''' </summary>
    Public Delegate Sub TEventRaiser(args As EventArgs)

    ''' <summary>
    ''' Seconds used when the profile has no OutputTimeOut entry.
    ''' </summary>
    Const C_DEF_TIMEOUT_IN_SEC As Long = 60

    ''' <summary>
    ''' IsOnRunning is accessed from the caller, the worker thread and the conversion pool thread.
    ''' The lock makes each single read or write see the latest value.
    ''' </summary>
    Private _IsOnRunningLock As New Object
    Private _IsOnRunning As Boolean = False

    Private _TheTimeOutInSec As Long

    ' Wenn der Eigenschaftsbereich "OCR (keine Volltextsuche)" vorliegt und dieser 
    ' Eigenschaftsbereich User-Felder zugeordnet hat, soll eine neue PDF Version erstellt
    ' werden. 23.06.2014
    Private _UseOCR As Boolean = False

    Private _bklstEventArgs As New CBlackListCaseEventArgs
    ''' <summary>
    ''' Consulted once per document in workerProc, by record ID and file number.
    ''' </summary>
    Private _theBlackList As New CDMSBlackList

    ''' <summary>
    ''' konstruktor mit der Übergabe einer Akte
    ''' </summary>
    ''' <param name="Akte"></param>
    ''' <remarks></remarks>
    Public Sub New(Akte As Aktennummer)
        Me._theAkte = Akte
        Me._tracer = New clsTraceNet("CProAktePreviewCreator")
        ' The timeout is read once per instance. Later profile changes reach this instance only if
        ' TheTimeOutInSec is set.
        TheTimeOutInSec = _getTimeout()
    End Sub


    Public Sub New(sAkte As String)
        Me._theAkte = New Aktennummer(sAkte)
        Me._tracer = New clsTraceNet("CProAktePreviewCreator")
        TheTimeOutInSec = _getTimeout()
    End Sub

    Private _theAkte As Aktennummer
    Public ReadOnly Property TheAkte() As String
        Get
            Return Me._theAkte.Akte()
        End Get
    End Property

    Public ReadOnly Property TheAktenNrObj() As Aktennummer
        Get
            Return Me._theAkte
        End Get
    End Property

    ''' <summary>
    ''' One ProgressEventArgs instance is reused for every progress event. TheCurrentProgress
    ''' returns that same instance, so setting Cancel on it makes shouldStop end the run.
    ''' </summary>
    Private _theProgressArgs As New ProgressEventArgs
    Public ReadOnly Property TheCurrentProgress() As ProgressEventArgs
        Get
            Return Me._theProgressArgs
        End Get
    End Property

    ''' <summary>
    ''' Ob der Vorgang gestartet ist
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IsOnRunning() As Boolean
        Get
            Dim running As Boolean
            SyncLock Me._IsOnRunningLock
                running = Me._IsOnRunning
            End SyncLock
            Return running
        End Get
        Set(value As Boolean)
            SyncLock Me._IsOnRunningLock
                Me._IsOnRunning = value
            End SyncLock
        End Set
    End Property


    ''' <summary>
    ''' die Zeitüberschreitungssperre für die Konvertierung;
    ''' zur Zeit eine Lokale Variable, wie die alte Methode es gehand hat, 
    ''' aber vielleich sollen wir es auch so, dass verschieden Akten nicht die gleiche Einstellung bekommen
    ''' -> eine nicht statisch Eigenschaft in diesem Block; Timeout ist aber sonst, 
    ''' hier ein hack um aus der statischen Methode den Wert nicht jedes mal noch einmal einzulesen.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TheTimeOutInSec() As Long
        Get
            Return Me._TheTimeOutInSec
        End Get
        Set(value As Long)
            Me._TheTimeOutInSec = value
        End Set
    End Property

    Public Property UseOCR() As Boolean
        Get
            Return _UseOCR
        End Get
        Set(value As Boolean)
            _UseOCR = value
        End Set
    End Property

    ''' <summary>
    ''' Synchroner Start d. PDF Generierung
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function startSync() As Boolean
        ' The synchronous run gets CancellationToken.None, so only the conditions checked by
        ' shouldStop can end it early.
        If Me.IsOnRunning Then
            Me.postInfoEvent("CProAktePreviewCreator wurde bereits gestartet!")
            Return False
        End If
        Return Me.workerProc(CancellationToken.None)
    End Function

    ''' <summary>
    ''' Asynchronous Start d. PDF Generierung
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function startAsync() As Boolean
        Dim ret As Boolean = False
        Me._tracer.funcIn(Me.TheAkte())
        Dim workedThread As Thread = Nothing
        Dim cts As CancellationTokenSource = Nothing
        Try
            If Me.IsOnRunning Then
                Me.postInfoEvent("CProAktePreviewCreator wurde bereits gestartet!")
                Return False
            End If
            ' The flag is set before the thread starts, so a second start call sees it. workerProc
            ' sets it again and clears it in its Finally.
            Me.IsOnRunning = True
            cts = New CancellationTokenSource
            ' workerProc takes an Object parameter so it binds to ParameterizedThreadStart. The
            ' token is boxed here and unboxed at 246.
            workedThread = New Thread(AddressOf workerProc)
            ' A background thread does not keep the process alive when the application exits.
            workedThread.IsBackground = True

            workedThread.Start(cts.Token)
        Catch ex As Exception
            Me._tracer.logErr(ex)
            If cts IsNot Nothing Then
                cts.Cancel()
            End If
            Me.postExceptionEvent(ex)
            If workedThread IsNot Nothing Then
                workedThread.Join()
            End If

        Finally
            ' Note: while it's usually a good way of thinking to 
            '       call Dispose casually, in this procedure it especially
            '       makes sure if function workerProc() is no
            '       longer waiting on the handle when it leaves..
            If cts IsNot Nothing Then
                cts.Dispose()
            End If

            Me._tracer.funcOut(Me.TheAkte())
        End Try
        Return ret
    End Function


    ''' <summary>
    ''' muss ein Object, da das Aufrufen einer Funktion mit einem konkreten Datentyp
    ''' mit einer Funktion die kein Parameter erwartet
    ''' nicht funktioniert (ThreadStart muss über ParameterizedThreadStart erzeugt werden).
    ''' Die Verarbeitung ist noch clsingle threaded,
    ''' d.H.: wir warten bei jedem PDF Creationtask auf den Rückgabe und
    ''' es wird noch nicht aum cache verklinkt.
    ''' </summary>
    ''' <param name="state"></param>
    ''' <remarks></remarks>
    Protected Function workerProc(state As Object) As Boolean
        Dim cancellationToken As CancellationToken = CType(state, CancellationToken)
        Dim bOK As Boolean = False
        Dim sMessage As String = String.Empty
        Dim fileName As String = String.Empty

        ' An empty or whitespace-only file number counts as success. No progress, info or
        ' task-complete events are posted.
        If String.IsNullOrEmpty(Me.TheAkte().Trim()) Then
            Me.IsOnRunning = False
            Return True
        Else
            ' This must run on the synchronous path too, because shouldStop treats a cleared flag
            ' as a stop request. Without it, startSync would stop at the first document.
            Me.IsOnRunning = True

            Me._tracer.funcIn(Me.TheAkte())
            Try

                ' Hier kommen wir in ein Zeitenproblem.
                ' Es ist so gewollt, dass bei einer Preview Aktion 
                ' das Dokument nicht verklinkt wird.
                ' Ich glaube wir sollten ein neue Klasse für lightweight
                ' abstrakte Resultatmengen gebrauchen. Vielleicht ist
                ' ein neuer DataReader nötig? Das ist so unabhängig
                ' wie möglich gemacht.
                ' 20.06.2014
                Using dataSource As DMSDocumentDataSourceBase =
                         DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
                    Using thelst As DMSDocumentList =
                                    New DMSDocumentList(dataSource)
                        Dim ja As Integer = 0
                        ja = thelst.QueryDocuments(Me.TheAktenNrObj())
                        ' A count of zero or less returns True from inside both Usings. The
                        ' Finally below still clears the flag and posts task completion.
                        If ja <= 0 Then
                            Return True
                        End If

                        ' The progress range is 0 to the list count. For example, 12 documents
                        ' give ProgressMax 12, and ProgressCurrent reaches 12 once every record
                        ' has been skipped, handled or logged as nameless.
                        Dim pea As ProgressEventArgs = Me._theProgressArgs
                        pea.InfoText = Me.TheAkte()
                        pea.ProgressMin = 0
                        pea.ProgressMax = thelst.Count()
                        pea.ProgressCurrent = 0
                        pea.DMSDocumentFields = Nothing
                        ' This clears a Cancel left over from an earlier run on this instance,
                        ' because the args object is reused.
                        pea.Cancel = False

                        Me.postEvent(AddressOf Me.ProgressEventRaiser,
                                     Me._theProgressArgs)

                        Dim i As Integer = 0
                        ' One DMSDocument is reused for the whole loop. Copy(dfield) overwrites
                        ' its fields for each record.
                        Using theDocument As New DMSDocument(dataSource)
                            sMessage = String.Format("PDF-Erstellung für Akte {0} ist gestartet.", Me.TheAkte())
                            Me._tracer.logInfo(sMessage)
                            For Each dfield As DMSDocumentFields In thelst
                                ' This throws OperationCanceledException, which the outer Catch
                                ' reports as an error event and bOK = False. A real token exists
                                ' only when the run came from startAsync.
                                cancellationToken.ThrowIfCancellationRequested()

                                ' A blacklisted record is counted, but no progress event is posted
                                ' for it. The next posted progress event carries the advanced
                                ' counter.
                                If Me._theBlackList.getItem(dfield.RecordID,
                                                            dfield.Aktennummer) IsNot Nothing Then
                                    ' Die ID steht in der Blacklist. Der eigentliche Dateiname steht nun in der Dateiname-Spalte.
                                    ' Damit für diesen Datensatz keine PDF-Dateien erstellt werden, wenn der Fortschritt abgebrochen wird
                                    ' und dieser Datensatz bereits verarbeitet, aber noch nicht über einen PDF-Viewer aufgerufen wurde.

                                    i = i + 1
                                    Me._theProgressArgs.ProgressCurrent = i
                                    Me.postInfoEvent(String.Format("Das Dokument (ID: {0}) steht in der Blacklist und wurde übersprungen.", dfield.RecordID),
                                                     dfield)

                                    Continue For
                                End If
                                fileName = dfield.Dateiname.ToString()
                                Me._theProgressArgs.DMSDocumentFields = dfield
                                Me._theProgressArgs.InfoText = String.Format("{0} prüfen...", fileName)
                                Me.postEvent(AddressOf Me.ProgressEventRaiser,
                                             Me._theProgressArgs)

                                ' Hier reicht das Kopieren mit DMSDocumentFields (sehr fein und abkapselt Eigenschaften statt theDocument.Copy(DMSDocument)!) 31.10.2013
                                cancellationToken.ThrowIfCancellationRequested()
                                If Not shouldStop() Then
                                    theDocument.Copy(dfield)

                                    If Not String.IsNullOrEmpty(dfield.Dateiname) Then
                                        ' Falls das Original nicht mehr vorhanden ist, alternative PDF aus dem OriginalDocument erstellen. 18.06.2014
                                        If CreateAltPDF4NonExistingOriginal(theDocument) = False Then
                                            ' A result of 3 ends the loop for all remaining
                                            ' documents.
                                            If Me.createPDFSync(dfield) = 3 Then
                                                Exit For
                                            End If
                                        End If
                                    Else
                                        ' A record with an empty file name is only logged, but it
                                        ' still advances the progress counter.
                                        Me._tracer.logErr("Datensatz ID={0} Dateiname ist leer", theDocument.RecordID)
                                    End If
                                Else
                                    sMessage = "PDFErstellung wurde abgebrochen."
                                    Me._tracer.logInfo(sMessage)
                                    Me.postInfoEvent(sMessage,
                                                     dfield)
                                    Exit For
                                End If

                                i = i + 1
                                Me._theProgressArgs.ProgressCurrent = i
                                Me.postEvent(AddressOf Me.ProgressEventRaiser,
                                             Me._theProgressArgs)
                            Next
                        End Using
                        ' in dieser stelle überteigt die Sperrinformation schon ihre Reichweite 
                        ' -> wir müssen das Ergebnis direkt verwerten
                        thelst.Clear()
                    End Using
                End Using

                ' Also reached when the loop ended through shouldStop, so a stopped run still
                ' returns True.
                bOK = True
            Catch ex As Exception
                bOK = False
                Me._tracer.logErr(ex)
                Me.postExceptionEvent(ex)
            Finally
                ' This runs on every path inside the Try, including the early Return at 275. The
                ' flag is cleared and OnTaskComplete is posted once per run. An empty file number
                ' skips both.
                Me.IsOnRunning = False

                sMessage = String.Format("PDF-Erstellung für Akte {0}", Me.TheAkte())
                Me._tracer.logInfo(sMessage)
                Me.postTaskCompleteEvent(sMessage,
                                         Nothing)
                Me._tracer.funcOut(Me.TheAkte())
            End Try
            Return bOK
        End If
    End Function

    ''' <summary>
    ''' Sanfter Stopp. du. GUI.
    ''' </summary>
    ''' <returns></returns>
    Protected Function shouldStop() As Boolean
        ' Or on Booleans evaluates all three operands on every call. Any one of them stops the
        ' run: the running flag cleared by a caller, Cancel set on the shared progress args, or
        ' the global stop flag in ExternCalls.
        Return Not Me.IsOnRunning Or _theProgressArgs.Cancel Or
               ExternCalls.StopCurrentOperationValue
    End Function

    ''' <summary>
    ''' 18.06.2014
    ''' Alternative PDF aus dem OriginalDocument erstellen, falls das Original nicht mehr vorhanden ist.
    ''' Siehe auch: CDMSPdfViewerNew.vb - bOKay = Me.OnlyPDFFileRelevant(doc)
    ''' (Warum? Sollte microsoft office nämlich instabil laufen, so ist der Benutzer verloren, da der
    ''' Vorgang in einer Endlosschleife stecken bleibt und nicht mehr ausser durch einem NT-Restart
    ''' auszumachen wäre.)
    ''' </summary>
    ''' <param name="doc"></param>
    ''' <returns></returns>
    Private Function CreateAltPDF4NonExistingOriginal(doc As DMSDocument) As Boolean
        ' Any exception is logged with record ID and both file names and reported as False, so
        ' workerProc continues with normal conversion.
        Try
            Dim filePath As String
            Dim dataSource As IDataSourceFileSystem = doc.DataSource()
            ' Without a data source, or with the original present, there is nothing to substitute.
            If dataSource Is Nothing OrElse dataSource.FileExists(doc.Dateiname) Then
                ' Original vorhanden. Keine Weiterbehandlung notwendig -> Ende. 
                Return False
            End If

            ' Original nicht vorhanden
            If String.IsNullOrEmpty(doc.DateinameDruck) Then
                ' With no print file name, the substitute PDF name is derived from the original
                ' name.
                filePath = doc.GetFilePath(doc.Dateiname, True)
            Else
                ' An existing print file means a viewable file is present, so no substitute is
                ' built.
                If dataSource.FileExists(doc.DateinameDruck) Then
                    Return False
                End If
                filePath = doc.GetFilePath(doc.DateinameDruck, True)
            End If

            ' For example, "brief.docx" becomes "brief.pdf". The comparison ignores case, so
            ' ".PDF" is kept as it is.
            If Not IO.Path.GetExtension(filePath).Equals(".pdf", StringComparison.CurrentCultureIgnoreCase) Then
                filePath = IO.Path.ChangeExtension(filePath, ".pdf")
            End If

            ' A substitute from an earlier run is not created again.
            If dataSource.FileExists(filePath) Then
                Return False
            End If

            ' Every file in this list is deleted in the Finally, whatever the outcome.
            Dim tmpFiles = New LinkedList(Of String)

            ' Im Datenquellen-Ordner existiert keine PDF-Datei und muss neu erstellt werden
            Dim tmpPdfFile = Global.galvolin.common.out.General.FileSystem.GetTempFile(".pdf", "CAP4_")
            tmpFiles.AddLast(tmpPdfFile)
            Dim errorMessage = "Das Dokument existiert nicht."
            Try
                ExternCalls.createErsatzPDF(doc, errorMessage, tmpPdfFile)
                If IO.File.Exists(tmpPdfFile) Then
                    'Die Erstellung war erfolgreich. Die PDF-Datei wird ins Datenquellenverzeichnis kopiert und die Datenbank wird angepasst.
                    doc.Dateiname = tmpPdfFile
                    ' Save must run before the Finally deletes the temporary file.
                    doc.Save()
                    Return True
                Else
                    ' No file was produced. False lets normal conversion be attempted.
                    Return False
                End If
            Finally
                For Each item In tmpFiles
                    Global.galvolin.common.out.General.FileSystem.KillFile(item, False)
                Next
            End Try

        Catch ex As Exception
            _tracer.logErr(ex)
            _tracer.logInfo("Error: DSNR: {0}, Dname: {1}, DnameDruck: {2}", doc.RecordID, doc.Dateiname, doc.DateinameDruck)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' PDF-Erstellung im caller Thread.
    ''' Hier muss unbedingt eben Timeout existieren weil Dokumente immer wieder hängen.
    ''' </summary>
    ''' <param name="doc"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function createPDFSync(doc As DMSDocumentFields) As Integer
        Me._tracer.funcIn()
        Dim ret As Integer = 0
        Using theDocument As DMSDocument =
                                New DMSDocument(doc)
            ' Without OCR, an up-to-date PDF needs no conversion, only the possible move of the
            ' original. With OCR, conversion always runs so that a new OCR version is produced.
            If Not Me.UseOCR AndAlso theDocument.isPDFUptodate() Then
                Me._deleteOriginalIfNecessary(theDocument)
                Return ret
            End If


            ' streng synchron aufgerufen, damit die Korrektheit der Transaktionsdaten garantiert bleibt.
            ' mit dieser Art und Weiße des Aufurufes werden auch Ausnahmen weitergeleitet.
            ' umgeleitet über eine Eventraiser.
            ' das result (das PDF Ergebnis) wird auch weitergeleitet
            Try
                ' createPDFAsync runs on a pool thread while this thread polls every 100 ms. The
                ' wait ends when the work item sets the flag or when shouldStop becomes True.
                Dim isFinished As Boolean = False

                ' Start a threadpool worker thread.
                ThreadPool.QueueUserWorkItem(Sub(state As Object)
                                                 Me.createPDFAsync(state)
                                                 isFinished = True
                                             End Sub, doc)

                ' Loop until worker thread has finished.
                '
                Do While Not isFinished
                    ' Put the current thread to sleep.
                    RARuntime.Instance.RABSleep(100)
                    ' Check to see if the user wants to cancel before
                    ' attempting another call to Sleep().
                    If Me.shouldStop() Then
                        ' Leaving the loop does not stop the pool thread. createPDFAsync may go on
                        ' converting and posting events after this method has returned.
                        Exit Do
                    End If
                Loop

            Catch ex As Exception
                Me._tracer.logErr(ex)
            End Try

        End Using

        Me._tracer.funcOut()
        Return ret
    End Function

    ''' <summary>
    ''' Function is designed ot be executed in a separate thread.
    ''' thread proc has only one parameter of type object.
    ''' Workfer thread allows only one paramter as type object.
    ''' </summary>
    ''' <param name="docfieldsobj">DMSDocumentFields datatype.</param>
    ''' <remarks></remarks>
    Protected Sub createPDFAsync(docfieldsobj As Object)
        Me._tracer.funcIn()

        Using theDocument As DMSDocument = New DMSDocument(CType(docfieldsobj, DMSDocumentFields))
            ' Internal exceptions of the data source become OnError events. The nested Try keeps a
            ' failure while reporting from being thrown back into the data source.
            Dim internalExceptionHandler = Sub(sender As Object, e As ExceptionEventArgs)
                                               Try
                                                   Me.postEvent(AddressOf ErrorEventRaiser, _GetErrorEventArgs(e,
                                                                CType(docfieldsobj, DMSDocumentFields)))
                                               Catch ex As Exception
                                                   Me._tracer.logErr(ex)
                                                   Try
                                                       Me.postExceptionEvent(ex,
                                                                         CType(docfieldsobj, DMSDocumentFields))
                                                   Catch ex1 As Exception
                                                       Me._tracer.logErr(ex1)
                                                   End Try

                                               End Try

                                           End Sub
            ' The handler is attached for this document only and removed in the outer Finally, so
            ' handlers do not pile up on the data source across documents.
            AddHandler theDocument.DataSource.OnInternalException, internalExceptionHandler

            Try
                Dim fileName As String = theDocument.Dateiname.ToString()
                ' 28.08.2013: Eine exception kann eine info text enthalten, 
                ' der per Handler der als events hochgereichte exceptions (mit hilfe von CblackListCOneventargs)
                ' an ProaktePreviewCreator veräst wird.
                Dim exceptionInfoText As String = String.Empty

                Dim evargs As CBlackListCaseEventArgs =
                       Me._bklstEventArgs
                Dim bPDFerstellt As Boolean = False
                ' Lower-cased so the ".wav" check below matches any casing. For example,
                ' "Memo.WAV" gives ".wav".
                Dim extension As String = IO.Path.GetExtension(fileName).ToLower()
                Dim originalFilePath As String = theDocument.GetFilePath(theDocument.Dateiname, True)
                Dim dmsFilePath As String = String.Empty
                Try
                    ' Document mit Copy und nicht nach-Paramteter sortieren. 31.10.2013
                    If Not String.IsNullOrEmpty(theDocument.Dateiname) Then
                        ' Falls doch PDF-Datei vorhanden -> if-clause wird später wieder entfernt.
                        bPDFerstellt = theDocument.isPDFUptodate()

                        If Not bPDFerstellt Then
                            ' Kopie ins Arbeitsverzeichnis. 14.03.2014
                            dmsFilePath = theDocument.GetDMSFile(DMSDocument.FileCopyType.OrgFileCopy)
                            Me._theProgressArgs.InfoText = String.Format("PDF {0} erstellen...", fileName)
                            Me._tracer.logInfo(Me._theProgressArgs.InfoText)
                            Me.postEvent(AddressOf Me.ProgressEventRaiser, Me._theProgressArgs)
                            ' pdfs im Destination-Verzeichnis werden von der ExportNach-Automatic mitexportiert.
                            If extension = ".wav" Then
                                exceptionInfoText = String.Format("Wav-Dateien wird nicht ins PDF konvertiert. {0}", IO.Path.GetFileName(fileName))
                                Me._tracer.logInfo(exceptionInfoText)
                            ElseIf Not IO.File.Exists(originalFilePath) Then
                                exceptionInfoText = String.Format("Datei oder Verzeichnis {1} konnte nicht gefunden werden. Datum: {0}", Now.ToString(), originalFilePath)
                                Me._tracer.logInfo(exceptionInfoText)
                                ' This error event carries no DMSDocumentFields. Handlers can
                                ' relate it to a file only through the path in InfoText.
                                Dim evargs1 As New ErrorEventArgs()
                                evargs1.ErrorCode = -1
                                evargs1.Exception = Nothing
                                evargs1.InfoText = exceptionInfoText
                                evargs1.DMSDocumentFields = Nothing
                                Me.postEvent(AddressOf ErrorEventRaiser, evargs1)
                            ElseIf galvolin.common.out.FileConversion.ConversionSupported(dmsFilePath,
                                                                      galvolin.common.contracts.PreviewType.PDF) = False Then
                                exceptionInfoText = String.Format("Keine PDF-Konvertierung für {0}-Dateien. Datum: {1} Pfad: {2}", extension, Now.ToString(), originalFilePath)
                                Me._tracer.logInfo(exceptionInfoText)
                                Me.postInfoEvent(exceptionInfoText,
                                                 New DMSDocumentFields(theDocument))
                            Else
                                Dim bIsDummyFile As Boolean = False
                                Dim tmpPdfFilePath As String = String.Empty
                                Try
                                    Try
                                        tmpPdfFilePath = theDocument.GetDMSFile(DMSDocument.FileCopyType.PDF_WithNoDommyPDF,
                                                                                bIsDummyFile)
                                        If bIsDummyFile Then
                                            ' Ein Dummy-Text-Dokument hat keinen Dateinamen, weil keine Originaldatei existiert.
                                            bPDFerstellt = False
                                        Else
                                            bPDFerstellt = theDocument.isPDFUptodate()
                                        End If
                                    Catch ex As Exception

                                    End Try
                                Finally
                                    ' The temporary PDF copy is deleted even when GetDMSFile
                                    ' threw.
                                    If Not String.IsNullOrEmpty(tmpPdfFilePath) Then
                                        ' Kopie der PDF-Datei löschen. 14.05.2014
                                        Global.galvolin.common.out.General.FileSystem.KillFile(tmpPdfFilePath, False)
                                    End If
                                End Try

                                If Not bPDFerstellt Then
                                    ' Zunächst aber mit dem Eventraiser das Ergebnis zu übermitteln
                                    ' auf den zugewiesenen Event-Handler  
                                    Dim ex As New ErrorEventArgs()
                                    With ex
                                        .ErrorCode = -1
                                        .Exception = Nothing

                                        If IO.Path.GetExtension(theDocument.Dateiname).ToLower() = ".msg" Then
                                            .InfoText = String.Format("Outlook reagierte nicht! PDF-Erstellung fehlgeschlagen. Datum: {0}",
                                                                      Now.ToString())
                                        Else
                                            .InfoText = String.Format("PDF-Erstellung fehlgeschlagen. Datum: {0}",
                                                                      Now.ToString())
                                        End If
                                        .DMSDocumentFields = New DMSDocumentFields(theDocument)
                                    End With
                                    Me._tracer.logInfo(ex.InfoText)
                                    ' No failure event is posted when the stored file name already
                                    ' has the extension ".pdf".
                                    If Not IO.Path.GetExtension(ex.DMSDocumentFields.Dateiname) = ".pdf" Then
                                        Me.postEvent(AddressOf ErrorEventRaiser, ex)
                                    End If
                                Else
                                    ' Die PDF-Erstellung war erfolgreich.
                                    Me.postEvent(AddressOf PDFCreationSuccessRaiser,
                                                 New InfoEventArgs With {.DMSDocumentFields = New DMSDocumentFields(theDocument),
                                                                         .InfoText = String.Format("PDF-Erstellung erfolgreich. Datum: {0}", Now.ToString())
                                                 })
                                End If
                            End If

                        End If

                        ' OCR and the move of the original happen only after a confirmed PDF,
                        ' including one that was already up to date.
                        If bPDFerstellt Then
                            If Me.UseOCR Then
                                theDocument.DoOCRPDFCreation(False)
                            End If
                            Me._deleteOriginalIfNecessary(theDocument)
                        End If
                    Else
                        Me._tracer.logErr("Datensatz ID={0} Dateiname ist leer", theDocument.RecordID)
                    End If
                Catch ex As Exception
                    ' _bklstEventArgs is one instance shared by all documents, so it holds only
                    ' the most recent exception.
                    If evargs IsNot Nothing Then
                        evargs.Exception = ex
                    End If
                    Me.postExceptionEvent(ex,
                                          theDocument)
                    Me._tracer.logErr(ex)
                Finally
                    ' Sofort nach Konvertierung löschen. 14.03.2014
                    If Not String.IsNullOrEmpty(dmsFilePath) Then
                        Global.galvolin.common.out.General.FileSystem.KillFile(dmsFilePath, False)
                    End If
                End Try
            Finally
                RemoveHandler theDocument.DataSource.OnInternalException, internalExceptionHandler
            End Try
        End Using
        Me._tracer.funcOut()
    End Sub

    ''' <summary>
    ''' Error achten und wie die theexpectedoutputfile zu erstellen.
    ''' theExpectedOutputFile: und erwartete Name von der Ausgabe
    ''' theOutputFile:         kann derjenige sein der wirklich erstellt wurde,
    '''                         dies wäre nur bei einer Mißerfolg der pdf Erstellung von interesse.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <param name="doc"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function _GetErrorEventArgs(e As ExceptionEventArgs,
                                              doc As DMSDocumentFields) As ErrorEventArgs
        Me._tracer.funcIn()
        Try
            Dim evargs As New ErrorEventArgs
            With evargs
                .ErrorCode = -1
                Dim exc As Exception = e.Exception

                ' This unwraps a chain of RADMSException down to the first other type or the
                ' innermost exception. For example, RADMSException around RADMSException around
                ' IOException yields the IOException. InfoText keeps the outermost message.
                While (TypeOf exc Is galvolin.common.contracts.Exceptions.RADMSException AndAlso
                            exc.InnerException IsNot Nothing)

                    exc = exc.InnerException
                End While

                .Exception = exc
                .InfoText = e.Exception.Message
                .DMSDocumentFields = doc
            End With
            Return evargs
        Finally
            Me._tracer.funcOut()
        End Try
    End Function

    ''' <summary>
    ''' löschen d. originals auf prüfung v. memo.
    ''' </summary>
    ''' <param name="dmsdoc"></param>
    ''' <remarks></remarks>
    Private Sub _deleteOriginalIfNecessary(dmsdoc As DMSDocument)
        Dim origFileName As String = IO.Path.GetFileName(dmsdoc.Dateiname())
        Dim result As Boolean = dmsdoc.deleteOriginalIfNecessary(False)

        If result Then
            Dim message As String
            message = String.Format("Die Originaldatei {0} wurde in das Verzeichnis {1} verschoben.",
                                    origFileName,
                                    dmsdoc.DataSource().TrashDirectory(dmsdoc.PoolPath()))
            Me._tracer.logInfo(message)
            Me.postInfoEvent(message,
                             New DMSDocumentFields(dmsdoc))
        End If
    End Sub


    ''' <summary>
    ''' Liest den Wert des Timeouts falls noch nicht im cache,
    ''' sonst hole aus dem cache
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function _getTimeout() As Integer
        ' Reads OutputTimeOut from section E-Akte of Benutzer\Global.ini under the data path,
        ' falling back to 60.
        Dim outputTimeOut As Int32 =
                RARuntime.Instance.RAGetProfileInteger("E-Akte", "OutputTimeOut",
                                                        C_DEF_TIMEOUT_IN_SEC,
                                                        RARuntime.Instance.RAPlatz.sDatPath.CombinePath("Benutzer\Global.ini"))
        Return outputTimeOut
    End Function

    Private _tracer As clsTraceNet

    Protected Sub postInfoEvent(sInfo As String,
                                Optional doc As DMSDocumentFields = Nothing)
        Dim iea As New InfoEventArgs
        iea.DMSDocumentFields = doc
        iea.InfoText = sInfo
        Me.postEvent(AddressOf Me.InfoEventRaiser,
                     iea)
    End Sub

    Protected Sub postExceptionEvent(ex As Exception,
                                     Optional doc As DMSDocumentFields = Nothing)
        Dim eea As New ErrorEventArgs
        With eea
            .DMSDocumentFields = doc
            .Exception = ex
            ' Every error posted through this method uses ErrorCode -1.
            .InfoText = ex.Message
            .ErrorCode = -1
        End With

        Me.postEvent(AddressOf Me.ErrorEventRaiser, eea)
    End Sub

    Protected Sub postTaskCompleteEvent(sInfo As String,
                                        lastDoc As DMSDocumentFields)
        Dim iea As New InfoEventArgs
        iea.InfoText = sInfo
        iea.DMSDocumentFields = lastDoc

        Me.postEvent(AddressOf Me.TaskCompleteRaiser, iea)
    End Sub

End Class

End Namespace

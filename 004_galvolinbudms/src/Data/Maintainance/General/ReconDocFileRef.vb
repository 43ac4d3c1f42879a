' Checks, for each case returned by ExternCalls.GetAktenWithDocuments, whether each document's
' main-file and preview-file references point to files that exist, and repoints missing archive
' files to a match found one folder higher. Execute runs Invoke, which holds a file lock around
' workerProc. workerProc walks the sorted cases into dispatchAkte, which walks each case's
' documents into dispatchDocument. dispatchDocument runs dispatchMainFile and then
' dispatchPreviewFile, and saves only if either changed a reference; both checks rely on
' evtlCorrectFileRef and getMonatsOrdner. Progress, info, error and completion are reported
' through asynchronously posted events, and one shared ProgressEventArgs instance carries every
' progress update.
Imports log4net

Imports galvolin.common.[out]
Imports galvolin.common.ramain

Imports galvolin.bu.dms.Data.DataSources

Namespace Data.Maintainance.General

   <JobName("ReconDocFileRef")>
   Public Class ReconDocFileRef
      Implements IMaintainanceJob, IProgress

      ''' <summary>
      ''' Stored in _reason and returned by WhyCannotExecute whenever the lock file cannot be taken
      ''' or already exists.
      ''' </summary>
      Private Const REASON As String = "Dienst ist bereits durch einen anderen Prozess gesperrt"

      ''' <summary>
      ''' Used as the tracer name and as the base of both the log file name and the lock file name
      ''' below.
      ''' </summary>
      Friend Const _NAME As String = "ReconDocFileRef"

      Private Const _Logfile As String = _NAME & ".log"
      ''' <summary>
      ''' Combined with the lock folder in GetLockFile; CanExecute and Invoke both use this same
      ''' file, so two runs exclude each other.
      ''' </summary>
      Private Const _LockFile As String = _NAME & ".lck"

      ''' <summary>
      ''' Reset to Nothing at the start of each CanExecute; Nothing means no blocking reason is
      ''' known.
      ''' </summary>
      Private _reason As String

      ' ----------------------------------------------------------------------
      Private _dataSource As DMSDocumentDataSourceBase
      ''' <summary>
      ''' Stays Nothing when Logger.CreateLogger fails in Invoke, which is why the Log helpers test
      ''' it before use.
      ''' </summary>
      Private _logger As ILog

      ' ----------------------------------------------------------------------
      Private _Cancel As New SyncValue(Of Boolean)

      Public Property Cancel As Boolean Implements IMaintainanceJob.Cancel
         Get
            Return _Cancel.Value
         End Get
         Set(value As Boolean)
            _Cancel.Value = value
         End Set
      End Property

      ''' <summary>
      ''' Created in Invoke; workerProc and the dispatch methods call it without a null check, so
      ''' Invoke must run before them.
      ''' </summary>
      Private _tracer As clsTraceNet
      Private _theThread As System.Threading.Thread = Nothing
      ''' <summary>
      ''' The single progress object that every progress event receives; a subscriber that sets its
      ''' Cancel makes the case and document loops stop at their next check.
      ''' </summary>
      Private _theProgressArgs As New ProgressEventArgs

      Public Sub New(ds As DMSDocumentDataSourceBase)
         _dataSource = ds
         ' A long database lock wait asks DataSource_WaitingForLock whether to give up instead of
         ' waiting further.
         AddHandler _dataSource.SystemLock.WaitingForLock, AddressOf DataSource_WaitingForLock
      End Sub

      Public ReadOnly Property TheCurrentProgress As ProgressEventArgs
         Get
            Return _theProgressArgs
         End Get
      End Property

      Public Event OnProgress As ProgressEventHandler Implements IProgress.Progress
      Public Event OnInfo As InfoEventHandler
      Public Event OnActionInfo As InfoEventHandler
      Public Event OnError As ErrorEventHandler
      Public Event OnTaskComplete As InfoEventHandler

      ''' <summary>
      ''' Probes the lock by taking it and releasing it again; a lock that cannot be taken, or a
      ''' lock file still present afterwards, makes the job report False with REASON.
      ''' </summary>
      Public ReadOnly Property CanExecute As Boolean Implements IMaintainanceJob.CanExecute
         Get
            _reason = Nothing

            ' ----------------------------------------------------------------------------------------
            ' Dieser Dienst kann nicht parallel zur Migration laufen
            ' ----------------------------------------------------------------------------------------
            Using objMutex As New Global.galvolin.common.out.Locks.FileLock(GetLockFile)
               If objMutex.Lock Then
                  objMutex.Unlock()
               Else
                  _reason = REASON
                  Return False
               End If
            End Using
            ' Even after a successful probe, an existing lock file counts as busy.
            If System.IO.File.Exists(GetLockFile) Then
               _reason = REASON
               Return False
            End If
            Return True
         End Get
      End Property

      Public Overridable ReadOnly Property DisplayName As String Implements IMaintainanceJob.DisplayName
         Get
            Return "Korrektur der Dateiverweise"
         End Get
      End Property

      ''' <summary>
      ''' Signature shared by all the *Raiser methods, so postEvent can invoke any of them
      ''' asynchronously with a single EventArgs argument.
      ''' </summary>
      Public Delegate Sub TEventRaiser(ByVal args As System.EventArgs)

      ''' <summary>
      ''' Runs synchronously on the caller's thread and returns the result of Invoke.
      ''' </summary>
      Public Function Execute() As Boolean Implements IMaintainanceJob.Execute
         Return Me.Invoke
      End Function

      Public Overridable ReadOnly Property Name As String Implements IMaintainanceJob.Name
         Get
            Return _NAME
         End Get
      End Property

      Public ReadOnly Property WhyCannotExecute As String Implements IMaintainanceJob.WhyCannotExecute
         Get
            Return _reason
         End Get
      End Property

      ''' <summary>
      ''' The job exposes no settable properties: every name yields Nothing and SetProperty ignores
      ''' its input.
      ''' </summary>
      Public Overridable Function GetProperty(propertyName As String) As Object Implements IMaintainanceJob.GetProperty
         Return Nothing
      End Function

      Public Overridable Sub SetProperty(propertyName As String, value As Object) Implements IMaintainanceJob.SetProperty
      End Sub

#Disable Warning
      ''' <summary>
      ''' Raised together with OnProgress in ProgressEventRaiser, so handlers on either event
      ''' receive the same updates.
      ''' </summary>
      Public Event Progress As ProgressEventHandler
#Enable Warning

      ''' <summary>
      ''' Prepares tracing and the file logger, then runs workerProc while holding the lock; it
      ''' returns False when the lock is busy or workerProc throws.
      ''' </summary>
      Private Function Invoke() As Boolean
         Dim _logfilePath As String = Tools.LogfilePath.CombinePath(_Logfile)
         _tracer = New clsTraceNet(_NAME)
         ' A logger failure is only traced; the run continues with _logger left as Nothing.
         Try
            _logger = Logger.CreateLogger(_logfilePath)
         Catch ex As Exception
            _tracer.logErr(ex)
         End Try

         Using objMutex As New Global.galvolin.common.out.Locks.FileLock(GetLockFile)
            If objMutex.Lock Then
               Try
                  ' Returning from inside Try still runs Finally, so the lock is released on
                  ' success, on exception and on early return alike.
                  Return workerProc()
               Catch ex As Exception
                  LogError(ex)
               Finally
                  objMutex.Unlock()
               End Try
            Else
               ' A busy lock records REASON for WhyCannotExecute and falls through to return
               ' False.
               _reason = REASON
            End If
         End Using
         Return False
      End Function

      ''' <summary>
      ''' Returns True when the case loop finishes or is stopped by cancellation, and False only
      ''' when an exception escapes the loop body; OnTaskComplete is posted in every case.
      ''' </summary>
      Protected Function workerProc() As Boolean

         Dim bRet As Boolean = False

         _tracer.funcIn()
         Try
            postInfoEvent(String.Format("Start at {0}", Now), AddressOf ActionInfoEventRaiser)

            With _theProgressArgs
               .InfoText = "Start Korrektur der Dateiverweise" & "..."
               .ProgressMin = 0
               .ProgressMax = 100
               .ProgressCurrent = 0
               .DMSDocumentFields = Nothing
               .Cancel = False
            End With
            ' Posted asynchronously, so handlers may read _theProgressArgs after later lines have
            ' already changed it.
            postEvent(AddressOf ProgressEventRaiser, _theProgressArgs)

            Dim lstAkten As List(Of Aktennummer) = ExternCalls.GetAktenWithDocuments()
            ' No cases is a successful run; the Finally block still posts the completion event.
            If lstAkten.Count <= 0 Then
               postInfoEvent(String.Format("Stop, nothing to do, reasons: no documents found at {0}", Now), AddressOf ActionInfoEventRaiser)
               Return True
            End If

            ' Aktennummer itself serves as the comparer, so the cases are processed in the order
            ' it defines.
            lstAkten.Sort(New Aktennummer)

            Dim sActivityText As String = "Verarbeite Akte: {0}, {1} von {2} Akten"
            ' These overall values are replaced inside the loop, where each case resets the range
            ' to 0..100 before dispatchAkte sets it to the document count.
            _theProgressArgs.ProgressMax = lstAkten.Count
            _theProgressArgs.InfoText = String.Format("Verarbeite 0 von {0} Akten", lstAkten.Count)

            Dim sTmp As String = String.Empty

            Dim lMax As Long = lstAkten.Count
            Dim lCnt As Integer = 0
            For Each oAkte As Aktennummer In lstAkten
               lCnt += 1
               With _theProgressArgs
                  ' Example: at the 3rd of 7 cases the text reads "Verarbeite Akte: <case>, 3 von
                  ' 7 Akten" and the bar starts at 0 of 100.
                  .ProgressCurrent = 0
                  .ProgressMax = 100
                  .InfoText = String.Format(sActivityText, oAkte.Akte(False), lCnt, lMax)
                  _tracer.logInfo(.InfoText)
               End With
               postEvent(AddressOf ProgressEventRaiser, _theProgressArgs)

               ' Checked after the progress post, so a case can be announced and then skipped when
               ' a stop was requested.
               If ShouldStop() OrElse _theProgressArgs.Cancel Then Exit For

               dispatchAkte(oAkte)
            Next

            ' Reached also after Exit For, so a cancelled run still counts as successful.
            bRet = True

            postInfoEvent(String.Format("Stop with no Exception at {0}", Now), AddressOf ActionInfoEventRaiser)

         Catch ex As Exception
            _tracer.logErr(ex)
            postInfoEvent(String.Format("Stop at {0} with Exception: {1}", Now, ex.Message), AddressOf ActionInfoEventRaiser)

            postExceptionEvent(ex)
         Finally
            ' Progress nicht auf 100 setzen, da sonst die History anzeigt, es wäre was durchgeführt worden
            postTaskCompleteEvent("Fertig")

         End Try
         _tracer.funcOut()

         Return bRet
      End Function

      ''' <summary>
      ''' Loads the documents of one case and checks each in turn, reporting per-document progress;
      ''' an error is reported and ends only this case, so workerProc goes on with the next one.
      ''' </summary>
      Protected Sub dispatchAkte(oAkte As Aktennummer)
         Dim iProcessed As Integer = 0
         _tracer.funcIn("{0}", oAkte.Akte(False))
         Try
            Using oDmsDocList As New DMSDocumentList(_dataSource)
               ' The returned count is used both as the progress maximum and in the trace output;
               ' zero skips the loop.
               iProcessed = oDmsDocList.QueryDocuments(oAkte)

               If iProcessed > 0 Then
                  _theProgressArgs.ProgressMax = iProcessed
                  _theProgressArgs.ProgressCurrent = 0

                  For Each dmsDoc As DMSDocumentFields In oDmsDocList
                     With _theProgressArgs
                        ' Incremented before the document is handled, so for the n-th document the
                        ' bar shows n of the total.
                        .ProgressCurrent += 1
                     End With

                     postEvent(AddressOf ProgressEventRaiser, _theProgressArgs)

                     ' A stop request leaves the remaining documents of this case unchecked.
                     If ShouldStop() OrElse _theProgressArgs.Cancel Then Exit For

                     Me.dispatchDocument(dmsDoc)

                  Next
               End If
            End Using

         Catch ex As System.Exception
            _tracer.logErr(ex)
            postExceptionEvent(ex)
         Finally
            ' Fills the bar for this case even after cancellation or an error; with zero documents
            ' the maximum is still 100 from workerProc, so it shows 100 of 100.
            _theProgressArgs.ProgressCurrent = _theProgressArgs.ProgressMax
            postEvent(AddressOf ProgressEventRaiser, _theProgressArgs)
         End Try
         _tracer.funcOut("{0}, {1} documents", oAkte.Akte(False), iProcessed)
      End Sub

      ''' <summary>
      ''' Checks the main file first and passes its verdict to the preview check, then saves only
      ''' when either step changed a reference; an exception is traced and posted and does not stop
      ''' the case loop.
      ''' </summary>
      Protected Sub dispatchDocument(oDoc As DMSDocumentFields)
         Dim bHauptFileOk As Boolean = False
         Dim bKorrektur As Boolean = False
         _tracer.funcIn("Akte: {0}, ID: {1}, File: {2}, PFile: {3}", oDoc.Aktennummer, oDoc.RecordID, oDoc.Dateiname, oDoc.DateinameDruck)

         Try
            Using oDoc2 As New DMSDocument(_dataSource, oDoc)
               With oDoc2
                  ' Or, not OrElse, so the preview check always runs; the order matters because
                  ' dispatchPreviewFile reads bHauptFileOk and may compare against a Dateiname
                  ' that dispatchMainFile just changed.
                  bKorrektur = bKorrektur Or Me.dispatchMainFile(oDoc2, bHauptFileOk)
                  bKorrektur = bKorrektur Or Me.dispatchPreviewFile(oDoc2, bHauptFileOk)

                  If bKorrektur Then
                     ' Only documents with a changed reference are written back.
                     .Save(True, False, False)
                  End If
               End With
            End Using

         Catch ex As System.Exception
            _tracer.logErr(ex)
            postExceptionEvent(ex)
         End Try
         _tracer.funcIn("Akte: {0}, ID: {1}, File: {2}, PFile: {3}, Korrektur: {4}", oDoc.Aktennummer, oDoc.RecordID, oDoc.Dateiname, oDoc.DateinameDruck, bKorrektur)
      End Sub

      ''' <summary>
      ''' Hauptdokument prüfen und evtl. korrigieren
      ''' </summary>
      ''' <param name="dmsdoc">DMSDocument, das überprüft wird</param>
      ''' <param name="bFileRefOk">Returnwert, ob hier verfiziert wurde, dass die Hauptdatei im Archiv liegt </param>
      ''' <returns>Liefert True, wenn der Dateiverweis korrigiert wurde, ansonsten False</returns>
      ''' <remarks></remarks>
      Protected Function dispatchMainFile(dmsdoc As DMSDocument, ByRef bFileRefOk As Boolean) As Boolean
         ' bFileRefOk ends True when the file exists, or when it is outside the archive but
         ' present, or when a replacement was found; otherwise it is False.
         Dim bKorrektur As Boolean = False
         bFileRefOk = False
         With dmsdoc
            Dim sLogInfo As String
            Dim sCorrectedPath As String

            ' Resolved before the archive test, so the path is available to both branches.
            Dim sFilePath As String = dmsdoc.GetFilePath(dmsdoc.Dateiname, True)

            If Not String.IsNullOrEmpty(dmsdoc.Dateiname) AndAlso dmsdoc.IstImArchiv(dmsdoc.Dateiname) Then
               sCorrectedPath = dmsdoc.Dateiname

               ' Hauptdatei nur prüfen, wenn sie im Archiv liegt...
               If Not IO.File.Exists(sFilePath) Then
                  ' Called with the default bIgnoreExtension = True, so a file with the same base
                  ' name and any extension in the parent folder is accepted.
                  sCorrectedPath = Me.evtlCorrectFileRef(sFilePath)
                  If Not String.IsNullOrEmpty(sCorrectedPath) Then
                     ' got file...
                     bFileRefOk = True
                     bKorrektur = True
                     sLogInfo = String.Format("[{0}]; {1}; Überprüfung der DB-Zuordnung der Hauptdatei; {2}; Korrigiert auf {3}", dmsdoc.RecordID, dmsdoc.Aktennummer, dmsdoc.Dateiname, sCorrectedPath)
                     ' Stores the relative path returned by evtlCorrectFileRef, starting at "ar\".
                     dmsdoc.Dateiname = sCorrectedPath
                  Else
                     sLogInfo = String.Format("[{0}]; {1}; Überprüfung der DB-Zuordnung der Hauptdatei; {2}; Datei nicht vorhanden", dmsdoc.RecordID, dmsdoc.Aktennummer, dmsdoc.Dateiname)
                  End If
                  Me.postInfoEvent(sLogInfo, AddressOf ActionInfoEventRaiser)
               Else
                  bFileRefOk = True
               End If
            ElseIf String.IsNullOrEmpty(sFilePath) OrElse Not IO.File.Exists(sFilePath) Then
               'Wenn die Datei nicht im archiv liegt und auch nicht vorhanden ist, dann gibt es nichts zu mappen
               bFileRefOk = False
               sLogInfo = String.Format("[{0}]; {1}; Überprüfung der DB-Zuordnung der Hauptdatei; {2}; Datei nicht im Archiv und nicht vorhanden", dmsdoc.RecordID, dmsdoc.Aktennummer, dmsdoc.Dateiname)
               Me.postInfoEvent(sLogInfo, AddressOf ActionInfoEventRaiser)
            Else
               ' Outside the archive but present on disk counts as valid.
               bFileRefOk = True
            End If
         End With
         Return bKorrektur
      End Function

      ''' <summary>
      ''' Vorschaudokument prüfem und evtl. korrigieren
      ''' </summary>
      ''' <param name="dmsdoc">DMSDOC, das besrebeitet wird</param>
      ''' <param name="bHauptFileOK">Flag, ob die Hauptdatei OK ist</param>
      ''' <returns>True, wann,wenn die Datenbank in irgendeiner form verändert wurde, sonst false</returns>
      ''' <remarks></remarks>
      Protected Function dispatchPreviewFile(dmsdoc As DMSDocument, bHauptFileOK As Boolean) As Boolean

         Dim bKorrektur As Boolean = False
         Dim sLogInfo As String

         Try
            With dmsdoc
               Dim sFilePath As String = dmsdoc.GetFilePath(dmsdoc.DateinameDruck, True)

               'Nur wenn Vorschaudatei da ist
               If Not String.IsNullOrEmpty(dmsdoc.DateinameDruck) Then
                  If .IstImArchiv(.DateinameDruck) Then
                     Dim sCorrectedPath As String = dmsdoc.DateinameDruck

                     If Not IO.File.Exists(sFilePath) Then
                        ' Exact file name, extension included, unlike the main-file search.
                        sCorrectedPath = Me.evtlCorrectFileRef(sFilePath, False)
                        If Not String.IsNullOrEmpty(sCorrectedPath) Then
                           ' got file...
                           bKorrektur = True
                           ' Case-insensitive comparison; if the corrected preview equals the main
                           ' file name, the preview reference is redundant and is cleared.
                           If sCorrectedPath.ToLower.Equals(.Dateiname.ToLower) Then
                              sLogInfo = String.Format("[{0}]; {1}; Überprüfung der DB-Zuordnung der Vorschaudatei; {2}; zurückgesetzt!", dmsdoc.RecordID, dmsdoc.Aktennummer, dmsdoc.DateinameDruck)
                              Me.postInfoEvent(sLogInfo, AddressOf ActionInfoEventRaiser)
                              .DateinameDruck = String.Empty ' Hauptdatei ok, Vorschaudatei gleich Hauptdatei
                           Else
                              sLogInfo = String.Format("[{0}]; {1}; Überprüfung der DB-Zuordnung der Vorschaudatei; {2}; Korrigiert auf {3}", dmsdoc.RecordID, dmsdoc.Aktennummer, dmsdoc.DateinameDruck, sCorrectedPath)
                              Me.postInfoEvent(sLogInfo, AddressOf ActionInfoEventRaiser)
                              'Fall 1: Hauptdatei ist nicht OK. Ersetzen von Hauptdatei mit Vorschaudatei
                              If Not bHauptFileOK Then
                                 sLogInfo = String.Format("[{0}]; {1}; *** Die Hauptdatei wurde durch die Vorschaudatei ersetzt.; {2}; Korrigiert auf {3}", dmsdoc.RecordID, dmsdoc.Aktennummer, dmsdoc.Dateiname, sCorrectedPath)
                                 'Ins Log schreiben
                                 Me.postInfoEvent(sLogInfo, AddressOf ActionInfoEventRaiser)
                                 'Hauptdatei mit Vorschau ersetzen
                                 .Dateiname = sCorrectedPath
                                 'Vorschaudatei löschen
                                 .DateinameDruck = String.Empty
                              Else
                                 'Die Hauptdatei ist ok, Vorschaudatei ersetzen
                                 .DateinameDruck = sCorrectedPath
                              End If
                           End If
                        Else
                           sLogInfo = String.Format("[{0}]; {1}; Überprüfung der DB-Zuordnung der Vorschaudatei; {2}; Datei nicht vorhanden", dmsdoc.RecordID, dmsdoc.Aktennummer, dmsdoc.DateinameDruck)
                           Me.postInfoEvent(sLogInfo, AddressOf ActionInfoEventRaiser)
                        End If
                     Else
                        'Fall 2: Sonderfall falls Hauptdatei fehlerhaft ist, aber die Vorschaudatei vorhanden ist ==> Hauptdatei mit Vorschau ersetzen
                        If Not bHauptFileOK Then
                           bKorrektur = True
                           sLogInfo = String.Format("[{0}]; {1}; *** Die Hauptdatei wurde durch die Vorschaudatei ersetzt.; {2}; Korrigiert auf {3}", dmsdoc.RecordID, dmsdoc.Aktennummer, dmsdoc.Dateiname, dmsdoc.DateinameDruck)
                           'Ins Log schreiben
                           Me.postInfoEvent(sLogInfo, AddressOf ActionInfoEventRaiser)
                           'Hauptdatei mit Vorschau ersetzen
                           .Dateiname = dmsdoc.DateinameDruck
                           'Vorschaudatei löschen
                           .DateinameDruck = String.Empty
                        End If

                     End If
                  Else
                     ' Previews outside the archive are never corrected, only reported when
                     ' missing.
                     If Not IO.File.Exists(sFilePath) Then
                        sLogInfo = String.Format("[{0}]; {1}; Überprüfung der DB-Zuordnung der Vorschaudatei; {2}; Datei nicht im Archiv und nicht vorhanden", dmsdoc.RecordID, dmsdoc.Aktennummer, dmsdoc.DateinameDruck)
                        Me.postInfoEvent(sLogInfo, AddressOf ActionInfoEventRaiser)
                     End If
                  End If
               End If
            End With
         Catch ex As Exception
            _tracer.logErr(ex)
            postExceptionEvent(ex)
         End Try

         Return bKorrektur
      End Function

      ''' <summary>
      ''' Prüft, ob sARFileAbsolut im Archiv existiert. Wenn nicht, wird versucht, die 'richtige' Datei als Rückgabewert zu ermitteln, z.B. wegen Migration.
      ''' </summary>
      ''' <param name="sARFileAbsolut">Archivdatei, die geprüft werden soll</param>
      ''' <param name="bIgnoreExtension">True, wenn die Erweiterung ignoriert werden soll</param>
      ''' <returns>Korrigierte Archivdatei oder String.Empty</returns>
      Protected Function evtlCorrectFileRef(ByVal sARFileAbsolut As String, Optional bIgnoreExtension As Boolean = True) As String
         Dim sFileFound As String = String.Empty
         Dim sFileRefRel As String = String.Empty
         Try
            If Not IO.File.Exists(sARFileAbsolut) Then
               Dim sTagesOrdner As String = IO.Path.GetDirectoryName(sARFileAbsolut)
               ' An empty result means the path is not three levels below an "\ar\" segment, and
               ' no search is made.
               Dim sMonatsOrdner As String = getMonatsOrdner(sTagesOrdner)
               If Not String.IsNullOrEmpty(sMonatsOrdner) Then
                  Dim sFileToFind As String
                  If bIgnoreExtension Then
                     sFileToFind = IO.Path.GetFileNameWithoutExtension(sARFileAbsolut)
                     ' Suche nach beliebiger Erweiterung
                     Dim sMonatsOrdnerFiles As String() = IO.Directory.GetFiles(sMonatsOrdner, sFileToFind & ".*")
                     ' A non-PDF match is preferred; for doc.pdf and doc.tif, doc.tif is returned,
                     ' and the PDF is used only when it is the only match. Ties follow the order
                     ' Directory.GetFiles returns.
                     If sMonatsOrdnerFiles.Count > 0 Then
                        For Each file As String In sMonatsOrdnerFiles
                           If IO.Path.GetExtension(file).ToLower <> ".pdf" Then
                              sFileFound = file
                              Exit For
                           End If
                        Next

                        If String.IsNullOrEmpty(sFileFound) Then sFileFound = sMonatsOrdnerFiles(0)

                     End If
                  Else
                     sFileToFind = IO.Path.GetFileName(sARFileAbsolut)
                     ' Without extension tolerance only the same file name directly in the parent
                     ' folder qualifies.
                     sFileFound = IO.Path.Combine(sMonatsOrdner, sFileToFind)
                     If Not IO.File.Exists(sFileFound) Then sFileFound = String.Empty
                  End If
                  If Not String.IsNullOrEmpty(sFileFound) Then
                     ' getMonatsOrdner returns a lowercase path, so "\ar\" matches; Substring(idx
                     ' + 1) turns "x:\root\ar\a\b\doc.tif" into "ar\a\b\doc.tif".
                     Dim idx As Integer = sFileFound.IndexOf("\ar\")
                     sFileRefRel = sFileFound.Substring(idx + 1) ' '\ar\... ausschneiden

                  End If
               End If
            End If
         Catch ex As System.Exception
            _tracer.logErr(ex)
            postExceptionEvent(ex)
         End Try
         Return sFileRefRel
      End Function

      ''' <summary>
      ''' Returns the parent folder, in lowercase, only when the folder lies exactly three levels
      ''' below an "\ar\" segment; otherwise String.Empty. Example: "X:\Root\AR\a\b\c\" becomes
      ''' "x:\root\ar\a\b\c", the part after "\ar\" is "a\b\c" (3 parts), and the result is
      ''' "x:\root\ar\a\b".
      ''' </summary>
      Protected Function getMonatsOrdner(sTagesOrdner As String) As String
         Dim sRet As String = String.Empty
         Dim sSearch As String
         Dim bIsMonatsOrdner As Boolean = False
         If String.IsNullOrEmpty(sTagesOrdner) Then Return String.Empty
         sTagesOrdner = sTagesOrdner.ToLower
         ' Without trimming, a trailing backslash would add an empty fourth segment and the folder
         ' would be rejected.
         If sTagesOrdner.EndsWith("\") Then sTagesOrdner = sTagesOrdner.Substring(0, sTagesOrdner.Length - 1)

         Dim idx As Integer = sTagesOrdner.IndexOf("\ar\")
         If idx >= 0 Then
            ' relativen Teil holen
            sSearch = sTagesOrdner.Substring(idx + 4)
            If Not String.IsNullOrEmpty(sSearch) Then
               Dim arr As String() = sSearch.Split("\")
               ' Two or four levels below "\ar\" are rejected.
               bIsMonatsOrdner = (arr.Count = 3)
            End If
         End If

         If bIsMonatsOrdner Then sRet = IO.Path.GetDirectoryName(sTagesOrdner)

         Return sRet

      End Function

      ''' <summary>
      ''' Runs when the data source waits on a database lock; setting e.Cancel stops the wait.
      ''' </summary>
      Private Sub DataSource_WaitingForLock(sender As Object, e As System.ComponentModel.CancelEventArgs)
         ' Wenn der lock-Timeout vorbei ist, fragen, ob wir noch warten
         ' sollen
         e.Cancel = ExternCalls.ShouldStopCurrentOperation(ExternCalls.Operations.DbLock)
      End Sub

      Private Function GetLockFile() As String
         ' The "sperren" folder is created on every call, so a lock can be taken even when it did
         ' not exist before.
         Dim sLockPath As String = RARuntime.Instance.RAPlatz.LockFilePath.CombinePath("sperren")
         RARuntime.Instance.RACreatePath(sLockPath)
         sLockPath = sLockPath.CombinePath(_LockFile)
         Return sLockPath
      End Function

      Protected Function ShouldStop() As Boolean
         ' Or evaluates both sides, so the external stop query runs on every check, even when
         ' _Cancel is already set.
         Dim _external = (ExternCalls.ShouldStopCurrentOperation(50))
         Return _Cancel.Value Or _external
      End Function

      ''' <summary>
      ''' Writes to the file logger when it exists and always to the tracer, which therefore must
      ''' already be set.
      ''' </summary>
      Protected Sub LogInfo(ByVal message As String)
         If _logger IsNot Nothing Then _logger.Info(message)
         _tracer.logInfo(message)
      End Sub

      Protected Sub LogError(ByVal message As String)
         If _logger IsNot Nothing Then _logger.Error(message)
         _tracer.logErr(message)
      End Sub

      Protected Sub LogError(ByVal ex As System.Exception)
         If _logger IsNot Nothing Then _logger.Error(ex)
         _tracer.logErr(ex)
      End Sub

      ''' <summary>
      ''' BeginInvoke runs the raiser on a thread-pool thread, so events fire asynchronously and in
      ''' no guaranteed order relative to one another or to the job.
      ''' </summary>
      Public Shared Sub postEvent(eventRaiser As TEventRaiser, args As System.EventArgs)
         eventRaiser.BeginInvoke(args, Nothing, Nothing)
      End Sub

      Protected Sub ActionInfoEventRaiser(ByVal args As System.EventArgs)
         RaiseEvent OnActionInfo(Me, args)
      End Sub
      Protected Sub InfoEventRaiser(ByVal args As System.EventArgs)
         RaiseEvent OnInfo(Me, args)
      End Sub

      ''' <summary>
      ''' Raises both progress events with the same args instance.
      ''' </summary>
      Protected Sub ProgressEventRaiser(ByVal args As System.EventArgs)
         RaiseEvent OnProgress(Me, args)
         RaiseEvent Progress(Me, args)
      End Sub

      Protected Sub ErrorEventRaiser(ByVal args As System.EventArgs)
         RaiseEvent OnError(Me, args)
      End Sub

      Protected Sub TaskCompleteRaiser(ByVal args As System.EventArgs)
         RaiseEvent OnTaskComplete(Me, args)
      End Sub

      ''' <summary>
      ''' Each info message gets its own InfoEventArgs, so, unlike progress, its text cannot change
      ''' after posting.
      ''' </summary>
      Protected Sub postInfoEvent(sInfo As String, eventRaiser As TEventRaiser, Optional doc As DMSDocumentFields = Nothing)
         Dim pInfoArgs As New InfoEventArgs
         pInfoArgs.InfoText = sInfo
         pInfoArgs.DMSDocumentFields = doc
         postEvent(eventRaiser, pInfoArgs)
      End Sub

      ''' <summary>
      ''' Every posted error carries ErrorCode -1, with the exception message as its text.
      ''' </summary>
      Protected Sub postExceptionEvent(ex As System.Exception)
         Dim pErrorArgs As New ErrorEventArgs
         pErrorArgs.Exception = ex
         pErrorArgs.InfoText = ex.Message
         pErrorArgs.ErrorCode = -1
         postEvent(AddressOf ErrorEventRaiser, pErrorArgs)
      End Sub

      ''' <summary>
      ''' Sends only the given text; completion does not change the progress values.
      ''' </summary>
      Protected Sub postTaskCompleteEvent(sInfo As String)
         Dim pInfoArgs As New InfoEventArgs
         pInfoArgs.InfoText = sInfo
         postEvent(AddressOf TaskCompleteRaiser, pInfoArgs)
      End Sub

   End Class

End Namespace

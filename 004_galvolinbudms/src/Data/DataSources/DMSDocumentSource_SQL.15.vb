' Rebuilds the full-text index for this data source's documents in a way that can resume after a
' crash or a cancel. ReindexFulltext sends tracing to a separate file and works inside a file
' lock. It gets or creates a full-text engine, records which engine kind is active and then calls
' DoTheExportFromSQLToExternFullText; only a completed export deletes the resume marker files and
' switches full-text search on. The export walks record IDs in batches from a start ID saved in
' lastrecord.txt, and uses currentrecord.txt to spot a record that stopped a run twice so it can
' be skipped. QueryFulltext extracts one document's text, sends failures to FulltextQueue and the
' protocol, and adds the text to the engine. AktiveVolltextSuche keeps the chosen engine kind
' either through FulltextEngineFactory or through RADat(255) plus a volltext.ver file.
Imports System.IO
Imports log4net
Imports galvolin.common
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.common.xptrace
Imports galvolin.bu.dms.Data.Fulltext
Imports galvolin.bu.dms.Data.Protocol

Namespace Data.DataSources
    Partial Friend Class DMSDocumentSource_SQL
        Inherits DMSDocumentDataSourceBase
        Implements IProtocolEvents

        Implements IDataSourceVB6Bridge, IAkteChangeInfo

#Region "Fulltext"

        ''' <summary>
        ''' Erstellt den Volltextindex neu.
        ''' </summary>
        ''' <param name="ProgressHandler">Callback</param>
        Friend Overrides Sub ReindexFulltext(ByVal ProgressHandler As ProgressEventHandler)
            Dim sFullTextPath As String = FullTextPath ' Cache

            ' The current trace level is saved so that both the Catch and the Finally of the
            ' second Try can put it back; they also set the output option to ToDebugQueue.
            Dim sysdebug As XPtraceSysDebug = XPTrace.TraceOnlySysDebug
            ' Any exception while reconfiguring the trace is swallowed, so trace setup never stops
            ' the reindexing.
            Try
                ' Unless RADat(272) contains "debug" in any letter case, tracing is cut down to
                ' DebugError and written to DmsVTNeuIndexTrace.log in the folder of TraceLogger's
                ' output file.
                If Not RARuntime.Instance.RADat(272).ToLower().Contains("debug") Then
                    ' Bis zur Weiterentwicklung zur Stabilität immer mit Trace exportieren:
                    XPTrace.TraceOnlySysDebug = XPtraceSysDebug.DebugError
                    clsDebug.Trace(XPtraceSysDebug.DebugWarning, "ExportFromSQLToExternFullText",
                                   "ExportFulltext, Trace wird nun deaktiviert ...")
                    XPTrace.TraceOutputOption = XPTraceOutput.ToFile
                    XPTrace.OutputFile = Path.GetDirectoryName(TraceLogger.OutputFilename).CombinePath("DmsVTNeuIndexTrace.log")
                    XPTrace.ShareOutputFileWithOtherProcesses = True
                End If

            Catch ex As Exception
            End Try
            Try
                ' The full-text folder must exist before the engine is opened in it and before the
                ' marker files are written into it.
                If Not Directory.Exists(sFullTextPath) Then
                    RARuntime.Instance.RACreatePath(sFullTextPath)
                End If
                ' The lock file is placed in the folder that RAStripFilename returns for the
                ' full-text path, not inside the full-text folder.
                Dim sFileLock As String = Path.Combine(RARuntime.Instance.RAStripFilename(sFullTextPath), "convertVolltext.lck")
                ' The FileLock is disposed when the Using block ends, including when an exception
                ' leaves it, so engine creation, the export and the engine disposal all run within
                ' its scope.
                Using New FileLock(sFileLock)
                    ' Declared outside the Try so the Finally can see whether an engine was
                    ' obtained and has to be released.
                    Dim NewFulltext As IFullTextEngine = Nothing
                    Try
                        'Neue Volltextsuche erstellen und hinzufügen
                        NewFulltext = FullTextEngine
                        ' An existing FullTextEngine is reused; a new engine is created only when
                        ' there is none, and the "#42439" marker in RADat(684) chooses between the
                        ' source's SupportedFulltextEngine and Lucene.
                        If FullTextEngine Is Nothing Then
                            If RARuntime.Instance.RADat(684).Contains("#42439") Then
                                NewFulltext = FulltextEngineFactory.CreateInstance(Me, Me.SupportedFulltextEngine, sFullTextPath)
                            Else
                                NewFulltext = FulltextEngineFactory.CreateInstance(DMSSettings.VollTextsuche.Lucene, sFullTextPath)
                            End If
                        End If
                        ' Hooks the engine's CancelLongOperation event to this source's handler;
                        ' the Finally removes it again before disposing.
                        AddHandler NewFulltext.CancelLongOperation, AddressOf _FulltextEngine_CancelLongOperation

                        ' The engine must be open before the export calls AddDocument and
                        ' QueryFulltext on it.
                        NewFulltext.Open()
                        EA_DeBug("ExportFromSQLToExternFullText", "Neue Volltextsuche wird aktiviert")
                        'hier aktivieren wir neue Volltextsuche
                        'Wir setzen auch neue Volltextsuche Eigenschaften um, falls diese gebraucht werden
                        If RARuntime.Instance.RADat(684).Contains("#42439") Then
                            ' The active engine kind is stored through the AktiveVolltextSuche
                            ' setter before the export runs, using the same marker check as engine
                            ' creation so the stored kind matches the engine in use.
                            AktiveVolltextSuche = Me.SupportedFulltextEngine
                        Else
                            AktiveVolltextSuche = DMSSettings.VollTextsuche.Lucene
                        End If
                        ' The cleanup steps run only when the export returns True, meaning it was
                        ' neither cancelled nor failed; otherwise lastrecord.txt and the other
                        ' markers stay so that the next run resumes.
                        If DoTheExportFromSQLToExternFullText(sFullTextPath, NewFulltext, ProgressHandler) Then
                            RARuntime.Instance.RACreatePath(FulltextQueue.GetFulltextQueuePath(Me))
                            If Not Main.Settings.bSQLServer Then
                                Dim mdbthis As DMSDocumentSource_MDB = CType(CObj(Me), DMSDocumentSource_MDB)
                                KillFileSilentlyEvenOnProcessEnd(DMSArchivPath.CombinePath(DataArchivRelativeSubDir).CombinePath(mdbthis.DatabaseName))
                            End If
                            ' Deleting the markers resets all resume state: lastrecord.txt holds
                            ' the start ID, currentrecord.txt holds "record,tries" and
                            ' vtmaxrecord.txt holds the highest record ID.
                            KillFileSilentlyEvenOnProcessEnd(sFullTextPath.CombinePath("ftidxstart"))
                            KillFileSilentlyEvenOnProcessEnd(sFullTextPath.CombinePath("lastrecord.txt"))
                            KillFileSilentlyEvenOnProcessEnd(sFullTextPath.CombinePath("currentrecord.txt"))
                            KillFileSilentlyEvenOnProcessEnd(sFullTextPath.CombinePath("vtmaxrecord.txt"))
                            ' Full-text search is switched on in the settings only after a
                            ' completed export.
                            DMSSettings.VolltextSucheAktiviert = True
                        End If
                        EA_DeBug("ExportFromSQLToExternFullText", "5.")
                        ' Close is called only on the normal path; the Finally disposes the engine
                        ' on every path.
                        NewFulltext.Close()
                    Catch ex As FulltextNotActiveException
                        ' FulltextNotActiveException is rethrown without ErrorMessage, both here
                        ' and in the outer Try, so it reaches the caller with no error display;
                        ' other exceptions are shown and then rethrown.
                        Throw
                    Catch ex As Exception
                        ErrorMessage(ex, True)
                        Throw ex
                    Finally
                        EA_DeBug("ExportFromSQLToExternFullText", "Try Dispose")
                        ' NewFulltext can still be Nothing if creation failed; otherwise the
                        ' handler is removed and the engine is disposed when it implements
                        ' IDisposable.
                        If Not NewFulltext Is Nothing Then
                            RemoveHandler NewFulltext.CancelLongOperation, AddressOf _FulltextEngine_CancelLongOperation
                            Dim dispose As IDisposable = TryCast(NewFulltext, IDisposable)
                            If Not dispose Is Nothing Then
                                dispose.Dispose()
                            End If
                        End If
                    End Try
                End Using
            Catch ex As FulltextNotActiveException
                Throw
            Catch ex As Exception
                ' On a general failure the trace settings are put back before ErrorMessage runs,
                ' so the error report goes through the normal trace output.
                XPTrace.TraceOnlySysDebug = sysdebug
                XPTrace.TraceOutputOption = XPTraceOutput.ToDebugQueue
                EA_DeBug("Export", "ExportFulltext", "Trace wurde wieder aktiviert")
                ErrorMessage(ex, True)
                Throw ex
            Finally
                ' Runs on every path, including after the Catch above, so the trace is always
                ' reset to the saved level and ToDebugQueue.
                XPTrace.TraceOnlySysDebug = sysdebug
                XPTrace.TraceOutputOption = XPTraceOutput.ToDebugQueue
                clsDebug.Trace(XPtraceSysDebug.DebugInfo, "Export", "ExportFulltext, Trace wurde wieder aktiviert")
            End Try
        End Sub

        ''' <summary>
        ''' Führt Export aus
        ''' </summary>
        ''' <param name="sFullTextPath">Der Pfad der VT</param>
        ''' <param name="NewFulltext">Neue Volltextmodell</param>
        ''' <param name="ProgressHandler">Callback für Fortschritte</param>
        Private Function DoTheExportFromSQLToExternFullText(sFullTextPath As String, NewFulltext As IFullTextEngine, ProgressHandler As ProgressEventHandler) As Boolean
            ' Set only by the general exception handler; it lets the final protocol tell "failed"
            ' apart from "cancelled", although both make the function return False.
            Dim bFailed As Boolean = False
            ' Resume point passed to FullTextGetNextRows; -1 means no stored position.
            Dim StartID As Integer = -1
            Dim sLastIDFile As String = Path.Combine(sFullTextPath, "lastrecord.txt")  'Beinhaltet letzte Record
            Dim sCurrentRecordFile As String = Path.Combine(sFullTextPath, "currentrecord.txt")
            ' Together with iTries, this comes from currentrecord.txt and names the record that
            ' was in work when an earlier run ended.
            Dim iCurrentRecord As Integer = -1 'Beinhaltet aktuelle Versuch von Letzter Record Bearbeitung
            Dim iTries As Integer = 0 'Beinhaltet aktuelle Anzahl von Versuchen zur Start_ID Möglichkeit

            ' Zweiter Versuche nach vollständigkeit...
            If RARuntime.Instance.RADat(283).Contains("#24782") Then
                ' With the "#24782" marker in RADat(283), the highest record ID is taken as the
                ' current record in advance.
                iCurrentRecord = GetMaxDocumentsRecordID()
                iTries = 0
            End If
            Dim sMaxRecordFile As String = Path.Combine(sFullTextPath, "vtmaxrecord.txt") 'Speichert aktuelle Max-Wert
            ' A missing file or content that cannot be parsed gives -1.
            StartID = Tools.__readAllTextFromFile__(sLastIDFile, "-1").RAToInteger(-1)

            ' Wenn wir vom Start_ID neue beginne aber noch kein Wert avorhanden, dann bleibt immer noch die Möglichkeit um Max wert zu ziehen um die Ganze Datenbank
            ' nochmals zu bearbeiten
            If RARuntime.Instance.RADat(283).Contains("#24782") AndAlso StartID = -1 Then
                ' With the same marker and no stored position, the start ID becomes the highest
                ' record ID.
                StartID = GetMaxDocumentsRecordID()
            End If

            ' One ProgressEventArgs is shared by every record and by the callback: QueryFulltext
            ' and the progress handler write InfoText, DMSDocumentFields and Cancel into it, and
            ' Cancel set anywhere ends both loops.
            Dim e As New ProgressEventArgs
            Dim iProtokollNr As Integer
            ' A single DMSDocument is reused for every record; QueryFulltext copies each record's
            ' fields into it.
            Using currentdocument As New DMSDocument(Me)
                currentdocument._IgnoreSB = True

                ' Initialisiere Laufbalken
                iProtokollNr = GetMaxDocumentsRecordID()
                ' The progress range is 0 up to the highest record ID, not the document count, and
                ' the current value is a record ID. Example: with a maximum of 5000, record 2500
                ' shows half the bar even if only 300 documents exist.
                e.ProgressMin = 0
                e.ProgressMax = iProtokollNr
                e.ProgressCurrent = 0
                ' The reindex log is a separate log4net file, dmsVTNeuindex.log, next to the trace
                ' output file.
                Dim sDbDateiname As String = Path.GetDirectoryName(TraceLogger.OutputFilename).CombinePath("dmsVTNeuindex.log")
                Dim log As ILog = Logger.CreateLogger(sDbDateiname)
                'Start
                log.Info(String.Format("***** >>> Neuindizierung der Volltextsuche der E-Akte gestartet (Computer: {0}, Benutzer: {1}, Letzte Datensatznummer: {2})", My.Computer.Name,
                    Main.Settings.sRABenutzer, StartID))
                'Eigenschaften für Protokoll festlegen
                Dim eProt As New ProtocolEventArgs With {.Action = "Indizierung", .Source = "E-Akte", .Destination = "VT DB"}
                Dim lCountAktuell As Integer = 0
                Dim lCountNichtAktuell As Integer = 0
                ' lastrecord.txt is deleted only after a clean end here, or by ReindexFulltext
                ' after success, so its presence means an earlier run was interrupted.
                If File.Exists(sLastIDFile) Then
                    OnProtocol(eProt, "Automatischer Neustart Indizierung", "OK")
                Else
                    OnProtocol(eProt, String.Format("Indizierung gestartet für {0} Dokumente", GetDocumentsCount()), "OK")
                End If

                Try
                    ' The highest ID is saved right away so the marker file exists from the start
                    ' of the run.
                    Tools.__writeAllTextToFile__(sMaxRecordFile, iProtokollNr.ToString())
                    If File.Exists(sCurrentRecordFile) Then
                        Try
                            'Try hier ein exception zu passen, da wenn file manuell rausgenommen wird
                            'obwol gerade eine action Versucht wird die datei zu lesen, dann kann ein exception auftreten
                            Dim sLine As String = Tools.__readAllTextFromFile__(sCurrentRecordFile, "-1,-1")
                            ' The expected content is "record,tries". Example: "4711,1" gives
                            ' iCurrentRecord 4711 and iTries 1. Content without a comma makes
                            ' sResult(1) throw, and the Catch then sets both values to 0.
                            Dim sResult = sLine.Split(","c)
                            iCurrentRecord = sResult(0).RAToInteger(-1)
                            iTries = sResult(1).RAToInteger(-1)
                        Catch
                            iCurrentRecord = 0
                            iTries = 0
                        End Try
                    End If
                    Dim documentlist As DMSDocumentList
                    Dim list As List(Of Integer)
                    Do
                        ' Gets up to 100 record IDs, based on StartID; an empty batch is the
                        ' normal end of the loop.
                        list = FullTextGetNextRows(100, StartID)
                        If list.Count <= 0 Then Exit Do
                        'QueryDocuments enthält eine Fortschritts-Leiste bzw. ist im Hintergrund
                        'kann dauern.
                        documentlist = New DMSDocumentList(Me)
                        'Hier kann doch warning entstehen, aber diese werden wir unterdrücken, da wir ihn so lange möchten
                        documentlist.QueryDocuments(list.ToArray())

                        If RARuntime.Instance.RADat(283).Contains("#24782") Then
                            ' With the "#24782" marker, the batch is reordered by descending
                            ' RecordID, copied out first because documentlist is cleared and
                            ' refilled.
                            Dim sorteddoc = documentlist.OrderByDescending(Function(x) x.RecordID).ToList()
                            documentlist.Clear()
                            documentlist.AddRange(sorteddoc)
                        End If
                        For Each docfields As DMSDocumentFields In documentlist
                            ' A record ID above the known maximum means records were added during
                            ' the run; the maximum is read again so ProgressMax and
                            ' vtmaxrecord.txt keep up.
                            If docfields.RecordID > iProtokollNr Then
                                iProtokollNr = GetMaxDocumentsRecordID()
                                e.ProgressMax = iProtokollNr
                                'Schreibe neue MaxID
                                Tools.__writeAllTextToFile__(sMaxRecordFile, iProtokollNr.ToString())
                            End If

                            'Set Current Process
                            e.ProgressCurrent = docfields.RecordID
                            ' Crash detection: currentrecord.txt is written before each record is
                            ' worked on. Example: a run dies on 812 with "812,0" saved. If the
                            ' next run reaches 812 again, iTries becomes 1 and "812,1" is saved.
                            ' If that run also dies and the one after reaches 812, iTries hits 2,
                            ' is reset to 0 and 812 is logged and skipped.
                            Dim bLogError = False
                            'Wir wollen den aktuellen Wert prüfen, ob es sich hier um 2 Versuche gegeben hat.
                            If iCurrentRecord = docfields.RecordID Then
                                'Falls hier der Datensatz schon mal aufgetretten hat, dann setzen wir der TRY eins
                                iTries += 1
                                If iTries = 2 Then ' Heißt wenn es den nach dem 2.ten Versuch immer noch da ist, dann ist hier ein Problem
                                    iTries = 0
                                    bLogError = True 'Dann sperren wir den Datensatz
                                End If
                            Else
                                iTries = 0
                            End If
                            ' Written before the attempt so that the record in work is still known
                            ' after a process crash.
                            Tools.__writeAllTextToFile__(sCurrentRecordFile, String.Format("{0},{1}", docfields.RecordID, iTries))
                            If bLogError Then
                                log.Info(String.Format("ID={0}, Pool={1}, Datei={2}, {3}", docfields.RecordID.ToString(),
                                            GetShortPool(DatPath, currentdocument.Akte.PoolPath), docfields.Dateiname,
                                            "Datei konnte auch nach dem 2. Versuch nicht bearbeitet werden."))
                                OnProtocol(eProt, String.Format("Die Datei {0} konnte auch nach dem 2. versuch nicht verarbeitet werden", docfields.Dateiname), "Fehler")
                            ElseIf QueryFulltext(NewFulltext, docfields, currentdocument, Me, log, ProgressHandler, e, eProt) Then
                                lCountAktuell += 1
                            End If
                            ' Checked before StartID moves forward, so the record at which the
                            ' cancel was noticed is not saved as the resume point.
                            If e.Cancel Then Exit For
                            If e.ProgressCurrent > e.ProgressMax Then ' von >= auf > geändert, sonst bei jedem Neustart letztes Dok gelöscht
                                e.ProgressCurrent = e.ProgressMin
                            End If
                            'Niemals Start_ID einfach Überschreiben, sondern erst nach Vollständigkeit und Aufnahmen der Volltexten auf der Platte!
                            StartID = docfields.RecordID
                            'Zähler erhöhen
                            lCountNichtAktuell += 1
                            'Mögliche Start_ID schreiben
                            Tools.__writeAllTextToFile__(sLastIDFile, StartID.ToString())
                            clsDebug.Trace("DoTheExportFromSQLToExternFullText", "GC.Collect in")
                            ' A full collection with finalizers after every record costs time per
                            ' document but frees memory between documents.
                            GC.Collect()
                            GC.WaitForPendingFinalizers()
                            clsDebug.Trace("DoTheExportFromSQLToExternFullText", "GC.Collect out")
                        Next
                        ' The per-record fields are cleared before the batch-level progress call,
                        ' so the handler does not see the last document again.
                        e.DMSDocumentFields = Nothing
                        e.InfoText = String.Empty
                        ' Cancel is checked both before and after the handler, because the handler
                        ' may set it.
                        If e.Cancel Then Exit Do
                        If Not ProgressHandler Is Nothing Then
                            ProgressHandler.Invoke(Me, e)
                        End If
                        'Aus den Stufen raus, sollte die Operation schon abgebrochen worden sein
                        If e.Cancel Then Exit Do
                    Loop

                    'wir entfernen STARTIDX wenn es sauber abgeschlossen wurde
                    If Not e.Cancel Then
                        ' Removing lastrecord.txt only on a clean finish keeps the resume point
                        ' after a cancel, and it also decides the restart message of the next run.
                        KillFileSilentlyEvenOnProcessEnd(sLastIDFile)
                    End If
                Catch ex As FulltextNotActiveException
                    ' QueryFulltext has already written the protocol and set Cancel for this
                    ' exception, so it passes on unchanged.
                    Throw
                Catch ex As OutOfMemoryException
                    ' Out-of-memory is logged as fatal and rethrown, so the closing log line and
                    ' the closing protocol entry below are not written; the ID logged is that of
                    ' the document last copied into currentdocument.
                    ErrorMessage(ex, True)
                    log.Fatal(
                        String.Format("ID={0}, Pool={1}, Datei={2}", currentdocument.RecordID.ToString(),
                                      GetShortPool(DatPath, currentdocument.Akte.PoolPath), "?"), ex)
                    OnProtocol(eProt, String.Format("Fehler bei Indizierung von Datensatz {0}: {1}", e.ProgressCurrent, ex.ToString), "Fehler")
                    Throw
                Catch ex As Exception
                    ' Other exceptions are absorbed: Cancel and bFailed are set so the function
                    ' returns False and the closing protocol reports the error counts.
                    log.Error("Fehler bei der Volltextindizierung: " & ex.ToString)
                    log.Error("", ex)
                    OnProtocol(eProt, String.Format("Fehler bei Indizierung von Datensatz {0}: {1}", e.ProgressCurrent, ex.ToString), "Fehler")
                    e.Cancel = True
                    bFailed = True
                End Try
                'Beendet
                log.Info(String.Format("***** <<< Neuindizierung der Volltextsuche der E-Akte {3} (Computer: {0}, Benutzer: {1}, Letzte Datensatznummer: {2})",
                                        My.Computer.Name, Main.Settings.sRABenutzer, StartID, CType(If(e.Cancel, "abgebrochen", "beendet"), String)))
                If bFailed Then
                    ' Example: 50 records passed with 47 successes gives "abgebrochen nach 50
                    ' Dokumenten, davon 3 fehlerhaft".
                    OnProtocol(eProt,
                        String.Format("Indizierung abgebrochen nach {0} Dokumenten, davon {1} fehlerhaft", lCountNichtAktuell,
                                      lCountNichtAktuell - lCountAktuell), "Fehler")
                ElseIf e.Cancel Then
                    OnProtocol(eProt, String.Format("Indizierung abgebrochen nach {0} Dokumenten", lCountNichtAktuell),
                               "OK")
                Else
                    ' The success message reports GetDocumentsCount(), not the counters of this
                    ' run.
                    OnProtocol(eProt,
                        String.Format("Indizierung von {0} Dokumenten erfolgreich abgeschlossen", GetDocumentsCount()), "Ok")
                End If
                ' True only when nothing set Cancel; a failed run has set Cancel too, so it also
                ' returns False.
                Return Not e.Cancel
            End Using
        End Function

        ''' <summary>
        ''' Fügt einen Dateinamen und den dazugehörigen Text in den Index ein.
        ''' </summary>
        Private Function QueryFulltext(NewFulltext As IFullTextEngine, dmsDocFields As DMSDocumentFields, doc As DMSDocument,
                                       datasource As DMSDocumentDataSourceBase, log As ILog, ProgressHandler As ProgressEventHandler,
                                       e As ProgressEventArgs, eProt As ProtocolEventArgs) As Boolean

            ' The function name is used as the result variable: it starts True and the failure
            ' paths set it False; Exit Function at the stop check returns it as False.
            QueryFulltext = True
            ' Set when a failed add has already written its protocol entry, so the outer Catch
            ' does not write a second one.
            Dim bProtocolError As Boolean = False

            ' While this document is worked on, protocol entries raised through WriteProtocol have
            ' all their components downgraded to Warning and are copied into the reindex log.
            Dim eOverProto As EventHandler(Of ProtocolEventArgs) = Sub(Sender As Object, eInnProt As ProtocolEventArgs)
                                                                       For Each c As ProtocolEventArgs.Component In eInnProt.Components
                                                                           c.Type = ProtocolEventArgs.Component.ComponentType.Warning
                                                                       Next
                                                                       log.Info("Protokoll:" & eInnProt.ToString)
                                                                   End Sub
            Try
                'Add handler for protocoll
                AddHandler WriteProtocol, eOverProto
                ' RecordID 0 skips extraction completely and only reports progress.
                If dmsDocFields.RecordID <> 0 Then
                    'CUAK-18
                    ' Bei Änderung sind ins DmsDocumentFields "Password"	vom Domain.xml, "PasswordEx" vom Domain.xml, "PasswordProtectionEx" vom File.xml
                    'Hier wird ins Document nur das DmsDocumentField übergeben, da darin bereits alle Fields eingefüllt wurden
                    doc.Copy(dmsDocFields)
                    ' The progress arguments now point to the shared document that was just filled
                    ' from the record.
                    e.InfoText = "Datensatz " & dmsDocFields.RecordID & " Datei " & doc.Dateiname
                    e.DMSDocumentFields = doc
                    ' The path is resolved before extraction and checked with FileExists before
                    ' the text is added.
                    Dim sDatFile As String = datasource.GetFilePath(doc.Dateiname, doc.Akte.PoolPath, True, "")
                    'Vorbesetzung nötig wg getesteter Abbruchbedingung z.B. ByRef
                    Dim sFullText As String = Nothing
                    Try
                        ' Passed by reference and set by QueryFullTextFromFile; the starting value
                        ' is NotReady.
                        Dim queryresult As QueryFullTextFromFileFound = QueryFullTextFromFileFound.NotReady
                        sFullText = doc.QueryFullTextFromFile(queryresult, True)
                        ' Outcomes that set sFullText to Nothing skip the add step below.
                        Select Case queryresult
                            Case QueryFullTextFromFileFound.Exists

                                log.InfoFormat("Datensatz {0}: Text extrahiert, Länge={1}", dmsDocFields.RecordID, sFullText.RANoNothing.Length)
                            Case QueryFullTextFromFileFound.RecordDoesNotExist
                                QueryFulltext = False
                                OnProtocol(eProt, String.Format("Datensatz {0} existiert nicht", dmsDocFields.RecordID), "Fehler")
                            Case QueryFullTextFromFileFound.ExistsAndRequiresOCR
                                ' A file that needs OCR is only logged as a faulted request; it is
                                ' not queued.
                                FulltextQueue.LogFaultedRequests(datasource, doc.Akte.PoolPath, dmsDocFields.RecordID,
                                dmsDocFields.Dateiname, dmsDocFields.DateinameDruck, Nothing, queryresult.ToString())
                                sFullText = Nothing
                                QueryFulltext = False
                                OnProtocol(eProt, String.Format("Fehler bei Indizierung von Datensatz {0}: OCR wird benötigt", dmsDocFields.RecordID), "Fehler")
                            Case QueryFullTextFromFileFound.FileDoesNotExist
                                ' A missing file is logged as faulted when the "#42439" marker is
                                ' in RADat(684); otherwise it is queued with
                                ' EnqueueFulltextRequest.
                                If RARuntime.Instance.RADat(684).Contains("#42439") Then
                                    FulltextQueue.LogFaultedRequests(datasource, doc.Akte.PoolPath, dmsDocFields.RecordID,
                                    dmsDocFields.Dateiname, dmsDocFields.DateinameDruck, Nothing, queryresult.ToString())
                                Else
                                    FulltextQueue.EnqueueFulltextRequest(datasource, doc.Akte.PoolPath, dmsDocFields.RecordID,
                                    dmsDocFields.Dateiname, dmsDocFields.DateinameDruck, Nothing, queryresult.ToString())
                                End If
                                sFullText = Nothing
                                QueryFulltext = False
                                OnProtocol(eProt, String.Format("Fehler bei Indizierung von Datensatz {0}: Die Datei {1} existiert nicht", dmsDocFields.RecordID, dmsDocFields.Dateiname), "Fehler")
                            Case QueryFullTextFromFileFound.NotReady
                                FulltextQueue.LogFaultedRequests(datasource, doc.Akte.PoolPath, dmsDocFields.RecordID,
                                dmsDocFields.Dateiname, dmsDocFields.DateinameDruck, Nothing, queryresult.ToString())
                                sFullText = Nothing
                                QueryFulltext = False
                                OnProtocol(eProt, String.Format("Fehler bei Indizierung von Datensatz {0}: Speicherung bzw. Ermittlung des Volltextes z.Z. nicht möglich", dmsDocFields.RecordID), "Fehler")
                            Case QueryFullTextFromFileFound.NotSupportedYet
                                FulltextQueue.LogFaultedRequests(datasource, doc.Akte.PoolPath, dmsDocFields.RecordID,
                                dmsDocFields.Dateiname, dmsDocFields.DateinameDruck, Nothing, queryresult.ToString())
                                sFullText = Nothing
                                OnProtocol(eProt, String.Format("Datensatz {0}: Speicherung bzw. Ermittlung des Volltextes des Dateityps ""{1}"" wird noch nicht unterstützt", dmsDocFields.RecordID, Path.GetExtension(doc.Dateiname)), "Fehler")
                            Case QueryFullTextFromFileFound.EncryptedFileNotSupported
                                sFullText = Nothing
                                QueryFulltext = False
                                OnProtocol(eProt, String.Format("Datensatz {0}: Speicherung bzw. Ermittlung des Volltextes einer verschlüsselten Datei vom Typ ""{1}"" wird nicht unterstützt", dmsDocFields.RecordID, Path.GetExtension(doc.Dateiname)), "Fehler")
                            Case Else
                                log.WarnFormat("Datensatz {0}: undefinierter Zustand: {1}", dmsDocFields.RecordID, queryresult.ToString())
                        End Select

                    Catch canex As FulltextNotActiveException
                        ' Stops the whole reindex: Cancel and InfoText are set, the protocol entry
                        ' is marked "OK" and the exception goes through every outer handler
                        ' unchanged.
                        QueryFulltext = False
                        OnProtocol(eProt, String.Format("Indizierung von Datensatz {0} gestoppt: {1}", doc.RecordID, canex.Message), "OK")
                        e.Cancel = True
                        e.InfoText = canex.Message
                        Throw
                    Catch ex As Exception
                        'Fehler bei Indizierung...
                        log.Error(String.Format("ID={0}, Pool={1}, Datei={2}", doc.RecordID.ToString(), GetShortPool(DatPath, doc.Akte.PoolPath), "?"), ex)
                        FulltextQueue.LogFaultedRequests(datasource, doc.Akte.PoolPath, dmsDocFields.RecordID,
                            dmsDocFields.Dateiname, dmsDocFields.DateinameDruck, Nothing,
                            "Exception: " & ex.Message)
                        QueryFulltext = False
                        OnProtocol(eProt, String.Format("Fehler bei Indizierung von Datensatz {0}: {1}", doc.RecordID, ex.Message), "Fehler")
                    End Try

                    If Not sFullText Is Nothing Then
                        ' The handler gets one call per document that has text, before anything is
                        ' written, and may cancel at this point.
                        If Not ProgressHandler Is Nothing Then
                            ProgressHandler.Invoke(Me, e)
                        End If
                        If Not e.Cancel Then

                            ' If the data file is missing, the text is not added even though it
                            ' was extracted, and the request is logged as FileDoesNotExist.
                            If datasource.FileExists(sDatFile) Then
                                Dim iAttempts As Integer = 0
                                While True
                                    Try

                                        ' The engine stores the text under the file name together
                                        ' with the file's last write time in UTC.
                                        Dim addResult = NewFulltext.AddDocument(doc.Dateiname, sFullText, datasource.GetLastWriteTimeUtc(doc.Dateiname))
                                        If addResult = FullTextResult.Succeeded Then
                                            ' A successful add is checked by reading the text
                                            ' back; a mismatch is only logged.
                                            If Not String.Equals(NewFulltext.QueryFulltext(doc.Dateiname), sFullText) Then
                                                log.Info(String.Format("ID={0}, Pool={1}, Datei={2}, {3}", doc.RecordID.ToString(), GetShortPool(DatPath, doc.Akte.PoolPath), sDatFile, "Volltext wurde nicht gespeichert"))
                                            End If
                                        ElseIf addResult = FullTextResult.NotReady Then
                                            log.Info(String.Format("ID={0}, Pool={1}, Datei={2}, {3}", doc.RecordID.ToString(), GetShortPool(DatPath, doc.Akte.PoolPath), sDatFile, "Datei konnte der Volltextdatenbank nicht hinzugefügt werden"))
                                            FulltextQueue.LogFaultedRequests(datasource, doc.Akte.PoolPath, dmsDocFields.RecordID,
                                                dmsDocFields.Dateiname, dmsDocFields.DateinameDruck, Nothing,
                                                "not ready")
                                            OnProtocol(eProt, String.Format("Fehler bei Indizierung von Datensatz {0}: Speicherung des Volltextes nicht möglich", dmsDocFields.RecordID), "Fehler")
                                        End If
                                        ' The loop ends after one add call, whatever result it
                                        ' gives.
                                        Exit While
                                    Catch ex As Exception
                                        ' If an external stop is requested, the function returns
                                        ' False without a protocol entry; the Finally still
                                        ' removes the protocol handler.
                                        If ExternCalls.ShouldStopCurrentOperation(1000) Then
                                            QueryFulltext = False
                                            Exit Function
                                        Else
                                            ' Otherwise the progress handler may cancel, and a
                                            ' cancel ends the loop without logging.
                                            If Not ProgressHandler Is Nothing Then
                                                ProgressHandler.Invoke(Me, e)
                                            End If
                                            If e.Cancel Then
                                                Exit While
                                            Else
                                                ' Otherwise the failure is logged and written to the
                                                ' protocol, bProtocolError is set and the exception
                                                ' is rethrown. It then reaches the general handler
                                                ' of DoTheExportFromSQLToExternFullText, which ends
                                                ' the whole run as failed.
                                                iAttempts += 1
                                                If iAttempts >= 1 Then
                                                    log.Info(String.Format("ID={0}, Pool={1}, Datei={2}, {3}", doc.RecordID.ToString(), GetShortPool(DatPath, doc.Akte.PoolPath), sDatFile, "Datei konnte der Volltextdatenbank nicht hinzugefügt werden"))
                                                    OnProtocol(eProt, String.Format("Fehler bei Indizierung von Datensatz {0}: Datei konnte der Volltextdatenbank nicht hinzugefügt werden", dmsDocFields.RecordID), "Fehler")
                                                    bProtocolError = True
                                                    Throw
                                                End If
                                            End If
                                        End If
                                    End Try
                                End While
                            Else
                                log.Info(String.Format("ID={0}, Pool={1}, Datei={2}, {3}", doc.RecordID.ToString(), GetShortPool(DatPath, doc.Akte.PoolPath), sDatFile, "Datei existiert nicht"))
                                OnProtocol(eProt, String.Format("Fehler bei Indizierung von Datensatz {0}: Die Datei {1} existiert nicht", doc.RecordID, sDatFile), "Fehler")
                                FulltextQueue.LogFaultedRequests(datasource, doc.Akte.PoolPath, dmsDocFields.RecordID,
                                    dmsDocFields.Dateiname, dmsDocFields.DateinameDruck, Nothing,
                                    QueryFullTextFromFileFound.FileDoesNotExist.ToString())
                            End If
                        End If
                    End If
                Else
                    ' For RecordID 0 the progress shows only the ID and no document.
                    e.InfoText = "Datensatz " & dmsDocFields.RecordID
                    e.DMSDocumentFields = Nothing
                    If Not ProgressHandler Is Nothing Then
                        ProgressHandler.Invoke(Me, e)
                    End If
                End If
            Catch ex As FulltextNotActiveException
                Throw
            Catch ex As Exception
                ' Logs the error, writes a protocol entry unless the add failure already wrote
                ' one, and rethrows to the export loop.
                log.Error(String.Format("ID={0}, Pool={1}, Datei={2}", doc.RecordID.ToString(), GetShortPool(DatPath, doc.Akte.PoolPath), "?"), ex)
                If Not bProtocolError Then
                    OnProtocol(eProt, String.Format("Fehler bei Indizierung von Datensatz {0}: {1}", doc.RecordID, ex.Message), "Fehler")
                End If
                Throw
            Finally
                ' Removing the handler here keeps the overriding handlers from piling up on
                ' WriteProtocol from one document to the next.
                RemoveHandler WriteProtocol, eOverProto
            End Try
        End Function
#End Region

#Region "IAkteChangeInfo"

        ''' <summary> Wie ist die Volltextsuche in der Akte? </summary>
        Private Property AktiveVolltextSuche As DMSSettings.VollTextsuche
            Get
                ' With the "#42439" marker the factory's stored configuration decides. Otherwise
                ' Lucene is reported only when RADat(255) contains "G" and volltext.ver exists in
                ' the archive's data folder, and Keine in every other case.
                If RARuntime.Instance.RADat(684).Contains("#42439") Then
                    Return FulltextEngineFactory.GetFulltextConfig(Me)
                ElseIf RARuntime.Instance.RADat(255).Contains("G") Then
                    Dim filename As String = Path.Combine(Path.Combine(DMSArchivPath, Me.DataArchivRelativeSubDir), "volltext.ver")
                    If System.IO.File.Exists(filename) Then
                        Dim s As String = System.IO.File.ReadAllText(filename)
                        Return DMSSettings.VollTextsuche.Lucene
                    Else
                        Return DMSSettings.VollTextsuche.Keine
                    End If
                Else
                    Return DMSSettings.VollTextsuche.Keine
                End If
            End Get
            Set(value As DMSSettings.VollTextsuche)

                ' The setter mirrors the getter: with the marker the value goes to the factory;
                ' otherwise the "G" flag in RADat(255) and the volltext.ver file are kept up to
                ' date.
                If RARuntime.Instance.RADat(684).Contains("#42439") Then
                    'Wenn hier ein neue Volltextsuche luceneex rein eingeführt, dann bauen wir nicht noch ZusatzFiles
                    'sondern machen einen eigenen IFulltextEngine
                    FulltextEngineFactory.SetFulltextConfig(Me, value)

                Else
                    Dim sRADat = RARuntime.Instance.RADat(255)
                    Select Case value
                        Case DMSSettings.VollTextsuche.Keine
                            'Aus RADat rausnehmen 
                            sRADat = sRADat.Replace("G", "")
                            RARuntime.Instance.RAWriteDatDollar(255, sRADat)
                        Case Else
                            'In RADat reinnehmen
                            If Not sRADat.Contains("G") Then
                                sRADat &= "G"
                                RARuntime.Instance.RAWriteDatDollar(255, sRADat)
                            End If
                    End Select
                    Select Case value
                        Case DMSSettings.VollTextsuche.Lucene
                            'könnte oder sogar müsste bereits existieren:
                            Dim filename As String = Path.Combine(Path.Combine(DMSArchivPath, Me.DataArchivRelativeSubDir), "volltext.ver")
                            ' An existing volltext.ver is left unchanged; a new one gets the
                            ' content "2".
                            If Not System.IO.File.Exists(filename) Then
                                System.IO.File.WriteAllText(filename, "2")
                            End If
                    End Select
                End If

            End Set
        End Property

#End Region

#Region "Poolverarbeitung"

        ''' <summary>
        ''' Alle überschreibbaren Pools können von uns bearbeitet werden
        ''' </summary>
        ''' <param name="poolpath"></param>
        ''' <remarks>Hinweis: der ausgehende Pool wird berichtigterweise nicht geprüft
        ''' Quelle: A-CUAK-110 fin </remarks>
        Friend Overrides Function SupportsPool(ByVal poolpath As String) As Boolean

            ' Returns True unless Tools.IsExternalPool reports this source's own PoolPath as
            ' external.
            Return Not Tools.IsExternalPool(Me.PoolPath)

        End Function

#End Region

    End Class

End Namespace

' Checks the documents of an outsourced file ("Akte") and moves each archive file that is missing
' from the configured archive drive root back into it, taking it from the archive root of another
' data pool. Construction resolves the paths, the per-Akte log and lock files, and the list of
' other pools to search. Execute, or the shared dispatch helpers, then run invoke for the whole
' Akte or dispatchSingleDoc for one document. Both reach dispatchDoc, which calls checkDocFile for
' the main and preview file; checkDocFile calls moveDocFile when it finds a copy in another pool.
' Results are coded as 0 (nothing to do), 1 (moved) and 2 (error), and the worst code wins.
Imports System.IO
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.common.out.Locks
Imports galvolin.common.ramain
Imports galvolin.common.out.General

Namespace Data.Maintainance.General
    Public Class CArchivLWFileFinderAndCorrection
        Inherits CRAWEAkteMaintananceBase

        Implements IMaintainanceJob
        Implements IProgress

        Friend Const _NAME As String = "ArchivLWFileFinderAndCorrection"
        Friend Const C_DISPLAY_NAME As String = "Ausgelagerte Dateien finden und korrigieren"
        Private Const C_LOGFILE_BASENAME As String = "archivkorrektur"

        ''' <summary>
        ''' The data source is used for every archive check, file existence test, copy and delete,
        ''' and for the "already checked" flag kept per Akte.
        ''' </summary>
        Private _ds As DMSDocumentDataSourceBase
        Private _aktenNr As Aktennummer
        ''' <summary>
        ''' Holds the last reason for refusing or failing, and is exposed through WhyCannotExecute.
        ''' It is overwritten by CanExecute, by the lock and empty checks in invoke, and by any
        ''' exception caught in invoke or dispatchSingleDoc.
        ''' </summary>
        Private _reason As String
        ''' <summary>
        ''' Backs the Cancel property. Within this class it is only read while the pool list is
        ''' built in the constructor, so it does not stop invoke; invoke stops when a Progress
        ''' handler sets Cancel on the event args.
        ''' </summary>
        Private _Cancel As New SyncValue(Of Boolean)

        Public Event WaitingForLock As System.ComponentModel.CancelEventHandler
        Public Event Progress As ProgressEventHandler Implements IProgress.Progress

        ''' <summary>
        ''' init must run last because initGeneral reads _aktenNr to derive the pool, log and lock
        ''' paths.
        ''' </summary>
        Public Sub New(ds As DMSDocumentDataSourceBase, aktenNr As Aktennummer)
            MyBase.New(_NAME, C_DISPLAY_NAME)
            _ds = ds
            _aktenNr = aktenNr
            Me.AppenderName = "SimpleFileAppender"
            Me.Level = log4net.Core.Level.Info

            init()
        End Sub

        Public ReadOnly Property CanExecute As Boolean Implements IMaintainanceJob.CanExecute
            Get
                ' The ByRef argument refreshes _reason on every read, so reading CanExecute also
                ' changes what WhyCannotExecute returns.
                Return shouldAkteBeChecked(_ds, AktenNr, _reason)
            End Get
        End Property

        Public ReadOnly Property DisplayName As String Implements IMaintainanceJob.DisplayName
            Get
                Return C_DISPLAY_NAME
            End Get
        End Property

        Public Function Execute() As Boolean Implements IMaintainanceJob.Execute
            ' ForceCheck skips both gates in shouldAkteBeChecked, so an Akte that is already
            ' marked as checked, or that is not outsourced, is still processed.
            If (Not ForceCheck AndAlso Not CanExecute) Then
                Return False
            End If

            Return invoke()
        End Function

        Public ReadOnly Property Name As String Implements IMaintainanceJob.Name
            Get
                Return _NAME
            End Get
        End Property

        Public ReadOnly Property WhyCannotExecute As String Implements IMaintainanceJob.WhyCannotExecute
            Get
                Return RANoNothing(_reason)
            End Get
        End Property

        ''' <summary>
        ''' No job properties are supported: GetProperty always returns Nothing and SetProperty
        ''' ignores its input.
        ''' </summary>
        Public Function GetProperty(ByVal propertyName As String) As Object Implements IMaintainanceJob.GetProperty
            Return Nothing
        End Function

        Public Sub SetProperty(ByVal propertyName As String, ByVal value As Object) Implements IMaintainanceJob.SetProperty
        End Sub

        Public Property Cancel As Boolean Implements IMaintainanceJob.Cancel
            Get
                Return _Cancel.Value
            End Get
            Set(value As Boolean)
                _Cancel.Value = value
            End Set
        End Property

        Public ReadOnly Property DataSource As DMSDocumentDataSourceBase
            Get
                Return _ds
            End Get
        End Property

        Public ReadOnly Property AktenNr As Aktennummer
            Get
                Return _aktenNr
            End Get
        End Property

        Public Property ForceCheck As Boolean = False

        ''' <summary>
        ''' Runs the check in a separate 32dms.exe process. The force flag is passed as 1 or 0, and
        ''' the Akte and its pool path identify the Akte to check.
        ''' </summary>
        Public Shared Sub runForAkteAsProcess(ByVal aktenNr As Aktennummer, bForceCheck As Boolean, Optional bWaitForTerminate As Boolean = False)
            Dim exec As String = CombinePath(RARuntime.Instance.RAPlatz.sNETProgramDir, "32dms.exe")
            Dim cmdline As String = String.Format("/ArchivLWCheckAkte /akte:{0}, /pool:""{1}"" /force:{2}", aktenNr.Akte, aktenNr.PoolPath, IIf(bForceCheck, 1, 0))
            StartExecutableInSpoonEnvironment(exec, cmdline, bWaitForTerminate)
        End Sub

        ''' <summary>
        ''' Same as runForAkteAsProcess, but for one document identified by its record ID.
        ''' </summary>
        Public Shared Sub runForSingleDocAsProcess(ByVal iRecordID As Integer, Optional bWaitForTerminate As Boolean = False)
            Dim exec As String = CombinePath(RARuntime.Instance.RAPlatz.sNETProgramDir, "32dms.exe")
            Dim cmdline As String = String.Format("/ArchivLWCheckDoc /recid:{0}", iRecordID)
            StartExecutableInSpoonEnvironment(exec, cmdline, bWaitForTerminate)
        End Sub

        ''' <summary>
        ''' Runs in the calling process on a fresh default data source, which is disposed when the
        ''' job finishes. The error text is read after Execute, so it explains either a refused gate
        ''' or a failure.
        ''' </summary>
        Public Shared Function dispatchAkte(aktenNr As Aktennummer, bForceCheck As Boolean, ByRef sErrorText As String) As Boolean
            Dim bRet As Boolean = False
            Using ds As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
                Dim archLWFileFinderAndCorrection As New CArchivLWFileFinderAndCorrection(ds, aktenNr)
                archLWFileFinderAndCorrection.ForceCheck = bForceCheck
                bRet = archLWFileFinderAndCorrection.Execute()
                sErrorText = archLWFileFinderAndCorrection.WhyCannotExecute
            End Using

            Return bRet
        End Function

        ''' <summary>
        ''' Only the "outsourced" gate is checked here; the "already checked" flag and ForceCheck
        ''' are not consulted. The single-document path also runs without the file lock that invoke
        ''' takes, and it does not mark the Akte as checked.
        ''' </summary>
        Public Shared Function dispatchSingleDoc(ByVal dmsdoc As DMSDocument, ByRef sErrorText As String) As Boolean
            If Not isAkteAusgelagert(dmsdoc.DataSource, dmsdoc.Akte) Then
                sErrorText = String.Format("Akte {0}, Pool: {1} ist nicht ausgelagert!", dmsdoc.Akte.Akte, dmsdoc.Akte.PoolPath)
                Return False
            End If

            Dim archLWFileFinderAndCorrection As New CArchivLWFileFinderAndCorrection(dmsdoc.DataSource, dmsdoc.Akte)
            Dim bRet As Boolean = archLWFileFinderAndCorrection.dispatchSingleDoc(dmsdoc)
            sErrorText = archLWFileFinderAndCorrection.WhyCannotExecute

            Return bRet
        End Function

        Private Function dispatchSingleDoc(ByVal doc As DMSDocumentFields) As Boolean
            Dim bRet As Boolean = False

            Dim iProcessedFiles As Integer = 0
            Dim iCorrectedFiles As Integer = 0

            ' The trace result logged at the end is whether iProcessedFiles equals 1, which
            ' matches the True value of bRet.
            _tracer.funcIn("RecordID: {0}, Akte: {1}, Pool: {2}", doc.RecordID, _aktenNr.Akte, _aktenNr.PoolPath)

            Try
                DoNotUseLogger = True
                Me.LogInfo(vbCrLf + C_LINE + vbCrLf + C_LINE + vbCrLf + C_LINE)
                Me.LogInfo("Prüfung von Einzeldokument ({0}) Akte: {1}, {2}, Prüfdatum: {3}", doc.RecordID, _aktenNr.Akte, _aktenNr.PoolPath, Date.Now.ToString())
                Me.LogInfo("E-Akte-Path: {0}, Archiv-LW: {1}", _ds.DMSArchivPath, _sArchivLWRootPath)
                Me.LogInfo("Benutzer: {0}, AP: {1}, Windows Benutzer: {2}", RARuntime.Instance.RABenutzer.lNummer, Environment.MachineName, Environment.UserName)
                Me.LogInfo(C_LINE)

                ' True is returned only for result 1 (moved without error). Result 0 (nothing to
                ' do) and result 2 (error) both return False. In the summary, result 1 is counted
                ' under "Korrigiert", and both 1 and 2 are counted under "Fehlerhaft".
                Dim iRes As Integer = dispatchDoc(doc)
                If iRes = 1 Then
                    iProcessedFiles += 1
                    bRet = True
                ElseIf iRes = 2 Then
                    iCorrectedFiles += 1
                End If

                Me.LogInfo(vbCrLf + C_LINE)
                Me.LogInfo("Zusammenfassung ({0}):", Date.Now.ToString())

                ' The total is fixed at 1 because only one document is checked here.
                Me.LogInfo("Gesamt    : {0} Dokument/e", 1)
                Me.LogInfo("Fehlerhaft: {0} Dokument/e", iProcessedFiles + iCorrectedFiles)
                Me.LogInfo("Korrigiert: {0} Dokument/e", iProcessedFiles)
                Me.LogInfo(C_LINE + vbCrLf + C_LINE + vbCrLf + C_LINE + vbCrLf)

            Catch ex As Exception
                Me.LogError(ex)
                _tracer.logErr(ex)
                _reason = ex.Message
                bRet = False
            End Try

            _tracer.funcOut("RecordID: {0}, Akte: {1}, Pool: {2} --> Result: {3}", doc.RecordID, _aktenNr.Akte, _aktenNr.PoolPath, iProcessedFiles = 1)
            Return bRet
        End Function

        Private Function invoke() As Boolean
            Dim iAkteDocCount As Integer
            Dim pea As New ProgressEventArgs
            Dim bNormalDone As Boolean = False

            ' The lock file sits next to this Akte's log file with the extension ".lck". This
            ' stops two runs for the same Akte from overlapping, while runs for different Akten
            ' use different lock files.
            Dim flock As FileLock = New FileLock(_sLockFile)

            Dim iCorrectedFiles As Integer = 0
            Dim iProcessedFiles As Integer = 0

            _tracer.funcIn(_aktenNr.Akte)

            Try
                Me.LogInfo(vbCrLf + C_LINE)
                Me.LogInfo("Prüfung aller Dokumente der Akte: {0}, {1}, Prüfdatum: {2}", _aktenNr.Akte, _aktenNr.PoolPath, Date.Now.ToString())
                Me.LogInfo("E-Akte-Path: {0}, Archiv-LW: {1}", _ds.DMSArchivPath, _sArchivLWRootPath)
                Me.LogInfo("Benutzer: {0}, AP: {1}, Windows Benutzer: {2}", RARuntime.Instance.RABenutzer.lNummer, Environment.MachineName, Environment.UserName)
                Me.LogInfo(C_LINE)

                ' A Return inside the Try still runs the Finally block. That block disposes the
                ' lock and raises a final Progress event, with ProgressCurrent set to 0 here
                ' because no documents have been counted yet.
                If Not flock.Lock() Then
                    _reason = "Nicht möglich: Es läuft bereits eine andere Instanz!"
                    Me.LogInfo(_reason)
                    Return False
                End If

                Using dl As New DMSDocumentList(_ds)
                    iAkteDocCount = dl.QueryDocuments(_aktenNr)
                    If (iAkteDocCount <= 0) Then
                        _reason = "Beendet: Keine Dokumente vorhanden."
                        Me.LogInfo(_reason)
                        Return False
                    End If

                    ' The same ProgressEventArgs instance is reused for every event, so a handler
                    ' that sets Cancel is seen by the checks after each RaiseEvent.
                    pea.Cancel = False
                    pea.DMSDocumentFields = Nothing
                    pea.ProgressMax = iAkteDocCount
                    pea.ProgressCurrent = 0
                    pea.ProgressMin = 0
                    pea.InfoText = DisplayName

                    RaiseEvent Progress(Me, pea)

                    For Each doc As DMSDocumentFields In dl
                        ' The text is built before processing, with the count so far and the next
                        ' record. For example, starting the 4th of 10 documents after one move and
                        ' one error gives "Dokument: 3/10 bearbeitet, Betroffen: 2, davon 1
                        ' Dokument/e korrigiert." followed by the ID and file name after "|==>".
                        pea.InfoText = String.Format("Dokument: {0}/{1} bearbeitet, Betroffen: {2}, davon {3} Dokument/e korrigiert.|==> ID:{4}, Datei: {5}", pea.ProgressCurrent, pea.ProgressMax, iCorrectedFiles + iProcessedFiles, iCorrectedFiles, doc.RecordID, doc.Dateiname)
                        RaiseEvent Progress(Me, pea)

                        If (pea.Cancel) Then
                            Exit For
                        End If

                        ' Here result 1 is counted as corrected and result 2 as an error. That
                        ' fits the "Korrigiert" and "Fehler" lines of the summary below.
                        Dim iRes As Integer = dispatchDoc(doc)
                        If iRes = 1 Then
                            iCorrectedFiles += 1
                        ElseIf iRes = 2 Then
                            iProcessedFiles += 1
                        End If

                        pea.ProgressCurrent += 1
                        pea.InfoText = String.Format("Dokument: {0}/{1} bearbeitet, Betroffen: {2}, davon {3} Dokument/e korrigiert.|==> ID:{4}, Datei: {5}", pea.ProgressCurrent, pea.ProgressMax, iCorrectedFiles + iProcessedFiles, iCorrectedFiles, doc.RecordID, doc.Dateiname)
                        RaiseEvent Progress(Me, pea)

                        If (pea.Cancel) Then
                            Exit For
                        End If
                    Next

                    Me.LogInfo(vbCrLf + C_LINE)
                    Me.LogInfo("Zusammenfassung ({0}):", Date.Now.ToString())

                    ' The Akte is marked as checked only when the loop ran to the end. Once
                    ' marked, CanExecute returns False for later runs unless ForceCheck is set. A
                    ' cancelled run leaves the flag unset so the Akte can be checked again.
                    If (pea.Cancel) Then
                        _reason = "*** Der Vorgang wurde abgebrochen! ***"
                        Me.LogInfo(_reason)
                        bNormalDone = False
                    Else
                        markAkteAsChecked(_ds, _aktenNr)
                        bNormalDone = True
                    End If

                    Me.LogInfo("Gesamt    : {0} Dokument/e", iAkteDocCount)
                    Me.LogInfo("Betroffen : {0} Dokument/e", iCorrectedFiles + iProcessedFiles)
                    Me.LogInfo("Korrigiert: {0} Dokument/e", iCorrectedFiles)
                    Me.LogInfo("Fehler    : {0} Dokument/e", iProcessedFiles)

                End Using
            Catch ex As Exception
                _tracer.logErr(ex)
                Me.LogError(ex)
                _reason = ex.Message
                bNormalDone = False
            Finally
                Me.LogInfo(C_LINE + vbCrLf)
                flock.Dispose()

                ' Every exit path, including errors and early returns, ends with an event that
                ' fills the progress bar and clears the text.
                pea.ProgressCurrent = iAkteDocCount
                pea.InfoText = ""
                RaiseEvent Progress(Me, pea)
            End Try

            _tracer.funcOut(_aktenNr.Akte)
            Return bNormalDone
        End Function

        ''' <summary>
        ''' Combines the results of the main file and the preview file into one code with Math.Max:
        ''' any error gives 2, otherwise any move gives 1, and 0 means both were untouched. Nothing
        ''' is written to the log when both results are 0.
        ''' </summary>
        Private Function dispatchDoc(doc As DMSDocumentFields) As Integer
            Dim iRet As Integer = 0
            Try
                Dim sARFileLog As String = String.Empty
                Dim lstLogAttrNames As New List(Of String)

                Dim sARFilePrintLog As String = String.Empty
                Dim lstLogAttrPrintNames As New List(Of String)

                Dim iRes As Integer = checkDocFile(doc, doc.Dateiname, sARFileLog, lstLogAttrNames)
                Dim iResPrint As Integer = checkDocFile(doc, doc.DateinameDruck, sARFilePrintLog, lstLogAttrPrintNames)
                If (iRes > 0 OrElse iResPrint > 0) Then

                    If (iRes = 2 OrElse iResPrint = 2) Then
                        ' The record header line is written only when one of the two files failed;
                        ' successful moves log just the file lines.
                        Me.LogInfo("RecordID: {0}, Datum: {1}, Bemerkung: {2}", doc.RecordID, doc.Dokumentdatum.ToString("dd.MM.yy hh:mm:ss"), RANoNothing(doc.Bemerkung))
                    End If

                    Me.LogInfo("{1}Hauptdatei   : {0}", sARFileLog, IIf(iRes = 2, "***Fehler*** ", ""))
                    If Not String.IsNullOrEmpty(doc.DateinameDruck) Then
                        Me.LogInfo("{1}VorschauDatei: {0}", sARFilePrintLog, IIf(iResPrint = 2, "***Fehler*** ", ""))
                    End If

                    ' Attribute lines are numbered across both lists. For example, two attribute
                    ' files for the main file and one for the preview are logged as 01, 02 and 03.
                    Dim iAttrNum As Integer = 1
                    If (lstLogAttrNames.Count > 0 OrElse lstLogAttrPrintNames.Count > 0) Then
                        Me.LogInfo("Attributdatei/en:")
                    End If

                    For Each s As String In lstLogAttrNames
                        Me.LogInfo("{0:00}. {1}", iAttrNum, s)
                        iAttrNum += 1
                    Next

                    For Each s As String In lstLogAttrPrintNames
                        Me.LogInfo("{0:00}. {1}", iAttrNum, s)
                        iAttrNum += 1
                    Next

                    iRet = Math.Max(iRes, iResPrint)
                End If

            Catch ex As Exception
                _tracer.logErr(ex)
                Me.LogInfo("***Fehler*** bei Datensatz {0}: {1} --> {2}", doc.RecordID, doc.Bemerkung, ex.Message)
                Me.LogError(ex)
                ' An unexpected exception counts as an error for this document, and the loop in
                ' invoke moves on to the next one.
                iRet = 2
            End Try

            Return iRet
        End Function

        ''' <summary>
        ''' Decides which action to take, in this order. An empty name gives 0. A file that
        ''' IstImArchiv does not report as archived gives 0. A file already present under the
        ''' archive drive root gives 0. Otherwise the file is searched for in other pools' archive
        ''' roots and moved from the first one that has it, which gives 1 or 2. If no pool has it,
        ''' the result is 2. sLogFileMsg is set on every path.
        ''' </summary>
        Private Function checkDocFile(doc As DMSDocumentFields, sARFile As String, ByRef sLogFileMsg As String, lstLogAttrFileMsg As List(Of String)) As Integer
            Dim sSrcARFullPath As String = Nothing
            Dim sFullArchivLWPath As String = Nothing

            Dim iRetval As Integer = 0 'nothing done

            Dim bFound As Boolean

            Try
                If Not String.IsNullOrEmpty(sARFile) Then
                    Dim bIsArchived As Boolean = _ds.IstImArchiv(sARFile)
                    If (Not bIsArchived) Then
                        sLogFileMsg = String.Format("{0} --> keine Archivdatei und bleibt unberührt (ungeprüft).", sARFile)

                        Return iRetval
                    End If

                    ' The target is the archive drive root joined with the stored relative file
                    ' name, so the same relative name is looked up under each pool's archive root.
                    sFullArchivLWPath = CombinePath(_sArchivLWRootPath, sARFile)
                    If _ds.FileExists(sFullArchivLWPath) Then
                        sLogFileMsg = String.Format("{0} --> Archivdatei existiert und im korrekten ArchivLW.", sFullArchivLWPath)

                        Return iRetval
                    End If

                    ' For an Akte outside the main pool, its own pool's archive root is tried
                    ' first. That pool is excluded from _lstPoolPath2Check, so the loop below
                    ' searches only the remaining pools.
                    If Not _bAkteInHauptpool Then
                        sSrcARFullPath = CombinePath(DMSSettings.ArchivRootPathFor(_sActualAktenPoolPath), sARFile)
                    End If

                    If Not _bAkteInHauptpool AndAlso _ds.FileExists(sSrcARFullPath) Then
                        iRetval = moveDocFile(sSrcARFullPath, sFullArchivLWPath, sLogFileMsg, lstLogAttrFileMsg)
                    Else
                        bFound = False
                        ' For an Akte in the main pool, sSrcARFullPath stays Nothing and only this
                        ' loop searches. The first pool whose archive root holds the file wins,
                        ' and later pools are not checked.
                        For Each sPoolPath As String In _lstPoolPath2Check
                            sSrcARFullPath = CombinePath(DMSSettings.ArchivRootPathFor(sPoolPath), sARFile)
                            If _ds.FileExists(sSrcARFullPath) Then
                                bFound = True
                                iRetval = moveDocFile(sSrcARFullPath, sFullArchivLWPath, sLogFileMsg, lstLogAttrFileMsg)

                                Exit For
                            End If
                        Next

                        If Not bFound Then
                            sLogFileMsg = String.Format("{0} wurde in keinem ArchivLW aller Datenpools gefunden!!!", sARFile)
                            iRetval = 2 '==> Fehler
                        End If

                    End If
                Else
                    sLogFileMsg = String.Format("leer oder kein Dateiverweis.")
                End If
            Catch ex As Exception
                _tracer.logErr(ex)
                sLogFileMsg = String.Format("{0}, {1}", sARFile, ex.Message)
                iRetval = 2
            End Try

            Return iRetval
        End Function

        ''' <summary>
        ''' Copies the file to the target and then deletes the source. If the copy throws, the
        ''' delete is skipped, so the source remains and 2 is returned. After a successful move,
        ''' attribute files are moved the same way, and any failure there turns the result to 2 even
        ''' though the main file has already been moved.
        ''' </summary>
        Private Function moveDocFile(sARSrcFilePath As String, sARDestFilePath As String, ByRef sLogFileMsg As String, lstLogAttrMsg As List(Of String)) As Integer
            Dim iRetval As Integer = 0
            Try
                _ds.CopyARFileToARPure(sARSrcFilePath, sARDestFilePath)
                _ds.DeleteFile(sARSrcFilePath)

                sLogFileMsg = String.Format("Verschoben von {0} nach {1}", sARSrcFilePath, sARDestFilePath)
                iRetval = 1 '==> ok

                Try
                    Dim sARFileSrcDir As String = Path.GetDirectoryName(sARSrcFilePath)
                    Dim sARFileDestDir As String = Path.GetDirectoryName(sARDestFilePath)

                    Dim sSrcARFileName As String = Path.GetFileNameWithoutExtension(sARSrcFilePath)
                    ' Finds attribute files that share the source file's base name in the same
                    ' directory. For example, for "abc.pdf" the pattern is "abc.*.attr*", which
                    ' matches names such as "abc.1.attr". They keep their file names in the target
                    ' directory.
                    Dim sAttrFileNames As String() = Directory.GetFiles(sARFileSrcDir, sSrcARFileName & ".*.attr*", SearchOption.TopDirectoryOnly)
                    For Each sSrcAttrFilePath As String In sAttrFileNames
                        Dim sDestAttrFilePath As String = CombinePath(sARFileDestDir, Path.GetFileName(sSrcAttrFilePath))
                        Try
                            _ds.CopyARFileToARPure(sSrcAttrFilePath, sDestAttrFilePath)
                            ' The success message is added before the source is deleted, so a
                            ' failed delete leaves both this message and the error line in the
                            ' list.
                            lstLogAttrMsg.Add(String.Format("Verschoben von {0} nach {1}", sSrcAttrFilePath, sDestAttrFilePath))
                            _ds.DeleteFile(sSrcAttrFilePath)
                        Catch eXc As Exception
                            lstLogAttrMsg.Add(String.Format("***Fehler*** beim Verschieben der Attributdatei: {0} nach {1} --> {2}", sSrcAttrFilePath, sDestAttrFilePath, eXc.Message))
                            iRetval = 2 '==> Fehler
                        End Try
                    Next
                Catch ex As Exception
                    lstLogAttrMsg.Add(String.Format("***Fehler*** beim Suchen nach Attributdateien: {0}", ex.Message))
                    iRetval = 2 '==> Fehler
                End Try

            Catch ex As Exception
                sLogFileMsg = String.Format("beim Verschieben von {0} nach {1}, {2}", sARSrcFilePath, sARDestFilePath, ex.Message)
                _tracer.logErr(ex)
                iRetval = 2 '==> Fehler
            End Try

            Return iRetval
        End Function

        Private _sLogFile As String
        Private _sLockFile As String
        Private _sActualAktenPoolPath As String
        ''' <summary>
        ''' True when the Akte's pool reduces to an empty short pool name; this changes which source
        ''' archive roots checkDocFile searches.
        ''' </summary>
        Private _bAkteInHauptpool As Boolean
        Private _lstPoolPaths As List(Of String)
        ''' <summary>
        ''' This is a deferred LINQ Except over _lstPoolPaths, so it is evaluated again on each
        ''' enumeration. It also drops duplicate paths, and it compares case-sensitively, which is
        ''' why both sides are lowercased first.
        ''' </summary>
        Private _lstPoolPath2Check As IEnumerable(Of String)

        Protected Overrides ReadOnly Property _LogFileFullPath As String
            Get
                Return _sLogFile
            End Get
        End Property

        Private Sub init()

            initGeneral()
            initAllExistingPoolPaths()
        End Sub

        Private _sArchivLWRootPath As String
        Private _sRAMDatPath As String

        Private Sub initGeneral()
            ' Lowercased so that it can be compared with the lowercased pool paths in the Except
            ' filter.
            _sRAMDatPath = RARuntime.Instance.RAPlatz.sDatPath.ToLower()

            ' The pool path is lowercased and a trailing backslash is removed so that it matches
            ' the pool entries exactly. For example, "D:\Pool2\" becomes "d:\pool2".
            _sActualAktenPoolPath = _aktenNr.PoolPath.ToLower()
            If _sActualAktenPoolPath.EndsWith("\") Then
                _sActualAktenPoolPath = _sActualAktenPoolPath.Substring(0, _sActualAktenPoolPath.Length - 1)
            End If
            _sArchivLWRootPath = DMSSettings.ArchivRootPath

            ' Backslashes are removed before the emptiness test, so a short pool made only of
            ' separators still counts as the main pool.
            Dim shortPool As String = GetShortPool(_sActualAktenPoolPath).Replace("\", "").Trim()
            _bAkteInHauptpool = String.IsNullOrEmpty(shortPool)

            _sLogFile = getAchivKorrekturLogFile(_aktenNr)
            ' Path.ChangeExtension swaps ".txt" for ".lck", so each Akte gets its own lock file in
            ' the log directory.
            _sLockFile = Path.ChangeExtension(_sLogFile, ".lck")
        End Sub

        Private Sub initAllExistingPoolPaths()
            Dim pools As New DatenPoolCollection()
            _lstPoolPaths = New List(Of String)()

            For Each poolInfo As DatenPoolInfo In pools
                ' Only this loop consults the shared cancel flag; once it is set, the remaining
                ' pools are left out of the search list.
                If _Cancel.Value Then
                    Exit For
                End If

                Dim sPoolPath As String = poolInfo.sPath.ToLower()
                If sPoolPath.EndsWith("\") Then
                    sPoolPath = sPoolPath.Substring(0, sPoolPath.Length - 1)
                End If

                _lstPoolPaths.Add(sPoolPath)
            Next

            ' The list of pools to search excludes the data path and the Akte's own pool, because
            ' checkDocFile handles the own pool separately.
            _lstPoolPath2Check = _lstPoolPaths.Except(New String() {_sRAMDatPath, _sActualAktenPoolPath})
        End Sub

        ''' <summary>
        ''' Builds the per-Akte log path under "prot\e-akte" in the data path and creates that
        ''' directory if it is missing. The name follows the pattern
        ''' "archivkorrektur-&lt;shortpool&gt;#&lt;Nummer&gt;-&lt;Jahrgang4&gt;-&lt;UnterAkte&gt;.txt",
        ''' with backslashes removed from the short pool name and the name lowercased, so an Akte in
        ''' the main pool gets an empty segment after the first hyphen.
        ''' </summary>
        Public Shared Function getAchivKorrekturLogFile(aktenNr As Aktennummer) As String
            Static sLogDir As String = CombinePath(RARuntime.Instance.RAPlatz.sDatPath, "prot\e-akte")

            If Not String.IsNullOrEmpty(sLogDir) Then
                sLogDir = CombinePath(RARuntime.Instance.RAPlatz.sDatPath, "prot\e-akte")
                If Not Directory.Exists(sLogDir) Then
                    Directory.CreateDirectory(sLogDir)
                End If
            End If

            Dim sShortPool As String = GetShortPool(aktenNr.PoolPath).Replace("\", "").ToLower().Trim()
            Dim sLogFile As String = String.Format("{0}-{1}#{2}-{3}-{4}.txt", C_LOGFILE_BASENAME, sShortPool, aktenNr.Nummer, aktenNr.Jahrgang4, aktenNr.UnterAkte)

            Return CombinePath(sLogDir, sLogFile)
        End Function

        ''' <summary>
        ''' Returns False when the data source does not implement IAkteChangeInfo, so such sources
        ''' never pass the "outsourced" gate.
        ''' </summary>
        Public Shared Function isAkteAusgelagert(ds As DMSDocumentDataSourceBase, aktenNr As Aktennummer) As Boolean
            Dim aduds As IAkteChangeInfo = TryCast(ds, IAkteChangeInfo)
            If aduds IsNot Nothing Then
                Return aduds.shouldBeOutsourced(aktenNr)
            End If

            Return False
        End Function

        ''' <summary>
        ''' Reads the per-Akte "checked" flag through the default indexer of IAkteChangeInfo;
        ''' markAkteAsChecked writes the same indexer. Data sources without that interface always
        ''' report the Akte as not checked.
        ''' </summary>
        Public Shared Function isAkteBereitGeprueft(ds As DMSDocumentDataSourceBase, aktenNr As Aktennummer) As Boolean
            Dim aduds As IAkteChangeInfo = TryCast(ds, IAkteChangeInfo)
            If aduds IsNot Nothing Then
                Return aduds(aktenNr)
            End If

            Return False
        End Function

        ''' <summary>
        ''' The "already checked" test comes first, so for an Akte that is both checked and not
        ''' outsourced, the reason reports the earlier check. The reason is cleared when both tests
        ''' pass.
        ''' </summary>
        Private Shared Function shouldAkteBeChecked(ds As DMSDocumentDataSourceBase, aktenNr As Aktennummer, ByRef sReason As String) As Boolean
            sReason = String.Empty

            If isAkteBereitGeprueft(ds, aktenNr) Then
                sReason = String.Format("{0}, {1} --> Die Prüfung der ausgelagerten Dateien wurde bereits durchgeführt.", aktenNr.Akte, aktenNr.PoolPath)
                Return False
            End If

            If Not isAkteAusgelagert(ds, aktenNr) Then
                sReason = String.Format("{0}, {1} --> keine ausgelagerte Akte", aktenNr.Akte, aktenNr.PoolPath)
                Return False
            End If

            Return True
        End Function

        Private Shared Sub markAkteAsChecked(ds As DMSDocumentDataSourceBase, aktenNr As Aktennummer)
            Dim aduds As IAkteChangeInfo = TryCast(ds, IAkteChangeInfo)
            If aduds IsNot Nothing Then
                aduds(aktenNr) = True
            End If
        End Sub

        Private Const C_LINE As String = "*******************************************************************************************"

    End Class
End Namespace

' Maintenance job that checks the preview file reference of each document in the case files
' returned by ExternCalls.GetAktenWithDocuments. A preview name that is set and not in the archive
' is resolved through GetFilePath; the stored name is then replaced by that path when the file
' exists, or cleared when it doesn't. Execute calls Invoke, which takes the data source's
' multi-instance lock, confirms the SQL data source and resets the counters before DoWork runs.
' DoWork loads the case list with search4Akten and hands each entry to checkFileRefForAkte, which
' calls checkFileRefForDoc for each document. In simulation mode the job only logs and saves
' nothing, and the shared counters feed the closing protocol entry and the summary.
Imports Selvolio.Communication.Base
Imports Selvolio.EAkte.Lucene.ActionReporting
Imports galvolin.bu.dms.processes
Imports galvolin.common.log
Imports galvolin.common.ramain
Imports galvolin.common.tools
Imports sqlInterface

Namespace Data.Maintainance.General
    ''' <summary>
    ''' Registered under _NAME, the same string returned by Name and matched against log file names
    ''' in cleanEmptyLogFiles.
    ''' </summary>
    <JobName(RepairFileFremdVerweis._NAME)>
    Public Class RepairFileFremdVerweis
        Inherits CRAWEAkteMaintananceBase
        Implements IMaintainanceJob
        Implements IProgress

#Region "Konstanten, enum"
        Friend Const _NAME As String = "RepairFileFremdVerweis"
#End Region

#Region "Member"
        Friend Const C_DISPLAY_NAME As String = "Vorschaudateien prüfen"

        ''' <summary>
        ''' Data source passed to the constructor, of any kind; only an SQL source passes
        ''' checkCanExecute.
        ''' </summary>
        Private _ds As DataSources.DMSDocumentDataSourceBase
        ''' <summary>
        ''' Stays Nothing until checkCanExecute casts _ds, and the DataSource property returns this
        ''' field.
        ''' </summary>
        Private _dataSource As DataSources.DMSDocumentSource_SQL
        ''' <summary>
        ''' Failure text for WhyCannotExecute, overwritten by later errors and never cleared on
        ''' success.
        ''' </summary>
        Private _reason As String
        Private _Cancel As New SyncValue(Of Boolean)

        ''' <summary>
        ''' Running totals over all case files: documents examined and documents needing correction,
        ''' filled from each checkFileRefForAkte Finally block.
        ''' </summary>
        Private _iDSCount As Integer
        Private _iDSRepaired As Integer
        ''' <summary>
        ''' Replaced by search4Akten's result; Invoke first sets an empty list so the Count calls in
        ''' DoWork's Finally and summary have a list even if the search throws.
        ''' </summary>
        Private _listOfAkten As List(Of Aktennummer) = Nothing

#End Region

#Region "Eigenschaften"

        ''' <summary>
        ''' Re-raised from the data source lock by CancelEventHandler so callers can cancel while
        ''' waiting.
        ''' </summary>
        Public Event WaitingForLock As System.ComponentModel.CancelEventHandler
        Public Event Progress As ProgressEventHandler Implements IProgress.Progress
#End Region

#Region "Ctor"

        Public Sub New(ds As DataSources.DMSDocumentDataSourceBase)
            MyBase.New(_NAME, C_DISPLAY_NAME)
            _ds = ds
        End Sub

#End Region

#Region "Funktionen/Subs"
#Region "IMaintainanceJob"
        Public ReadOnly Property CanExecute As Boolean Implements IMaintainanceJob.CanExecute
            Get
                Return checkCanExecute()
            End Get
        End Property

        Public ReadOnly Property DisplayName As String Implements IMaintainanceJob.DisplayName
            Get
                Return C_DISPLAY_NAME
            End Get
        End Property

        Public Function Execute() As Boolean Implements IMaintainanceJob.Execute
            Return Invoke()
        End Function

        Public ReadOnly Property Name As String Implements IMaintainanceJob.Name
            Get
                Return _NAME
            End Get
        End Property

        Public ReadOnly Property WhyCannotExecute As String Implements IMaintainanceJob.WhyCannotExecute
            Get
                Return _reason
            End Get
        End Property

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

        Public ReadOnly Property DataSource As DataSources.DMSDocumentDataSourceBase
            Get
                Return _dataSource
            End Get
        End Property
#End Region

        Private Function Invoke() As Boolean
            ' Uses _dataSource before checkCanExecute runs below, so it needs CanExecute (or an
            ' earlier run) to have assigned that field already.
            AddHandler _dataSource.SystemLock.WaitingForLock, AddressOf CancelEventHandler
            ' Passes 60000 as the wait value; if the lock is not obtained, the Else branch reports
            ' the database as locked.
            If DataSource.SystemLock.SetMultiInstanceLock(60000) Then
                Try
                    ' Re-checked inside the lock; returning False here still goes through Finally,
                    ' which releases the lock and detaches the handler.
                    If checkCanExecute() = False Then Return False
                    ' Counters and list are reset so a repeated Execute starts from zero rather
                    ' than adding to the last run.
                    _listOfAkten = New List(Of Aktennummer)
                    _iDSCount = 0
                    _iDSRepaired = 0
                    Return DoWork()
                Catch ex As Exception
                    LogError(ex)
                    ' Keeps a more specific reason already set deeper in the call chain.
                    If String.IsNullOrEmpty(_reason) Then
                        _reason = Tools.GetMessegesFromException(ex)
                    End If
                    Return False
                Finally
                    DataSource.SystemLock.ReleaseMultiInstanceLock()
                    RemoveHandler _dataSource.SystemLock.WaitingForLock, AddressOf CancelEventHandler
                End Try
            Else
                _reason = "Datenbank ist z.Z. durch einen Wartungsvorgang gesperrt."
                Return False
            End If
        End Function

        ''' <summary>
        ''' Lets subscribers decide on cancellation and copies their decision into the job's Cancel
        ''' flag.
        ''' </summary>
        Private Sub CancelEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
            RaiseEvent WaitingForLock(sender, e)
            Me.Cancel = e.Cancel
        End Sub

        Private Function DoWork() As Boolean
            Dim result As Boolean = False
            Dim progressArgs As New ProgressEventArgs
            ' Initial progress range 0 to 1 until the case count is known.
            Dim allSteps As Integer = 1
            _tracer.funcIn()
            Try
                ' isSimulation decides between a log-only run and one that saves changes; start
                ' and end are written to the log and to the protocol.
                If isSimulation Then
                    LogInfo("***{0} start SIMULATION...", DisplayName)
                    LogToEWFProtocol(String.Format("""{1}"" SIMULATION gestartet von {0}", galvolin.common.ramain.RARuntime.Instance.RABenutzer.lNummer, DisplayName), "", "")
                Else
                    LogInfo("***{0} start...", DisplayName)
                    LogToEWFProtocol(String.Format("""{1}"" gestartet von {0}", galvolin.common.ramain.RARuntime.Instance.RABenutzer.lNummer, DisplayName), "", "")
                End If

                progressArgs.Cancel = False
                progressArgs.DMSDocumentFields = Nothing
                progressArgs.ProgressMax = allSteps
                progressArgs.ProgressCurrent = 0
                progressArgs.ProgressMin = 0
                progressArgs.InfoText = DisplayName
                RaiseEvent Progress(Me, progressArgs)

                LogInfo("")
                LogInfo("##############################################################################################")
                result = search4Akten()

                ' Returning here still runs Finally, so the protocol entry, summary and message
                ' box appear even when the search failed or found nothing.
                If result = False OrElse _listOfAkten.Count = 0 Then Return result

                progressArgs.ProgressMax = _listOfAkten.Count
                For Each akte As Aktennummer In _listOfAkten
                    LogInfo("")
                    LogInfo("##############################################################################################")
                    ' The return value is ignored; per-file failures are logged and stored in
                    ' _reason inside the call, and the loop goes on.
                    checkFileRefForAkte(akte)
                    progressArgs.ProgressCurrent += 1
                    RaiseEvent Progress(Me, progressArgs)
                Next
            Catch ex As Exception
                LogError(ex)
                ' A failure here leaves result as it was; with a successful search it is still
                ' True.
                _reason = ex.Message
            Finally
                LogInfo("")
                If isSimulation Then
                    LogInfo("***{0} SIMULATION ist abgeschlossen, Ergebnis: {1}", DisplayName, result)
                    ' Reports the case count and the document total summed by checkFileRefForAkte,
                    ' for example 3 files with 12 documents.
                    LogToEWFProtocol(String.Format("""{2}"" SIMULATION abgeschlossen: {0} Akten mit {1} Datensätzen verarbeitet.", _listOfAkten.Count, _iDSCount, DisplayName),
                                     result.ToString, "")
                Else
                    LogInfo("***{0} abgeschlossen, Ergebnis: {1}", DisplayName, result)
                    LogToEWFProtocol(String.Format("""{2}"" abgeschlossen: {0} Akten mit {1} Datensätzen verarbeitet.", _listOfAkten.Count, _iDSCount, DisplayName),
                                     result.ToString, "")
                End If
                progressArgs.InfoText = DisplayName & " abgeschlossen"
                progressArgs.ProgressCurrent = allSteps
                RaiseEvent Progress(Me, progressArgs)
                LogInfo("")
                LogInfo("##############################################################################################")
                ' The summary and the final message box with the log path run on every path
                ' through DoWork, including after an exception.
                summary()
                galvolin.common.ramain.RARuntime.Instance.RAMsgBoxEx(DisplayName & " ist abgeschlossen. Die Protokolldatei findet man unter: " & _Logfile, DisplayName, MessageBoxButtons.OK)
            End Try
            _tracer.funcOut("{0}", result)
            Return result
        End Function

        Private Sub summary()
            Try
                LogInfo("SUMMARY:")
                LogInfo("Insgesamt {0} Akten mit {1} Datensätzen", _listOfAkten.Count, _iDSCount)
                LogInfo("{0} Datensätze wurden korrigiert.", _iDSRepaired)
            Catch ex As Exception
                LogError(ex)
            End Try
        End Sub

        Private Function search4Akten() As Boolean
            Dim result As Boolean = False
            _tracer.funcIn()
            Try
                LogInfo("*** Start - Suchen nach Akten...")
                ' On an exception _listOfAkten keeps the empty list from Invoke, and result stays
                ' False.
                _listOfAkten = ExternCalls.GetAktenWithDocuments(DataSource)
                result = True
                LogInfo("{0} Akten wurden in der DB gefunden.", _listOfAkten.Count)
            Catch ex As Exception
                LogError(ex)
                _reason = ex.Message
            Finally
                LogInfo("*** Ende - Suchen nach Akten")
                _tracer.funcOut("Result: {0}", result)
            End Try
            Return result
        End Function


        ''' <summary>
        ''' Returns True once the document loop finishes; it stays False when the query finds
        ''' nothing or an exception occurs.
        ''' </summary>
        Private Function checkFileRefForAkte(akte As Aktennummer) As Boolean
            Dim result As Boolean = False
            Dim iDSNeedRepair As Integer = 0
            Dim iDSCount As Integer = 0
            _tracer.funcIn("Akte: {0}, Pool: {1}", akte.Akte, akte.ShortDatenpool)
            Try
                Using docList As New DMSDocumentList(DataSource)
                    Dim docCount As Integer = docList.QueryDocuments(akte)
                    If docCount > 0 Then
                        ' The logged and counted total is taken from the list itself, while
                        ' docCount only decides whether to loop.
                        iDSCount = docList.Count
                        LogInfo("*** Start - {0} Datensätze aus der Akte {1} (Pool: {2}) werden untersucht und ggf. korrigiert...", iDSCount, akte.Akte, akte.ShortDatenpool)
                        LogInfo("")
                        For Each doc As DMSDocumentFields In docList
                            ' The number passed is the position among documents needing
                            ' correction, not in the list: if only the third document needs it,
                            ' that one is logged as "1.".
                            If checkFileRefForDoc(doc, iDSNeedRepair + 1) = True Then
                                LogInfo("")
                                iDSNeedRepair += 1
                            End If
                        Next
                        result = True
                    Else
                        ' Nothing was found, so the header is logged with iDSCount still 0.
                        LogInfo("*** Start - {0} Datensätze aus der Akte {1} (Pool: {2}) werden untersucht und ggf. korrigiert...", iDSCount, akte.Akte, akte.ShortDatenpool)
                    End If
                End Using
            Catch ex As Exception
                LogError(ex)
                _reason = ex.Message
            Finally
                ' Totals are added in Finally, so documents handled before an exception still
                ' count.
                _iDSRepaired += iDSNeedRepair
                _iDSCount += iDSCount
                LogInfo("*** Ende - {0} Datensätze von {1} aus der Akte {2} (Pool: {3}) wurden korrigiert.", iDSNeedRepair, iDSCount, akte.Akte, akte.ShortDatenpool)
                _tracer.funcOut("Akte: {0}, Pool: {1}, Result: {2}", akte.Akte, akte.ShortDatenpool, result)
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Returns True when the preview reference needed correction, also in simulation, where
        ''' nothing is saved but the document is still counted in _iDSRepaired.
        ''' </summary>
        Private Function checkFileRefForDoc(doc As DMSDocumentFields, iNr As Integer) As Boolean
            Dim result As Boolean = False
            Dim pathPreview As String

            _tracer.funcIn("RecID: {0}, Hauptdatei: {1}, Vorschau: {2}", doc.RecordID, doc.Dateiname.RANoNothing, doc.DateinameDruck.RANoNothing)
            Try
                Using d As New DMSDocument(DataSource)
                    ' Locks the record before loading and saving, outside simulation only; Finally
                    ' calls Unlock in either mode.
                    If isSimulation = False Then doc.Lock(-1)
                    Dim queryResult As Integer = d.Load(doc.RecordID)
                    ' Acts only when the record loaded, a preview name is set and IstImArchiv
                    ' reports it as outside the archive.
                    If queryResult > 0 AndAlso Not String.IsNullOrEmpty(d.DateinameDruck) AndAlso d.IstImArchiv(d.DateinameDruck) = False Then
                        LogInfo("{0}. RecID: {1}, Bemerkung: {2}, Hauptdatei: {3}, Vorschau: {4}", iNr, d.RecordID, d.Bemerkung, d.Dateiname, d.DateinameDruck)
                        ' The resolved path decides the branch below: if the file exists, that
                        ' path is stored; otherwise the preview name is cleared.
                        pathPreview = d.GetFilePath(d.DateinameDruck, True)

                        If System.IO.File.Exists(pathPreview) Then
                            LogInfo("      Vorschaudatei (Fremdverweis) existiert und kann aufgelöst werden.")
                            If Not isSimulation Then
                                d.DateinameDruck = pathPreview
                                d.Save()
                                ' Copies the new value into the list entry so the list and the
                                ' trace in Finally match what was saved.
                                doc.DateinameDruck = d.DateinameDruck
                                LogInfo("      --> Vorschau korrigiert zu: {0}", d.DateinameDruck)
                            End If
                        Else
                            LogInfo("      Vorschaudatei (Fremdverweis) existiert nicht und wird zurückgesetzt.")
                            If Not isSimulation Then
                                d.DateinameDruck = String.Empty
                                d.Save()
                                ' Clearing the preview name keeps the record from pointing at a
                                ' missing file; the main file name is left as it is.
                                doc.DateinameDruck = String.Empty
                            End If
                        End If
                        result = True
                    End If
                End Using
            Catch ex As Exception
                LogError(ex)
                _reason = ex.Message
            Finally
                doc.Unlock()
                _tracer.funcOut("RecID: {0}, Hauptdatei: {1}, Vorschau: {2}, korrigiert: {3}", doc.RecordID, doc.Dateiname.RANoNothing, doc.DateinameDruck.RANoNothing, result)
            End Try
            Return result
        End Function

        Private Function checkCanExecute() As Boolean
            Try
                ' TryCast returns Nothing for other data source kinds, which produces the SQL-only
                ' reason.
                _dataSource = TryCast(_ds, galvolin.bu.dms.Data.DataSources.DMSDocumentSource_SQL)
                If _dataSource Is Nothing Then
                    _reason = String.Format("{0} kann nur bei SQL Datasource (MDB oder SQL-Server) durchgeführt werden.", DisplayName)
                    LogError(String.Format("Ausführung nicht möglich! {0}", _reason))
                    Return False
                End If

                Return True
            Catch ex As Exception
                LogError(ex)
            End Try

            Return False
        End Function

        ''' <summary>
        ''' Deletes log files under Tools.LogfilePath, including subfolders, whose names contain
        ''' _NAME and that are shorter than 8 bytes; any error is swallowed.
        ''' </summary>
        Public Shared Sub cleanEmptyLogFiles()
            Try
                For Each logfile As String In IO.Directory.GetFiles(Tools.LogfilePath, String.Format("*{0}*.log", _NAME), System.IO.SearchOption.AllDirectories)
                    Dim fi As New IO.FileInfo(logfile)
                    If fi.Length < 8 Then galvolin.common.out.General.FileSystem.KillFile(logfile, False)
                Next
            Catch ex As Exception

            End Try
        End Sub
#End Region
    End Class
End Namespace

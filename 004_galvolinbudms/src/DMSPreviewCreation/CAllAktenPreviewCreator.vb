' Builds PDF previews for all Akten that have documents, one Akte at a time, either on the
' caller's thread (startSync) or on a background thread (startAsync). Both paths run workerProc,
' which loads the Akte list, applies the optional Jahrgang filter, sorts it and lets canProcess
' decide per Akte from the blacklist and the status bit flags. For each accepted Akte a
' CProAktePreviewCreator is started and polled by dispatchPDFCreator until it finishes or
' shouldStop reports a stop. Progress, info, error and completion are posted asynchronously
' through postEvent, and the sub-creator's events are forwarded through the WithEvents field
' _proAkteCreator. IsOnRunning is the shared run and stop flag between the worker and callers.
Imports System.Threading

Imports talrevik.central.generic.output
Imports talrevik.central.generic.output.Interfaces


Namespace DMSPreviewCreation

    ''' <summary>
    ''' Erstellt über alle Akten die AktenPreviews.
    ''' </summary>
    Public Class CAllAktenPreviewCreator

        ''' <summary>
        ''' OnProgress, OnInfo, OnError and OnTaskComplete are raised by this class, while
        ''' OnProgressProAkte, OnProAkteTaskComplete and OnPDFCreationSuccess only pass on events of
        ''' the current CProAktePreviewCreator; OnInfo and OnError carry both kinds.
        ''' </summary>
        Public Event OnProgress As ProgressEventHandler '(object Sender, ProgressEventArgs e);
        Public Event OnProgressProAkte As ProgressEventHandler '(object Sender, ProgressEventArgs e);
        Public Event OnInfo As InfoEventHandler '(object Sender, InfoEventArgs e);
        Public Event OnError As ErrorEventHandler '(object Sender, ErrorEventArgs e);
        Public Event OnProAkteTaskComplete As InfoEventHandler '(object Sender, InfoEventArgs e);

        Public Event OnTaskComplete As InfoEventHandler '(object Sender, InfoEventArgs e);
        Public Event OnPDFCreationSuccess As InfoEventHandler '(object Sender, InfoEventArgs e);


        Public Const C_FILTERJAHRGANG_NONE As Integer = -9999

        ' eLUO-977
        Private _IsOnRunningLock As New Object
        ''' <summary>
        ''' Guarded by _IsOnRunningLock because the worker thread and the caller both read and write
        ''' it; clearing it also makes shouldStop true, so it serves as the stop request.
        ''' </summary>
        Private _IsOnRunning As Boolean = False
        Private _TheTimeOutPerDocInSec As Long

        Private _UseOCR As Boolean = False

        Private _theBlackList As New DMSBlacklist.CDMSBlackList

        Const C_DEF_TIMEOUT_PER_DOC_IN_SEC As Long = 15

        ''' <summary>
        ''' Typ der Akten, die verarbeitet werden sollen
        ''' </summary>
        Public Enum TAktenStatusOption As Integer
            Aktiv = 1
            Abgelegt = 2
            Benutzer = 4
            NichtInRegister = 8
            ''' <summary>
            ''' Bit flags, so Alle = 1 Or 2 Or 4 Or 8 = 15 and ohne_geloeschte_und_abgelegte = 1 Or
            ''' 4 Or 8 = 13; canProcess tests one bit per Akte category.
            ''' </summary>
            Alle = Aktiv Or Abgelegt Or Benutzer Or NichtInRegister
            ohne_geloeschte_und_abgelegte = Aktiv Or Benutzer Or NichtInRegister
        End Enum

        Public Delegate Sub TEventRaiser(ByVal args As EventArgs)

        ''' <summary>
        ''' Without the constructor this would be Aktiv Or Abgelegt = 3; the constructor always
        ''' overwrites it.
        ''' </summary>
        Private _eAktenStatus As TAktenStatusOption = TAktenStatusOption.Aktiv Or TAktenStatusOption.Abgelegt
        ''' <summary>
        ''' One shared instance is reused for every progress post and also carries the Cancel flag
        ''' read by shouldStop; because posts are asynchronous, a handler may already see values set
        ''' after its post.
        ''' </summary>
        Private _theProgressArgs As New ProgressEventArgs
        Private _theErrorArgs As New ErrorEventArgs
        Private _tracer As clsTraceNet

        ''' <summary>
        ''' Konstruktor
        ''' </summary>
        ''' <param name="eAktenStatusOp">Legt fest, welche Typen von Akten, abgelegt, aktiv oder Benutzer verarbeitet werden. Bitweiser or-Operator kann genutzt werden.</param>
        ''' <param name="iFilterJahrgang">Optionaler Parameter: Angabe eines Aktenjahrgangs, dann wird nur dieser verarbeitet.</param>
        Public Sub New(ByVal eAktenStatusOp As TAktenStatusOption, Optional ByVal iFilterJahrgang As Integer = C_FILTERJAHRGANG_NONE)
            _eAktenStatus = eAktenStatusOp
            _tracer = New clsTraceNet("CAllAktenPreviewCreator")
            _tracer.logInfo(eAktenStatusOp.ToString)
            _iJahrgang = iFilterJahrgang
            _tracer.logInfo("Filterjahrgang: {0} ", _iJahrgang)

            ' The per-document timeout starts from the value CProAktePreviewCreator supplies and
            ' can be changed through TheTimeOutPerDocInSec before starting; each sub-creator
            ' receives it in workerProc.
            Me.TheTimeOutPerDocInSec = CProAktePreviewCreator._getTimeout()
        End Sub

        Public ReadOnly Property TheCurrentProgress As ProgressEventArgs
            Get
                Return _theProgressArgs
            End Get
        End Property

        Public ReadOnly Property TheAktenStatusOption As TAktenStatusOption
            Get
                Return _eAktenStatus
            End Get
        End Property

        Public Property IsOnRunning As Boolean
            Get
                SyncLock _IsOnRunningLock
                    Return _IsOnRunning
                End SyncLock
            End Get
            Set(ByVal value As Boolean)
                SyncLock _IsOnRunningLock
                    _IsOnRunning = value
                End SyncLock
            End Set
        End Property

        Private _iJahrgang As Integer

        Public ReadOnly Property TheFilterJahrgang As Integer
            Get
                Return _iJahrgang
            End Get
        End Property

        Public Property TheTimeOutPerDocInSec As Long
            Get
                Return _TheTimeOutPerDocInSec
            End Get

            Set(ByVal value As Long)
                _TheTimeOutPerDocInSec = value
            End Set
        End Property

        ' OCR-Modus
        Public Property UseOCR As Boolean
            Get
                Return _UseOCR
            End Get
            Set(ByVal value As Boolean)
                _UseOCR = value
            End Set

        End Property

        ''' <summary>
        ''' Es wird das Erstellen der PDF-Previews in allen Akten synchron ausgeführt.
        ''' 
        ''' </summary>
        ''' <returns>true bei Erfolg, false bei Fehler.</returns>
        Public Function startSync() As Boolean
            ' Refuses a second concurrent run; workerProc itself sets IsOnRunning, so the flag is
            ' only raised once the run begins.
            If IsOnRunning Then
                postInfoEvent("CAllAktenPreviewCreator wurde bereits gestartet!")
                Return False
            End If

            ' CancellationToken.None can never be cancelled, so a synchronous run stops only
            ' through shouldStop (IsOnRunning cleared, Cancel from a sub-creator, or the external
            ' stop value).
            Return workerProc(CancellationToken.None)

        End Function

        ''' <summary>
        '''  Es wird das Erstellen der PDF-Previews in allen Akten asynchron ausgeführt.
        ''' 
        ''' </summary>
        ''' <returns></returns>
        Public Function startAsync() As Boolean
            Dim bRet As Boolean = False
            _tracer.funcIn()

            Dim myThread As Thread = Nothing
            Dim cts As CancellationTokenSource = Nothing

            Try

                If IsOnRunning Then
                    postInfoEvent("CAllAktenPreviewCreator wurde bereits gestartet!")
                    Return False
                End If

                ' Set before the thread starts so a second startAsync call right away is already
                ' refused.
                IsOnRunning = True

                myThread = New Thread(AddressOf Me.workerProc)

                cts = New CancellationTokenSource

                myThread.IsBackground = True

                ' The token is passed as the Object state of the parameterized thread start;
                ' workerProc casts it back to CancellationToken.
                myThread.Start(cts.Token)

            Catch ex As Exception
                _tracer.logErr(ex)
                If (Not myThread Is Nothing) Then
                    postExceptionEvent(ex)

                    ' Den Thread abbrechen
                    If (Not cts Is Nothing) Then cts.Cancel()

                    ' Thread-Referenz zurücksetzen
                    myThread = Nothing
                End If
            Finally
                If (Not cts Is Nothing) Then cts.Dispose()
                _tracer.funcOut()
            End Try

            Return bRet
        End Function

        ''' <summary>
        ''' Hauptmehtode ergibt einen erstellten Aktenpreview aller Akten. Diese Methode wird als Thread ausgeführt.
        ''' 
        ''' </summary>
        ''' <param name="state">Kapselt den CancelationToken</param>
        ''' <returns></returns>
        Protected Function workerProc(ByVal state As Object) As Boolean
            Dim bRet = False

            ' Unboxes the thread state; startSync passes CancellationToken.None directly.
            Dim theToken As CancellationToken = CType(state, CancellationToken)
            IsOnRunning = True
            _tracer.funcIn()
            Try
                ' Sequence per run: fetch Akten with documents, filter by Jahrgang, sort, then
                ' process; an empty list returns True, but Finally still clears IsOnRunning and
                ' posts completion.
                Dim tasklist As List(Of Data.Aktennummer) = DMS.Data.ExternCalls.GetAktenWithDocuments()

                ' nach ggf. gesetztem Jahrgang-Attribut die Tasklist filtern
                Call filterJahrgang(tasklist, theToken)

                If (tasklist.Count <= 0) Then
                    Return True
                Else
                    ' A new Aktennummer serves as the comparer, so the processing order is
                    ' whatever that comparison defines.
                    tasklist.Sort(New DMS.Data.Aktennummer)
                End If

                ' Resets the shared progress state, including Cancel, so a Cancel left over from
                ' an earlier run does not stop this one at once.
                With _theProgressArgs
                    .InfoText = String.Empty
                    .ProgressMin = 0
                    .ProgressMax = CInt(tasklist.Count)
                    .ProgressCurrent = 0
                    .DMSDocumentFields = Nothing
                    .Cancel = False
                End With

                postEvent(AddressOf ProgressEventRaiser, _theProgressArgs)

                Dim documentsProcessed As Integer = 0

                ' A cancelled token throws OperationCanceledException, which the general Catch
                ' below reports as an error event and turns into a False result.
                For Each akte As Data.Aktennummer In tasklist

                    theToken.ThrowIfCancellationRequested()

                    _tracer.logInfo(akte.Akte)

                    ' Assigning the WithEvents field detaches the previous sub-creator's handlers,
                    ' so only the current Akte's events are forwarded.
                    _proAkteCreator = Nothing

                    ' Counted for every Akte, skipped ones included, so ProgressCurrent stays
                    ' comparable with ProgressMax; with 10 Akten where the 2nd is skipped, the
                    ' next post after the 1st jumps from 1 to 3.
                    documentsProcessed = documentsProcessed + 1

                    ' Akte hinsichtlich der Kriterien analysieren und den ProAktePreview-Creator starten
                    If (canProcess(akte) = True) Then

                        _theProgressArgs.InfoText = String.Format(
                            "PDF-Erstellung für Akte {0}  {1}...", akte.Akte, akte.AktenBezeichnungKurz)

                        postEvent(AddressOf ProgressEventRaiser, _theProgressArgs)

                        _proAkteCreator = New CProAktePreviewCreator(akte)

                        'hier wird der Timeout pro Document eingesetzt
                        _proAkteCreator.TheTimeOutInSec = Me.TheTimeOutPerDocInSec

                        ' OCR-Modus für die einzelnen PDF-Erstellungen
                        _proAkteCreator.UseOCR = Me.UseOCR

                        theToken.ThrowIfCancellationRequested()

                        ' Checked again here because a stop may have been requested while this
                        ' Akte was being set up.
                        If (shouldStop() = False) Then
                            dispatchPDFCreator(_proAkteCreator)
                            galvolin.common.out.General.FileSystem.CleanUp()
                        End If

                        theToken.ThrowIfCancellationRequested()

                        ' Also catches a stop that happened during dispatchPDFCreator; progress
                        ' for the interrupted Akte is then not posted.
                        If (shouldStop() = True) Then
                            Dim sInfo As String = _
                                "PDFErstellung über alle Akten wurde abgebrochen."
                            _tracer.logInfo(sInfo)
                            postInfoEvent(sInfo)
                            Exit For
                        End If


                        ' Progress updaten  
                        _theProgressArgs.ProgressCurrent = documentsProcessed
                        postEvent(AddressOf ProgressEventRaiser, _theProgressArgs)

                    End If

                Next akte

                bRet = True
            Catch ex As Exception
                bRet = False
                postExceptionEvent(ex)
                _tracer.logErr(ex)
            Finally
                ' Runs on success, early return and exception alike, so the flag is always cleared
                ' and OnTaskComplete is always posted once per run.
                IsOnRunning = False
                postTaskCompleteEvent("PDF-Erstellung über alle Akten ist abgeschlossen.")
                _tracer.funcOut()
            End Try

            Return bRet

        End Function

        ''' <summary>
        ''' Zum Aufruf des Pro-Akten-PreviewCreators und deren Überwachung.
        ''' </summary>
        ''' <param name="papc">Pro-Akten-PreviewCreator</param>
        Protected Sub dispatchPDFCreator(ByVal papc As CProAktePreviewCreator)

            Try
                ' Starts the sub-creator and polls its IsOnRunning every 100 ms; on a stop request
                ' its flag is cleared and the loop exits without waiting for it to finish.
                papc.startAsync()
                Do While (papc.IsOnRunning = True)
                    If (shouldStop() = True) Then
                        papc.IsOnRunning = False
                        Exit Do
                    End If
                    Call System.Threading.Thread.Sleep(100)
                Loop
            Catch ex As Exception
                postExceptionEvent(ex)
                _tracer.logErr(ex)
            End Try

        End Sub

        ''' <summary>
        ''' Prüft, ob abgebrochen werden soll.
        ''' </summary>
        ''' <returns></returns>
        Protected Function shouldStop() As Boolean
            ' Uses Or rather than OrElse, so all three conditions, including the external stop
            ' value, are read on every call.
            Return ((Not IsOnRunning) Or (_theProgressArgs.Cancel) Or DMS.Data.ExternCalls.StopCurrentOperationValue)
        End Function

        ''' <summary>
        ''' Filtert die übergebene Liste der Akten nach dem Suchkriterium TheFilterJahrgang.
        ''' Die übergebene Liste wird durch die gefilterte Liste ersetzt.
        ''' </summary>
        ''' <param name="lstAkte">Liste der Akten</param>
        Protected Sub filterJahrgang(ByRef lstAkte As List(Of DMS.Data.Aktennummer), ByVal token As CancellationToken)

            If Me.TheFilterJahrgang = C_FILTERJAHRGANG_NONE Then ' == -9999
                ' nichts filtern
            Else
                ' umrechnen auf zweistellige Saison:
                Dim iFilterSaison As Integer = Me.TheFilterJahrgang Mod 100


                Dim res As New List(Of DMS.Data.Aktennummer)

                ' Filtern, wenn Filterjahrgang angegeben ist:
                For Each aktennummer As DMS.Data.Aktennummer In lstAkte

                    token.ThrowIfCancellationRequested()

                    If (aktennummer.Jahrgang2 = iFilterSaison) Then
                        _tracer.logInfo("Akte {0} wird wegen Filterjahrgang {1} veararbeitet.", aktennummer.Akte, Me.TheFilterJahrgang)
                        res.Add(aktennummer)
                    End If
                Next

                lstAkte.Clear()
                lstAkte = Nothing
                lstAkte = res
            End If

        End Sub

        ''' <summary>
        ''' Auswertung der Akten-Stammdaten. Zum Teil Aufruf in Dispatcher
        ''' </summary>
        ''' <param name="aktenNr">Akte</param>
        ''' <returns>true, wenn die Akte verarbeitet werden soll.</returns>
        Protected Function canProcess(ByVal aktenNr As DMS.Data.Aktennummer) As Boolean
            Dim bRet As Boolean = False

            ' Blacklist first: a blacklisted Akte is skipped whatever its status, with an info
            ' event.
            If (_theBlackList.getItem(0, aktenNr.Akte) IsNot Nothing) Then
                postInfoEvent(String.Format("Die Akte {0} steht in der Blacklist und wurde übersprungen.", aktenNr.Akte))
                Return False
            End If

            ' Same two-digit comparison as filterJahrgang (2019 gives 19); the list is already
            ' filtered, so this only rejects an Akte when canProcess is used on an unfiltered one.
            If (Me.TheFilterJahrgang <> C_FILTERJAHRGANG_NONE) AndAlso
                (aktenNr.Jahrgang2 <> Me.TheFilterJahrgang Mod 100) Then
                'Dieses Kriterium wurde nicht angegeben. Also return false:
                _tracer.logInfo("Akte {0} wird wegen Filterjahrgang {1} nicht veararbeitet.", aktenNr.Akte, Me.TheFilterJahrgang)
                Return False
            Else
                ' fahre fort ...
            End If

            ' The branches are checked in order and the first match decides: an Akte not in the
            ' register counts only as NichtInRegister even if it ends in "/50" or is filed away.
            ' Example with option 13: a filed Akte gives 13 And 2 = 0, which is not 2, so it is
            ' not processed.
            If (aktenNr.IsValid = False) Then      ' nicht in der Aktenregistratur 
                Dim bNichtInRegister As Boolean = ((Me.TheAktenStatusOption And TAktenStatusOption.NichtInRegister) = TAktenStatusOption.NichtInRegister)
                _tracer.logInfo(String.Format("{0}: Nicht in Aktenregister -> {1}", aktenNr.Akte, IIf(bNichtInRegister, "Verarbeitet", "Nicht verarbeitet")))
                bRet = bNichtInRegister
            ElseIf (aktenNr.Akte.EndsWith("/50") = True) Then      ' dann ist es eine Benutzer- akte
                Dim bBenutzerAkte As Boolean = ((Me.TheAktenStatusOption And TAktenStatusOption.Benutzer) = TAktenStatusOption.Benutzer)
                _tracer.logInfo(String.Format("{0}: Benutzerakter -> {1}", aktenNr.Akte, IIf(bBenutzerAkte, "Verarbeitet", "Nicht verarbeitet")))
                bRet = bBenutzerAkte
            ElseIf (aktenNr.IstAbgelegt = True) Then
                Dim bAbgelegt As Boolean = ((Me.TheAktenStatusOption And TAktenStatusOption.Abgelegt) = TAktenStatusOption.Abgelegt)
                _tracer.logInfo(String.Format("{0}: Abgelegt -> {1}", aktenNr.Akte, IIf(bAbgelegt, "Verarbeitet", "Nicht verarbeitet")))
                bRet = bAbgelegt
            Else
                Dim bAktiv As Boolean = ((Me.TheAktenStatusOption And TAktenStatusOption.Aktiv) = TAktenStatusOption.Aktiv)
                _tracer.logInfo(String.Format("{0}: Aktiv -> {1}", aktenNr.Akte, IIf(bAktiv, "Verarbeitet", "Nicht verarbeitet")))
                bRet = bAktiv
            End If

            Return bRet

        End Function

        ' die Events können auch vom ASYNC-Thread kommen
        Public Shared Sub postEvent(ByVal eventRaiser As TEventRaiser, ByVal args As EventArgs)
            ' BeginInvoke on the delegate raises the event on a thread-pool thread without
            ' waiting, so handlers run off the caller's thread and several posts may arrive out of
            ' order.
            eventRaiser.BeginInvoke(args, Nothing, Nothing)
        End Sub


        Protected Sub InfoEventRaiser(ByVal args As EventArgs)
            RaiseEvent OnInfo(Me, CType(args, InfoEventArgs))
        End Sub

        Protected Sub ProgressEventRaiser(ByVal args As EventArgs)
            RaiseEvent OnProgress(Me, CType(args, ProgressEventArgs))
        End Sub

        Protected Sub ErrorEventRaiser(ByVal args As EventArgs)
            RaiseEvent OnError(Me, CType(args, ErrorEventArgs))
        End Sub

        Protected Sub TaskCompleteRaiser(ByVal args As EventArgs)
            RaiseEvent OnTaskComplete(Me, CType(args, InfoEventArgs))
        End Sub


        Protected Sub postInfoEvent(ByVal sInfo As String)
            Dim info As New InfoEventArgs
            info.InfoText = sInfo
            postEvent(AddressOf InfoEventRaiser, info)
        End Sub

        Protected Sub postExceptionEvent(ByVal ex As Exception)
            Dim errorEvent As New ErrorEventArgs
            errorEvent.Exception = ex
            errorEvent.InfoText = ex.Message
            errorEvent.ErrorCode = -1
            postEvent(AddressOf ErrorEventRaiser, errorEvent)
        End Sub

        Protected Sub postTaskCompleteEvent(ByVal sInfo As String)
            Dim info As New InfoEventArgs
            info.InfoText = sInfo
            postEvent(AddressOf Me.TaskCompleteRaiser, info)
        End Sub

        Private WithEvents _proAkteCreator As CProAktePreviewCreator = Nothing
        ''' <summary>
        ''' These forwarders raise synchronously on the sub-creator's thread with the sub-creator as
        ''' Sender, unlike this class's own events, which go through postEvent.
        ''' </summary>
        Private Sub _proAkteCreator_OnError(ByVal Sender As Object, ByVal e As ErrorEventArgs) Handles _proAkteCreator.OnError

            RaiseEvent OnError(Sender, e)

        End Sub

        Private Sub _proAkteCreator_OnInfo(ByVal Sender As Object, ByVal e As InfoEventArgs) Handles _proAkteCreator.OnInfo

            RaiseEvent OnInfo(Sender, e)

        End Sub

        Private Sub _proAkteCreator_OnProgress(ByVal Sender As Object, ByVal e As ProgressEventArgs) Handles _proAkteCreator.OnProgress

            ' Die Progress-Ereignisse dürfen nur von diesem hier generiert werden.
            ' Daher: inhaltlich ignorieren, nur anreichen, dass hier abbrechung empfangen wurde (und beschicken)
            RaiseEvent OnProgressProAkte(Sender, e)

            ' Cancel is sticky: once a sub-creator reports Cancel = True it stays set for the rest
            ' of the run, and shouldStop then ends both the polling loop and the Akte loop.
            If (_theProgressArgs.Cancel = False) Then
                _theProgressArgs.Cancel = e.Cancel
            End If

        End Sub

        Private Sub _proAkteCreator_OnTaskComplete(ByVal Sender As Object, ByVal e As InfoEventArgs) Handles _proAkteCreator.OnTaskComplete

            RaiseEvent OnProAkteTaskComplete(Sender, e)

        End Sub

        Private Sub _proAkteCreator_OnPDFCreationSuccess(ByVal Sender As Object, ByVal e As InfoEventArgs) Handles _proAkteCreator.OnPDFCreationSuccess

            RaiseEvent OnPDFCreationSuccess(Sender, e)

        End Sub

    End Class

End Namespace

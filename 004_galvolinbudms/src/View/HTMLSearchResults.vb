' A search form that runs a document query through DmsSearchControl and shows the hits in
' HtmlDocumentList. It also reports a background full-text re-indexing by watching marker files in
' the archive's full-text folder. A search starts from the OK button or from the control's
' StartClicked event; both run btnStart_Click, which hands the results list to HtmlDocumentList
' and writes the summary into Label1. Watcher events on worker threads go through
' shouldRefreshVTReindexProgress to handleVTLockFileChanged or showVTReindexProgress. Both of
' those re-run themselves on the UI thread through Invoke and count calls still in flight in
' _iOnProgress, which OnClosing waits on before it releases the watcher.
Option Strict On
Option Explicit On


Imports system.tools
Imports galvolin.common
Imports galvolin.bu.dms.ui
Imports galvolin.bu.dms.Data
Imports galvolin.bu.dms.Data.DataSources
Imports System.IO
Imports System.ComponentModel

Namespace View

Partial Public Class HTMLSearchResults
    Inherits galvolin.ui.XPForm


    ''' <summary>
    ''' Runs once, before the first instance is created. Closing the form does not reset the flag it
    ''' sets.
    ''' </summary>
    Shared Sub New()
        'Hide Aktennummer VSX messages in this form.
        DMSData.Aktennummer.SurpressVSXMessage = True
    End Sub

    ''' <summary>
    ''' InitializeComponent has to run before the labels and controls are touched.
    ''' initVTReindexProgress then needs the designer-created lblVTReindexProgress and
    ''' DmsSearchControl.
    ''' </summary>
    Public Sub New()

        MyBase.New()


        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponents()-Aufruf hinzu.
        _clsKeys = New common.ramain.RAclsRAKeys()

        Label1.Text = String.Empty
        Label2.Text = String.Empty

        _clsKeys.RAMainApp = My.Application
        HtmlDocumentList.DocumentsSearchOptions = DmsSearchControl.DocumentsSearchOptions
        initVTReindexProgress()

        ' The data source is opened only to inspect its full-text engine and is disposed straight
        ' away. With no engine, or only the dummy engine, there is no conversion protocol to show,
        ' so the button is hidden.
        Using DataSource As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource
            If DataSource.FullTextEngine Is Nothing OrElse DataSource.FullTextEngine.GetType = GetType(Fulltext.DummyFullTextEngine) Then
                btnShowFulltextConvProtocol.Visible = False
            End If
        End Using


    End Sub

    Public Sub New(ProgrammMode As EnumProgrammMode, Aktennummer As Data.Aktennummer, Benutzer As String)
        ' Chaining to Me.New runs all of the default set-up first, including the watcher creation
        ' in initVTReindexProgress.
        Me.New()

        DmsSearchControl.ProgrammMode = ProgrammMode
        ' The search control gets a new Aktennummer built from the argument, not the caller's
        ' instance.
        DmsSearchControl.Aktennummer = New Data.Aktennummer(Aktennummer)
        DmsSearchControl.Benutzer = Benutzer
        ' The search options are handed to the document list again, after mode, file number and
        ' user have been set on the search control.
        HtmlDocumentList.DocumentsSearchOptions = DmsSearchControl.DocumentsSearchOptions

        Label1.Text = String.Empty
        Label2.Text = String.Empty

        _clsKeys = New common.ramain.RAclsRAKeys()
        _clsKeys.RAMainApp = My.Application
        ' The watcher already exists at this point, so only the Finally part of
        ' initVTReindexProgress runs again: it refreshes the lock tooltip, the progress text and
        ' the info text.
        initVTReindexProgress()

        Using DataSource As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource
            If DataSource.FullTextEngine Is Nothing OrElse DataSource.FullTextEngine.GetType = GetType(Fulltext.DummyFullTextEngine) Then
                btnShowFulltextConvProtocol.Visible = False
            End If
        End Using

    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        If _Trace.RADebugFlag(common.contracts.XPtraceSysDebug.XPTraceProcedure) Then _Trace.Monitor("OnShown")
        Try

            ' The base call comes first so Shown handlers run before the list renders. At first
            ' show the list holds whatever it was given before, possibly nothing.
            MyBase.OnShown(e)

            HtmlDocumentList.ShowResults()

        Catch ex As Exception
            ' The error is reported to the user and then rethrown, so the caller still sees the
            ' failure.
            Tools.ErrorMessage(ex, True)
            Throw
        Finally
            If _Trace.RADebugFlag(common.contracts.XPtraceSysDebug.XPTraceProcedureExit) Then _Trace.Monitor("OnShown")
        End Try


    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Every key goes to _clsKeys before the normal form handling.
        _clsKeys.RA_Keys(True, e)
        MyBase.OnKeyDown(e)
    End Sub

    Private Sub DmsSearchControl_OnCheckStartButton(ByVal sender As Object, ByVal e As System.EventArgs) Handles DmsSearchControl.OnCheckStartButton
        ' The OK button is the only visible start trigger, because OnLoad hides the control's own
        ' start button. Its enabled state follows CanStartSearch each time the control asks for a
        ' check.
        XpsAbschluss1.ButtonOKEnabled = DmsSearchControl.CanStartSearch
    End Sub

    Private Sub DmsSearchControl_SizeChanged(sender As Object, e As EventArgs) Handles DmsSearchControl.SizeChanged
        ' Keeps the splitter directly under the search control, so the upper pane is exactly as
        ' tall as the control.
        SplitContainer.SplitterDistance = DmsSearchControl.Bottom
    End Sub

    Private Sub btnStart_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DmsSearchControl.StartClicked
        Try
            '*** Abhängigkeit vom Dokumentlisteinhalt wird gelöst
            Label1.Visible = False
            Label2.Visible = False

            '*** Progressbar auf 0% stellen
            XpsAbschluss1.ProgBarShowPercent = True
            XpsAbschluss1.ProgBarVisible = True
            ' A failed query is reported and swallowed. The list below is still rebuilt from
            ' whatever ResultsViewDMSDocumentList holds.
            Try

                DmsSearchControl.QueryDocuments()

            Catch ex As Exception
                Tools.ErrorMessage(ex, True)
                '*** Keine weitere FehlerMsg.Msg notwendig
            End Try

            With HtmlDocumentList
                '*** Immer eine Dokumentenliste erzeugen
                .ViewDMSDocumentList = DmsSearchControl.ResultsViewDMSDocumentList
                .ShowResults()

                '*** Feedbackausgabe, ob Dokumente gefunden
                If .ViewDMSDocumentList IsNot Nothing AndAlso .ViewDMSDocumentList.Count > 0 Then
                    ' For example, 12 results give "Dokumente gefunden: 12". A null or empty list
                    ' gives the "Keine" text.
                    Label1.Text = "Dokumente gefunden: " & .ViewDMSDocumentList.Count
                Else
                    Label1.Text = "Keine Dokumente gefunden."
                End If
            End With
            '*** Label2 komplett löschen
            Label2.Text = String.Empty

            Label1.Visible = True
            Label2.Visible = True

            XpsAbschluss1.ProgBarVisible = False
        Catch ex As Exception
            Tools.ErrorMessage(ex, True)
            Throw
        End Try

    End Sub
    Protected Overrides Sub OnLoad(e As EventArgs)
        If _Trace.RADebugFlag(common.contracts.XPtraceSysDebug.XPTraceProcedure) Then _Trace.Monitor("OnShown")
        Try

            MyBase.OnLoad(e)

            ' The title is changed only when IsRM8 is set. RAAktiviereFenster below looks the
            ' window up by this Text, so it has to be final first.
            Icon = My.Resources.Volltextsuche_E_Akte_3216

            If Main.Settings.IsRM8 Then
                Text = "E-Akte Volltextsuche"
            End If

            ' Minimum width is the control's minimum plus the non-client width. For example, 600 +
            ' (816 - 800) = 616. Height 0 sets no minimum height. It is set before
            ' RestoreWindowBounds, so restored bounds are clamped to it.
            MinimumSize = New System.Drawing.Size(DmsSearchControl.MinimumSize.Width + Width - ClientSize.Width, 0)
            RestoreWindowBounds(Me)

            With HelpProvider1
                .HelpNamespace = "https://onlinehilfe.example/index.php/Volltextsuche_E-Akte"
                .SetShowHelp(Me, True)
            End With

            If _Trace.RADebugFlag() Then _Trace.Monitor("Berfore AppActivate")
            common.ramain.RARuntime.Instance.RAAktiviereFenster(Text)
            If _Trace.RADebugFlag() Then _Trace.Monitor("After AppActivate")

            ' The control's own start button is hidden, and the form's OK button, typed as Start,
            ' takes its place. Cancel stays disabled.
            DmsSearchControl.ShowStartButton = False
            XpsAbschluss1.ButtonOKType = galvolin.ui.XPSAbschluss.BtnStdOKType.Start
            XpsAbschluss1.ButtonOKVisible = True
            XpsAbschluss1.ButtonCancelEnabled = False

            ' The help and settings title buttons appear only when RADat(287) contains this token.
            If common.ramain.RARuntime.Instance.RADat(287).Contains("#39620") Then
                HelpButton = True
                SettingsButton = True
            End If
        Catch ex As Exception
            Tools.ErrorMessage(ex, True)
            Throw
        Finally
            If _Trace.RADebugFlag(common.contracts.XPtraceSysDebug.XPTraceProcedure) Then _Trace.Monitor("OnShown")
        End Try


    End Sub

    Protected Overrides Sub OnClosing(e As CancelEventArgs)

        ' Events are stopped first so no new watcher callbacks start while the form closes.
        If _sfwProgressWatcher IsNot Nothing Then
            _sfwProgressWatcher.EnableRaisingEvents = False
        End If
        ' A watcher thread blocked in Invoke waits for this UI thread. DoEvents lets the queued
        ' delegate run, so the counter can drop to 0 before the watcher is released.
        While _iOnProgress > 0
            Application.DoEvents()
        End While
        releaseVTReindexProgress()
        Tools.SaveWindowBounds(Me, Name)
        MyBase.OnClosing(e)

    End Sub
    ''' <summary>
    ''' True only while the input list was created by this form's getter. Only such a list is
    ''' disposed by the setter.
    ''' </summary>
    Private _MyViewDMSDocumentList As Boolean
    Property InputViewDMSDocumentList As galvolin.bu.dms.Data.ViewDMSDocumentList
        Get
            If DmsSearchControl.InputViewDMSDocumentList Is Nothing Then
                DmsSearchControl.InputViewDMSDocumentList = New galvolin.bu.dms.Data.ViewDMSDocumentList
                _MyViewDMSDocumentList = True
            End If
            Return DmsSearchControl.InputViewDMSDocumentList
        End Get
        Set(value As galvolin.bu.dms.Data.ViewDMSDocumentList)
            ' Only a list the form created itself is disposed before replacement. Lists supplied
            ' by callers are never disposed here.
            If _MyViewDMSDocumentList AndAlso DmsSearchControl.InputViewDMSDocumentList IsNot Nothing Then
                DmsSearchControl.InputViewDMSDocumentList.Dispose()
                _MyViewDMSDocumentList = False
            End If
            DmsSearchControl.InputViewDMSDocumentList = value
        End Set
    End Property

    ReadOnly Property ResultsViewDMSDocumentList As galvolin.bu.dms.Data.ViewDMSDocumentList
        Get
            Return DmsSearchControl.ResultsViewDMSDocumentList
        End Get
    End Property

    Private Sub DmsSearchControl_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles DmsSearchControl.Layout
        ' Setting SplitterDistance throws ArgumentOutOfRangeException when the value is outside
        ' the range the container allows, which can happen during layout. The error is ignored and
        ' the next layout tries again.
        Try
            SplitContainer.SplitterDistance = DmsSearchControl.Bottom
        Catch ex As Exception

        End Try
    End Sub

    Private Sub SplitContainer_SplitterMoved(sender As Object, e As System.Windows.Forms.SplitterEventArgs) Handles SplitContainer.SplitterMoved
        ' The user may drag the splitter up but not below the control. For example, with Bottom
        ' 180, a drag to 250 snaps back to 180, while 120 stays.
        If _
        SplitContainer.SplitterDistance _
        > _
        DmsSearchControl.Bottom Then

            SplitContainer.SplitterDistance = DmsSearchControl.Bottom
        End If
    End Sub

    Private Sub HtmlDocumentList_Progress(ByVal Sender As Object, ByVal E As ProgressEventArgs) Handles HtmlDocumentList.Progress

        With XpsAbschluss1

            ' The list's progress values go straight to the closing bar's progress bar.
            .ProgBarMin = E.ProgressMin
            .ProgBarMax = E.ProgressMax
            .ProgBarValue = E.ProgressCurrent


        End With

    End Sub

    Private Sub HtmlDocumentList_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles HtmlDocumentList.TextChanged
        ' Mirrors the list's status text in Label2.
        Label2.Text = HtmlDocumentList.Text

    End Sub
    ''' <summary>
    ''' This initial instance is replaced in both constructors.
    ''' </summary>
    Private _clsKeys As common.ramain.RAclsRAKeys = New common.ramain.RAclsRAKeys()

    '******************************************************************
    ' Sub:          XpToolBar_ButtonInfoClick
    ' Beschreibung: Zeigt eine angefügte Hilfedatei mit CHM an
    '******************************************************************
    Private Sub XpToolBar_ButtonInfoClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpToolBar.ButtonInfoClick, MyBase.ClickedInfodesk
        Dim sAstToZero As String, sNullUndAst As String

        ' Handle is written in hex and padded with a cut of the "HWND00000000" prefix. 12 - Len
        ' picks the cut so prefix and hex come to 12 characters: 5 hex digits take 7 prefix
        ' characters.
        sAstToZero = Hex(Handle.ToInt32)
        sNullUndAst = ("HWND00000000").RALeft(12 - Len(sAstToZero)) + sAstToZero

        '*** CHMHilfe einbinden.
        _clsKeys.RA_Keys(False, New System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.F1 Or System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Alt), sNullUndAst)
    End Sub
    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        ' The OK button runs the same start logic, with the search control as sender.
        btnStart_Click(DmsSearchControl, e)
    End Sub

    Private Sub btnShowFulltextConvProtocol_Click(sender As Object, e As EventArgs) Handles btnShowFulltextConvProtocol.Click
        ' Starts the protocol viewer from the program directory with an AppName argument. The
        ' button is visible only when a real full-text engine exists.
        common.out.General.FileSystem.StartExecutableInSpoonEnvironment(Path.Combine(common.ramain.RARuntime.Instance.RAPlatz.sNETProgramDir, "SELVOLIO.Central.EWF.ProtocolViewer.exe"), "/AppName=""Volltextsuche""")
    End Sub

    Const C_REINDEXING_LOCKFILE_NAME As String = "VT-ReIndexing.lck"

    ''' <summary>
    ''' Shows at most one decimal, in the current culture. For example, 42.5 gives "Fortschritt:
    ''' 42.5 %" (a comma in German), and 40 gives "Fortschritt: 40 %".
    ''' </summary>
    Const C_VTPROGRESS_FORMAT As String = "Fortschritt: {0:0.#} %"

    Const C_INFOTEXT_FORMAT As String = "Für die aktualisierte Volltextsuche ist der Neuaufbau des VT-Index erforderlich. Dies erfolgt automatisch im Hintergrund. Bis zur Fertigstellung sind die Suchergebnisse nicht vollständig."

    ''' <summary>
    ''' This path and the three marker-file paths below are set once in initVTReindexProgress and
    ''' compared against watcher event paths.
    ''' </summary>
    Dim _sVTReindexLockFile As String

    Dim _sFulltextPath As String
    Dim _sReindexFileState As String
    Dim _sLastRecordFile As String
    Dim _sMaxRecordFile As String
    Dim WithEvents _sfwProgressWatcher As FileSystemWatcher = Nothing
    Dim WithEvents _VTToolTip As ToolTip = New ToolTip
    ''' <summary>
    ''' Counts calls currently marshalled to the UI thread by Invoke. OnClosing waits until it
    ''' reaches 0.
    ''' </summary>
    Dim _iOnProgress As Integer
    Private _Trace As common.xptrace.XPTrace = New common.xptrace.XPTrace("HTMLSearchRes", Tools.XPtraceAssemblyDebug)


    Private Sub initVTReindexProgress()
        ' Set-up runs only while no watcher exists. The Finally block always refreshes the
        ' tooltip, the progress and the info text, even when set-up failed or was skipped.
        Try

            If _sfwProgressWatcher Is Nothing Then
                '*** Set up watcher for FileSystem-changes
                _iOnProgress = 0

                With _VTToolTip
                    .SetToolTip(lblVTReindexProgress, "")
                    .ShowAlways = True
                    .Active = True
                End With


                With lblVTReindexProgress
                    .Visible = False
                    .Text = String.Empty
                End With

                ' The info panel tooltip is enabled only when RADat(266) contains "debug".
                DmsSearchControl.EnablePanel01Tooltip = common.ramain.RARuntime.Instance.RADat(266).Contains("debug")

                '*** Initialize Indicator-Filenames
                Using dataSource As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource
                    ' The folder is lower-cased. Later comparisons against event paths ignore
                    ' case, so this does not affect matching.
                    _sFulltextPath = Path.Combine(dataSource.DMSArchivPath, dataSource.DataArchivRelativeSubDir).ToLower
                    _sVTReindexLockFile = Path.Combine(_sFulltextPath, C_REINDEXING_LOCKFILE_NAME)
                    _sReindexFileState = Path.Combine(_sFulltextPath, "ftidxstart")
                    _sLastRecordFile = Path.Combine(_sFulltextPath, "lastrecord.txt")
                    _sMaxRecordFile = Path.Combine(_sFulltextPath, "vtmaxrecord.txt")
                End Using

                '*** Setup the system-integrated Watcher
                _sfwProgressWatcher = New FileSystemWatcher()

                With _sfwProgressWatcher
                    ' Non-recursive and unfiltered, so every file event in this folder reaches
                    ' shouldRefreshVTReindexProgress, which sorts out the relevant ones.
                    .Path = _sFulltextPath
                    .IncludeSubdirectories = False
                    .Filter = "*.*"
                    .EnableRaisingEvents = True
                End With

            End If

        Catch ex As Exception
            Tools.ErrorMessage(ex, True)
        Finally
            'Now do initial initialisation
            handleVTLockFileChanged()
            showVTReindexProgress()
            DmsSearchControl.InfoText1 = C_INFOTEXT_FORMAT

        End Try
    End Sub

    Private Sub showVTReindexProgress()
        Try

            ' Watcher events arrive on worker threads. The method re-runs itself synchronously on
            ' the UI thread, and the counter marks the wait for OnClosing.
            If lblVTReindexProgress.InvokeRequired Then
                _iOnProgress += 1
                Dim del As Action = New Action(AddressOf showVTReindexProgress)
                MyBase.Invoke(del)
                _iOnProgress -= 1
            Else

                '**** Aktuelle Einstellung ist: Immer anzeigen wenn Reindex-Lock-File vorhanden

                If IO.File.Exists(_sReindexFileState) Then

                    ' A missing or unreadable file leaves its value at 0. A maximum of 0 hides the
                    ' panel, so there is no division by zero.
                    Dim dMaxVtRecord As Double = 0.0
                    Dim dLastVtRecord As Double = 0.0

                    Try
                        dMaxVtRecord = IO.File.ReadAllText(_sMaxRecordFile).RAToDouble()
                    Catch ex As Exception
                        '*** Gracefully fail, wenn keine Datei oder ncoht lesbar
                    End Try

                    Try
                        dLastVtRecord = IO.File.ReadAllText(_sLastRecordFile).RAToDouble()
                    Catch ex As Exception
                        '*** Gracefully fail, wenn keine Datei oder ncoht lesbar
                    End Try

                    If dMaxVtRecord > 0 Then

                        ' The label itself is always hidden. Progress is shown only through the
                        ' search control's info panel.
                        lblVTReindexProgress.Visible = False
                        If Not Main.Settings.IsRM8 Then
                            ' Shows done over total: last 250 of max 1000 gives 25 %. The IsRM8
                            ' branch shows the remainder instead, (1000 - 250) * 100 / 1000 = 75
                            ' %.
                            DmsSearchControl.InfoText2 = String.Format(C_VTPROGRESS_FORMAT, dLastVtRecord * 100.0 / dMaxVtRecord)
                        Else
                            DmsSearchControl.InfoText2 = String.Format(C_VTPROGRESS_FORMAT, ((dMaxVtRecord - dLastVtRecord) * 100.0 / dMaxVtRecord))

                        End If
                        DmsSearchControl.InfoPanel01Visible = True
                    Else
                        lblVTReindexProgress.Visible = False
                        DmsSearchControl.InfoPanel01Visible = False

                    End If

                Else
                    ' Without the ftidxstart file, no re-indexing is shown at all.
                    lblVTReindexProgress.Visible = False
                    DmsSearchControl.InfoPanel01Visible = False

                End If

            End If

        Catch ex As Exception
            Tools.ErrorMessage(ex, True)
        End Try
    End Sub

    Private Sub handleVTLockFileChanged()

        Try
            ' Same UI-thread marshalling and counting as in showVTReindexProgress.
            If lblVTReindexProgress.InvokeRequired Then
                _iOnProgress += 1
                Dim del As Action = New Action(AddressOf handleVTLockFileChanged)
                MyBase.Invoke(del)
                _iOnProgress -= 1
            Else
                ' This is the default tooltip. "|" marks line breaks and is turned into CRLF
                ' before display.
                Dim sToolTipHilfetext As String = "Die Neuindizierung scheint an keinem Arbeitsplatz zu laufen.|Bitte prüfen."
                Try

                    Try

                        If IO.File.Exists(_sVTReindexLockFile) Then

                            Dim sVtReindexLockRawString As String
                            ' FileShare.ReadWrite lets the first line be read while another
                            ' process still holds the file open for writing.
                            Using azubiFile As System.IO.FileStream = IO.File.Open(_sVTReindexLockFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                                Using tsrReader As New System.IO.StreamReader(azubiFile)
                                    sVtReindexLockRawString = tsrReader.ReadLine()
                                    tsrReader.Close()
                                End Using
                            End Using

                            Dim fLock As common.out.Locks.FileLock = Nothing
                            Dim bLocked As Boolean = False
                            Try
                                fLock = New common.out.Locks.FileLock(_sVTReindexLockFile)

                                ' The lock is only a probe and is released at once. If it cannot
                                ' be taken, another process holds the file, which is read as
                                ' re-indexing in progress.
                                bLocked = fLock.Lock()
                            Catch ex As Exception
                                '*** Ignore Errors Here.
                            Finally
                                If fLock IsNot Nothing Then
                                    fLock.Unlock()
                                End If
                            End Try

                            If Not bLocked Then
                                ' While another process holds the lock, the tooltip is just the
                                ' lock file's first line.
                                sToolTipHilfetext = sVtReindexLockRawString
                            Else

                                If Not String.IsNullOrEmpty(sVtReindexLockRawString) Then
                                    ' When the lock was free, the default text gets " Zuletzt
                                    ' ausgeführt:" and the recorded line appended.
                                    sVtReindexLockRawString = " Zuletzt ausgeführt:|" & sVtReindexLockRawString
                                End If
                                sToolTipHilfetext += sVtReindexLockRawString
                            End If
                        End If


                    Catch ex As Exception
                        '*** gracefully fail here.
                    End Try

                    ' Errors above leave the default text, and it is still applied to both the
                    ' label tooltip and the panel tooltip.
                    sToolTipHilfetext = sToolTipHilfetext.Replace("|", vbCrLf)

                    _VTToolTip.SetToolTip(lblVTReindexProgress, sToolTipHilfetext)
                    DmsSearchControl.InfoPanel01Tooltip = sToolTipHilfetext

                Catch ex As Exception
                    '*** Gracefully fail here
                End Try

            End If
            '*** Gracefully fail here.
        Catch ex As Exception
            Tools.ErrorMessage(ex, True)
        End Try

    End Sub

    Private Sub releaseVTReindexProgress()
        Try
            ' Events are stopped and the reference dropped. A later initVTReindexProgress call
            ' would create a new watcher.
            If _sfwProgressWatcher IsNot Nothing Then
                _sfwProgressWatcher.EnableRaisingEvents = False
            End If
            _sfwProgressWatcher = Nothing
        Catch ex As Exception
            'ignore here.
        End Try
    End Sub

    '*** Verkapptes Lesen, bzw. Anzeigen der Informationen
    Private Sub shouldRefreshVTReindexProgress(sFileIndicator As String)
        ' Routes a watcher path case-insensitively. The lock file refreshes the tooltip, the three
        ' progress files re-read the progress, and all other files are ignored. Before re-reading,
        ' the watcher thread pauses 100 ms so a file just reported as changed has a moment to be
        ' finished.
        Try

            If Not sFileIndicator.Equals(_sReindexFileState, StringComparison.CurrentCultureIgnoreCase) _
                AndAlso Not sFileIndicator.Equals(_sLastRecordFile, StringComparison.CurrentCultureIgnoreCase) _
                AndAlso Not sFileIndicator.Equals(_sMaxRecordFile, StringComparison.CurrentCultureIgnoreCase) Then

                If sFileIndicator.Equals(_sVTReindexLockFile, StringComparison.CurrentCultureIgnoreCase) Then
                    handleVTLockFileChanged()
                End If

                Exit Sub

            End If

            '*** Wenn Progressdatei angefasst wurde, lesen und anzeigen.
            Threading.Thread.Sleep(100)

            showVTReindexProgress()

        Catch ex As Exception
            'ignore here.
        End Try
    End Sub

    Private Sub _sfwProgressWatcher_Changed(sender As Object, e As FileSystemEventArgs) Handles _sfwProgressWatcher.Changed
        ' Changed, Created and Deleted all use the same routine. A deleted ftidxstart then hides
        ' the panel.
        shouldRefreshVTReindexProgress(e.FullPath)
    End Sub

    Private Sub _sfwProgressWatcher_Created(sender As Object, e As FileSystemEventArgs) Handles _sfwProgressWatcher.Created
        shouldRefreshVTReindexProgress(e.FullPath)
    End Sub

    Private Sub _sfwProgressWatcher_Deleted(sender As Object, e As FileSystemEventArgs) Handles _sfwProgressWatcher.Deleted
        shouldRefreshVTReindexProgress(e.FullPath)
    End Sub

    Private Sub HTMLSearchResults_ClickedHelp(sender As Object, e As EventArgs) Handles MyBase.ClickedHelp
        ' Opens the help location set in OnLoad. This button is visible only when RADat(287)
        ' carries the token checked there.
        Help.ShowHelp(Me, HelpProvider1.HelpNamespace)
    End Sub

    Private Sub HTMLSearchResults_ClickedSettings(sender As Object, e As EventArgs) Handles MyBase.ClickedSettings
        ' Starts the settings program with "-st vt" and does not wait for it to end.
        Dim oProgramStart As New galvolin.common.ramain.RAclsProgramStart()

        With oProgramStart
            .bWaitForTerminate = False
            .sParameter = "-st vt"
            .RAExecute(galvolin.common.ramain.StringExtensions.CombinePath(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sNETProgramDir, "selvolio.settings.eworkflow.exe"), AppWinStyle.NormalFocus)
        End With

    End Sub

End Class
End Namespace

' Coordinates data-version control for the E-Akte module's features on top of CRAVersionControl. A
' shared static table assigns each feature a version number, a fallback one below it, a Major or
' Minor level and a migration due time; the Archivierung feature also depends on FileStructure.
' DMSVersionControl is the per-caller handle: its beginRunning/endRunning share one
' DMSVersionControlManager per feature-and-version key through a locked registry and a use
' counter, and a 30 second timer disposes that manager once it is idle.
' beginMigration/endMigration on the manager drive the migration request, and TDataVersionInfo
' carries each feature's version data and INI-backed message texts.
Imports galvolin.common.ramain
Imports galvolin.common.ramain.RAVersionControl
Imports galvolin.bu.dms.General

Namespace DMSData.VersionControl
Public Class DMSVersionControlManager
    Implements IDisposable

    ''' <summary>
    ''' File name under the data path, read by the string overload of getINIValueOf outside test
    ''' mode and by the TimeSpan overload for the default due time.
    ''' </summary>
    Private Const C_INI_FILENAME As String = "VersionUpdateInfos.ini"
    Private Const C_INI_KEY_TIMEDUE As String = "UpdateTimeDueInDays"

    ''' <summary>
    ''' Shared field initializers run before the Shared Sub New body, so this path is already set
    ''' when the static constructor calls getINIValueOf.
    ''' </summary>
    Private Shared _sINIFilePath As String = StringExtensions.CombinePath(RARuntime.Instance.RAPlatz.sDatPath, C_INI_FILENAME)

    ''' <summary>
    ''' Fixed message texts returned instead of INI values when IsVCTestEx is on, keyed by feature
    ''' name plus value name, e.g. "Major" &amp; "MigrationHintMsg". Only the Major and Minor
    ''' features have entries.
    ''' </summary>
    Private Shared _dicVCTestMsg As New Dictionary(Of String, String) From {
        {"MajorShortFeatureTitle", "VCTest - Major Kategorie"},
        {"MajorMigrationHintMsg", "MigrationHintMsg unter der Section [E-Akte-Major]:<br>Die Meldung erscheint beim Start von RAM an den APs mit der neuen Version, wenn die Migration überfällig ist und noch nicht stattfinden konnte.<br><br>Hier kann ausführlich beschrieben werden, um welche Neuerungen es sich hierbei handelt.<br>Es ist eine Meldung zur Aufforderung zum Update aller APs, falls dies noch nicht geschehen ist.<br>Anderenfalls kann an den APs beispielsweise nicht mehr mit der E-Akte gearbeitet werden.<br>Aufforderung zum Herunterfahren von RAM an anderen APs wie bei der DB-Wartung, damit die Migration stattfinden kann.<br><br>Wenn möglich, ## Am Ende des Textes wird eine Liste von herunterzufahrenden APs automatisch hinzu ##(-- Mit Ja/Nein, OHNE Option für *Nicht mehr Anzeigen* --)"},
        {"MajorWaitingForMigrationToCompleteMsg", "WaitingForMigrationToCompleteMsg unter der Section [E-Akte-Major]:<br>Diese Meldung erscheint beim Start von RAM an den APs mit der neuen Version, wenn die Migration gerade an einem anderen AP stattfindet und noch nicht abgeschlossen ist.<br>Diese Meldung bleibt dann solange offen, bis die Migration abgeschlossen ist.<br><br>Die Funktionen der E-Akte wird sich ebenfalls in Wartezustand befinden (wie die Meldung).<br>P.S.: Wenn später eine Kooperation mit dem Grundmodul (32ra.exe) möglich ist, kann der Start von RAM solange angehalten werden, bis die Migration abgeschlossen ist."},
        {"MajorRAMUpdateRequestMsg", "RAMUpdateRequestMsg unter der Section [E-Akte-Major]<br>Die Meldung zum Update erscheint beim Start von RAM an APs mit obsoleter Version, wenn die Migration überfällig ist und noch nicht stattfinden konnte.<br>Sollte die Migration der neuen Version bereits erfolgt sein oder gerade stattfinden, ist die Arbeit mit den E-Akte Daten nicht mehr möglich!!!<br>Alle Zugriffe auf die E-Akte-Daten werden mit einer Exception quittiert!!!<br><br>Hier kann ausführlich beschrieben werden, warum das Update erforderlich ist."},
        {"MinorShortFeatureTitle", "VCTest - Minor Kategorie"},
        {"MinorMigrationHintMsg", "MigrationHintMsg unter der Section: [E-Akte-Minor]:<br>Die Meldung erscheint beim Start von RAM an APs mit der neuen Version, wenn eine Migration überfällig ist und und noch nicht stattfinden konnte.<br>Bei Minor-Version-Update bedeutet nicht zwangsläufig, dass die Migration stattfinden muss.<br>Es ist aufgrund bestimmter Vorteile eher eine Empfehlung zur Migration.<br>Somit wird hier zu keinen Sperrungen des alten Features kommen, wie bei Major-Kategorie der Fall ist.<br>Hier soll ausführlich die Vorteile der Migration beschrieben werden.<br>Aufforderung zum Herunterfahren von RAM an anderen APs wie bei der DB-Wartung, damit die Migration stattfinden kann.<br><br>Wenn möglich, ## Am Ende des Textes wird eine Liste von herunterzufahrenden APs automatisch hinzu ##(-- Mit Ja/Nein, MIT Option für *Nicht mehr anzeigen* --)"},
        {"MinorWaitingForMigrationToCompleteMsg", "WaitingForMigrationToCompleteMsg unter der Section [E-Akte-Minor]:<br>Diese Meldung erscheint beim Start von RAM an den APs mit der neuen Version, wenn die Migration gerade an einem anderen AP stattfindet und noch nicht abgeschlossen ist.<br>Diese Meldung bleibt dann solange offen, bis die Migration abgeschlossen ist.<br><br>Die Funktionen der E-Akte wird sich ebenfalls in Wartezustand befinden (wie die Meldung).<br>P.S.: Wenn später eine Kooperation mit dem Grundmodul (32ra.exe) möglich ist, kann der Start von RAM solange angehalten werden, bis die Migration abgeschlossen ist."},
        {"MinorRAMUpdateRequestMsg", "RAMUpdateRequestMsg unter der Section [E-Akte-Minor]<br>Die Meldung erscheint beim Start von RAM an APs mit älterer Version, wenn die Version obsolete ist.<br>Sollte die Migration der neuen Version bereits erfolgt sein oder gerade stattfinden, ist die Arbeit mit diesem Feature oder E-Akte Daten nicht mehr möglich!!!<br>Alle Zugriffe auf die E-Akte-Daten werden mit einer Exception quittiert!!!<br><br>Hier kann ausführlich beschrieben werden, warum das Update erforderlich ist."}
    }

    ''' <summary>
    ''' Registry of running managers shared by all DMSVersionControl handles, keyed by feature name
    ''' plus the current version number. Every read or write of it happens under _dicInstancesLock.
    ''' </summary>
    Private Shared _dicInstances As New Dictionary(Of String, DMSVersionControlManager)
    Private Shared _dicInstancesLock As New Object

    ''' <summary>
    ''' Number of DMSVersionControl handles using this manager. It is raised in _beginRunning and
    ''' lowered in _endRunning, and the auto-dispose timer removes the manager only when it is 0 or
    ''' less.
    ''' </summary>
    Private _iRunningUseCounter As Integer = 0
    ''' <summary>
    ''' Delays disposal of an idle manager so that a handle starting again within 30 seconds reuses
    ''' the existing instance and its running state.
    ''' </summary>
    Private _tmAutoDispose As System.Timers.Timer = Nothing
    Private _tmAutoDisposeLock As New Object
    Private _eMigReqStatus As CRAVersionControl.TMigrationRequestStatus

    Private Shared _tracer As New CTraceNet("DMSVersionControl")

    Private _edv As TDataVersionInfo
    Private _ravctrl As CRAVersionControl
    Private _lstFeatureDependencies As List(Of TDataVersionInfo)
    Private _bRunning As Boolean = False
    Private disposedValue As Boolean

    Public Const ModuleName As String = "E-Akte"
    Public Const Major As String = "Major"
    Public Const Minor As String = "Minor"
    Public Const FileStructure As String = "FileStructure"
    Public Const Archivierung As String = "Archivierung"
    Public Const FullTextSearch As String = "FullTextSearch"
    Public Const WebAkte As String = "WebAkte"
    Public Const beA4EAkte As String = "beA4EAkte"
    Public Const EPostfach As String = "EPostfach"

    ''' <summary>
    ''' Current version number per feature. Major is 1 and the others are 0; in VCTest mode
    ''' readTestVersionParameter overwrites these values before the static constructor builds
    ''' _dicVersions from them.
    ''' </summary>
    Private Shared _TheVersionNrs As New Dictionary(Of String, Integer) From {
        {Major, 1},
        {Minor, 0},
        {FileStructure, 0},
        {Archivierung, 0},
        {FullTextSearch, 0},
        {WebAkte, 0},
        {beA4EAkte, 0},
        {EPostfach, 0}
    }

    ''' <summary>
    ''' One shared TDataVersionInfo per feature, built once by the static constructor. Managers and
    ''' handles copy an entry before changing its fallback flag.
    ''' </summary>
    Private Shared _dicVersions As Dictionary(Of String, TDataVersionInfo)
    ''' <summary>
    ''' Maps a feature to the features that must be released before it may migrate. Only
    ''' Archivierung -&gt; FileStructure is registered.
    ''' </summary>
    Private Shared _dicFeatureDependencyList As Dictionary(Of String, List(Of String))

    ''' <summary>
    ''' Outside VCTestEx mode, reads section "&lt;module&gt;-&lt;feature&gt;" (e.g. "E-Akte-Minor")
    ''' from VersionUpdateInfos.ini with an empty default. In VCTestEx mode it never reads the INI
    ''' and returns the built-in test text, or an empty string if no text exists for that feature.
    ''' </summary>
    Friend Shared Function getINIValueOf(ByVal sModule As String, ByVal sFeature As String, ByVal sValueName As String) As String
        Dim rc As String
        Dim sDefault As String = String.Empty
        Dim sSection As String

        If IsVCTestEx Then
            Dim sKey As String = sFeature & sValueName

            If _dicVCTestMsg.ContainsKey(sKey) Then
                sDefault = _dicVCTestMsg(sKey)
            End If

            rc = sDefault
        Else
            sSection = sModule & "-" & sFeature
            rc = RARuntime.Instance.RAGetProfile(sSection, sValueName, sDefault, _sINIFilePath)
        End If

        Return rc
    End Function

    ''' <summary>
    ''' Reads a whole number of days from section "E-Akte-&lt;feature&gt;". A missing, zero or
    ''' negative value yields tsDefault, so a value of 3 gives 3 days while 0 gives the default, for
    ''' example 7 days.
    ''' </summary>
    Friend Shared Function getINIValueOf(ByVal sFeature As String, ByVal sValueName As String, ByVal tsDefault As TimeSpan) As TimeSpan
        Dim rc As TimeSpan
        Dim sSection As String = "E-Akte-" & sFeature
        Dim iDays As Integer = RARuntime.Instance.RAGetProfileInteger(sSection, sValueName, 0, _sINIFilePath)

        If iDays <= 0 Then
            rc = tsDefault
        Else
            rc = TimeSpan.FromDays(iDays)
        End If

        Return rc
    End Function

    ''' <summary>
    ''' When bStart is False, any existing timer is stopped and disposed first. In both cases a
    ''' timer is then created if needed and re-armed for 30000 ms, because setting Enabled to False
    ''' and back to True restarts the interval.
    ''' </summary>
    Private Sub _startAutoDisposeTimer(ByVal bStart As Boolean)
        If Not bStart Then
            _stopAutoDisposeTimer()
        End If

        _tracer.logInfo(_edv.sFeatureName & _edv.iVersionNr.ToString)

        ' The handler is attached only when the timer is created, so repeated calls never attach a
        ' second Elapsed handler.
        SyncLock _tmAutoDisposeLock
            If _tmAutoDispose Is Nothing Then
                _tmAutoDispose = New System.Timers.Timer
                AddHandler _tmAutoDispose.Elapsed, AddressOf _timerAutoDisposeProc
            End If

            With _tmAutoDispose
                .Enabled = False
                .Interval = 30000
                .Enabled = True
            End With
        End SyncLock
    End Sub

    ''' <summary>
    ''' Detaches the handler before disposing the timer and sets the field to Nothing, so
    ''' _startAutoDisposeTimer will build a fresh timer next time.
    ''' </summary>
    Private Sub _stopAutoDisposeTimer()
        SyncLock _tmAutoDisposeLock
            If _tmAutoDispose IsNot Nothing Then
                _tracer.logInfo(_edv.sFeatureName & _edv.iVersionNr.ToString)
                _tmAutoDispose.Enabled = False
                RemoveHandler _tmAutoDispose.Elapsed, AddressOf _timerAutoDisposeProc
                _tmAutoDispose.Dispose()
                _tmAutoDispose = Nothing
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Runs on a timer thread. It takes _dicInstancesLock before _tmAutoDisposeLock, the same order
    ''' _endRunning uses when it arms the timer under the registry lock. Reentrant SyncLock lets
    ''' _stopAutoDisposeTimer take the timer lock again.
    ''' </summary>
    Private Sub _timerAutoDisposeProc(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        SyncLock _dicInstancesLock
            SyncLock _tmAutoDisposeLock
                _stopAutoDisposeTimer()

                ' A handle may have called _beginRunning after the timer was armed. In that case
                ' the counter is above 0 and the manager is kept; the timer stays stopped until
                ' the next _endRunning arms it.
                If _iRunningUseCounter <= 0 Then
                    ' The key is rebuilt from the feature and the current version number, which
                    ' must match the key _beginRunning registered this manager under.
                    Dim sInstKey As String = _edv.sFeatureName & _edv.iVersionNr.ToString

                    If _dicInstances.ContainsKey(sInstKey) Then
                        Dim itemInst As DMSVersionControlManager = _dicInstances(sInstKey)

                        _dicInstances.Remove(sInstKey)
                        ' When the registered instance is this manager, the Dispose call below
                        ' finds disposedValue already set and does nothing more.
                        itemInst.Dispose()
                    End If

                    Dispose()
                End If
            End SyncLock
        End SyncLock
    End Sub

    ''' <summary>
    ''' Throws NotImplementedException for a feature not in _dicVersions. The shared entry is copied
    ''' so that toggling UseFallbackVersionNr here does not change the shared table, and the
    ''' CRAVersionControl is bound to the non-fallback version number.
    ''' </summary>
    Public Sub New(ByVal sFeature As String)
        Dim edv As TDataVersionInfo = getVersionInfo(sFeature)

        If (edv Is Nothing) Then
            Throw New System.NotImplementedException(sFeature & " ist eine unbekannte Implementierung!")
        End If

        _edv = New TDataVersionInfo(edv.ModuleName, edv.sFeatureName, edv.iVersionNr, edv.iFallBackVersionNr, edv.sFeatureLevel, edv.DueTimeOfMigration)
        _ravctrl = New CRAVersionControl(_edv.ModuleName, _edv.sFeatureName, _edv.iVersionNr)

        _lstFeatureDependencies = Nothing

        Dim lstDependencies As List(Of String) = Nothing

        ' Dependencies keep references to the shared TDataVersionInfo entries. Unknown dependency
        ' names are skipped, and a feature without dependencies leaves the list Nothing.
        If _dicFeatureDependencyList.ContainsKey(sFeature) Then
            lstDependencies = _dicFeatureDependencyList(sFeature)
            _lstFeatureDependencies = New List(Of TDataVersionInfo)

            For Each sDependency As String In lstDependencies
                edv = getVersionInfo(sDependency)

                If edv IsNot Nothing Then
                    _lstFeatureDependencies.Add(edv)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Each read performs a new requireVersion query through a temporary CRAVersionControl; the
    ''' value is not cached.
    ''' </summary>
    Public ReadOnly Property IsReleased As Boolean
        Get
            Return _edv.IsReleased
        End Get
    End Property

    Public ReadOnly Property LastMigrationRequestStatus As CRAVersionControl.TMigrationRequestStatus
        Get
            Return _ravctrl.LastMigrationRequestStatus
        End Get
    End Property

    Public ReadOnly Property LastVersionRequestStatus As CRAVersionControl.TVersionRequestStatus
        Get
            Return _ravctrl.LastVersionRequestStatus
        End Get
    End Property

    Public ReadOnly Property LastVersionStatusActionFlags As CRAVersionControl.TVersionStatusActionFlags
        Get
            Return _ravctrl.LastVersionStatusActionFlags
        End Get
    End Property

    Public ReadOnly Property FeatureDependencyList As List(Of TDataVersionInfo)
        Get
            Return _lstFeatureDependencies
        End Get
    End Property

    Public ReadOnly Property TheEDV As TDataVersionInfo
        Get
            Return _edv
        End Get
    End Property

    ''' <summary>
    ''' Sets the fallback flag and then registers the running version only when canRequire allows
    ''' it. If canRequire is False, _bRunning keeps its previous value, which is False for a new
    ''' manager.
    ''' </summary>
    Private Function beginRunning(Optional ByVal bUseFallback As Boolean = False) As Boolean
        _edv.UseFallbackVersionNr = bUseFallback

        If _edv.canRequire() Then
            _bRunning = _ravctrl.beginRunningVersion(_edv.iVersionNr, _edv.sFeatureName)
        End If

        Return _bRunning
    End Function

    ''' <summary>
    ''' Clears the fallback flag and the running flag before releasing the running version in
    ''' CRAVersionControl.
    ''' </summary>
    Private Sub endRunning()
        _edv.UseFallbackVersionNr = False
        _bRunning = False
        _ravctrl.endRunningVersion()
    End Sub

    ''' <summary>
    ''' Returns True only when every dependency is released, requireVersion reports a new version, a
    ''' new version with fallback, or an overdue migration, and the migration request includes
    ''' CanStartMigration. The fallback flag is cleared first so the request uses the real version
    ''' number. A caller that gets True is expected to finish with endMigration.
    ''' </summary>
    Public Function beginMigration(Optional ByVal bCummulative As Boolean = False) As Boolean
        Dim rc As Boolean = False

        _edv.UseFallbackVersionNr = False
        _tracer.funcIn("Request for: {0}, V.{1}", _edv.sFeatureName, _edv.iVersionNr)

        If canMigrate() Then
            Dim eReqStatus As CRAVersionControl.TVersionRequestStatus = _ravctrl.requireVersion(bCummulative)

            Select Case eReqStatus
                Case CRAVersionControl.TVersionRequestStatus.Failed
                    _tracer.logErr("{0}, V.{1} failed!", _edv.sFeatureName, _edv.iVersionNr)

                Case CRAVersionControl.TVersionRequestStatus.Released
                    _tracer.logInfo("{0}, V.{1} already released ---> No migration needed!", _edv.sFeatureName, _edv.iVersionNr)

                Case CRAVersionControl.TVersionRequestStatus.NewVersionAvailable,
                     CRAVersionControl.TVersionRequestStatus.NewVersionAvailableWithFallback,
                     CRAVersionControl.TVersionRequestStatus.MigrationOverdue
                    Dim eMigStatus As CRAVersionControl.TMigrationRequestStatus = _ravctrl.beginMigration(_edv.DueTimeOfMigration)

                    ' MigrationTimeDue is only logged here. It does not decide the result on its
                    ' own; only CanStartMigration sets rc.
                    If eMigStatus.HasFlag(CRAVersionControl.TMigrationRequestStatus.MigrationTimeDue) Then
                        _tracer.logInfo("Migration time due: {0}, V.{1}", _edv.sFeatureName, _edv.iVersionNr)
                    End If

                    If eMigStatus.HasFlag(CRAVersionControl.TMigrationRequestStatus.CanStartMigration) Then
                        _tracer.logInfo("{0}, V.{1} start to migrate...", _edv.sFeatureName, _edv.iVersionNr)
                        rc = True
                    ElseIf eMigStatus.HasFlag(CRAVersionControl.TMigrationRequestStatus.MigrationTimeDue) Then
                        If eMigStatus.HasFlag(CRAVersionControl.TMigrationRequestStatus.WaitingForOtherVersions) Then
                            _tracer.logInfo("{0}, V.{1} waiting for other Version to quit...", _edv.sFeatureName, _edv.iVersionNr)
                        End If
                    Else
                        _tracer.logInfo("{0}, V.{1} still waiting for conditions...", _edv.sFeatureName, _edv.iVersionNr)
                    End If

                ' Failed, Released and Ongoing return False; other request statuses fall through
                ' and also return False.
                Case CRAVersionControl.TVersionRequestStatus.Ongoing
                    _tracer.logInfo("{0}, V.{1} ongoing on other PC...", _edv.sFeatureName, _edv.iVersionNr)
            End Select
        End If

        _tracer.funcOut("Request for: {0}, V.{1} ---> {2}", _edv.sFeatureName, _edv.iVersionNr, rc)

        Return rc
    End Function

    ''' <summary>
    ''' Forwards bComplete to CRAVersionControl; per the log text, True marks the migration as
    ''' completed or released.
    ''' </summary>
    Public Function endMigration(ByVal bComplete As Boolean) As Boolean
        _tracer.logInfo("{0}, V.{1} Migration ends, completed/released: {2}", _edv.sFeatureName, _edv.iVersionNr, bComplete)

        Return _ravctrl.endMigration(bComplete)
    End Function

    ''' <summary>
    ''' Stops at the first dependency that is not released. For Archivierung this queries
    ''' FileStructure's release state, and each check creates its own CRAVersionControl.
    ''' </summary>
    Private Function canMigrate() As Boolean
        Dim rc As Boolean = True

        If _lstFeatureDependencies IsNot Nothing Then
            For Each edv As TDataVersionInfo In _lstFeatureDependencies
                If Not edv.IsReleased Then
                    rc = False
                    Exit For
                End If
            Next
        End If

        Return rc
    End Function

    ''' <summary>
    ''' The disposed flag is set even when disposing is False, and a second call skips all cleanup.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If _ravctrl IsNot Nothing Then
                    _ravctrl.Dispose()
                End If

                _ravctrl = Nothing
                _edv = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub

    Private Shared ReadOnly Property TheVersionNrs As Dictionary(Of String, Integer)
        Get
            Return _TheVersionNrs
        End Get
    End Property

    ''' <summary>
    ''' Static local tri-state: 0 means not yet checked, 1 means off, 2 means on. The runtime data
    ''' entry is read only once per process.
    ''' </summary>
    Public Shared ReadOnly Property IsVCTest As Boolean
        Get
            Static iVCTest As Short = 0

            If iVCTest = 0 Then
                If RARuntime.Instance.RADat(684).Contains("#VCTest") Then
                    iVCTest = 2
                Else
                    iVCTest = 1
                End If
            End If

            Return iVCTest = 2
        End Get
    End Property

    ''' <summary>
    ''' A value containing "#VCTestEx" also contains "#VCTest", so VCTestEx mode always implies
    ''' IsVCTest is True as well.
    ''' </summary>
    Public Shared ReadOnly Property IsVCTestEx As Boolean
        Get
            Static iVCTestEx As Short = 0

            If iVCTestEx = 0 Then
                If RARuntime.Instance.RADat(684).Contains("#VCTestEx") Then
                    iVCTestEx = 2
                Else
                    iVCTestEx = 1
                End If
            End If

            Return iVCTestEx = 2
        End Get
    End Property

    ''' <summary>
    ''' In VCTest mode, per-user version overrides are loaded first and the due time comes in
    ''' minutes from a user INI with a default of 5. Otherwise it comes in days from
    ''' VersionUpdateInfos.ini with a default of 7.
    ''' </summary>
    Shared Sub New()
        Dim tsDueTime As TimeSpan

        If IsVCTest Then
            readTestVersionParameter()
            tsDueTime = TimeSpan.FromMinutes(RARuntime.Instance.RAGetProfileInteger("VersionControlTest", "UpdateTimeDueInMinutes", 5, StringExtensions.CombinePath(RARuntime.Instance.RAPlatz.sDatPath, "benutzer\32EloAkt.INI.neu")))
        Else
            tsDueTime = getINIValueOf(Major, C_INI_KEY_TIMEDUE, TimeSpan.FromDays(7))
        End If

        _dicVersions = New Dictionary(Of String, TDataVersionInfo)

        With _dicVersions
            ' Each fallback is the version minus one: Major becomes version 1 with fallback 0, and
            ' the other features become 0 with fallback -1. Major, FileStructure and Archivierung
            ' are Major level, so canRequire and IsCriticalFeature treat them as critical.
            .Add(Major, New TDataVersionInfo(ModuleName, Major, TheVersionNrs(Major), TheVersionNrs(Major) - 1, Major, tsDueTime))
            .Add(FileStructure, New TDataVersionInfo(ModuleName, FileStructure, TheVersionNrs(FileStructure), TheVersionNrs(FileStructure) - 1, Major, tsDueTime))
            .Add(Archivierung, New TDataVersionInfo(ModuleName, Archivierung, TheVersionNrs(Archivierung), TheVersionNrs(Archivierung) - 1, Major, tsDueTime))
            .Add(Minor, New TDataVersionInfo(ModuleName, Minor, TheVersionNrs(Minor), TheVersionNrs(Minor) - 1, Minor, tsDueTime))
            .Add(FullTextSearch, New TDataVersionInfo(ModuleName, FullTextSearch, TheVersionNrs(FullTextSearch), TheVersionNrs(FullTextSearch) - 1, Minor, tsDueTime))
            .Add(WebAkte, New TDataVersionInfo(ModuleName, WebAkte, TheVersionNrs(WebAkte), TheVersionNrs(WebAkte) - 1, Minor, tsDueTime))
            .Add(beA4EAkte, New TDataVersionInfo(ModuleName, beA4EAkte, TheVersionNrs(beA4EAkte), TheVersionNrs(beA4EAkte) - 1, Minor, tsDueTime))
            .Add(EPostfach, New TDataVersionInfo(ModuleName, EPostfach, TheVersionNrs(EPostfach), TheVersionNrs(EPostfach) - 1, Minor, tsDueTime))
        End With

        _dicFeatureDependencyList = New Dictionary(Of String, List(Of String))
        _dicFeatureDependencyList.Add(Archivierung, {FileStructure}.ToList)
    End Sub

    ''' <summary>
    ''' Reads "&lt;Feature&gt;-Version" from section VersionControlTest in the user's
    ''' benutzer\&lt;nr&gt;\E-Akte_B&lt;nr&gt;.ini, with the built-in number as default. The loop
    ''' enumerates a copy so it never enumerates the dictionary it writes to.
    ''' </summary>
    Private Shared Sub readTestVersionParameter()
        Dim sUserNr As String, sFile As String
        Dim dicCopy As Dictionary(Of String, Integer)
        Dim iVersion As Integer

        sUserNr = RARuntime.Instance.RABenutzer.lNummer.ToString
        sFile = String.Format("benutzer\{0}\E-Akte_B{1}.ini", sUserNr, sUserNr)
        sFile = StringExtensions.CombinePath(RARuntime.Instance.RAPlatz.sDatPath, sFile)

        dicCopy = New Dictionary(Of String, Integer)(TheVersionNrs)

        For Each kvp As KeyValuePair(Of String, Integer) In dicCopy
            iVersion = RARuntime.Instance.RAGetProfileInteger("VersionControlTest", kvp.Key & "-Version", TheVersionNrs(kvp.Key), sFile)
            TheVersionNrs(kvp.Key) = iVersion
        Next

        dicCopy.Clear()
        dicCopy = Nothing
    End Sub

    ''' <summary>
    ''' Returns the shared entry itself, not a copy, or Nothing for an unknown feature name.
    ''' </summary>
    Public Shared Function getVersionInfo(ByVal sFeature As String) As TDataVersionInfo
        Dim rc As TDataVersionInfo

        If _dicVersions.ContainsKey(sFeature) Then
            rc = _dicVersions(sFeature)
        Else
            rc = Nothing
        End If

        Return rc
    End Function

    ''' <summary>
    ''' Builds a new list on each call that holds every feature except the Major and Minor entries,
    ''' so callers may change it freely.
    ''' </summary>
    Public Shared ReadOnly Property TheFeatureList As List(Of String)
        Get
            Dim lstFeatures As List(Of String) = _dicVersions.Keys.ToList

            lstFeatures.Remove(Major)
            lstFeatures.Remove(Minor)

            Return lstFeatures
        End Get
    End Property

    ''' <summary>
    ''' Per-caller handle that holds at most one running manager in _inst. It has its own copy of
    ''' the feature's version info so that UseFallbackVersion affects only this handle's key.
    ''' </summary>
    Public Class DMSVersionControl
        Implements IDisposable

        Private _eReqStatus As CRAVersionControl.TVersionRequestStatus
        Private _edv As TDataVersionInfo
        Private _inst As DMSVersionControlManager = Nothing

        Sub New(ByVal sFeature As String)
            Dim edv As TDataVersionInfo = getVersionInfo(sFeature)

            If (edv Is Nothing) Then
                Throw New System.NotImplementedException(sFeature & " ist eine unbekannte Implementierung!")
            End If

            _edv = New TDataVersionInfo(edv.ModuleName, edv.sFeatureName, edv.iVersionNr, edv.iFallBackVersionNr, edv.sFeatureLevel, edv.DueTimeOfMigration)
        End Sub

        Public ReadOnly Property IsReleased As Boolean
            Get
                Return _edv.IsReleased
            End Get
        End Property

        ''' <summary>
        ''' Without a held manager, for example before beginRunning or after a refused start, this
        ''' reports Failed.
        ''' </summary>
        Public ReadOnly Property LastRunningStatus As CRAVersionControl.TVersionRequestStatus
            Get
                If _inst IsNot Nothing Then
                    Return _inst.LastVersionRequestStatus
                End If

                Return CRAVersionControl.TVersionRequestStatus.Failed
            End Get
        End Property

        Public ReadOnly Property LastVersionStatusActionFlags As CRAVersionControl.TVersionStatusActionFlags
            Get
                If _inst IsNot Nothing Then
                    Return _inst.LastVersionStatusActionFlags
                End If

                Return CRAVersionControl.TVersionStatusActionFlags.None
            End Get
        End Property

        Public Property UseFallbackVersion As Boolean
            Get
                Return _edv.UseFallbackVersionNr
            End Get
            Set(value As Boolean)
                _edv.UseFallbackVersionNr = value
            End Set
        End Property

        Public ReadOnly Property TheEDV As TDataVersionInfo
            Get
                Return _edv
            End Get
        End Property

        ''' <summary>
        ''' Refuses a second beginRunning while this handle still holds a manager, so each begin
        ''' must be matched by endRunning or Dispose before starting again.
        ''' </summary>
        Public Function beginRunning(Optional ByVal bUseFallback As Boolean = False) As Boolean
            ' Zum Schutz der Verschachtelungsmöglichkeit bei einer Verwechslung
            If _inst IsNot Nothing Then
                Throw New System.InvalidOperationException("Fehler: beginRunning() darf nicht verschachtelt aufgerufen werden!")
            End If

            Return _beginRunning(bUseFallback)
        End Function

        ''' <summary>
        ''' The key includes the fallback choice because iVersionNr returns the fallback number when
        ''' the flag is set. For Major, "Major1" is the normal key and "Major0" the fallback key, so
        ''' each key gets its own manager.
        ''' </summary>
        Private Function _beginRunning(ByVal bUseFallback As Boolean) As Boolean
            Dim rc As Boolean = False
            Dim sInstKey As String

            SyncLock _dicInstancesLock
                _edv.UseFallbackVersionNr = bUseFallback

                sInstKey = _edv.sFeatureName & _edv.iVersionNr.ToString

                ' Reuses the registered manager: it cancels pending auto-disposal, adds one user
                ' and returns that manager's stored running result instead of asking
                ' CRAVersionControl again.
                If _dicInstances.ContainsKey(sInstKey) Then
                    Dim itemInst As DMSVersionControlManager = _dicInstances(sInstKey)

                    itemInst._stopAutoDisposeTimer()
                    rc = itemInst._bRunning
                    itemInst._iRunningUseCounter += 1
                    _inst = itemInst
                Else
                    Dim newItem As New DMSVersionControlManager(_edv.sFeatureName)

                    With newItem
                        rc = newItem.beginRunning(bUseFallback)

                        If rc Then
                            newItem._iRunningUseCounter += 1
                            _dicInstances.Add(sInstKey, newItem)
                            _inst = newItem
                        Else
                            ' A failed start with status ObsoleteButNotUpdated still registers and
                            ' holds the manager, so the caller can read LastRunningStatus and
                            ' LastVersionStatusActionFlags. Every other failure disposes the new
                            ' manager, and the status then reads Failed.
                            If newItem.LastVersionRequestStatus = CRAVersionControl.TVersionRequestStatus.ObsoleteButNotUpdated Then
                                newItem._iRunningUseCounter += 1
                                _dicInstances.Add(sInstKey, newItem)
                                _inst = newItem
                            Else
                                .Dispose()
                                newItem = Nothing
                                _inst = Nothing
                            End If
                        End If
                    End With
                End If
            End SyncLock

            Return rc
        End Function

        Public Sub endRunning()
            _endRunning()
        End Sub

        ''' <summary>
        ''' Lowers the use count under the registry lock and re-arms the 30 second auto-dispose
        ''' timer. _inst is cleared so the same handle can begin again and a second endRunning does
        ''' nothing.
        ''' </summary>
        Private Sub _endRunning()
            If _inst IsNot Nothing Then
                SyncLock _dicInstancesLock
                    _inst._iRunningUseCounter -= 1
                    _inst._startAutoDisposeTimer(_inst._iRunningUseCounter = 0)
                End SyncLock

                _inst = Nothing
            End If
        End Sub

#Region "IDisposable Support"
        Private disposedValue As Boolean ' Durch Aufrufen ermitteln, um überflüssige Aufrufe zu erkennen.

        ''' <summary>
        ''' Disposing the handle ends its running use like endRunning does. The shared manager
        ''' itself is left to the auto-dispose timer.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    _endRunning()

                    _inst = Nothing
                    _edv = Nothing
                End If
            End If
            Me.disposedValue = True
        End Sub

        ' Diesen Code hinzufügen, um das Dispose-Muster richtig zu implementieren.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(ByVal disposing As Boolean) Bereinigungscode ein.
            Dispose(True)
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' Version data for one feature. Its iVersionNr switches between the real and the fallback
    ''' number depending on UseFallbackVersionNr, which is the value used for registry keys and
    ''' CRAVersionControl queries.
    ''' </summary>
    Public Class TDataVersionInfo
        Private _ModuleName As String
        Private _sFeatureName As String
        Private _sFeatureLevel As String
        Private _iVersionNr As Integer
        Private _iFallBackVersionNr As Integer
        Private _UseFallbackVersionNr As Boolean
        Private _DueTimeOfMigration As TimeSpan

        Friend Sub New(ByVal sModule As String, ByVal sFeature As String, ByVal iVersion As Integer, ByVal iFallback As Integer, ByVal sFeatureLevel As String, ByVal tKarenzZeit As TimeSpan)
            _ModuleName = sModule
            _sFeatureName = sFeature
            iVersionNr = iVersion
            iFallBackVersionNr = iFallback
            _sFeatureLevel = sFeatureLevel
            DueTimeOfMigration = tKarenzZeit
            UseFallbackVersionNr = False
        End Sub

        Public ReadOnly Property ModuleName As String
            Get
                Return _ModuleName
            End Get
        End Property

        Public ReadOnly Property sFeatureName As String
            Get
                Return _sFeatureName
            End Get
        End Property

        Public ReadOnly Property sFeatureLevel As String
            Get
                Return _sFeatureLevel
            End Get
        End Property

        ''' <summary>
        ''' True only for features whose level is Major, i.e. Major, FileStructure and Archivierung.
        ''' Minor-level features are queried with UncriticalMode on.
        ''' </summary>
        Public ReadOnly Property IsCriticalFeature As Boolean
            Get
                Return sFeatureLevel = Major
            End Get
        End Property

        Public ReadOnly Property ShortFeatureTitle As String
            Get
                Return getINIValueOf(ModuleName, sFeatureName, "ShortFeatureTitle")
            End Get
        End Property

        Public ReadOnly Property MigrationHintMsg As String
            Get
                Return getINIValueOf(ModuleName, sFeatureName, "MigrationHintMsg")
            End Get
        End Property

        Public ReadOnly Property WaitingForMigrationToCompleteMsg As String
            Get
                Return getINIValueOf(ModuleName, sFeatureName, "WaitingForMigrationToCompleteMsg")
            End Get
        End Property

        Public ReadOnly Property RAMUpdateRequestMsg As String
            Get
                Return getINIValueOf(ModuleName, sFeatureName, "RAMUpdateRequestMsg")
            End Get
        End Property

        ''' <summary>
        ''' The setter is Friend, but the fallback number and the fallback flag have public setters,
        ''' so outside code can change the number this getter returns.
        ''' </summary>
        Public Property iVersionNr As Integer
            Get
                Dim rc As Integer

                If UseFallbackVersionNr Then
                    rc = iFallBackVersionNr
                Else
                    rc = _iVersionNr
                End If

                Return rc
            End Get
            Friend Set(value As Integer)
                _iVersionNr = value
            End Set
        End Property

        Public Property iFallBackVersionNr As Integer
            Get
                Return _iFallBackVersionNr
            End Get
            Set(value As Integer)
                _iFallBackVersionNr = value
            End Set
        End Property

        Public Property UseFallbackVersionNr As Boolean
            Get
                Return _UseFallbackVersionNr
            End Get
            Set(value As Boolean)
                _UseFallbackVersionNr = value
            End Set
        End Property

        Public Property DueTimeOfMigration As TimeSpan
            Get
                Return _DueTimeOfMigration
            End Get
            Set(value As TimeSpan)
                _DueTimeOfMigration = value
            End Set
        End Property

        ''' <summary>
        ''' The query uses the current iVersionNr, so with the fallback flag set it checks whether
        ''' the fallback version is released.
        ''' </summary>
        Public ReadOnly Property IsReleased As Boolean
            Get
                Dim rc As Boolean = False

                Using vc As New CRAVersionControl(ModuleName, sFeatureName, iVersionNr)
                    vc.UncriticalMode = Not IsCriticalFeature
                    rc = (vc.requireVersion(False) = CRAVersionControl.TVersionRequestStatus.Released)
                End Using

                Return rc
            End Get
        End Property

        ''' <summary>
        ''' Major itself and every Minor-level feature may always be required. Other Major-level
        ''' features, here FileStructure and Archivierung, may be required only once the shared
        ''' Major version (normally version 1) reports Released. This feature's criticality sets
        ''' UncriticalMode for that query.
        ''' </summary>
        Public Function canRequire() As Boolean
            Dim rc As Boolean

            If sFeatureName = Major OrElse sFeatureLevel = Minor Then
                rc = True
            Else
                Dim bMajorReleased As Boolean = False
                Dim edvMajor As TDataVersionInfo = getVersionInfo(Major)

                Using vc As New CRAVersionControl(edvMajor.ModuleName, edvMajor.sFeatureName, edvMajor.iVersionNr)
                    vc.UncriticalMode = Not IsCriticalFeature
                    bMajorReleased = (vc.requireVersion(False) = CRAVersionControl.TVersionRequestStatus.Released)
                End Using

                rc = bMajorReleased
            End If

            Return rc
        End Function
    End Class

End Class
End Namespace

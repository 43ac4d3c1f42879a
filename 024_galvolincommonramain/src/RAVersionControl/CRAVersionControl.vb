' Coordinates which version of a module/feature may run and when a migration to a newer version
' may start, storing the shared state as keys in one INI file under a section named after module
' and feature. Every public operation first takes a file lock tied to that section and releases it
' in a Finally block; the lock is reentrant within one instance through a counter.
' requireTargetVersionIntern classifies a requested version against the stored CurrentVersion and
' TargetVersion, and it may raise the target. beginMigration and beginRunningVersion act on that
' classification, while endMigration either promotes the target to current or clears the migration
' markers. A separate migration lock file, held from startMigrateIntern until endMigration, is how
' other instances see that a migration is in progress.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports galvolin.common.ramain.Locks

Namespace RAVersionControl
    ''' <summary>
    ''' Keeps per-instance state: the INI lock with its reentrancy counter, the migration lock, and
    ''' the identifier this instance registered as running. Dispose releases all three.
    ''' </summary>
    Public Class CRAVersionControl
        Implements IDisposable

        ''' <summary>
        ''' Only derives names and does not touch the file system. For module "M" and feature "F"
        ''' the section is "M-F" and the lock files are "M-F.INI.lck" and "M-F.MIG.lck", all in
        ''' sDatPath.
        ''' </summary>
        Public Sub New(sModuleName As String, sFeatureName As String, iVersion As Integer)
            _sModuleName = sModuleName
            _sFeatureName = sFeatureName
            _iVersion = iVersion
            _sINIFile = CombinePath(RARuntime.Instance.RAPlatz.sDatPath, C_INI_Filename)
            _sINISection = String.Format(C_INI_Section_Pattern, sModuleName, sFeatureName)
            _sLockINIFile = CombinePath(RARuntime.Instance.RAPlatz.sDatPath, String.Format(C_LOCK_INIFile_Pattern, sModuleName, sFeatureName))
            _sLockMigrationFile = CombinePath(RARuntime.Instance.RAPlatz.sDatPath, String.Format(C_LOCK_MigrationFile_Pattern, sModuleName, sFeatureName))
        End Sub

#Region "Logging"
        ''' <summary>
        ''' Runs once before the class is first used. It creates the log folder if needed and names
        ''' the log file after the INI file with its extension changed, which gives
        ''' "RAModuleVersionControl.log".
        ''' </summary>
        Shared Sub New()
            If (Not Directory.Exists(RARuntime.Instance.RAPlatz.LogfilePath)) Then
                Directory.CreateDirectory(RARuntime.Instance.RAPlatz.LogfilePath)
            End If

            __logger = New SpecialOperationLogger(RARuntime.Instance.RAPlatz.LogfilePath)
            __logger.LogFileName = Path.ChangeExtension(C_INI_Filename, ".log")
        End Sub

        ''' <summary>
        ''' Shared by all instances; Dispose deliberately leaves it alone.
        ''' </summary>
        Private Shared __logger As SpecialOperationLogger = Nothing

        ''' <summary>
        ''' Frame 0 is logInfo and frame 1 is the method that called it, so frame 2 names the caller
        ''' one level above that. Any exception, such as a too-shallow stack making frame Nothing or
        ''' a format string that doesn't match params, is swallowed so logging can never break a
        ''' version operation.
        ''' </summary>
        Private Sub logInfo(strFormat As String, ParamArray params() As Object)
            Try
                Dim stackTrace As StackTrace = New StackTrace
                Dim frame = stackTrace.GetFrame(2) 'aufrufenden-Methode
                Dim mb = frame.GetMethod
                Dim strInfo As String = String.Format(strFormat, params)
                strInfo = String.Format("{0}/{1} -- {2}", ModuleName, FeatureName, strInfo)
                __logger.LogInfo(Me, mb.Name, strInfo)
            Catch ex As Exception
                'no way we can do logging then
            End Try
        End Sub
#End Region

#Region "Public Properties"
        Public ReadOnly Property ModuleName As String
            Get
                Return _sModuleName
            End Get
        End Property
        Public ReadOnly Property FeatureName As String
            Get
                Return _sFeatureName
            End Get
        End Property
        Public ReadOnly Property Version As Integer
            Get
                Return _iVersion
            End Get
        End Property
        ''' <summary>
        ''' Goes through getVersions, so it takes and releases the INI lock. If the lock cannot be
        ''' taken, getVersions never assigns the ByRef variable and the property returns 0.
        ''' </summary>
        Public ReadOnly Property CurrentReleaseVersion As Integer
            Get
                Dim iDummy As Integer
                Dim iCurrVer As Integer
                getVersions(iCurrVer, iDummy)
                Return iCurrVer
            End Get
        End Property

        ''' <summary>
        ''' Read only in requireTargetVersionIntern, where it decides whether TimeToMigrateIsDue is
        ''' ORed into MigrationPending or replaces it. The branch for a version equal to current and
        ''' the branch for a version equal to target apply it in opposite senses.
        ''' </summary>
        Public Property UncriticalMode As Boolean = False

        ''' <summary>
        ''' Assigned in the Finally of requireTargetVersionIntern, so it reflects the last
        ''' classification, including Failed and the early MigrationOnGoing return.
        ''' </summary>
        Private __lastVersionRequestStatus As TVersionRequestStatus = TVersionRequestStatus.Unknown
        Public ReadOnly Property LastVersionRequestStatus As TVersionRequestStatus
            Get
                Return __lastVersionRequestStatus
            End Get
        End Property

        ''' <summary>
        ''' A plain numeric reinterpretation that is valid because every TVersionRequestStatus value
        ''' is built from TVersionStatusActionFlags bits, e.g. Released &amp;H300 =
        ''' MayRunReleaseVersion &amp;H100 Or MayRunRequestedVersion &amp;H200.
        ''' </summary>
        Public ReadOnly Property LastVersionStatusActionFlags As TVersionStatusActionFlags
            Get
                Return CType(__lastVersionRequestStatus, TVersionStatusActionFlags)
            End Get
        End Property

        Private __lastMigrationRequestStatus As TMigrationRequestStatus = TMigrationRequestStatus.NOP
        Public ReadOnly Property LastMigrationRequestStatus As TMigrationRequestStatus
            Get
                Return __lastMigrationRequestStatus
            End Get
        End Property

#End Region

#Region "Public and Internal Methods"

        ''' <summary>
        ''' Requests the version given to the constructor.
        ''' </summary>
        Public Function requireVersion(bCummulative As Boolean) As TVersionRequestStatus
            Return requireTargetVersion(Me.Version, bCummulative)
        End Function

        ''' <summary>
        ''' Public wrapper that holds the INI lock around the classification. A lock that cannot be
        ''' obtained, or any exception, yields Failed. The Intern call may also write to the INI
        ''' file, for example by raising the target version.
        ''' </summary>
        Public Function requireTargetVersion(iVersionNr As Integer, bCummulative As Boolean) As TVersionRequestStatus
            Dim eRetVal As TVersionRequestStatus = TVersionRequestStatus.Failed
            Dim bIsLocked As Boolean = False

            Try
                If lockINI() Then
                    bIsLocked = True
                    eRetVal = requireTargetVersionIntern(iVersionNr, bCummulative)
                End If
            Catch ex As Exception
                eRetVal = TVersionRequestStatus.Failed
            Finally
                If (bIsLocked) Then
                    unlockINI()
                End If
            End Try

            Return eRetVal
        End Function

        ''' <summary>
        ''' Same cast as LastVersionStatusActionFlags. Examples: NeedToMigrate &amp;H502 gives
        ''' MayMigrateToTargetVersion &amp;H400, MayRunReleaseVersion &amp;H100 and
        ''' FirstTimeTargetVersionRequest &amp;H2. VersionJump &amp;H1004 gives
        ''' ShouldMigrateCummulativeVersion plus WaitForMigrationToComplete. Obsolete &amp;H800
        ''' gives ShouldUpdateToTargetVersion.
        ''' </summary>
        Public Function getSuggestedActionFor(eVersionRequestStatus As TVersionRequestStatus) As TVersionStatusActionFlags
            getSuggestedActionFor = CType(eVersionRequestStatus, TVersionStatusActionFlags)
        End Function

        ''' <summary>
        ''' Returns Nothing if the lock fails or reading throws. Reading the snapshot is not purely
        ''' a read, because it can rewrite the running list when it prunes outdated entries.
        ''' </summary>
        Public Function getVersionStatusSnapshot() As CVersionStatus
            Dim info As CVersionStatus = Nothing
            Dim isLocked As Boolean = False

            Try
                If (lockINI()) Then
                    isLocked = True
                    info = readVersionStatusSnapshot()
                End If
            Catch ex As Exception

            Finally
                If (isLocked) Then
                    unlockINI()
                End If
            End Try

            Return info
        End Function

        Public Function beginRunningVersion(sIdentifier As String) As Boolean
            Return Me.beginRunningVersion(Me.Version, sIdentifier)
        End Function

        ''' <summary>
        ''' Registers this instance as running the given version. At most one registration per
        ''' instance is allowed, so a second call before endRunningVersion returns False.
        ''' </summary>
        Public Function beginRunningVersion(iVersionNr As Integer, sIdentifier As String) As Boolean
            Dim bIsLocked As Boolean = False
            Dim bSuccess As Boolean = False

            Try
                If (Not lockINI()) Then
                    Return False
                Else
                    bIsLocked = True
                End If

                '############################

                If (Not String.IsNullOrEmpty(_sIdentifierRunning)) Then
                    Return False
                End If

                ' Classifies non-cumulatively, so a version above the stored target becomes the
                ' new target as a side effect even when running is then refused.
                Dim eRet As TVersionRequestStatus = requireTargetVersionIntern(iVersionNr, False)
                Dim eFlags As TVersionStatusActionFlags = Me.getSuggestedActionFor(eRet)

                Dim iCurrentVersion As Integer
                Dim iTargetVersionDummy As Integer
                readVersion(iCurrentVersion, iTargetVersionDummy)

                ' Only Released, MigrationPending and NeedToMigrate carry &H100, and the equality
                ' check excludes NeedToMigrate. Example with current 3, target 4, request 3 and
                ' the due date passed: UncriticalMode False yields &H2500, which contains &H100,
                ' so running is allowed. UncriticalMode True yields &H2400, so it is refused.
                If Not eFlags.HasFlag(TVersionStatusActionFlags.MayRunReleaseVersion) OrElse iVersionNr <> iCurrentVersion Then
                    Me.logInfo("Not allowed, Version: {0}, CurrentVersion: {1}, Result: {2}", iVersionNr, iCurrentVersion, eRet)
                    Return False
                End If

                ' Keeps at most 10 characters of the caller's identifier. A Nothing identifier
                ' throws here; the exception is caught and the method returns False.
                If sIdentifier.Length > 10 Then
                    sIdentifier = sIdentifier.Substring(0, 10)
                End If

                Using proccess = System.Diagnostics.Process.GetCurrentProcess
                    ' Builds an identifier such as B7#V3#Main#P1234#T5000#S followed by 12 digits.
                    ' The S part is the formatted creation time of that RABenutzer number's rawm
                    ' file, which checkRunningCurrentVersion compares later to detect
                    ' registrations from an earlier session.
                    _sIdentifierRunning = String.Format("B{0}#V{1}#{2}#P{3}#T{4}#S{5}", RARuntime.Instance.RABenutzer.lNummer,
                                                                                    iVersionNr,
                                                                                    sIdentifier,
                                                                                    proccess.Id,
                                                                                    Environment.TickCount,
                                                                                    getRAMLockTimeStamp(RARuntime.Instance.RABenutzer.lNummer))
                End Using


                ' Read, modify and write all happen under the INI lock. The list is stored as one
                ' '|'-joined value, and a duplicate identifier is not added twice.
                Dim lst As List(Of String) = readStringList(C_INI_KEY_RunningCurrentVersion)

                If Not lst.Contains(_sIdentifierRunning) Then
                    lst.Add(_sIdentifierRunning)
                End If

                writeStringList(C_INI_KEY_RunningCurrentVersion, lst)
                bSuccess = True

            Catch ex As Exception
                bSuccess = False
            Finally
                If (bIsLocked) Then
                    unlockINI()
                End If
            End Try

            Return bSuccess
        End Function

        ''' <summary>
        ''' Always returns True. With no registration it does nothing. Otherwise it removes this
        ''' instance's identifier under the INI lock. The Finally block clears the field even when
        ''' the lock or the write fails, so beginRunningVersion may be called again.
        ''' </summary>
        Public Function endRunningVersion() As Boolean
            Dim bIsLocked As Boolean = False

            Try
                If String.IsNullOrEmpty(_sIdentifierRunning) Then
                    Return True
                End If

                If lockINI() Then
                    bIsLocked = True

                    Dim lst As List(Of String) = readStringList(C_INI_KEY_RunningCurrentVersion)
                    lst.Remove(_sIdentifierRunning)
                    writeStringList(C_INI_KEY_RunningCurrentVersion, lst)
                End If

            Catch ex As Exception

            Finally
                _sIdentifierRunning = Nothing
                If (bIsLocked) Then
                    unlockINI()
                End If
            End Try

            Return True
        End Function

        Public Function beginMigration() As TMigrationRequestStatus
            ' The default waiting span is 365 days.
            Dim ts7Day As TimeSpan = TimeSpan.FromDays(365)
            Return beginMigration(Me.Version, ts7Day)
        End Function

        Public Function beginMigration(dtMaxTimeDue As TimeSpan) As TMigrationRequestStatus
            Return beginMigration(Me.Version, dtMaxTimeDue)
        End Function

        ''' <summary>
        ''' Decides whether this instance may start migrating to iVersionNr. It classifies the
        ''' version, stops early unless the classification allows migrating, records a migration
        ''' request date the first time, then grants the migration when the AP list is large enough
        ''' or the wait has passed, but never while any running registration exists. Results are
        ''' ORed onto the initial NOP bit. For example, a granted migration after the wait has
        ''' passed returns 1 Or 32 Or 16 = 49.
        ''' </summary>
        Public Function beginMigration(iVersionNr As Integer, dtMaxTimeDue As TimeSpan) As TMigrationRequestStatus
            Dim eRetVal As TMigrationRequestStatus = TMigrationRequestStatus.NOP
            Dim bIsLocked As Boolean = False

            Try
                If Not lockINI() Then
                    Return eRetVal
                Else
                    bIsLocked = True
                End If

                '############################

                Dim eRet As TVersionRequestStatus = requireTargetVersionIntern(iVersionNr, bCummulative:=False)
                Dim eFlags As TVersionStatusActionFlags = Me.getSuggestedActionFor(eRet)

                ' MayMigrateToTargetVersion (&H400) is carried only by NeedToMigrate,
                ' MigrationPending and TimeToMigrateIsDue. Released, Obsolete, MigrationOnGoing,
                ' VersionJump and Failed all end here.
                If Not eFlags.HasFlag(TVersionStatusActionFlags.MayMigrateToTargetVersion) Then

                    'return something meaningfull
                    Select Case eRet
                        Case TVersionRequestStatus.MigrationOnGoing
                            eRetVal = TMigrationRequestStatus.MigrationIsOnGoingSomewhere
                        Case TVersionRequestStatus.Released
                            eRetVal = TMigrationRequestStatus.MigrationIsAlreadyComplete
                        Case Else
                            'TVersionRequestStatus.VersionJump, TVersionRequestStatus.Obsolete
                            eRetVal = TMigrationRequestStatus.NOP
                    End Select
                    Return eRetVal
                End If

                '############################

                Dim bMayMigrate As Boolean = False

                ' The snapshot read also drops running registrations whose rawm timestamp no
                ' longer matches, before they are counted below.
                Dim cVers As CVersionStatus = readVersionStatusSnapshot()

                setMigrationRequestDate(cVers, dtMaxTimeDue)

                'MayTimeDueEnforceMigration?
                If cVers.ListOfAPWithTargetVersion.Count >= FileLock2.RALizenz.Anzahl Then
                    ' The count is of distinct RABenutzer numbers recorded in the AP list since
                    ' the target was last set, compared with FileLock2.RALizenz.Anzahl.
                    bMayMigrate = True
                End If

                ' TargetVersionFirstTimeRequestDate is stamped by setTargetVersion. If it is
                ' missing, readDate returns DateTime.MinValue, Now minus that is far longer than
                ' any span, and the migration counts as due.
                If (Now - cVers.TargetVersionFirstTimeRequestDate) >= dtMaxTimeDue Then
                    eRetVal = eRetVal Or TMigrationRequestStatus.MigrationTimeDue
                    bMayMigrate = True

                End If

                ' Any remaining registration vetoes the migration, even when it is due; the
                ' MigrationTimeDue bit stays in the result.
                If cVers.ListOfRunningCurrentVersion.Count > 0 Then
                    bMayMigrate = False
                    eRetVal = eRetVal Or TMigrationRequestStatus.AtLeastOneOlderVersionIsStillRunning
                End If

                If bMayMigrate Then
                    ' When the migration lock is already held, this adds
                    ' MigrationIsOnGoingSomewhere instead of MigrationCouldProceed.
                    eRetVal = eRetVal Or startMigrateIntern()
                End If

                Me.logInfo("Migrating version: from {0} to {1}, UncriticalMode: {2}, Result: {3}", cVers.CurrentVersion, iVersionNr, Me.UncriticalMode, eRetVal)

            Catch ex As Exception
                Me.logInfo("Error: {0}", ex.Message)
            Finally
                If (bIsLocked) Then
                    unlockINI()
                End If

                ' Stored in the Finally block so the property matches the return value on every
                ' path, including early returns and exceptions.
                __lastMigrationRequestStatus = eRetVal
            End Try

            Return eRetVal
        End Function

        ''' <summary>
        ''' Writes only when no request date is stored yet. readDate maps missing, empty or
        ''' unparsable values to MinValue, so &lt;= MinValue means unset. The due time is the
        ''' request time plus the span, for example now plus 365 days for the parameterless
        ''' beginMigration, and later calls keep the first dates.
        ''' </summary>
        Private Sub setMigrationRequestDate(vers As CVersionStatus, tsMaxTimeDue As TimeSpan)

            If vers.TargetVersionMigrationRequestDate <= DateTime.MinValue Then
                vers.TargetVersionMigrationRequestDate = Now
                vers.TargetVersionMigrationTimeDue = vers.TargetVersionMigrationRequestDate + tsMaxTimeDue

                writeDate(C_INI_KEY_TargetVersionMigrationRequestDate, vers.TargetVersionMigrationRequestDate)
                writeDate(C_INI_KEY_TargetVersionMigrationTimeDue, vers.TargetVersionMigrationTimeDue)
            End If
        End Sub

        ''' <summary>
        ''' Caller must hold the INI lock. On success the migration file lock stays in
        ''' _migrationLock until endMigration or Dispose. Other instances then see MigrationOnGoing
        ''' in requireTargetVersionIntern, and so does this one.
        ''' </summary>
        Private Function startMigrateIntern() As TMigrationRequestStatus
            If Not lockMigration() Then
                Return TMigrationRequestStatus.MigrationIsOnGoingSomewhere
            End If

            Debug.Assert(_migrationLock IsNot Nothing)
            Debug.Assert(_migrationLock.LockType = LockType.Self)
            writeDate(C_INI_KEY_TargetVersionMigrationStartDate, Now)
            ' Clearing the release date writes an empty value, because writeDate stores MinValue
            ' as an empty string.
            writeDate(C_INI_KEY_TargetVersionReleaseDate, DateTime.MinValue)

            Return TMigrationRequestStatus.MigrationCouldProceed

        End Function

        ''' <summary>
        ''' Acts only if this instance holds the migration lock; otherwise it just takes and
        ''' releases the INI lock. Always returns True, even when locking or writing fails.
        ''' </summary>
        Public Function endMigration(bCompleted As Boolean) As Boolean
            'bCompleted==false as well to clear Migration Indicators and to unlock Migration token
            Dim bIsLocked As Boolean = False

            Try
                '##################################
                If Not lockINI() Then
                    logInfo("LockINI failed")

                Else
                    bIsLocked = True
                    If _migrationLock IsNot Nothing AndAlso _migrationLock.LockType = LockType.Self Then
                        If bCompleted Then
                            Dim vers As CVersionStatus = readVersionStatusSnapshot()
                            writeDate(C_INI_KEY_TargetVersionReleaseDate, Now)
                            ' Sets current to the old target, so a later request for that version
                            ' hits delta 0 in requireTargetVersionIntern and is classified
                            ' Released.
                            writeVersion(vers.TargetVersion, vers.TargetVersion)
                            logInfo("Version: {0}, Complete: {1}", vers.TargetVersion, bCompleted)
                        Else
                            writeDate(C_INI_KEY_TargetVersionReleaseDate, DateTime.MinValue)
                            writeDate(C_INI_KEY_TargetVersionMigrationStartDate, DateTime.MinValue)
                            logInfo("Complete: {0}", bCompleted)
                        End If

                        ' Releases the migration lock while the INI lock is still held, so no
                        ' other instance can see the lock freed before the version keys are final.
                        unlockMigration()
                    End If
                End If

            Catch ex As Exception
                logInfo("Error: {0}", ex.Message)
            Finally
                If (bIsLocked) Then
                    unlockINI()
                End If
            End Try

            Return True
        End Function

        ''' <summary>
        ''' The ByRef outputs are assigned only when the lock is obtained, and the return value
        ''' reports that.
        ''' </summary>
        Friend Function getVersions(ByRef iCurrentVersion As Integer, ByRef iTargetVersion As Integer) As Boolean
            Dim eRetVal As Boolean = False
            Dim bIsLocked As Boolean = False

            Try
                If lockINI() Then
                    bIsLocked = True
                    readVersion(iCurrentVersion, iTargetVersion)
                    eRetVal = True
                End If

            Catch ex As Exception
                eRetVal = False
            Finally
                If (bIsLocked) Then
                    unlockINI()
                End If
            End Try

            Return eRetVal
        End Function

        ''' <summary>
        ''' Probes by trying to take the migration lock and, if that succeeds, releasing it at once.
        ''' Because lockMigration refuses while this instance already holds a lock, an instance that
        ''' is itself migrating also gets True and keeps its lock, since the Finally skips
        ''' unlockMigration in that case.
        ''' </summary>
        Friend Function isMigrationOnGoing() As Boolean

            Dim eRetVal As Boolean = False
            Try
                eRetVal = Not lockMigration()
            Catch ex As Exception

            Finally
                If Not eRetVal Then
                    unlockMigration()
                End If
            End Try

            Return eRetVal
        End Function

#End Region

#Region "Protected Methods"
        ''' <summary>
        ''' Formats the rawm creation time as day, month, two-digit year, hour, minute and second,
        ''' two digits each. With no rawm file the time is DateTime.MinValue and the result is
        ''' "010101000000".
        ''' </summary>
        Protected Function getRAMLockTimeStamp(iBenNr As Integer) As String
            Dim dt As DateTime = getRAMLockTimeStamp2(iBenNr)
            Return String.Format("{0:00}{1:00}{2:00}{3:00}{4:00}{5:00}", dt.Day, dt.Month, dt.Year Mod 100, dt.Hour, dt.Minute, dt.Second)
        End Function


        ''' <summary>
        ''' Looks in sDatPath only, without subfolders, for "rawm" plus the number padded to three
        ''' digits, with any extension: 7 gives "rawm007.*", while 1234 gives "rawm1234.*". If
        ''' several files match, the one used depends on the order GetFiles returns.
        ''' </summary>
        Protected Function getRAMLockTimeStamp2(iBenNr As Integer) As DateTime
            Dim retval As DateTime = DateTime.MinValue
            Dim sSearch As String = CombinePath(RARuntime.Instance.RAPlatz.sDatPath, String.Format("rawm{0:000}.*", iBenNr))
            Dim files As String() = Directory.GetFiles(RARuntime.Instance.RAPlatz.sDatPath, String.Format("rawm{0:000}.*", iBenNr), SearchOption.TopDirectoryOnly)
            Dim fi As FileInfo
            If (files.Length > 0) Then
                fi = New IO.FileInfo(files(0))
                retval = fi.CreationTimeUtc
            End If
            Return retval
        End Function


#Region "Reading/Writing INI File"

        ''' <summary>
        ''' Missing or non-numeric keys read as 0, so a section that was never written has current 0
        ''' and target 0.
        ''' </summary>
        Protected Sub readVersion(ByRef iCurrentVersion As Integer, ByRef iTargetVersion As Integer)
            'Need to lock the INI file
            'Just in case the release path would want to modify the var

            iCurrentVersion = GetPrivateProfileInt(_sINISection, C_INI_KEY_CurrentVersion, 0, _sINIFile)
            iTargetVersion = GetPrivateProfileInt(_sINISection, C_INI_KEY_TargetVersion, 0, _sINIFile)

        End Sub

        ''' <summary>
        ''' Writes both keys separately, so the caller should hold the INI lock to keep readers from
        ''' seeing one key updated without the other.
        ''' </summary>
        Protected Sub writeVersion(iCurrentVersion As Integer, iTargetVersion As Integer)

            WritePrivateProfileString(_sINISection, C_INI_KEY_CurrentVersion, iCurrentVersion.ToString, _sINIFile)
            WritePrivateProfileString(_sINISection, C_INI_KEY_TargetVersion, iTargetVersion.ToString, _sINIFile)
        End Sub


        ''' <summary>
        ''' Core classification. The caller must hold the INI lock. It can write to the file: it
        ''' records this RABenutzer number in the AP list for pending states, and for NeedToMigrate
        ''' it sets a new target. A running migration short-circuits to MigrationOnGoing before any
        ''' version is read.
        ''' </summary>
        Protected Function requireTargetVersionIntern(iVersionNr As Integer, bCummulative As Boolean) As TVersionRequestStatus
            Dim eRetVal As TVersionRequestStatus = TVersionRequestStatus.Failed
            Dim iCurrentVersionNumber As Integer
            Dim iTargetVersionNumber As Integer

            Try
                If isMigrationOnGoing() Then
                    eRetVal = TVersionRequestStatus.MigrationOnGoing
                    Return eRetVal
                End If

                Dim vers As CVersionStatus = readVersionStatusSnapshot()
                iCurrentVersionNumber = vers.CurrentVersion
                iTargetVersionNumber = vers.TargetVersion

                ' Below current: for example current 3 and request 2 gives Obsolete.
                If iVersionNr < iCurrentVersionNumber Then
                    eRetVal = TVersionRequestStatus.Obsolete

                ElseIf iVersionNr = iCurrentVersionNumber Then
                    '######################################################
                    Dim iDelta As Integer = iVersionNr - iTargetVersionNumber

                    ' Current equals target and the request equals both, so the version is fully
                    ' released.
                    If iDelta = 0 Then
                        eRetVal = TVersionRequestStatus.Released

                    Else
                        ' The request equals current while a higher target exists. Recording this
                        ' RABenutzer number is what beginMigration later counts against the
                        ' licence figure.
                        addAPUsingTargetVersion()
                        eRetVal = TVersionRequestStatus.MigrationPending
                        ' Nothing for DateTime is MinValue, so the first test means a migration
                        ' request date has been stored. The second test means its due time has
                        ' passed.
                        If vers.TargetVersionMigrationRequestDate > Nothing AndAlso
                           vers.TargetVersionMigrationTimeDue < Now Then

                            If Not UncriticalMode Then
                                eRetVal = eRetVal Or TVersionRequestStatus.TimeToMigrateIsDue
                            Else
                                eRetVal = TVersionRequestStatus.TimeToMigrateIsDue
                            End If
                        End If
                    End If
                    '######################################################

                ElseIf iVersionNr > iCurrentVersionNumber Then
                    '######################################################
                    Dim iDelta As Integer = iVersionNr - iTargetVersionNumber


                    ' Above current but below the target: with current 3 and target 5, a request
                    ' for 4 gives delta -1 and Obsolete.
                    If iDelta < 0 Then
                        'annoying, but is needed
                        eRetVal = TVersionRequestStatus.Obsolete

                    ElseIf iDelta = 0 Then
                        'Immer antworten, dass Migrationszeit ist
                        addAPUsingTargetVersion()
                        ' The request is the pending target itself, with current 3, target 4 and
                        ' request 4.
                        eRetVal = TVersionRequestStatus.MigrationPending
                        If (vers.TargetVersionMigrationRequestDate > Nothing AndAlso
                            vers.TargetVersionMigrationTimeDue < Now) Then

                            If UncriticalMode Then
                                eRetVal = eRetVal Or TVersionRequestStatus.TimeToMigrateIsDue
                            Else
                                eRetVal = TVersionRequestStatus.TimeToMigrateIsDue
                            End If
                        End If

                    ElseIf (iDelta = 1) OrElse (Not bCummulative) Then
                        ' With current 3 and target 3, a request for 4 gives delta 1,
                        ' NeedToMigrate and target 4. A request for 6 gives delta 3: cumulative
                        ' gives VersionJump and leaves the target alone, while non-cumulative
                        ' gives NeedToMigrate and moves the target straight to 6.
                        eRetVal = TVersionRequestStatus.NeedToMigrate
                        setTargetVersion(iVersionNr)

                    ElseIf bCummulative Then
                        eRetVal = TVersionRequestStatus.VersionJump

                    End If

                    '######################################################
                End If

            Catch ex As Exception
                eRetVal = TVersionRequestStatus.Failed
            Finally
                ' The Finally also runs on the early Return, so every outcome is recorded.
                __lastVersionRequestStatus = eRetVal
            End Try

            Return eRetVal
        End Function


        ''' <summary>
        ''' Starts a fresh cycle for a new target. The AP list is reset to only this RABenutzer
        ''' number, the request date is stamped, and the migration request, start and release dates
        ''' are cleared. The due time is left stored but is ignored, because every check first tests
        ''' the now-empty request date, and setMigrationRequestDate rewrites it.
        ''' </summary>
        Protected Sub setTargetVersion(iTargetVersion As Integer)

            Dim sTargetvers As String = iTargetVersion.ToString

            WritePrivateProfileString(_sINISection, C_INI_KEY_TargetVersion, sTargetvers, _sINIFile)
            addAPUsingTargetVersion(True)

            Dim dt As DateTime = Now
            writeDate(C_INI_KEY_TargetVersionRequestDate, dt)
            writeDate(C_INI_KEY_TargetVersionMigrationRequestDate, DateTime.MinValue)
            writeDate(C_INI_KEY_TargetVersionMigrationStartDate, DateTime.MinValue)
            writeDate(C_INI_KEY_TargetVersionReleaseDate, DateTime.MinValue)

        End Sub


        ''' <summary>
        ''' Reads up to 255 characters. Missing, empty or unparsable values give DateTime.MinValue,
        ''' since TryParse leaves MinValue on failure. Parsing uses the current culture, the same
        ''' culture writeDate formats with.
        ''' </summary>
        Protected Function readDate(sEntry As String) As DateTime
            Dim sData As New StringBuilder(256)
            Dim dt As DateTime = DateTime.MinValue
            GetPrivateProfileString(_sINISection, sEntry, String.Empty, sData, sData.Capacity, _sINIFile)
            Dim sDate As String = sData.ToString.RANoNothing
            If (Not String.IsNullOrEmpty(sDate)) Then
                DateTime.TryParse(sDate, dt)
            End If

            Return dt
        End Function
        ''' <summary>
        ''' MinValue is written as an empty value so readDate maps it back to MinValue. Other dates
        ''' use the culture's short date and short time formats, which typically drop the seconds.
        ''' </summary>
        Protected Sub writeDate(sEntry As String, dt As DateTime)

            Dim sDate As String = String.Empty
            If (Not dt.Equals(DateTime.MinValue)) Then
                sDate = String.Format("{0} {1}", dt.ToShortDateString, dt.ToShortTimeString)
            End If
            WritePrivateProfileString(_sINISection, sEntry, sDate, _sINIFile)
        End Sub

        ''' <summary>
        ''' The default buffer is 1,048,576 characters. Passing Capacity - 1 as the size, together
        ''' with the helper's truncation to size - 1, caps the value at 1,048,574 characters. Empty
        ''' pieces are dropped, so a missing key gives an empty list.
        ''' </summary>
        Protected Function readStringList(sEntry As String, Optional iMinCapacity As Integer = 1048576) As List(Of String)
            Dim sData As New StringBuilder(iMinCapacity)
            GetPrivateProfileString(_sINISection, sEntry, String.Empty, sData, sData.Capacity - 1, _sINIFile)

            Dim sDataRed As String = sData.ToString.RANoNothing

            Dim records() As String = sDataRed.Split({"|"c}, StringSplitOptions.RemoveEmptyEntries)

            Return records.ToList
        End Function

        ''' <summary>
        ''' Each item is "key^value", so "A^3" gives A=3 and "B" gives B=0. The first occurrence of
        ''' a key wins, and Val turns non-numeric values into 0.
        ''' </summary>
        Protected Function readStringDictionary(sEntry As String, Optional iMinCapacity As Integer = 191280) As Dictionary(Of String, Integer)
            Dim lst As List(Of String) = readStringList(sEntry, iMinCapacity)
            Dim dic As New Dictionary(Of String, Integer)

            For Each item As String In lst
                Dim vals() As String = item.Split({"^"c}, StringSplitOptions.RemoveEmptyEntries)
                If (vals.Length > 0) AndAlso (Not dic.ContainsKey(vals(0))) Then
                    dic.Add(vals(0), 0)
                    If (vals.Length > 1) Then
                        dic(vals(0)) = CInt(Val(vals(1)))
                    End If
                End If
            Next

            Return dic
        End Function

        Protected Sub writeStringList(sEntry As String, lst As IEnumerable(Of String))
            Dim sData As String = String.Join("|", lst)
            WritePrivateProfileString(_sINISection, sEntry, sData, _sINIFile)
        End Sub

        ''' <summary>
        ''' Entries with a value of 0 or less are not written, so writing and then reading back
        ''' removes them.
        ''' </summary>
        Protected Sub writeStringDictionary(sEntry As String, dic As Dictionary(Of String, Integer))
            Dim lst As New List(Of String)
            For Each item As KeyValuePair(Of String, Integer) In dic
                If item.Value > 0 Then
                    Dim sData As String = String.Format("{0}^{1}", item.Key, item.Value)
                    lst.Add(sData)
                End If

            Next
            writeStringList(sEntry, lst)
        End Sub

        ''' <summary>
        ''' The value is rewritten only when the RABenutzer number is new. With bReset the list is
        ''' emptied first, so the number is always added and written.
        ''' </summary>
        Protected Sub addAPUsingTargetVersion(Optional bReset As Boolean = False)
            Dim lst As List(Of String) = readStringList(C_INI_KEY_APWithTargetVersion, 1048576)
            If bReset Then
                lst.Clear()
            End If
            Dim sBenNr As String = RARuntime.Instance.RABenutzer.lNummer.ToString
            If Not lst.Contains(sBenNr) Then
                lst.Add(sBenNr)
                writeStringList(C_INI_KEY_APWithTargetVersion, lst)
            End If

        End Sub

#End Region


        ''' <summary>
        ''' Assembles every stored key into one object. VB passes the properties ByRef by
        ''' copy-in/copy-out, which is how readVersion fills CurrentVersion and TargetVersion. The
        ''' caller must hold the INI lock because the running list may be rewritten.
        ''' </summary>
        Private Function readVersionStatusSnapshot() As CVersionStatus

            Dim info As New CVersionStatus
            With info
                .ModuleName = _sModuleName
                .FeatureName = _sFeatureName

                readVersion(.CurrentVersion, .TargetVersion)

                .TargetVersionFirstTimeRequestDate = readDate(C_INI_KEY_TargetVersionRequestDate)

                .TargetVersionMigrationStartDate = readDate(C_INI_KEY_TargetVersionMigrationStartDate)
                .TargetVersionMigrationRequestDate = readDate(C_INI_KEY_TargetVersionMigrationRequestDate)
                .TargetVersionMigrationTimeDue = readDate(C_INI_KEY_TargetVersionMigrationTimeDue)
                .TargetVersionReleaseDate = readDate(C_INI_KEY_TargetVersionReleaseDate)

                .ListOfAPWithTargetVersion = readStringList(C_INI_KEY_APWithTargetVersion, 1048576)

                .ListOfRunningCurrentVersion = readStringList(C_INI_KEY_RunningCurrentVersion, 1048576)

                ' The getter returns the object's own list, so the in-place pruning below updates
                ' the snapshot directly.
                checkRunningCurrentVersion(.ListOfRunningCurrentVersion)

            End With
            Return info

        End Function

        ''' <summary>
        ''' Keeps only running registrations whose S timestamp still equals the current rawm
        ''' timestamp for their B number. If the rawm file has been recreated since registration,
        ''' the timestamp differs and the entry is dropped. Entries the pattern does not match are
        ''' kept unchanged. The list is written back only when something was dropped.
        ''' </summary>
        Private Sub checkRunningCurrentVersion(lst As List(Of String))
            Dim downtime As TimeSpan = TimeSpan.FromSeconds(5)

            Dim bOutDated As Boolean = False
            Dim lstNew As New List(Of String)
            Dim rgx As New Regex("B(?'BenNr'[0-9]{1,3})#V(?'Ver'[0-9]{1,10})#(?'Ident'.{1,})#P(?'ProcID'[0-9]{1,})#T(?'TickCount'[0-9]{1,})#S(?'TimeStamp'[0-9]{1,})")

            For Each sEntry As String In lst
                Dim match = rgx.Match(sEntry)
                If match.Success Then
                    Dim iBenNr As Integer = CInt(Val(match.Result("${BenNr}")))
                    Dim stimeStampCheck As String = match.Result("${TimeStamp}")
                    Dim stimeStampAct As String = getRAMLockTimeStamp(iBenNr)

                    If stimeStampCheck.Equals(stimeStampAct) Then
                        lstNew.Add(sEntry)
                    Else
                        bOutDated = True
                    End If
                Else
                    lstNew.Add(sEntry)
                End If
            Next

            If bOutDated Then
                lst.Clear()
                lst.AddRange(lstNew)
                writeStringList(C_INI_KEY_RunningCurrentVersion, lst)
            End If

        End Sub


        ''' <summary>
        ''' Snapshot of one section's stored state. Setters are Friend, so outside the assembly it
        ''' is read-only apart from the lists returned by reference.
        ''' </summary>
        Public Class CVersionStatus
            Protected _sModuleName As String
            Protected _sFeatureName As String
            Protected _iCurrentVersion As Integer
            Protected _iTargetVersion As Integer
            Protected _dtTargetVersionRequestDate As DateTime
            Protected _dtTargetVersionMigrationRequestDate As DateTime
            Protected _dtTargetVersionMigrationTimeDue As DateTime
            Protected _dtTargetVersionMigrationStartDate As DateTime
            Protected _dtTargetVersionReleaseDate As DateTime
            Protected _lstOfAPWithTargetVersion As New List(Of String)
            Protected _lstOfRunningCurrentVersion As New List(Of String)

            Public Property ModuleName As String
                Get
                    Return _sModuleName
                End Get
                Friend Set(value As String)
                    _sModuleName = value
                End Set
            End Property
            Public Property FeatureName As String
                Get
                    Return _sFeatureName
                End Get
                Friend Set(value As String)
                    _sFeatureName = value
                End Set
            End Property
            Public Property CurrentVersion As Integer
                Get
                    Return _iCurrentVersion
                End Get
                Friend Set(value As Integer)
                    _iCurrentVersion = value
                End Set
            End Property
            Public Property TargetVersion As Integer
                Get
                    Return _iTargetVersion
                End Get
                Friend Set(value As Integer)
                    _iTargetVersion = value
                End Set
            End Property
            Public Property TargetVersionFirstTimeRequestDate As DateTime
                Get
                    Return _dtTargetVersionRequestDate
                End Get
                Friend Set(value As DateTime)
                    _dtTargetVersionRequestDate = value
                End Set
            End Property

            Public Property TargetVersionMigrationRequestDate As DateTime
                Get
                    Return _dtTargetVersionMigrationRequestDate
                End Get
                Friend Set(value As DateTime)
                    _dtTargetVersionMigrationRequestDate = value
                End Set
            End Property
            Public Property TargetVersionMigrationTimeDue As DateTime
                Get
                    Return _dtTargetVersionMigrationTimeDue
                End Get
                Friend Set(value As DateTime)
                    _dtTargetVersionMigrationTimeDue = value
                End Set
            End Property
            Public Property TargetVersionMigrationStartDate As DateTime
                Get
                    Return _dtTargetVersionMigrationStartDate
                End Get
                Friend Set(value As DateTime)
                    _dtTargetVersionMigrationStartDate = value
                End Set
            End Property
            Public Property TargetVersionReleaseDate As DateTime
                Get
                    Return _dtTargetVersionReleaseDate
                End Get
                Friend Set(value As DateTime)
                    _dtTargetVersionReleaseDate = value
                End Set
            End Property
            Public Property ListOfAPWithTargetVersion As List(Of String)
                Get
                    Return _lstOfAPWithTargetVersion
                End Get
                Friend Set(value As List(Of String))
                    ' Copies into the existing list, so the object never shares the caller's list
                    ' instance.
                    _lstOfAPWithTargetVersion.Clear()
                    _lstOfAPWithTargetVersion.AddRange(value)
                End Set
            End Property
            Public Property ListOfRunningCurrentVersion As List(Of String)
                Get
                    Return _lstOfRunningCurrentVersion
                End Get
                Friend Set(value As List(Of String))
                    ' Skips self-assignment, because Clear would otherwise empty the source before
                    ' AddRange reads it.
                    If Not value Is _lstOfRunningCurrentVersion Then
                        _lstOfRunningCurrentVersion.Clear()
                        _lstOfRunningCurrentVersion.AddRange(value)
                    End If
                End Set
            End Property
        End Class
#End Region

#Region "Nested Types"
        ''' <summary>
        ''' Bits that tell a caller what it may or should do. TVersionRequestStatus values are built
        ''' from these bits, so a status can be cast directly.
        ''' </summary>
        <Flags()>
        Enum TVersionStatusActionFlags
            NOP = 0
            Failed = 1
            FirstTimeTargetVersionRequest = 2
            WaitForMigrationToComplete = 4
            MayRunReleaseVersion = &H100
            MayRunRequestedVersion = &H200
            MayMigrateToTargetVersion = &H400
            ShouldUpdateToTargetVersion = &H800
            ShouldMigrateCummulativeVersion = &H1000
            MustMigrateToTargetVersion = &H2000
            None = NOP
        End Enum

        ''' <summary>
        ''' Each status is a combination of action-flag bits: MigrationPending &amp;H500 is
        ''' MayMigrate plus MayRunRelease, and NeedToMigrate &amp;H502 adds
        ''' FirstTimeTargetVersionRequest.
        ''' </summary>
        <Flags()>
        Enum TVersionRequestStatus
            Failed = 1
            Unknown = 0
            Obsolete = &H800
            Released = &H300
            NeedToMigrate = &H502
            MigrationPending = &H500
            TimeToMigrateIsDue = &H2400
            MigrationOnGoing = 4
            VersionJump = &H1004
            ''' <summary>
            ''' The alias names below reuse the primary values, so they compare equal to those
            ''' statuses and carry the same action flags.
            ''' </summary>
            VersionPrecedes = MigrationPending
            VersionSucceeds = NeedToMigrate
            VersionIgnored = TimeToMigrateIsDue
            TargetVersionIgnored = Obsolete
            NewVersionAvailable = NeedToMigrate
            NewVersionAvailableWithFallback = MigrationPending
            MigrationOverdue = TimeToMigrateIsDue
            Ongoing = MigrationOnGoing
            ObsoleteButNotUpdated = Obsolete

        End Enum

        ''' <summary>
        ''' Single bits combined with Or in beginMigration. NOP is the starting value there, so
        ''' results other than early returns still contain bit 1.
        ''' </summary>
        <Flags()>
        Enum TMigrationRequestStatus
            NOP = 1
            MigrationIsOnGoingSomewhere = 2
            MigrationIsAlreadyComplete = 4
            AtLeastOneOlderVersionIsStillRunning = 8
            MigrationCouldProceed = 16
            MigrationTimeDue = 32

            ''' <summary>
            ''' Aliases compare equal to their primary values, and TimeDueMigrationCouldProceed is
            ''' 48.
            ''' </summary>
            TimeDueMigrationCouldProceed = MigrationTimeDue Or MigrationCouldProceed
            RequestGranted = MigrationCouldProceed
            CanStartMigration = MigrationCouldProceed
            WaitingForOtherVersions = AtLeastOneOlderVersionIsStillRunning

        End Enum
#End Region

#Region "Attributes"

        Private _sModuleName As String
        Private _sFeatureName As String
        Private _iVersion As Integer

        ''' <summary>
        ''' Both patterns are formatted with module and feature, giving one INI lock and one
        ''' migration lock per section.
        ''' </summary>
        Private Const C_LOCK_MigrationFile_Pattern As String = "{0}-{1}.MIG.lck"
        Private Const C_LOCK_INIFile_Pattern As String = "{0}-{1}.INI.lck"
        ''' <summary>
        ''' One file shared by all modules; each module/feature pair keeps its state in its own
        ''' section.
        ''' </summary>
        Private Const C_INI_Filename As String = "RAModuleVersionControl.ini" 'cross module INI file
        Private Const C_INI_Section_Pattern As String = "{0}-{1}" 'Feel module/Feature name
        Private Const C_INI_KEY_CurrentVersion As String = "CurrentVersion"
        Private Const C_INI_KEY_TargetVersion As String = "TargetVersion"
        Private Const C_INI_KEY_APWithTargetVersion As String = "APWithTargetVersion"
        Private Const C_INI_KEY_RunningCurrentVersion As String = "RunningCurrentVersion"
        Private Const C_INI_KEY_TargetVersionRequestDate As String = "TargetVersionRequestDate"
        Private Const C_INI_KEY_TargetVersionMigrationRequestDate As String = "TargetVersionMigrationRequestDate"
        Private Const C_INI_KEY_TargetVersionMigrationTimeDue As String = "TargetVersionMigrationTimeDue"
        Private Const C_INI_KEY_TargetVersionMigrationStartDate As String = "TargetVersionMigrationStartDate"
        Private Const C_INI_KEY_TargetVersionReleaseDate As String = "TargetVersionReleaseDate"


        Private _sLockINIFile As String
        Dim _sINIFile As String
        Dim _sINISection As String
        Private _sLockMigrationFile As String
        ''' <summary>
        ''' Nothing whenever this instance has no running registration; beginRunningVersion and
        ''' endRunningVersion rely on that.
        ''' </summary>
        Private _sIdentifierRunning As String = Nothing

#End Region

#Region "INI File"

        ''' <summary>
        ''' A missing key or file gives nDefault. (kernel32's profile functions, which Mono lacks, through the runtime's IniReader.)
        ''' </summary>
        Public Shared Function GetPrivateProfileInt(lpApplicationName As String, lpKeyName As String, nDefault As Integer, lpFileName As String) As Integer
            ' Empty or non-integer text gives nDefault, so "abc" and a missing key both return the
            ' default.
            Dim value As Integer
            Return If(Integer.TryParse(GetPrivateProfileStringEx(lpApplicationName, lpKeyName, String.Empty, lpFileName), value), value, nDefault)
        End Function

        ''' <summary>
        ''' Truncates like the Win32 call, with nSize counting the terminator: a 10-character value
        ''' with nSize 5 returns its first 4 characters. Nothing from the reader becomes an empty
        ''' string.
        ''' </summary>
        Private Shared Function GetPrivateProfileString(lpAppName As String, lpKeyName As String, lpDefault As String, lpReturnedString As StringBuilder, nSize As Integer, lpFileName As String) As Integer
            Dim value As String = If(GetPrivateProfileStringEx(lpAppName, lpKeyName, lpDefault, lpFileName), String.Empty)
            lpReturnedString.Clear().Append(If(value.Length < nSize, value, value.Substring(0, nSize - 1)))
            Return lpReturnedString.Length
        End Function

        ''' <summary>
        ''' Maps the integer result to a Boolean, where nonzero means success.
        ''' </summary>
        Private Shared Function WritePrivateProfileString(lpAppName As String, lpKeyName As String, lpString As String, lpFileName As String) As Boolean
            Return modVariablen.WritePrivateProfileString(lpAppName, lpKeyName, lpString, lpFileName) <> 0
        End Function

#End Region

#Region "self locking mechanim"

        ''' <summary>
        ''' Holds the INI file lock only between the outermost lockINI and its matching unlockINI.
        ''' </summary>
        Private _iniLock As FileLock2 = Nothing
        Private _iSelfLockCounter As Integer = 0
        Private _iSelfLockCounterLock As New Object



        ''' <summary>
        ''' The setter adds rather than assigns: 1 increments, -1 decrements and clamps at 0, and 0
        ''' resets. With the counter at 1, setting 1 makes it 2 and setting -1 then makes it 1
        ''' again.
        ''' </summary>
        Private Property SelfLockCounter As Integer
            Get
                SyncLock _iSelfLockCounterLock
                    Return _iSelfLockCounter
                End SyncLock
            End Get

            Set(value As Integer)
                SyncLock _iSelfLockCounterLock
                    If value <> 0 Then
                        _iSelfLockCounter += value
                        If (_iSelfLockCounter < 0) Then
                            _iSelfLockCounter = 0
                        End If
                    Else
                        _iSelfLockCounter = 0
                    End If
                End SyncLock
            End Set
        End Property


        ''' <summary>
        ''' Reentrant: while this instance holds the file lock, nested calls only bump the counter,
        ''' so code that already holds the lock can call lockINI again without blocking on its own
        ''' file. Each True return must be matched by one unlockINI.
        ''' </summary>
        Private Function lockINI() As Boolean
            Dim eRetVal As Boolean = False

            If _iniLock IsNot Nothing Then
                Debug.Assert(_iniLock.LockType = LockType.Self)
                If _iniLock.LockType = LockType.Self Then
                    Me.SelfLockCounter = 1
                    Return True
                Else
                    unlockINI()
                End If
            End If

            Try
                _iniLock = New FileLock2(_sLockINIFile)
                ' The argument 30 is passed to FileLock2.Lock as is. If Lock fails, _iniLock
                ' remains set, and the next lockINI sees a lock that is not Self and releases it
                ' through unlockINI before retrying.
                eRetVal = _iniLock.Lock(30)
                ' Assigned directly rather than through the additive setter, so a fresh lock
                ' always starts at exactly 1.
                _iSelfLockCounter = 1

            Catch ex As Exception

            End Try

            Return eRetVal
        End Function

        ''' <summary>
        ''' The file lock is disposed only when the outermost holder releases, that is, when the
        ''' counter reaches 0. With no lock object the counter is simply reset.
        ''' </summary>
        Private Sub unlockINI()
            If _iniLock Is Nothing Then
                Me.SelfLockCounter = 0
                Return
            End If

            Me.SelfLockCounter = -1
            If Me.SelfLockCounter = 0 Then
                _iniLock.Dispose()
                _iniLock = Nothing
            End If
        End Sub


        Private _migrationLock As FileLock2 = Nothing

        ''' <summary>
        ''' Not reentrant: any existing lock with a non-zero LockType makes this return False, which
        ''' isMigrationOnGoing and startMigrateIntern read as a migration already running.
        ''' </summary>
        Private Function lockMigration() As Boolean
            Dim eRetVal As Boolean = False

            If _migrationLock IsNot Nothing Then
                If _migrationLock.LockType <> 0 Then
                    Return False
                Else
                    unlockMigration()
                End If
            End If

            Try
                _migrationLock = New FileLock2(_sLockMigrationFile)
                ' Called without the argument that lockINI passes.
                eRetVal = _migrationLock.Lock()

            Catch ex As Exception

            End Try

            Return eRetVal
        End Function

        ''' <summary>
        ''' Safe to call repeatedly; it does nothing once the field is Nothing.
        ''' </summary>
        Private Sub unlockMigration()
            If _migrationLock Is Nothing Then
                Return
            End If

            _migrationLock.Dispose()
            _migrationLock = Nothing
        End Sub

#End Region

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable

        Protected Overridable Sub Dispose(disposing As Boolean)
            ' endRunningVersion and endMigration take the INI lock themselves, so the lock is
            ' released first. Calling endMigration with False clears this instance's migration
            ' markers only if it holds the migration lock.
            If Not Me.disposedValue Then
                If disposing Then
                    Me.unlockINI()
                    Me.endRunningVersion()
                    Me.endMigration(False)
                    'do not dispose the class shared __logger instance
                End If

            End If
            ' Set outside the check, so later calls do nothing.
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
        End Sub

#End Region

    End Class

End Namespace

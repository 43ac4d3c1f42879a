' Hands out task files from a directory to workers, one at a time, using the file system as the
' lock. The usual order is beginTaskDispatch to take a snapshot of matching files,
' nextTaskToDispatch repeatedly to claim the next one, completeTaskToDispatch for each claimed
' file, and endTaskDispatch to release whatever is still held. A task is claimed by renaming it to
' its on-dispatch name and keeping an exclusive FileStream open on it. Completing either deletes
' it or renames it back to the request name. Files left in the on-dispatch state are renamed back
' when an instance is constructed.
Imports System.IO
Imports galvolin.common.out
Imports selvolio.talrevik.trace

Namespace Data
    ''' <summary>
    ''' Basisklasse zum Verteilen von Aufträgen über ein lokales Filesystem
    ''' Pattern: txt.01., xml.01. etc.
    ''' </summary>
    Public MustInherit Class clsTaskDispatcherBase
        ''' <summary>
        ''' Trace name for this dispatcher; "clsTaskDispatchBase" when the constructor gets null or
        ''' an empty string.
        ''' </summary>
        Private _sDerivedName As String
        Private _tracer As clsTraceNet
        ''' <summary>
        ''' Guards the snapshot list and _iCurrDispatchedIdx.
        ''' </summary>
        Private _theObjectDispatchLock As New Object()
        Private _lstFileToDispatch As List(Of String)
        ''' <summary>
        ''' Index of the next snapshot entry to try; -1 means no task has been handed out since the
        ''' last begin or end.
        ''' </summary>
        Private _iCurrDispatchedIdx As Integer

        Private _dicLockedFilesLock As New Object()
        ''' <summary>
        ''' Maps each claimed on-dispatch file name to the exclusive stream that keeps it locked;
        ''' guarded by _dicLockedFilesLock.
        ''' </summary>
        Private _dicLockedFiles As Dictionary(Of String, FileStream)


#Region "CTOR's"
        Public Sub New(ByVal sDerivedName As String)
            If String.IsNullOrEmpty(sDerivedName) Then
                _sDerivedName = "clsTaskDispatchBase"
            Else
                _sDerivedName = sDerivedName
            End If
            _tracer = New clsTraceNet(_sDerivedName)
            _dicLockedFiles = New Dictionary(Of String, FileStream)
            _lstFileToDispatch = New List(Of String)
            _iCurrDispatchedIdx = -1
            ' init and reactivateTaskOnDispatch call the MustOverride directory and pattern
            ' properties while this base constructor runs, before the derived constructor body, so
            ' those overrides must not depend on state the derived constructor sets.
            init()
            '' wieder aktiv machen
            reactivateTaskOnDispatch()
        End Sub
#End Region

#Region "Properties"
        Public ReadOnly Property TheTrace() As clsTraceNet
            Get
                Return _tracer
            End Get
        End Property

        Public ReadOnly Property TheDerivedName() As String
            Get
                Return _sDerivedName
            End Get
        End Property

        Public MustOverride ReadOnly Property TheRootDir() As String
        Public MustOverride ReadOnly Property TheTaskDir() As String

        Public MustOverride ReadOnly Property TheTaskFileOnDispatchSuffix() As String
        Public MustOverride ReadOnly Property TheTaskFilePattern() As String
        Public MustOverride ReadOnly Property TheTaskFileOnDispatchPattern() As String

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Holt die Liste der zu bearbeiteden Aufträge
        ''' </summary>
        Public Overridable Function beginTaskDispatch() As Boolean
            ' Replaces the snapshot with the files in TheTaskDir that match TheTaskFilePattern and
            ' restarts at the first entry. Returns True only if at least one file was found;
            ' errors are logged and give False.
            Dim bRes As Boolean = False
            TheTrace.funcIn()
            Try
                SyncLock _theObjectDispatchLock
                    Dim sRootDir As String = TheTaskDir
                    Dim sTaskPattern As String = TheTaskFilePattern
                    TheTrace.logInfo(sRootDir & " " & sTaskPattern)
                    Dim sFiles As String() = Directory.GetFiles(sRootDir, sTaskPattern)
                    TheTrace.logInfo(sFiles.Length.ToString() & " Files found.")
                    _lstFileToDispatch = sFiles.ToList()
                    _iCurrDispatchedIdx = -1
                    bRes = (_lstFileToDispatch IsNot Nothing AndAlso _lstFileToDispatch.Count > 0)
                End SyncLock
            Catch ex As Exception
                TheTrace.logErr(ex)
            End Try
            TheTrace.funcOut(bRes.ToString())
            Return bRes
        End Function

        ''' <summary>
        ''' Holt die nächste Task zum bearbeiten
        ''' </summary>
        Public Overridable Function nextTaskToDispatch() As String
            Dim sRes As String = String.Empty
            Dim iBegin As Integer

            TheTrace.funcIn("Current: " & _iCurrDispatchedIdx.ToString())
            Try
                SyncLock _theObjectDispatchLock
                    ' Nothing is handed out before beginTaskDispatch, or once the index has passed
                    ' the last entry; an empty string is returned then.
                    If (_lstFileToDispatch.Count > 0 AndAlso _iCurrDispatchedIdx < _lstFileToDispatch.Count) Then
                        If (_iCurrDispatchedIdx < 0) Then
                            iBegin = 0
                        Else
                            iBegin = _iCurrDispatchedIdx
                        End If

                        For iAufnr As Integer = iBegin To _lstFileToDispatch.Count - 1
                            '' inkrementier den Index
                            Dim sTaskFile As String = _lstFileToDispatch(iAufnr)
                            ' The index moves past every entry tried, claimed or not. With 3 files
                            ' where file 0 cannot be claimed and file 1 can, file 1 is returned,
                            ' the index becomes 2, and the next call starts at file 2.
                            _iCurrDispatchedIdx = iAufnr + 1

                            ' An empty result means the claim failed, for example because the file
                            ' was already renamed elsewhere, and the loop moves on to the next
                            ' entry.
                            sRes = lockFileToDispatch(sTaskFile)
                            If (Not String.IsNullOrEmpty(sRes)) Then
                                '' gefunden und gelockt
                                Exit For
                            End If
                        Next
                    End If
                End SyncLock
            Catch ex As Exception
                TheTrace.logErr(ex)
            End Try
            TheTrace.funcOut("Next: " & sRes)
            Return sRes
        End Function

        ''' <summary>
        ''' Releases one claimed task under the dispatch lock; bComplete True deletes it, False puts
        ''' it back as a request.
        ''' </summary>
        Public Overridable Sub completeTaskToDispatch(ByVal sTaskFile As String, ByVal bComplete As Boolean)
            Dim sRes As String = "???"
            TheTrace.funcIn(sTaskFile & " Complete: " & bComplete.ToString())
            Try
                SyncLock _theObjectDispatchLock
                    sRes = unlockFileToDispatch(sTaskFile, bComplete)
                End SyncLock
            Catch ex As Exception
                TheTrace.logErr(ex)
            End Try
            TheTrace.funcOut(sTaskFile & " Result: " & sRes)
        End Sub

        ''' <summary>
        ''' Releases every still-claimed task as not complete, so they become requests again, then
        ''' clears the snapshot.
        ''' </summary>
        Public Overridable Sub endTaskDispatch()
            Try
                SyncLock _theObjectDispatchLock
                    unlockFileToDispatch(String.Empty, False)
                    _lstFileToDispatch.Clear()
                    _iCurrDispatchedIdx = -1
                End SyncLock
            Catch ex As Exception
            End Try

        End Sub

        Public MustOverride Function toRequestFilename(ByVal sFilename As String) As String
        Public MustOverride Function toRequestOnDispatchFilename(ByVal sFilename As String) As String
#End Region

#Region "Protected Methods"
        ''' <summary>
        ''' Creates the root and task directories if they are missing; errors are only logged.
        ''' </summary>
        Protected Sub init()
            Try
                Dim sRootDir As String = TheRootDir()
                Dim sTaskDir As String = TheTaskDir()

                If (Not Directory.Exists(sRootDir)) Then
                    Directory.CreateDirectory(sRootDir)
                End If

                If (Not Directory.Exists(sTaskDir)) Then
                    Directory.CreateDirectory(sTaskDir)
                End If

            Catch ex As Exception
                TheTrace.logErr(ex)
            End Try
        End Sub

        ''' <summary>
        ''' macht die aufträge wieder aktiv, die wärend dem letztenm dispatch nicht fertig bearbeitet wurden und irgendwie hängen blieben.
        ''' </summary>
        Public Sub reactivateTaskOnDispatch()
            ' Uses the subclass's task pattern and on-dispatch suffix.
            reactivateTaskOnDispatch(TheTaskFilePattern, TheTaskFileOnDispatchSuffix)
        End Sub

        ''' <summary>
        ''' macht die aufträge wieder aktiv, die wärend dem letztenm dispatch nicht fertig bearbeitet wurden und irgendwie hängen blieben.
        ''' </summary>
        Protected Sub reactivateTaskOnDispatch(ByVal sTaskPattern As String, ByVal sTaskOnDispatchSuffix As String)
            Try
                Dim sTaskDir As String = TheTaskDir
                ' On-dispatch files are found by appending the suffix to the task pattern.
                Dim sAuftragsPattern As String = sTaskPattern & sTaskOnDispatchSuffix
                Dim sTaskFilesOnDispatch As String() = Directory.GetFiles(sTaskDir, sAuftragsPattern)

                Dim sTaskFileOnDispatch As String
                Dim sTaskFile As String
                For Each sTaskFileOnDispatch In sTaskFilesOnDispatch
                    Try
                        ' Replace removes every occurrence of the suffix in the full path, for
                        ' example "job1.txt_x" becomes "job1.txt" with suffix "_x".
                        sTaskFile = sTaskFileOnDispatch.Replace(sTaskOnDispatchSuffix, "")
                        ' A file that cannot be moved is skipped without stopping the remaining
                        ' ones.
                        File.Move(sTaskFileOnDispatch, sTaskFile)
                    Catch ex As Exception

                    End Try
                Next

            Catch ex As Exception

            End Try

        End Sub
#End Region

#Region "Private Methods"

        ''' <summary>
        ''' versucht das reservieren eines Auftrags
        ''' </summary>
        Private Function lockFileToDispatch(ByVal sFile As String) As String
            ' Claims sFile and returns its on-dispatch name, or an empty string on any failure.
            Dim fsAuftrag As FileStream = Nothing
            Dim sRequestOnDispatchFile As String = String.Empty
            Dim sRequestFile As String = String.Empty

            Try
                sRequestOnDispatchFile = toRequestOnDispatchFilename(sFile)

                SyncLock _dicLockedFilesLock
                    ' A file already held by this instance is returned again without another
                    ' rename.
                    If (Not _dicLockedFiles.ContainsKey(sRequestOnDispatchFile)) Then
                        ' The rename comes before opening, so a name that another claimer already
                        ' moved away makes Move throw and the claim fails. If the open fails after
                        ' the rename, the file stays in the on-dispatch state until
                        ' reactivateTaskOnDispatch runs.
                        File.Move(sFile, sRequestOnDispatchFile)
                        ' FileShare.None keeps other processes from opening the claimed file while
                        ' this stream stays open.
                        fsAuftrag = New FileStream(sRequestOnDispatchFile, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                        _dicLockedFiles.Add(sRequestOnDispatchFile, fsAuftrag)
                    Else
                        fsAuftrag = _dicLockedFiles(sRequestOnDispatchFile)
                    End If
                End SyncLock

                sRequestFile = sRequestOnDispatchFile

            Catch ex As Exception
                _tracer.logErr(ex)
            End Try
            Return sRequestFile
        End Function

        ''' <summary>
        ''' Gibt das Dispatchen des Task frei und setzt den task auf dispatch = false
        ''' </summary>
        Private Function unlockFileToDispatch(ByVal sFile As String, ByVal bComplete As Boolean) As String
            ' With an empty sFile every held task is released; otherwise only the one whose
            ' on-dispatch name toRequestOnDispatchFilename(sFile) gives.
            Dim sRqeusOnsDispatchFile As String = String.Empty
            Dim sRequestFile As String

            Try
                SyncLock _dicLockedFilesLock
                    If (String.IsNullOrEmpty(sFile)) Then
                        For Each sRequestOnDispatchFile As String In _dicLockedFiles.Keys.ToList()
                            ' The exclusive stream is closed before the file is deleted or renamed
                            ' back.
                            _dicLockedFiles(sRequestOnDispatchFile).Close()
                            _dicLockedFiles(sRequestOnDispatchFile) = Nothing

                            If (bComplete) Then

                                '' Task OnDispatch Killen
                                Tools.KillFileSilentlyEvenOnProcessEnd(sRequestOnDispatchFile)

                            Else
                                sRequestFile = toRequestFilename(sRequestOnDispatchFile)
                                File.Move(sRequestOnDispatchFile, sRequestFile)
                            End If
                        Next

                        ' The dictionary is cleared after the loop because entries are only set to
                        ' Nothing while iterating over a copy of the keys.
                        _dicLockedFiles.Clear()
                    Else

                        sRqeusOnsDispatchFile = toRequestOnDispatchFilename(sFile)
                        If (_dicLockedFiles.ContainsKey(sRqeusOnsDispatchFile)) Then
                            _dicLockedFiles(sRqeusOnsDispatchFile).Close()
                            _dicLockedFiles(sRqeusOnsDispatchFile) = Nothing
                            _dicLockedFiles.Remove(sRqeusOnsDispatchFile)


                            If (bComplete) Then

                                '' Task OnDispatch Killen
                                Tools.KillFileSilentlyEvenOnProcessEnd(sRqeusOnsDispatchFile)

                            Else
                                sRequestFile = toRequestFilename(sFile)
                                ' Renaming back to the request name lets the next
                                ' beginTaskDispatch pick the task up again.
                                File.Move(sRqeusOnsDispatchFile, sRequestFile)
                            End If
                        End If
                    End If
                End SyncLock
            Catch ex As Exception
                TheTrace.logErr(ex)
            End Try
            ' Returns the name passed in, whatever the outcome.
            Return sFile
        End Function

#End Region
    End Class
End Namespace

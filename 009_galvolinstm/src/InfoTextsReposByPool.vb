' Hands out one IInfoTextsRepo per data pool, creating each on first request and reusing it
' afterwards. GetRepo falls back to the current pool path when none is given. It normalises the
' path so that variants differing only in trailing backslashes, surrounding spaces or letter case
' share one repo. A lock guards the map so concurrent callers cannot create two repos for the same
' pool. The shared Instance wires in the runtime's pool path and CreateDefaultRepo.
Option Strict On

Imports System
Imports System.Collections.Generic

Friend Class InfoTextsReposByPool
    Private _currentPoolPathGetter As Func(Of String)
    Private _repoCreator As Func(Of String, IInfoTextsRepo)
    Private createRepoLock As Object = New Object()

    Private reposByPool As Dictionary(Of String, IInfoTextsRepo) = New Dictionary(Of String, IInfoTextsRepo)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Lazy builds the default instance once, on the first access of Instance.
    ''' </summary>
    Private Shared _instance As System.Lazy(Of InfoTextsReposByPool) = New System.Lazy(Of InfoTextsReposByPool)(Function() New InfoTextsReposByPool(Function() galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath, AddressOf CreateDefaultRepo))

    Public Shared ReadOnly Property Instance() As InfoTextsReposByPool
        Get
            Return _instance.Value
        End Get
    End Property

    Public Sub New(currentPoolPathGetter As Func(Of String), repoCreator As Func(Of String, IInfoTextsRepo))
        If currentPoolPathGetter Is Nothing Then
            Throw New ArgumentNullException(NameOf(currentPoolPathGetter))
        End If
        _currentPoolPathGetter = currentPoolPathGetter
        If repoCreator Is Nothing Then
            Throw New ArgumentNullException(NameOf(repoCreator))
        End If
        _repoCreator = repoCreator
    End Sub

    Public Function GetRepo(poolPath As String) As IInfoTextsRepo
        If String.IsNullOrWhiteSpace(poolPath) Then
            poolPath = _currentPoolPathGetter.Invoke()
        End If

        Dim sanitizedPath = SanitizePath(poolPath)

        Dim repo As IInfoTextsRepo = Nothing

        SyncLock createRepoLock
            If Not reposByPool.TryGetValue(sanitizedPath, repo) Then
                ' The creator receives the path as passed, not the sanitized key.
                repo = _repoCreator.Invoke(poolPath)
                reposByPool.Add(sanitizedPath, repo)
            End If
        End SyncLock

        Return repo
    End Function

    Private Shared Function CreateDefaultRepo(poolPath As String) As IInfoTextsRepo
        ' The file-system provider comes first, so its texts win over the static ones for the same
        ' number in the combined Read.
        Dim provider As IEnumerable(Of IInfoTextProvider) = {
        New InfoTextProviderFileSystem(poolPath),
        New InfoTextProviderStatic()
    }

        Return New InfoTextsRepo(New InfoTextProviderCombined(provider))
    End Function

    Private Shared Function SanitizePath(path As String) As String
        ' Removes trailing backslashes and spaces and leading spaces, e.g. "  pool\ " becomes
        ' "pool"; Nothing stays Nothing.
        Return path?.TrimEnd("\"c, " "c).TrimStart(" "c)
    End Function
End Class

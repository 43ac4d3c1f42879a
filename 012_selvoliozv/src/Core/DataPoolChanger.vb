Imports galvolin.common.ramain.RAConst
Imports System.Text.RegularExpressions

Namespace Core
''' <summary>
''' Wechselt in einen anderen Datenpool und versucht bei der Zerstörung des Objekts den ursprünglichen Datenpool
''' wiederherzustellen.
''' </summary>
''' <remarks>Es wird davon ausgegangen, dass der Aufruf einer der Runtime.RARefresh-, RAReadPlatz_Benutzerini- und ReloadSettings-Methoden 
''' zur erfolgreichen Durchführung des Wechsels führt. Es ist allerdings nicht zu testen, ob üer die erneute Initialisierung alle alten Objektreferenzen, 
''' insbesondere von Settings, ungültig gemacht werden. Dieser Fall gilt es zu validieren.
''' 
''' Die Klasse leistet keine INstanziierungsvalidierung. D.H. es können mehrere Instanzen parallel existieren, die 
''' sich dann aber widersprechen. Klassen, die diese Klasse verwenden, also u.U. selbst auf Singletons realisiert werden.
''' </remarks>
Public Class DataPoolChanger
    Implements IDisposable

    Private ReadOnly _initialPoolPath As String
    ''' <summary>
    ''' Removes at most one trailing backslash. For example, "C:\Pool\" becomes "C:\Pool".
    ''' </summary>
    Private ReadOnly _tailingBackslash As Regex = New Regex("\\$")
    Private Const _poolpathInRegistryValue As String = "Poolpath"

    ''' <summary>
    ''' Read once per instance on first access and then reused.
    ''' </summary>
    Private _datenpoolCollection As galvolin.common.ramain.DatenPoolCollection
    Private ReadOnly Property DatenpoolCollection As galvolin.common.ramain.DatenPoolCollection
        Get
            If _datenpoolCollection Is Nothing Then
                _datenpoolCollection = New galvolin.common.ramain.DatenPoolCollection
                _datenpoolCollection.PoolTXTLesen()
            End If
            Return _datenpoolCollection
        End Get
    End Property

    Private ReadOnly Property Runtime As galvolin.common.ramain.RARuntime
        Get
            Return galvolin.common.ramain.RARuntime.Instance
        End Get
    End Property

    Private _logger As log4net.ILog
    Private ReadOnly Property Logger As log4net.ILog
        Get
            If _logger Is Nothing Then
                _logger = LibFactory.GetLogger()
            End If
            Return _logger
        End Get
    End Property

    ''' <summary>
    ''' Gibt die im System bekannten Datenpool-Pfade zurück.
    ''' </summary>
    Public ReadOnly Property AllPoolPaths As IEnumerable(Of String)
        Get
            ' Paths are returned without a trailing backslash. The query is deferred and runs each
            ' time it is enumerated.
            Return DatenpoolCollection.OfType(Of galvolin.common.ramain.IDatenPoolInfo).Select(Function(info) RemoveTailingBackslash(info.sPath))
        End Get
    End Property

    Public ReadOnly Property CurrentPoolPath As String
        Get
            Return Runtime.RAPlatz.sPoolPath
        End Get
    End Property

    Public Sub New()
        Logger.Debug($"Init {NameOf(DataPoolChanger)}")
        ' Captured at construction. Dispose switches back to this path.
        _initialPoolPath = Runtime.RAPlatz.sPoolPath
        Logger.Debug($"initial poolpath: {_initialPoolPath}")
    End Sub

    ''' <summary>
    ''' Wechselt in den Datenpool, der sich unter dem angegebenen Pfad befindet. Einem im System bekannten Pfad.
    ''' </summary>
    Public Function SwitchPool(newPoolpath As String) As OperationResult
        Logger.Debug($"{NameOf(SwitchPool)}({newPoolpath})")
        If String.IsNullOrWhiteSpace(newPoolpath) Then
            Dim msg As String = $"{NameOf(newPoolpath)} is empty."
            Logger.Error(msg)
            Throw New ArgumentException(msg)
        End If
        Dim currentPoolPath As String = Runtime.RAPlatz.sPoolPath
        ' The comparison ignores case and one trailing backslash, so "C:\Pool\" and "c:\pool"
        ' count as equal and no switch happens.
        If Not AreDirectoriesEqual(newPoolpath, currentPoolPath) Then
            ' Only pools listed in the collection are accepted. An unknown path throws instead of
            ' returning an error result.
            Dim newPoolInfo = DatenpoolCollection.OfType(Of galvolin.common.ramain.IDatenPoolInfo).FirstOrDefault(Function(info) AreDirectoriesEqual(info.sPath, newPoolpath))
            If newPoolInfo Is Nothing Then
                Dim msg As String = $"Poolpath {newPoolpath} not found."
                Logger.Error(msg)
                Throw New ArgumentException(msg)
            End If
            Try
                ' The runtime and settings are reloaded only after the registry value has been
                ' stored. If storing fails, nothing is reloaded.
                If galvolin.common.ramain.RARegistry.CurrentUser.TrySetValue(_poolpathInRegistryValue, RemoveTailingBackslash(newPoolpath)) Then
                    Runtime.RARefresh()
                    Runtime.RAReadPlatz_Benutzerini()
                    Configuration.Instance.ReloadSettings()
                Else
                    Dim msg As String = $"Konnte nicht in den Datenpool {newPoolpath} wechseln."
                    Logger.Error(msg)
                    Return New OperationResult(ResultState.ISError, msg)
                End If
            Catch ex As Exception
                Logger.Error($"Exception in {NameOf(SwitchPool)}", ex)
                Return New OperationResult(ResultState.ISError, "Interner Fehler beim Wechseln des Datenpools.")
            End Try
        Else
            Logger.Debug($"No need to switch pool")
        End If
        Logger.Debug($"Done {NameOf(SwitchPool)}({newPoolpath})")
        ' Success is also returned when no switch was needed.
        Return New OperationResult(ResultState.LÄuft, "")
    End Function

    Private Function AreDirectoriesEqual(dir1 As String, dir2 As String) As Boolean
        Return String.Equals(RemoveTailingBackslash(dir1), RemoveTailingBackslash(dir2), StringComparison.OrdinalIgnoreCase)
    End Function

    Private Function RemoveTailingBackslash(input As String) As String
        Return _tailingBackslash.Replace(input, "")
    End Function

    ''' <summary>
    ''' Gibt alle im System bekannten Datenpool-Pfade zurück.
    ''' </summary>
    Public Shared Function GetAllPoolPaths() As IEnumerable(Of String)
        ' ToList runs the deferred query before Dispose. Dispose switches back to the initial
        ' pool, which is a no-op here because no switch was made.
        Using changer As New DataPoolChanger
            Return changer.AllPoolPaths.ToList.AsEnumerable
        End Using
    End Function

    Private disposedValue As Boolean ' Enthält Redundanzen festzustellen

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Runs at most once per instance, because disposedValue is set afterwards.
                SwitchPool(_initialPoolPath)

            End If
        End If
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
        Dispose(True)
    End Sub
End Class
End Namespace

Imports System.IO

''' <summary>
''' Wraps a PollingFileChangeWatcher and re-raises its FileChanged event with this wrapper as the
''' sender.
''' </summary>
Public Class FileChangeWatcher
    Implements IFileChangeWatcher

    'notes: Diese Klasse ist unsere eigene Realisierung der IFileChangeWatcher Schnittstelle. In diesem Fall wird hier ein Polling implementiert
    'was aber nichts besonderes ist bei kleinen Desktop Anwendungen mit wenig Dateien. Es wäre auch möglich die Schnittstelle auf beliebige
    'Art und Weise zu realisieren. Wenn also etwas performanter gefordert wird, dann ist das Polling schon mal nicht dabei. Was es stattdessen
    'sein soll, das bleibt am Besten dem Entwickler überlassen.


    Public Event FileChanged As EventHandler Implements IFileChangeWatcher.FileChanged
    ReadOnly Property File As String Implements IFileChangeWatcher.File
        Get
            Return _FileChangeWatcher.File
        End Get
    End Property
    Private _FileChangeWatcher As IFileChangeWatcher


    ''' <summary>
    ''' Removes the handler so the shared polling list no longer raises events into this object.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If Me._FileChangeWatcher IsNot Nothing Then
                    RemoveHandler _FileChangeWatcher.FileChanged, AddressOf Me.FileChangedHandler

                    Me._FileChangeWatcher = Nothing

                End If
            End If

        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Private disposedValue As Boolean ' Redundante Angaben ermitteln sich"

    ' Dieser Code fügt Visual Basic hinzu, um das Dispose-Objekt richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


#End Region

    Public Sub New(ByVal [file] As String)
        Me._FileChangeWatcher = New FileChangeWatcher.PollingFileChangeWatcher([file])
        AddHandler _FileChangeWatcher.FileChanged, AddressOf Me.FileChangedHandler
    End Sub

    Private Sub FileChangedHandler(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent FileChanged(Me, e)
    End Sub

    Private Class DefaultFileChangeWatcher
        Implements IFileChangeWatcher

        Public Sub New(ByVal [file] As String)
            Dim path = IO.Path.GetDirectoryName([file])
            ' Watches only LastWrite changes of this one file name in its directory, excluding
            ' subdirectories. The file argument must include a directory part.
            Me._fileSystemWatcher = New System.IO.FileSystemWatcher With _
        {
         .Path = path,
         .IncludeSubdirectories = False,
         .Filter = IO.Path.GetFileName([file]),
         .NotifyFilter = NotifyFilters.LastWrite,
         .EnableRaisingEvents = True
        }

            AddHandler _fileSystemWatcher.Changed, AddressOf Me.ChangedHandler

            ' AsyncOperation captures the SynchronizationContext that is current during
            ' construction. Create the watcher on the UI thread to receive events there.
            _asyncOp = System.ComponentModel.AsyncOperationManager.CreateOperation(Nothing)
            Me._file = [file]

        End Sub

        Public ReadOnly Property File() As String Implements IFileChangeWatcher.File
            Get
                Return _file
            End Get
        End Property

        Private _fileSystemWatcher As System.IO.FileSystemWatcher
        Private _file As [String]
        Private _asyncOp As System.ComponentModel.AsyncOperation


        Public Event FileChanged As EventHandler Implements IFileChangeWatcher.FileChanged

        Private Sub OnFileChanged()
            RaiseEvent FileChanged(Me, EventArgs.Empty)
        End Sub

        Private Sub ChangedHandler(ByVal sender As Object, ByVal e As IO.FileSystemEventArgs)
            ' FileSystemWatcher raises Changed on a worker thread. Post moves the event onto the
            ' captured context.
            _asyncOp.Post(Sub() OnFileChanged(), Nothing)
        End Sub

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    If Me._fileSystemWatcher IsNot Nothing Then
                        RemoveHandler _fileSystemWatcher.Changed, AddressOf Me.ChangedHandler

                        Me._fileSystemWatcher = Nothing
                    End If
                End If

            End If
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
        Private disposedValue As Boolean ' Redundante Angaben ermitteln sich"

        ' Dieser Code fügt Visual Basic hinzu, um das Dispose-Objekt richtig zu implementieren.
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub


#End Region

    End Class

    ''' <summary>
    ''' Hier wird ein Polling implementiert um Dateien zu Überwachen. Für einfache Anwendungen die wenige Dateien
    ''' überwachen müssen, reicht der Timer auch ziemlich gut aus.
    ''' </summary>
    Private Class PollingFileChangeWatcher
        Implements IFileChangeWatcher

        Public Event FileChanged As EventHandler Implements IFileChangeWatcher.FileChanged
        Private _file As String
        Private _asyncOp As System.ComponentModel.AsyncOperation
        Private _LastWriteTime As DateTime
        Private Shared _WatchThreadTimer As System.Threading.Timer
        ''' <summary>
        ''' All polling watchers share one list and one timer. The list is read and changed only
        ''' under _SyncLock.
        ''' </summary>
        Private Shared _watcherList As New LinkedList(Of FileChangeWatcher.PollingFileChangeWatcher)
        Private Shared _SyncLock As New Object
        ''' <summary>
        ''' The first check runs 60000 ms (one minute) after the timer starts, then once a minute. A
        ''' change is reported up to about a minute late, and several writes between two polls give
        ''' one event.
        ''' </summary>
        Private Const _DUETIME_ As Integer = 60000
        Private Const _PERIOD_ As Integer = 60000

        Public Sub New(ByVal [file] As String)

            Me._file = [file]

            _asyncOp = System.ComponentModel.AsyncOperationManager.CreateOperation(Nothing)

            ' The baseline write time is taken here so that the file's existing state does not
            ' fire an event. For a missing file, GetLastWriteTime returns a fixed placeholder
            ' instead of throwing. A file created later is therefore reported at the next poll.
            Me.LastWriteTime = IO.File.GetLastWriteTime(_file)

            SyncLock _SyncLock

                _watcherList.AddLast(Me)

                ' When the first watcher is added, the timer restarts with the full due time.
                If _watcherList.Count = 1 Then
                    _WatchThreadTimer.Change(_DUETIME_, _PERIOD_)
                End If
            End SyncLock
        End Sub

        Private Property LastWriteTime() As DateTime
            Get
                Return _LastWriteTime
            End Get
            Set(ByVal value As DateTime)
                _LastWriteTime = value
            End Set
        End Property

        Public ReadOnly Property File() As String Implements IFileChangeWatcher.File
            Get
                Return _file
            End Get
        End Property

        Private Sub OnFileChanged()
            RaiseEvent FileChanged(Me, EventArgs.Empty)
        End Sub

        Shared Sub New()
            ' The timer starts here before any watcher exists. Ticks on an empty list do nothing.
            _WatchThreadTimer = New System.Threading.Timer(AddressOf TimerCallback, Nothing, _DUETIME_, _PERIOD_)
        End Sub


        Private Shared Sub TimerCallback(ByVal state As [Object])
            ' Runs on a thread-pool thread. The lock keeps the list stable while constructors and
            ' Dispose add and remove entries. Any difference in write time counts, including an
            ' earlier time.
            SyncLock _SyncLock

                For Each watcher As FileChangeWatcher.PollingFileChangeWatcher In _watcherList

                    Try
                        Dim lastWriteTime As DateTime = IO.File.GetLastWriteTime(watcher.File)

                        If Not lastWriteTime.Equals(watcher.LastWriteTime) Then

                            ' Updated before posting so that the next poll does not report the
                            ' same change again.
                            watcher.LastWriteTime = lastWriteTime

                            watcher._asyncOp.Post(Sub() watcher.OnFileChanged(), Nothing)

                        End If
                    Catch ex As Exception
                        'Fehler ignorieren z.B.: wenn auf die Datei gerade nicht zugegriffen werden kann.
                    End Try

                Next
            End SyncLock
        End Sub


        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    SyncLock _SyncLock

                        _watcherList.Remove(Me)

                        ' The timer stops when the last watcher leaves. The next constructor
                        ' restarts it.
                        If _watcherList.Count = 0 Then
                            _WatchThreadTimer.Change(System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite)
                        End If

                    End SyncLock
                End If

            End If
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
        Private disposedValue As Boolean ' Redundante Angaben ermitteln sich"

        ' Dieser Code fügt Visual Basic hinzu, um das Dispose-Objekt richtig zu implementieren.
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub


#End Region

    End Class


End Class

' Changes to one registry key are detected by polling. A background thread takes a text snapshot
' of the key's values at start and then once per PollInterval, and raises RegChanged whenever the
' text differs from the previous one. Start and Stop share the _Stop event and the _Thread field;
' Stop signals the event and waits for the thread to end. Both events are raised on the watch
' thread, not on the caller's thread.
Imports Microsoft.Win32
Namespace General.RegistryUtils
    ''' <summary>
    ''' Watches one registry key (a full name such as "HKEY_CURRENT_USER\Software\...") on a
    ''' background thread and raises RegChanged when one of its values changes; Error carries an
    ''' exception of the watch. The key is compared every PollInterval milliseconds.
    ''' </summary>
    Public Class RegistryMonitor
        Implements IDisposable

        Public Event RegChanged As EventHandler
        Public Event [Error] As IO.ErrorEventHandler

        Private ReadOnly _KeyName As String
        Private _Thread As Threading.Thread
        ''' <summary>
        ''' A manual-reset event: one Set ends the loop's wait at once, and it stays set until the
        ''' next Start resets it.
        ''' </summary>
        Private ReadOnly _Stop As New Threading.ManualResetEvent(False)
        ''' <summary>
        ''' Read at every wait, so a new value takes effect from the next poll.
        ''' </summary>
        Public Property PollInterval As Integer = 500

        Public Sub New(name As String)
            _KeyName = name
        End Sub

        Public ReadOnly Property IsMonitoring As Boolean
            Get
                Return _Thread IsNot Nothing
            End Get
        End Property

        Public Sub Start()
            ' A second Start while a thread exists does nothing.
            If _Thread IsNot Nothing Then Return
            _Stop.Reset()
            _Thread = New Threading.Thread(AddressOf Watch) With {.IsBackground = True, .Name = "RegistryMonitor"}
            _Thread.Start()
        End Sub

        Public Sub [Stop]()
            If _Thread Is Nothing Then Return
            _Stop.Set()
            ' Join waits for the current poll to finish. Calling Stop or Dispose from a RegChanged
            ' or Error handler would make the watch thread wait on itself and never return.
            _Thread.Join()
            _Thread = Nothing
        End Sub

        Protected Overridable Sub OnRegChanged()
            RaiseEvent RegChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overridable Sub OnError(ex As Exception)
            RaiseEvent [Error](Me, New IO.ErrorEventArgs(ex))
        End Sub

        ''' <summary>The key's values as one text ("name=value" lines); Nothing when the key is missing.</summary>
        Private Function Snapshot() As String
            Dim i = _KeyName.IndexOf("\"c)
            Dim hive As RegistryKey
            ' The text before the first backslash picks the hive, so "HKCU\Software\X" gives
            ' Registry.CurrentUser with subkey "Software\X". A name without a backslash means the
            ' root of the hive itself.
            Select Case If(i < 0, _KeyName, _KeyName.Substring(0, i)).ToUpperInvariant()
                Case "HKEY_CURRENT_USER", "HKCU" : hive = Registry.CurrentUser
                Case "HKEY_LOCAL_MACHINE", "HKLM" : hive = Registry.LocalMachine
                Case "HKEY_CLASSES_ROOT" : hive = Registry.ClassesRoot
                Case "HKEY_USERS" : hive = Registry.Users
                Case Else : Throw New ArgumentException("Unbekannter Registry-Zweig: " & _KeyName)
            End Select
            Using key = If(i < 0, hive, hive.OpenSubKey(_KeyName.Substring(i + 1)))
                If key Is Nothing Then Return Nothing
                Dim sb As New System.Text.StringBuilder()
                For Each n In key.GetValueNames()
                    Dim v = key.GetValue(n)
                    ' Array values, such as multi-strings or binary data, are joined with commas
                    ' (bytes {1, 2} give "1,2"), so a change in any element changes the text.
                    sb.Append(n).Append("=").AppendLine(If(TypeOf v Is Array, String.Join(",", CType(v, Array).Cast(Of Object)()), Convert.ToString(v)))
                Next
                Return sb.ToString()
            End Using
        End Function

        Private Sub Watch()
            Dim last As String = Nothing
            Try
                last = Snapshot()
            Catch ex As Exception
                OnError(ex)
                ' The thread ends here, but _Thread stays set, so IsMonitoring remains True and
                ' Start does nothing until Stop is called.
                Return
            End Try
            ' WaitOne returns True once _Stop is set, which ends the loop; otherwise it times out
            ' after PollInterval and one poll runs.
            While Not _Stop.WaitOne(PollInterval)
                Try
                    Dim now = Snapshot()
                    ' VB's string comparison treats Nothing as equal to an empty string, so a
                    ' missing key and a key with no values count as the same state. An exception
                    ' in a poll is reported through Error, and polling goes on.
                    If now <> last Then
                        last = now
                        OnRegChanged()
                    End If
                Catch ex As Exception
                    OnError(ex)
                End Try
            End While
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            [Stop]()
        End Sub
    End Class
End Namespace

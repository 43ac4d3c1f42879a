' Implements the client side of a request/response channel to a separate output server process
' over a named pipe. The constructor calls ConnectToServer, which starts the server through
' StartServer when needed, opens a pipe whose name holds the session ID and server PID, checks who
' owns the pipe and waits for a READY handshake. The conversion methods wrap their parameters in
' an IPCRequest and hand it to ExecuteRemoteMethod, which sends XML, reads the reply, rethrows
' server-side exceptions and reconnects when the server process has changed. ServerPID, read from
' the user registry and checked against running processes, is the shared reference for pipe
' naming, owner checks and restart detection.
Option Explicit On
Imports System.IO.Pipes
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Text
Imports System.Threading
Imports galvolin.common.contracts
Imports galvolin.common.contracts.Exceptions
Imports galvolin.common.out.Exceptions
Imports galvolin.common.ramain
Imports galvolin.common.xptrace

Friend Class RemoteClient : Implements IDisposable, IRemoteFunctions
  ''' <summary>
  ''' Shared by all instances and by the static methods, so every trace line lands in the same
  ''' output.
  ''' </summary>
  Public Shared ServiceTrace As New xptrace.XPTrace("OUT.DLL", XPtraceAssemblyDebug.Output)
  Private Const serverName As String = "7.central.generic.output"
  ''' <summary>
  ''' Passed to every Connect call in milliseconds, so each single connect attempt waits up to 3
  ''' seconds.
  ''' </summary>
  Private Shared CONNECTIONTIMEOUT As Integer = 3000
  ''' <summary>
  ''' Nothing means no usable connection; ConnectToServer and the reconnect paths in
  ''' ExecuteRemoteMethod replace it.
  ''' </summary>
  Private _clientStream As NamedPipeClientStream
  ''' <summary>
  ''' Incremented atomically per ConnectToServer call so that all trace lines of one connect attempt
  ''' carry the same tag, e.g. [3].
  ''' </summary>
  Private Shared _counter As Integer

#Region "Object Lifetime"

  ''' <summary>
  ''' Can throw, because StartServer is called outside any Try in ConnectToServer when no stream
  ''' exists yet; other connect failures only leave _clientStream as Nothing.
  ''' </summary>
  Public Sub New()
    ConnectToServer()
  End Sub

#End Region

#Region "IRemoteFunctions"

  ''' <summary>
  ''' Like the other two conversion methods, returns Nothing when the reply is empty, missing or not
  ''' a String.
  ''' </summary>
  Public Function ConvertToPDF(parameters As PDFFileConversionParameters) As String Implements IRemoteFunctions.ConvertToPDF
    Return TryCast(ExecuteRemoteMethod(New IPCRequest With {
                                        .MethodName = "ConvertToPDF",
                        .Parameters = parameters
                                        }), String)
  End Function

  Public Function ConvertToTiff(parameters As TiffFileConversionParameters) As String Implements IRemoteFunctions.ConvertToTiff
    Return TryCast(ExecuteRemoteMethod(New IPCRequest With {
                                        .MethodName = "ConvertToTiff",
                        .Parameters = parameters
                                        }), String)
  End Function

  Public Function ConvertTextTo(parameters As ConvertTextToParameters) As String Implements IRemoteFunctions.ConvertTextTo
    Return TryCast(ExecuteRemoteMethod(New IPCRequest With {
                                                   .MethodName = "ConvertTextTo",
                                                   .Parameters = parameters
                                                  }), String)
  End Function

  ''' <summary>
  ''' Answers locally without contacting the server.
  ''' </summary>
  Private Function IsAlive() As Boolean Implements IRemoteFunctions.IsAlive
    Return True
  End Function

  Private Function ExecuteRemoteMethod(data As IPCRequest) As Object
    If _clientStream IsNot Nothing Then
      ' Captured before sending so that a different PID after a failure shows the server was
      ' restarted and a reconnect is worth trying.
      Dim currentServerPID As Integer = RemoteClient.ServerPID()
      ' At most two attempts; the second one only happens after a catch block below reconnected to
      ' a new server process.
      For i As Integer = 0 To 1
        Try
          Dim streamClient As StreamString = New StreamString(_clientStream)
          Dim data2 As String = Nothing
          Using m As IO.MemoryStream = New IO.MemoryStream
            XMLFileSerialization.SerializeType(Of IPCRequest)(data, m)
            Dim bData As Byte() = m.ToArray
            ' Encoding.Default turns the XML bytes into a string and back on the reply, so both
            ' processes must use the same code page.
            data2 = System.Text.Encoding.Default.GetString(bData)
          End Using
          streamClient.WriteString(data2)
          data2 = streamClient.ReadString
          If Not String.IsNullOrEmpty(data2) Then
            Dim response As IPCRequest = Nothing

            Using m As IO.MemoryStream = New IO.MemoryStream(System.Text.Encoding.Default.GetBytes(data2))
              response = XMLFileSerialization.DeserializeType(Of IPCRequest)(m)
            End Using
            If response IsNot Nothing Then
              If Not String.IsNullOrEmpty(response.SerializedException) Then
                Using m As IO.MemoryStream = New IO.MemoryStream(System.Text.Encoding.Default.GetBytes(response.SerializedException))
                  Dim _formatter As SoapFormatter = New SoapFormatter(Nothing, New System.Runtime.Serialization.StreamingContext(System.Runtime.Serialization.StreamingContextStates.All))

                  Dim ex As Exception = Nothing
                  Try
                    ex = TryCast(_formatter.Deserialize(m), Exception)
                  Catch ex2 As Exception
                    ' A SOAP payload that fails to deserialize is only logged, and processing
                    ' continues with TheExceptionInfo.
                    Helper.ErrorMessage(ex2, True)
                  End Try

                  If ex IsNot Nothing Then
                    ' Thrown inside the Try, so the RAOutputException catch below logs its whole
                    ' inner chain and rethrows it without retrying.
                    Throw New RAOutputException(String.Format("Fehler beim Ausführen der externen Funktion ""{0}""", data.MethodName), ex)
                  End If
                End Using
              End If
              If response.TheExceptionInfo IsNot Nothing Then
                ' This exception passes through the catch blocks below by its type, so an
                ' IOException from the server is handled like a pipe failure and may cause a
                ' retry.
                Throw response.TheExceptionInfo.getException()
              End If
              Return response.Response
            End If
          End If
          ' Reached when the reply is empty or deserializes to Nothing; the method then returns
          ' Nothing.
          Exit For
        Catch raEx As RAOutputException
          Dim inner As Exception = raEx
          Do While inner IsNot Nothing
            Helper.ErrorMessage(inner, True)
            inner = inner.InnerException
          Loop
          Throw
        Catch ioEx As IO.IOException
          Helper.ErrorMessage(ioEx, True)
          ' Waits for a crashed server to be restarted and registered; e.g. PID 4120 before and
          ' 5300 now leads to a reconnect and a second attempt, while an unchanged 4120 rethrows.
          Thread.Sleep(2000)
          Dim pid_ As Integer = RemoteClient.ServerPID()
          If Not pid_.Equals(currentServerPID) Then
            currentServerPID = pid_
            _clientStream = Nothing
            ConnectToServer()
          Else
            Throw
          End If

        Catch ioEx As InvalidOperationException
          Helper.ErrorMessage(ioEx, True)
          Thread.Sleep(2000)
          Dim pid_ As Integer = RemoteClient.ServerPID()
          If Not pid_.Equals(currentServerPID) Then
            currentServerPID = pid_
            _clientStream = Nothing
            ConnectToServer()
          Else
            Throw
          End If
        Catch ex As Exception
          Dim ex2 As Exception = ex
          Dim isNew As Boolean = True
          ' Walks the inner exception chain; the first pipe-related or out-of-memory exception
          ' decides whether a reconnect is tried.
          Do While ex2 IsNot Nothing
            If TypeOf ex2 Is InvalidOperationException OrElse
              TypeOf ex2 Is IO.IOException OrElse
              TypeOf ex2 Is OutOfMemoryException Then
              Helper.ErrorMessage(ex, True)
              Thread.Sleep(5000)
              Dim pid_ As Integer = RemoteClient.ServerPID()
              If Not pid_.Equals(currentServerPID) Then
                currentServerPID = pid_
                _clientStream = Nothing
                ConnectToServer()
                ' Clearing isNew suppresses the rethrow; if this was already the second attempt
                ' the loop ends and the method returns Nothing.
                isNew = False
              End If
              Exit Do
            End If
            ex2 = ex2.InnerException
          Loop
          If isNew Then
            Throw
          End If
        End Try
      Next
    End If
    Return Nothing
  End Function

  Private Function CreateNamePipe() As NamedPipeClientStream
    ' Because the server PID is part of the name, a client only reaches the pipe of the currently
    ' registered server in its own session; with no server registered the suffix is 0.
    Dim pid As String = String.Format("selvolio_output_remotemanager{0}_{1}", Process.GetCurrentProcess.SessionId, RemoteClient.ServerPID())
    Return New NamedPipeClientStream(".", pid, PipeDirection.InOut)
  End Function

  <DllImport("kernel32.dll", SetLastError:=True)>
  Private Shared Function GetNamedPipeServerProcessId(pipe As Microsoft.Win32.SafeHandles.SafePipeHandle, ByRef serverProcessId As UInteger) As Boolean
  End Function

  ''' <summary>
  ''' Asks Windows which process created the pipe server end and accepts the pipe only if that
  ''' matches the registered server PID; a failed call or PID 0 yields False.
  ''' </summary>
  Private Shared Function IsServerPipe(stream As NamedPipeClientStream) As Boolean
    Dim serverProcessId As UInteger = 0
    If Not GetNamedPipeServerProcessId(stream.SafePipeHandle, serverProcessId) Then
      Return False
    End If
    Dim pid As Integer = RemoteClient.ServerPID()
    Return pid <> 0 AndAlso CLng(serverProcessId) = CLng(pid)
  End Function
#End Region
  Private Sub ConnectToServer()
    Dim l As Integer = Interlocked.Increment(_counter)
    ' A stream that is still connected is kept unchanged and nothing below runs.
    If _clientStream IsNot Nothing Then
      Try
        If Not _clientStream.IsConnected Then
          _clientStream.Close()
          _clientStream.Dispose()
          _clientStream = Nothing
          StartServer()
        End If
      Catch ex As Exception
        ' Any failure while closing drops the reference so that a fresh pipe is created below.
        _clientStream = Nothing
      End Try
    Else
      StartServer()
    End If
    If _clientStream Is Nothing Then
      Dim ex As Exception = Nothing
      _clientStream = CreateNamePipe()
      Try
        Try
          ' A failed first connect is only traced; the IsConnected check below restarts the server
          ' and tries once more.
          _clientStream.Connect(CONNECTIONTIMEOUT)
        Catch exc As Exception
          ServiceTrace.Trace(XPtraceSysDebug.TraceException, "ConnectToServer", exc.Message)
        End Try

        If Not _clientStream.IsConnected Then
          _clientStream.Close()
          _clientStream.Dispose()
          RemoteClient.StartServer()
          _clientStream = CreateNamePipe()
          ServiceTrace.Trace("ConnectToServer", String.Format("[{0}]: now connecting again with Timeout option", l))
          ' Not caught inline; a failure here goes to the outer Catch.
          _clientStream.Connect(CONNECTIONTIMEOUT)
        End If

        ' Handshake: each pass reads one status string; up to 51 reads, and strings other than
        ' BUSY, ABORT or READY simply lead to the next read.
        For i = 0 To 50
          If Not _clientStream.IsConnected Then
            Exit For
          End If
          If Not IsServerPipe(_clientStream) Then
            _clientStream.Close()
            Exit For
          End If
          Dim msg As String = New StreamString(_clientStream).ReadString.RANoNothing()
          If ServiceTrace.RADebugFlag Then
            ServiceTrace.Monitor("ConnectToServer", String.Format("[{0}]: {1}", l, msg))
          End If
          Select Case msg
            ' The server refuses this connection for now, so the pipe is reopened after 500 ms and
            ' the loop reads the status sent on the new pipe.
            Case "BUSY"
              _clientStream.Close()
              _clientStream.Dispose()
              Thread.Sleep(500)
              _clientStream = CreateNamePipe()
              Try
                _clientStream.Connect(CONNECTIONTIMEOUT)
              Catch exc As Exception
                ServiceTrace.Trace(XPtraceSysDebug.TraceException, "ConnectToServer", String.Format("[{0}]: {1}", l, exc.Message))
              End Try

            Case "ABORT"
              ex = New OutputServerTerminatedException(String.Format("[{0}]: Der Output-Server hat die Verbindung getrennt", l))
              Exit For
            Case "READY"
              Exit For
          End Select
        Next
        If Not _clientStream.IsConnected Then
          Try
            _clientStream.Close()
            _clientStream.Dispose()
            _clientStream = Nothing
          Catch

          End Try
          If ex Is Nothing Then
            ex = New OutputServerTerminatedException(String.Format("[{0}]: Der Server ist zu sehr ausgelastet um weitere Anfragen zu beantworten", l))
          End If

          ' Caught by the outer Catch, which only traces it, so the method returns with
          ' _clientStream as Nothing and ExecuteRemoteMethod then returns Nothing.
          Throw ex
        End If

      Catch e As Exception
        ServiceTrace.Trace(XPtraceSysDebug.TraceException, "ConnectToServer", String.Format("[{0}]: {1}", l, e.Message))
      End Try
    End If

  End Sub

  Public Shared Sub StartServer()
    ' Named per session so that only one thread or process in the session launches the server at a
    ' time.
    Dim m As New Mutex(False, String.Format("SELVOLIO_StartingOutPServer{0}", Process.GetCurrentProcess.SessionId))
    Dim didStart As Boolean = False

    Thread.BeginCriticalRegion()
    Try
      ServiceTrace.Monitor("StartServer", "Trying to start server")
      If ServerPID() = 0 Then
        ' WaitOne(0) does not block; when another caller holds the mutex, this call returns at
        ' once without waiting for that server to come up.
        If m.WaitOne(0) Then
          Try
            General.FileSystem.StartExecutableInSpoonEnvironment(RARuntime.Instance.RAPlatz.sNETProgramDir.CombinePath("7.central.generic.output.exe"), "/pserver")
            Dim ok As Boolean = False
            ' Polls the registered PID every 100 ms for up to 601 rounds, roughly 60 seconds,
            ' before giving up with OutputServerTimeoutException.
            For i As Integer = 0 To 600
              If RemoteClient.ServerPID > 0 Then
                ok = True
                Exit For
              End If
              Thread.Sleep(100)
            Next
            If Not ok Then
              Throw New OutputServerTimeoutException("Output Server nicht erreichbar")
            End If
          Finally
            ' Released even when the launch times out, so a later caller can retry the start.
            m.ReleaseMutex()
          End Try
        End If
      End If
    Catch ex As AbandonedMutexException
      ' Thread/Process didn't release the mutex so it won't create a server
      Helper.ErrorMessage(ex, True)
    Finally
      Thread.EndCriticalRegion()
    End Try
    If Not didStart Then
      ServiceTrace.Monitor("StartServer", "Server already running")
    End If
  End Sub

  ''' <summary>
  ''' Returns True only when the registered PID belongs to a process named like the server
  ''' executable.
  ''' </summary>
  Private Shared Function IsServerAlive() As Boolean
    Dim pid As Integer = RemoteClient.ServerPID
    If pid <> 0 Then
      Dim p As Process = Process.GetProcessById(pid)
      If p IsNot Nothing Then
        Return p.ProcessName.Equals(serverName)
      End If
    End If
    Return False
  End Function

#Region "IDisposable Support"

  Private disposedValue As Boolean ' Ermittelt, ob Dispose bereits aufgerufen wurde.

  ' IDisposable
  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not Me.disposedValue Then
      If disposing Then
        If _clientStream IsNot Nothing Then
          Try
            _clientStream.Close()
          Catch ex As Exception
            Helper.ErrorMessage(ex, True)
          End Try

          _clientStream = Nothing
        End If
      End If

    End If
    ' Set even when disposing is False, so a later Dispose(True) will not close the stream.
    Me.disposedValue = True
  End Sub


  Public Sub Dispose() Implements IDisposable.Dispose
    ' Entfernen Sie diesen Code nicht. Fügen Sie oben Code zum Bereinigen in der Überladung von Dispose(disposing As Boolean) ein.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region

  Private Shared _RunnungProcessIsRemoteServer As Boolean?
  Public Shared ReadOnly Property RunnungProcessIsRemoteServer As Boolean
    Get
      If Not _RunnungProcessIsRemoteServer.HasValue Then
        ' Computed once and cached; if no server is registered at the first read, the value stays
        ' False for the life of the process.
        _RunnungProcessIsRemoteServer = (Process.GetCurrentProcess.Id.Equals(ServerPID))
      End If
      Return _RunnungProcessIsRemoteServer.Value
    End Get
  End Property

  ''' <summary>
  ''' Reads the PID the server stored in the user registry and returns it only if a process with
  ''' that ID and the server name is running; every failure yields 0. Each call hits the registry
  ''' and the process list.
  ''' </summary>
  Public Shared Function ServerPID() As Integer
    If ServiceTrace.RADebugFlag(XPtraceSysDebug.TraceMethod) Then
      ServiceTrace.Monitor("ServerPID")
    End If
    Dim returnValue = 0
    Try
      Dim valueName As String = "pserver_pid"

      Dim registry As New RAclsRegistry
      registry.Company = "SELVOLIO"
      registry.ProductName = "SELVOLIO"
      Dim pid_str As String = String.Empty

      Dim currentProcess = Process.GetCurrentProcess
      ' A zero return status means the value was found.
      If registry.QueryUserInformationString(serverName, valueName, pid_str) = 0 Then

        Dim pid As Integer = pid_str.RAToInteger
        If pid <> 0 Then
          Try
            ' The name check rejects a stale PID that now belongs to another program; a process
            ' that has exited throws here and leaves the result at 0.
            If Process.GetProcessById(pid).ProcessName.Equals(serverName) Then
              returnValue = pid
            End If
          Catch
          End Try


        End If
      End If
    Catch ex As Exception
      If ServiceTrace.RADebugFlag(XPtraceSysDebug.TraceException) Then
        ServiceTrace.Monitor("ServerPID", ex.Message)
      End If
    Finally
      If ServiceTrace.RADebugFlag(XPtraceSysDebug.TraceExit) Then
        ServiceTrace.Monitor("ServerPID")
      End If
    End Try
    Return returnValue

  End Function

  Private Shared Function GetProcessParameters(p As Process) As ProcessStartInfo
    Return Nothing
  End Function


End Class

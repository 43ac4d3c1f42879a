' Collects the user's mail accounts in one of two ways. It can work in-process, through reflection
' wrappers around types in talrevik.central.Mail.dll, or, when only the main menu is running, by
' asking another process over a local TCP socket. GetMyMailAccounts picks the path. On the socket
' path, Send_GetMyAccounts opens a TVPListener, sends a request carrying the listener's port, and
' polls until the listener's Complete event fills the shared Data and OK fields or 15 seconds
' pass. Either way the results end up as AccountInfo objects, which copy the wrapped account's
' description, address and active flag into their own fields.
Imports galvolin.common.ramain

Public Class MailAcounts
	''' <summary>
	''' Raw reply text handed over by Received. Together with OK it is the state shared between the
	''' listener's callback thread and the polling loop in Send_GetMyAccounts.
	''' </summary>
	Private Data As String
	Private OK As Boolean
	Private Listener As TVPListener

	Public Shared Function GetStandardMailAccount() As String
    Return galvolin.tvp.Helper.LiesAbsenderKonto()
	End Function

  ''' <summary>
  ''' Returns an empty list, not Nothing, when neither path applies or when any step throws, so
  ''' callers can iterate the result directly.
  ''' </summary>
  Public Shared Function GetMyMailAccounts(Optional IncludeSendOnlyAccounts As Boolean = False) As List(Of AccountInfo)
    Dim accountHelper As EMailAccountHelper = Nothing

    Try
      Dim akts As List(Of EMailAccountInfo)
      ' The in-process helper is tried first. The socket request is only a fallback, used when
      ' Helper.HauptmenueGestartet reports true.
      If Helper.TestRMXRunning("") Then
        accountHelper = New EMailAccountHelper

        akts = accountHelper.GetMyAccounts(IncludeSendOnlyAccounts)
      ElseIf Helper.HauptmenueGestartet() Then
        Dim tmp As MailAcounts = New MailAcounts()

        akts = tmp.Send_GetMyAccounts()
      Else
        akts = Nothing
      End If

      Dim rc As New List(Of AccountInfo)
      If akts IsNot Nothing Then
        ' Items whose type is exactly EMailAccountInfo are wrapped so their values are copied into
        ' AccountInfo fields. The socket path already yields AccountInfo objects, and these are
        ' added unchanged.
        For Each e As Object In akts
          If e.GetType() Is GetType(EMailAccountInfo) Then
            rc.Add(New AccountInfo(e))
          Else
            rc.Add(e)
          End If
        Next
      End If


      Return rc

    Catch Ex As Exception
      Return New List(Of AccountInfo)
    Finally
      ' Disposing here releases the helper on the success, empty and exception paths alike.
      If accountHelper IsNot Nothing Then accountHelper.Dispose()
    End Try

  End Function


	''' <summary>
	''' Unlike GetMyMailAccounts there is no socket fallback. Without Helper.TestRMXRunning a
	''' message box appears and an empty list is returned, and exceptions are swallowed the same
	''' way.
	''' </summary>
	Public Shared Function GetAccounts() As List(Of AccountInfo)
		Dim manager As EMailAccountManager = Nothing

		Dim akts As List(Of EMailAccountInfo) = Nothing
    Try
			If Helper.TestRMXRunning("") Then
				manager = New EMailAccountManager

        ' True is passed as the activeOnly argument, so only active accounts are requested.
        akts = manager.GetAccounts(True)
			Else
				MsgBox("Die Methode GetAccounts() ist noch nicht implementiert!")
			End If
		Catch ex As Exception

		End Try

    Dim rc As New List(Of AccountInfo)
    If akts IsNot Nothing Then
			For Each e As Object In akts
        If e.GetType() Is GetType(EMailAccountInfo) Then
          rc.Add(New AccountInfo(e))
        Else
          rc.Add(e)
        End If
      Next
    End If

      If manager IsNot Nothing Then
        manager.Dispose()
      End If

      Return rc

  End Function

	Public ReadOnly Property ReadOK() As Boolean
		Get
			Return OK
		End Get
	End Property

	''' <summary>
	''' Blocks the calling thread for up to 15 seconds. Data and OK are reset first, so a result
	''' left from an earlier call cannot end the wait early.
	''' </summary>
	Public Function Send_GetMyAccounts() As List(Of EMailAccountInfo)
		Dim rc As List(Of EMailAccountInfo) = New List(Of EMailAccountInfo)
		Dim account As AccountInfo
		Dim start As Date = Now
		Me.Data = Nothing
		Me.OK = False

		' PortNr stays 0 only if the TVPListener constructor failed. That skips the request and
		' leaves the result empty.
		Dim port As Integer = Me.InstallListenPort()
		If port > 0 Then
			' The port travels inside the request arguments so the other side knows where to send
			' its reply.
			Call RARuntime.Instance.RASendTo32RA("", "/M:PF1511/Y:""" & port.ToString() & ":1""", "")
			' Polls every 200 ms. The loop ends when Received has set OK or once 15 seconds have
			' passed since start, and the listener is torn down in both cases.
			Do
				System.Threading.Thread.Sleep(200)
			Loop While (Not Me.OK AndAlso Now <= start.AddSeconds(15))
			Listener.Destroy()
			Listener.Dispose()
		End If

		' The reply is expected as CRLF-separated lines of the form description|address, followed
		' by the @@@###@@@ marker line. The marker line is removed before splitting.
		If Not String.IsNullOrEmpty(Me.Data) Then
			Me.Data = Me.Data.Replace("@@@###@@@" & vbCrLf, String.Empty)

			Dim lines() As String = Me.Data.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
			For Each line As String In lines
				Dim part() As String = line.Split(New String() {"|"}, StringSplitOptions.None)
				account = New AccountInfo(New EMailAccountInfo())
				' Fields may carry the zero bytes that pad the listener's fixed 1024-byte reads,
				' so trailing nulls are trimmed from each field.
				account.Description = Me.TrimNullBytes(part(0))
				account.Address = Me.TrimNullBytes(part(1))
				' The socket reply carries no active flag, so every account received this way
				' counts as active. The AccountInfo setter is needed here because the base Active
				' is read-only.
				account.Active = True
				rc.Add(account)
			Next
		End If

		Return rc
	End Function

	''' <summary>
	''' Strips trailing null characters only. For example, "abc" followed by two nulls becomes
	''' "abc", while nulls inside the text stay.
	''' </summary>
	Private Function TrimNullBytes(ByVal Wert As String) As String
		Dim tmp As String = Wert
		While tmp.EndsWith(vbNullChar)
			tmp = tmp.Substring(0, tmp.Length - 1)
		End While

		Return tmp
	End Function

	''' <summary>
	''' The Complete handler is attached before Create starts accepting, so the event always has a
	''' receiver once a reply can arrive.
	''' </summary>
	Private Function InstallListenPort() As Integer
		Listener = New TVPListener()

		Dim port As Integer = Listener.PortNumber
		AddHandler Me.Listener.Complete, AddressOf Me.Received
		Call Me.Listener.Create()
		Return port
	End Function

	''' <summary>
	''' Runs on the listener's async I/O thread, not on the caller's. Data is stored before OK is
	''' set, so the polling loop never sees OK without the text.
	''' </summary>
	Private Sub Received(sender As Object, e As EventArgs)
		Dim source As TVPListener = CType(sender, TVPListener)
		Me.Data = source.Data
		Me.OK = True
	End Sub
End Class

''' <summary>
''' Single-shot TCP server on loopback. Create starts listening and accepts one connection, then
''' _EndRead gathers that connection's bytes until the end marker arrives and raises Complete.
''' </summary>
Friend Class TVPListener
  Implements IDisposable

  Public Event Complete(ByVal sender As Object, ByVal e As EventArgs)

  Private ListenClient As System.Net.Sockets.TcpListener
  Private Buffer As Byte()
  Private PartBuffer(1023) As Byte
  Private EndListen As Boolean = False
  Private EndPoint As System.Net.IPEndPoint
  Private PortNr As Integer
  Public ReadOnly Property PortNumber() As Integer
    Get
      Return PortNr
    End Get
  End Property

  ''' <summary>
  ''' Decodes the whole accumulated buffer as UTF-8, including any zero padding from the fixed-size
  ''' reads, so callers trim nulls themselves.
  ''' </summary>
  Public ReadOnly Property Data() As String
    Get
      Return System.Text.Encoding.UTF8.GetString(Buffer)
    End Get
  End Property

  Public Sub New()
    Try
			' The endpoint is fixed to loopback port 12222.
			EndPoint = New System.Net.IPEndPoint(System.Net.IPAddress.Loopback, 12222)
      PortNr = EndPoint.Port
    Catch
    End Try
  End Sub

  ''' <summary>
  ''' Any failure here only shows a message box, and the port number is returned regardless, so the
  ''' result does not tell success from failure.
  ''' </summary>
  Public Function Create() As Integer
    Try
      ListenClient = New System.Net.Sockets.TcpListener(EndPoint)
      EndListen = False
      With ListenClient
        .ExclusiveAddressUse = True
        .Server.LingerState.Enabled = True
        .Server.LingerState.LingerTime = 1
        .Server.NoDelay = True
        .Start()
        ' Only this one accept is issued, so only the first connecting client is served.
        .BeginAcceptTcpClient(AddressOf _BeginAccept, ListenClient)
      End With

    Catch ex As Exception
			MsgBox("TVPListener: interner Netzwerkfehler aufgetreten")
		End Try

    Return PortNr
  End Function

  Public Function Destroy() As Boolean
    Dim rc As Boolean = False

    Try
      If ListenClient IsNot Nothing Then
        ListenClient.Stop()
        ListenClient = Nothing
        rc = True
      End If
    Catch ex As Exception
      MsgBox(ex.Message, , "Destroy TVPListener")
    End Try

    Return rc
  End Function

  Private Sub _BeginAccept(ByVal State As IAsyncResult)
    Try
      ' The listener was passed as the async state in Create, so it is recovered here to complete
      ' the accept.
      Dim Client As System.Net.Sockets.TcpClient = CType(State.AsyncState, System.Net.Sockets.TcpListener).EndAcceptTcpClient(State)
      Client.LingerState.LingerTime = 0
      Client.LingerState.Enabled = True
      Client.NoDelay = True

      Array.Clear(PartBuffer, 0, PartBuffer.Length)
      Client.GetStream.BeginRead(PartBuffer, 0, PartBuffer.Length, AddressOf _EndRead, Client) '' Eigentlicher Serverstream 
    Catch ex As Exception
      MsgBox(ex.Message, , "TVPListener_BeginAccept")
    End Try
  End Sub ' _BeginAccept

  ''' <summary>
  ''' Each call appends one 1024-byte chunk to Buffer. The first call creates a one-element buffer,
  ''' grows it to 1025 bytes and copies at index 0. The second copies at index 1024 and grows it to
  ''' 2049, so chunks sit back to back with one zero byte trailing.
  ''' </summary>
  Private Sub _EndRead(ByVal state As IAsyncResult)
    Try
      Dim Client As System.Net.Sockets.TcpClient = state.AsyncState
      Dim iStreamingCounter As Integer

      If Buffer Is Nothing Then ReDim Buffer(0)

      iStreamingCounter = Buffer.Length - 1

      ReDim Preserve Buffer(Buffer.Length + PartBuffer.Length - 1)
      Array.Copy(PartBuffer, 0, Buffer, iStreamingCounter, PartBuffer.Length)

      ' If more bytes are already waiting, the reply is still arriving, so the next read is queued
      ' before looking for the end marker.
      If Client.GetStream.DataAvailable Then ' Da sind noch Daten !?
        Array.Clear(PartBuffer, 0, PartBuffer.Length)
        Client.GetStream.BeginRead(PartBuffer, 0, PartBuffer.Length, AddressOf _EndRead, Client)
      Else
        Dim str As String = System.Text.Encoding.UTF8.GetString(Buffer)
        While str.EndsWith(vbNullChar)
          str = str.Substring(0, str.Length - 1)
        End While
        ' The marker is searched for after trimming trailing nulls. If it is not there yet,
        ' another read is queued, and reading continues until the marker comes or the listener is
        ' stopped.
        If str.Contains("@@@###@@@" & vbCrLf) Then ' Ende ?
          Client.GetStream.Flush()
          Client.GetStream.Close()
          EndListen = True

          ' Raised on the async I/O thread after the stream is closed. MailAcounts.Received picks
          ' up Data from here.
          RaiseEvent Complete(Me, EventArgs.Empty)

        Else ' Keine Enddaten also nochmal
          Array.Clear(PartBuffer, 0, PartBuffer.Length)
          Client.GetStream.BeginRead(PartBuffer, 0, PartBuffer.Length, AddressOf _EndRead, Client)
        End If
      End If

    Catch ex As Exception
      MsgBox(ex.Message, , "TVPListener_EndRead")
    End Try
  End Sub ' _EndRead

  Private disposedValue As Boolean ' So ermitteln Sie redundante Aufrufe.

  ' IDisposable
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If Not Me.disposedValue Then
      If disposing Then
        If ListenClient IsNot Nothing Then
          Try
            ' Shutdown failures are ignored so that Stop still runs and the reference is cleared.
            ListenClient.Server.Shutdown(System.Net.Sockets.SocketShutdown.Both)
          Catch
          End Try
          ListenClient.Stop()
          ListenClient = Nothing
        End If
      End If
    End If
    ' Set outside the disposing check, so any later call does nothing whatever argument it gets.
    Me.disposedValue = True
  End Sub

  ' Visual Basic fügt diesen Code hinzu, um das Dispose()-Sub sicher 
  ' implementieren zu können.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode oben in der Überlast-
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
End Class

''' <summary>
''' Wraps an EMailAccountManager instance created from talrevik.central.Mail.dll in the .NET program
''' directory. Calls reach it by name through NetReflection.
''' </summary>
Friend Class EMailAccountManager

	Inherits NetReflection
	Public Sub New()
    MyBase.New(RARuntime.Instance.RAPlatz.sNETProgramDir.CombinePath("talrevik.central.Mail.dll"), "talrevik.central.Mail.MailAccount.EMailAccountManager")
  End Sub

  Public Sub New(objectInstance As Object)
		MyBase.New(objectInstance)
	End Sub

	Public Sub Load()
		Call MyBase.ExecuteMethod("Load", Nothing)
	End Sub

  Public Function GetAccounts(activeOnly As Boolean) As List(Of EMailAccountInfo)
    ' If the wrapped method returns Nothing, models.Count throws, and the callers catch that. Each
    ' returned object is wrapped, not copied.
    Dim models As ICollection = CType(MyBase.ExecuteMethod("GetAccounts", New Object() {activeOnly}), ICollection)

    Dim rc As List(Of EMailAccountInfo) = New List(Of EMailAccountInfo)(models.Count)


    For Each model As Object In models
      rc.Add(New EMailAccountInfo(model))
    Next
    Return rc
  End Function

  Public Function GetMappingByKey(key As String) As EMailMappingInfo
		Return New EMailMappingInfo(MyBase.ExecuteMethod("GetMappingByKey", New Object() {key}))
  End Function

End Class

Friend Class EMailAccountHelper
	Inherits NetReflection
	Public Sub New()
    MyBase.New(RARuntime.Instance.RAPlatz.sNETProgramDir.CombinePath("talrevik.central.Mail.dll"), "talrevik.central.Mail.MailAccount.EMailAccountHelper")
  End Sub

  Public Sub New(objectInstance As Object)
		MyBase.New(objectInstance)
	End Sub

  Public Function GetMyAccounts() As List(Of EMailAccountInfo)
    Dim models As ICollection = CType(MyBase.ExecuteMethod("GetMyAccounts", Nothing), ICollection)

    Dim rc As List(Of EMailAccountInfo) = New List(Of EMailAccountInfo)(models.Count)


    For Each model As Object In models
      rc.Add(New EMailAccountInfo(model))
    Next
    Return rc
  End Function
  Public Function GetMyAccounts(IncludeSendOnlyAccounts As Boolean) As List(Of EMailAccountInfo)
    ' Same conversion as the parameterless overload, but the flag is forwarded to the wrapped
    ' GetMyAccounts.
    Dim models As ICollection = CType(MyBase.ExecuteMethod("GetMyAccounts", New Object() {IncludeSendOnlyAccounts}), ICollection)

    Dim rc As List(Of EMailAccountInfo) = New List(Of EMailAccountInfo)(models.Count)


    For Each model As Object In models
      rc.Add(New EMailAccountInfo(model))
    Next
    Return rc
  End Function

End Class

''' <summary>
''' Snapshots the wrapped account's values at construction. Active and Address hide the base
''' read-only properties and Description overrides the base one, so later sets change only these
''' fields and not the wrapped object.
''' </summary>
Public Class AccountInfo
  Inherits EMailAccountInfo

  Public Sub New(instance As Object)
    MyBase.New(instance)

    locAdresse = MyBase.Address
    locDescription = MyBase.Description
    locAktiv = MyBase.Active
  End Sub

  ''' <summary>
  ''' The implicit base constructor creates a fresh wrapped EMailAccountInfo, and its current values
  ''' are copied as starting values.
  ''' </summary>
  Public Sub New()
    locAdresse = MyBase.Address
    locDescription = MyBase.Description
    locAktiv = MyBase.Active
  End Sub

  Private locAktiv As Boolean
  Public Property Active() As Boolean
    Get
      Return locAktiv
    End Get
    Set(ByVal value As Boolean)
      locAktiv = value
    End Set
  End Property

  Private locDescription As String
  Public Overrides Property Description() As String
    Get
      Return locDescription
    End Get
    Set(ByVal value As String)
      locDescription = value
    End Set
  End Property

  Private locAdresse As String
  Public Property Address() As String
    Get
      Return locAdresse
    End Get
    Set(ByVal value As String)
      locAdresse = value
    End Set
  End Property

End Class

''' <summary>
''' Each property reads or writes the wrapped object's property of the same name through
''' NetReflection.PropertyValue.
''' </summary>
Public Class EMailAccountInfo
	Inherits NetReflection
	Public Sub New()
    MyBase.New(RARuntime.Instance.RAPlatz.sNETProgramDir.CombinePath("talrevik.central.Mail.dll"), "talrevik.central.Mail.MailAccount.EMailAccountInfo")
  End Sub

  Public Sub New(objectInstance As Object)
		MyBase.New(objectInstance)
	End Sub

  Public Property Key() As String
    Get
      Return CType(MyBase.PropertyValue("Key"), String)
    End Get
    Set(ByVal value As String)
      MyBase.PropertyValue("Key") = value
    End Set
  End Property

	Public Overridable Property Description() As String
		Get
			Return CType(MyBase.PropertyValue("Description"), String)
		End Get
    Set(ByVal value As String)
      MyBase.PropertyValue("Description") = value
    End Set
  End Property

	Public Overridable ReadOnly Property Address() As String
    Get
      Return CType(MyBase.PropertyValue("Address"), String)
    End Get
  End Property

  Public ReadOnly Property Active As Boolean
    Get
      Return CType(MyBase.PropertyValue("Active"), Boolean)
    End Get
  End Property

End Class

Friend Class EMailMappingInfo

	Inherits NetReflection
	Public Sub New()
    MyBase.New(RARuntime.Instance.RAPlatz.sNETProgramDir.CombinePath("talrevik.central.Mail.dll"), "talrevik.central.Mail.MailAccount.EMailMappingInfo")
  End Sub

  Public Sub New(objectInstance As Object)
		MyBase.New(objectInstance)
	End Sub

	Public Property Target() As EMailAccountMappingTarget
		Get
			' The value read by reflection is cast to EMailAccountMappingTarget.
			Return CType(MyBase.PropertyValue("Target"), EMailAccountMappingTarget)
		End Get
		Set(value As EMailAccountMappingTarget)
			MyBase.PropertyValue("Target") = value
		End Set
	End Property

End Class

' Commands test networking helpers against loopback endpoints only. FreePort gets an unused port
' from the OS, and Serve runs an HttpListener on such a port in a background thread that answers
' each request with a string computed from it; net-http and net-online use it as their server.
' net-udp sends one text twice, first between two UdpCommunicator instances with an event and a
' wait handle, then between plain UdpClients through UdpHelper. The two SOAP commands point the
' client factories' static endpoint at a free port where no server has been started, and print
' what the adapters return or throw.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports talrevik.central.net.common
Imports talrevik.central.net.Http
Imports talrevik.central.net.selvolio
Imports talrevik.central.net.selvolio.abo_funcs
Imports talrevik.central.net.selvolio.rarckdnr
Imports talrevik.central.net.Udp

''' <summary>Commands of 022_talrevikcentralnet: HTTP, UDP, online check, MAC address and the SOAP clients, all on this machine (127.0.0.1).</summary>
Public Module Cmd022

    ''' <summary>A free TCP port on 127.0.0.1.</summary>
    Private Function FreePort() As Integer
        ' Port 0 lets the OS pick a free port; the listener stops at once, so the port is only
        ' known to be free at that moment and could be taken again before it is used.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return port
    End Function

    ''' <summary>Starts a loopback HTTP server that answers every request with answer(request); returns its base URL.</summary>
    Private Function Serve(answer As Func(Of HttpListenerRequest, String)) As String
        Dim url = "http://127.0.0.1:" & FreePort() & "/"
        Dim listener As New HttpListener()
        listener.Prefixes.Add(url)
        listener.Start()
        Dim t As New Thread(Sub()
                                ' IsBackground below lets the process exit while this thread is
                                ' still blocked in GetContext.
                                While listener.IsListening
                                    Dim ctx = listener.GetContext()
                                    ' Each response body is the UTF-8 encoding of answer's string;
                                    ' no status code or content type is set, so the listener's
                                    ' defaults apply.
                                    Dim bytes = System.Text.Encoding.UTF8.GetBytes(answer(ctx.Request))
                                    ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
                                    ctx.Response.Close()
                                End While
                            End Sub)
        t.IsBackground = True
        t.Start()
        Return url
    End Function

    <Command("net-http", "<GET|POST> [data] [async]  HTTP request to a loopback server that echoes it (HttpHandler.Navigate / NavigateAsync)")>
    Public Function NetHttp(args As String()) As Integer
        Need(args, 1, "net-http <GET|POST> [data] [async]")
        ' The echo returns method, path with query, the X-Akte header and the body, e.g. 'POST
        ' /akte?nr=12 12/26 data' for a POST with data 'data'.
        Dim url = Serve(Function(r) r.HttpMethod & " " & r.Url.PathAndQuery & " " & r.Headers("X-Akte") & " " & New StreamReader(r.InputStream, r.ContentEncoding).ReadToEnd())
        Dim p As New NavigateParams() With {.RequestURL = url & "akte?nr=12", .RequestMethod = args(0), .Timeout = 5000}
        If args.Length > 1 Then p.RequestData = args(1)
        p.RequestHeaders.Add("X-Akte", "12/26")
        Dim handler As New HttpHandler()
        ' In async mode, completion is signalled by the event handler and this thread waits up to
        ' 10 seconds for it.
        If args.Length > 2 AndAlso args(2) = "async" Then
            Dim done As New ManualResetEvent(False)
            Dim result As NavigationCompletedEventArgs = Nothing
            AddHandler handler.NavigateAsyncCompleted, Sub(s, e)
                                                           result = e
                                                           done.Set()
                                                       End Sub
            handler.NavigateAsync(p)
            done.WaitOne(10000)
            Console.WriteLine("NavigateAsyncCompleted: success=" & result.Success & " url=" & result.Url & " response=" & result.Response)
            Return If(result.Success, 0, 1)
        End If
        Console.WriteLine("Response: " & handler.Navigate(p))
        Return 0
    End Function

    <Command("net-udp", "<port> <text>  UDP message on 127.0.0.1 (UdpCommunicator, then UdpHelper)")>
    Public Function NetUdp(args As String()) As Integer
        Need(args, 2, "net-udp <port> <text>")
        Dim port = CInt(args(0))
        Dim received As UdpMessage = Nothing
        Dim done As New ManualResetEvent(False)
        ' The sender binds port+1, so both port and port+1 must be free on this machine.
        Using receiver As New UdpCommunicator(port), sender As New UdpCommunicator(port + 1)
            ' The handler may run on another thread; the ManualResetEvent hands the message over
            ' to this one.
            AddHandler receiver.MessageReceived, Sub(s, e)
                                                     received = e.UdpMessage
                                                     done.Set()
                                                 End Sub
            sender.SendMessage(args(1), New IPEndPoint(IPAddress.Loopback, port))
            ' If no message arrives within 5 seconds, received stays Nothing and the command
            ' returns 1.
            done.WaitOne(5000)
            Console.WriteLine("UdpCommunicator received: " & If(received Is Nothing, "(nothing)", received.ToString()))
        End Using
        ' The second test binds port again, after the first Using block has disposed both
        ' communicators.
        Using server As New UdpClient(New IPEndPoint(IPAddress.Loopback, port)), client As New UdpClient()
            client.Connect(IPAddress.Loopback, port)
            UdpHelper.SendUdp(client, args(1))
            ' from starts as Any:0 and is printed after ReceiveUdp has used it.
            Dim from As New IPEndPoint(IPAddress.Any, 0)
            Console.WriteLine("UdpHelper received: " & UdpHelper.ReceiveUdp(server, from) & " from " & from.ToString())
        End Using
        ' Only the UdpCommunicator test decides the exit code.
        Return If(received Is Nothing, 1, 0)
    End Function

    <Command("net-online", "[isonline-body|-]  online checks against a loopback server answering the body (- : no server, offline)")>
    Public Function NetOnline(args As String()) As Integer
        ' The default body is '1'; '-' leaves the chosen port without a server, so the checks meet
        ' a closed port.
        Dim body = If(args.Length > 0, args(0), "1")
        Dim url = If(body = "-", "http://127.0.0.1:" & FreePort() & "/", Serve(Function(r) body))
        ' All four OnlineState settings point at the same loopback address: the isonline script,
        ' the base URL, and the host and port for the TCP check.
        OnlineState.IsOnlineUrl = url & "scripts/isonline.asp"
        OnlineState.WebRequestUrl = url
        OnlineState.TcpHost = "127.0.0.1"
        OnlineState.TcpPort = New Uri(url).Port
        Try
            Console.WriteLine("Is_Online: " & OnlineState.Is_Online())
        Catch ex As Exception
            ' The inner exception's message is shown when there is one, otherwise the outer
            ' message.
            Console.WriteLine("Is_Online: " & ex.GetType().Name & ": " & If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ex.Message))
        End Try
        Console.WriteLine("IsOnlineTcpConnect: " & OnlineState.IsOnlineTcpConnect())
        Console.WriteLine("IsOnlineWebRequest: " & OnlineState.IsOnlineWebRequest())
        Return 0
    End Function

    <Command("net-mac", "  this machine's MAC address (NetworkInterfaceUtil.GetMacAddress)")>
    Public Function NetMac(args As String()) As Integer
        Dim address = NetworkInterfaceUtil.GetMacAddress()
        ' Nothing from GetMacAddress is reported as no adapter being up.
        Console.WriteLine("MAC: " & If(address Is Nothing, "(no Ethernet or Wi-Fi adapter up)", address.ToString()))
        Return 0
    End Function

    <Command("net-abo", "<product> <rmo-number> <password> [kdnr]  subscription check and user info (AboFuncsAdapter) against the service's address on this machine")>
    Public Function NetAbo(args As String()) As Integer
        Need(args, 3, "net-abo <product> <rmo-number> <password> [kdnr]")
        ' The https endpoint uses a free port on which no server has been started here.
        abo_funcs_ClientFactory.EndpointUrl = "https://127.0.0.1:" & FreePort() & "/rae_net/store/ws/abo_funcs.asmx"
        Console.WriteLine("Endpoint: " & abo_funcs_ClientFactory.EndpointUrl)
        Try
            Dim info = AboFuncsAdapter.IstProduktAbonniert(args(0), args(1), args(2))
            Console.WriteLine("IstProduktAbonniert: " & info.ProductKey & " subscribed=" & info.IsSubscribed & " error=" & info.ErrorCode & " " & info.ErrorText)
        Catch ex As Exception
            Console.WriteLine("IstProduktAbonniert: " & ex.GetType().Name & ": " & If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ex.Message))
        End Try
        Try
            ' Without a fourth argument, an empty customer number is passed.
            Dim user = AboFuncsAdapter.LeseNutzerInfosMitKdNr(args(1), If(args.Length > 3, args(3), ""))
            Console.WriteLine("LeseNutzerInfosMitKdNr: customer=" & user.Customer & " error=" & user.ErrorCode & " " & user.ErrorText)
        Catch ex As Exception
            Console.WriteLine("LeseNutzerInfosMitKdNr: " & ex.GetType().Name & ": " & If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ex.Message))
        End Try
        Return 0
    End Function

    <Command("net-rarc", "<script-pw> <online-id> <online-pw>  customer number and member status (RARC) against the service's address on this machine")>
    Public Function NetRarc(args As String()) As Integer
        Need(args, 3, "net-rarc <script-pw> <online-id> <online-pw>")
        rarckdnr_ClientFactory.EndpointUrl = "https://127.0.0.1:" & FreePort() & "/WS/rarckdnr/rarckdnr.asmx"
        Console.WriteLine("Endpoint: " & rarckdnr_ClientFactory.EndpointUrl)
        ' The same errorText variable is handed to both calls and printed after each one.
        Dim errorText As String = Nothing
        Dim kdNr = RARC.GetRARCKundennummer(args(0), args(1), args(2), errorText)
        Console.WriteLine("GetRARCKundennummer: KdNr='" & kdNr & "' error: " & FirstLine(errorText))
        Dim status = RARC.GetRARCStatus(args(0), args(1), args(2), errorText)
        Console.WriteLine("GetRARCStatus: " & status.UserState.ToString() & " KdNr='" & status.KdNr & "' error: " & FirstLine(errorText))
        Return 0
    End Function

    Private Function FirstLine(text As String) As String
        ' Nothing becomes an empty string and only the first LF-separated line is kept, trimmed;
        ' e.g. 'timeout' & vbCrLf & 'at x' gives 'timeout'.
        Return If(text, "").Split(ControlChars.Lf)(0).TrimEnd()
    End Function
End Module

' Hands out IWebAkteFunctions implementations and reuses returned instances before creating new
' ones. The shared constructor picks the creation route once per process. When 32dms.exe is
' present in the program directory, instances are in-process COM wrapper objects. Otherwise they
' are web-service clients, and the helper server is started first. The start is coordinated across
' processes of the same session by two named mutexes, and the starting process then polls the
' server for up to 20 seconds so that the first calls find it responding.
Imports Selvolio.EAkte.WebAkte.HelperServiceInterfaces.ServiceContract
Imports galvolin.common.contracts
Imports galvolin.common.xptrace
Imports galvolin.common.out
Imports System.Threading

Namespace Data.HelperServiceClient


    Public Class WebAkteFunktionsFactory

        Private Shared _serviceTrace As New XPTrace("WebAkteHlpSvc", XPtraceAssemblyDebug.XPTrace_Tools + XPtraceAssemblyDebug.XPTrace1)

        Private Const _serverName As String = "32dms.exe"
        Private Const _serviceParameter As String = "/p:webaktesvc"

        ''' <summary>
        ''' Set once by the shared constructor to either _Factory_Intern or _Factory_Extern;
        ''' CreateInstance calls it whenever the pool is empty.
        ''' </summary>
        Private Shared _CreateInstance As Func(Of IWebAkteFunctions)
        ''' <summary>
        ''' Pool of instances handed back through PushBack; the last one returned is the first one
        ''' reused.
        ''' </summary>
        Private Shared _InstanceFactory As New Stack(Of IWebAkteFunctions)

        Public Shared Function CreateInstance() As IWebAkteFunctions

            ' An empty pool creates a fresh instance, so PushBack is optional; a pushed instance
            ' is handed out again as it was returned.
            If _InstanceFactory.Count > 0 Then
                Extensions.Trace(Tools.clsDebug, "WebAkteFunktionsFactory", "CreateInstance Pop")
                Return _InstanceFactory.Pop()
            End If

            Extensions.Trace(Tools.clsDebug, "WebAkteFunktionsFactory", "CreateInstance new Instance")
            Return _CreateInstance()
        End Function

        Public Shared Sub PushBack(instance As IWebAkteFunctions)
            _InstanceFactory.Push(instance)
        End Sub
        ''' <summary>
        ''' Runs once, before the first use of any member, so the extern server start happens at
        ''' most once per process and delays the first CreateInstance call until it completes.
        ''' </summary>
        Shared Sub New()
            If IsSelvolioIntern() Then
                _CreateInstance = AddressOf _Factory_Intern
            Else
                _CreateInstance = AddressOf _Factory_Extern
                StartServer()
            End If
        End Sub


        Private Shared Function _Factory_Intern() As IWebAkteFunctions
            _serviceTrace.Monitor("_Factory_Intern")
            Return New Selvolio.EAkte.WebAkte.HelperServiceCOMWrapper.WebAkteFunctions()
        End Function

        Private Shared Function _Factory_Extern() As IWebAkteFunctions
            _serviceTrace.Monitor("_Factory_Extern")
            Return New WebAkteFunktionsPerWebService()
        End Function

        ''' <summary>
        ''' The presence of the server executable in the program directory alone decides between the
        ''' COM wrapper and the web-service route.
        ''' </summary>
        Private Shared Function IsSelvolioIntern() As Boolean
            Return IO.File.Exists(galvolin.common.ramain.StringExtensions.CombinePath(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sNETProgramDir, _serverName))
        End Function


        Private Shared Sub StartServer()

            ' Both mutex names carry the session id, so each Windows session coordinates its own
            ' server start.
            Dim mutexName = $"SELVOLIO_WebAkteHelperServer_{Process.GetCurrentProcess().SessionId}"
            Extensions.Trace(Tools.clsDebug(), "StartServer", $"mutexName=" & mutexName)
            ' This mutex guards the act of starting: only the process that takes it checks for and
            ' starts the server, while other processes skip to the end.
            Dim mutex = New Mutex(False, $"SELVOLIO_StartingWebAkteHelperServer{Process.GetCurrentProcess().SessionId}")
            Dim mutex2 = New Mutex(False, mutexName)
            Dim ok As Boolean = False

            Thread.BeginCriticalRegion()
            Try
                If mutex.TryEnter(0) Then
                    _serviceTrace.Monitor("StartServer", "Trying to start server")
                    Try
                        Try
                            ' Taking and at once releasing the second mutex is a probe; succeeding
                            ' means nobody holds it, which is treated as the server not running
                            ' and sets ok.
                            If mutex2.TryEnter(0) Then
                                mutex2.ReleaseMutex()
                                ok = True
                            End If
                        Catch ex As Exception
                            Tools.ErrorMessage(ex)
                        End Try
                        _serviceTrace.Monitor("StartServer", $"Start Server? {ok}")
                        If ok Then
                            galvolin.common.out.MyFile.StartExecutableInSpoonEnvironment(galvolin.common.ramain.StringExtensions.CombinePath(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sNETProgramDir, _serverName), _serviceParameter)
                            ' The wait follows the launch so that the first web-service calls do
                            ' not run before the server answers.
                            WaitForServer()
                        End If
                    Finally
                        ' Released in Finally so that a failed start still lets another process
                        ' try.
                        mutex.ReleaseMutex()
                    End Try

                End If
            Catch ex As AbandonedMutexException
                ' An abandoned starter mutex is reported and leaves ok False, so the method then
                ' logs the server as already running.
                Tools.ErrorMessage(ex)
            Finally
                Thread.EndCriticalRegion()
            End Try


            If Not ok Then
                _serviceTrace.Monitor("StartServer", "Server already running")
            End If

        End Sub

        Private Shared Sub WaitForServer()
            Tools.EA_DeBug("WaitForServer", "IN")
            ' Polls every 250 ms for at most 20000 ms, roughly 80 checks; a timeout only ends the
            ' wait and raises no error, so callers continue even if the server never answers.
            Dim timeout As Long = 20000
            Dim sw = Stopwatch.StartNew()
            Dim fa As WebAkteFunktionsPerWebService = New WebAkteFunktionsPerWebService()
            Do
                If fa.IsServerResponding() Then Exit Do
                Thread.Sleep(250)
                If sw.ElapsedMilliseconds >= timeout Then
                    Tools.EA_DeBug("WaitForServer", "TIMEOUT")
                    Exit Do
                End If
            Loop
            sw.Stop()
            Tools.EA_DeBug("WaitForServer", "OUT")
        End Sub



    End Class


End Namespace

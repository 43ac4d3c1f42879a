' Starts an external program or document either through Process.Start or through the shell32
' ShellExecute call, and can wait for the program to exit and record its exit code. Callers set
' the properties first: parameters, working directory, window title, first-window handle and the
' two Boolean switches. They then call the first RAExecute, which can skip the start when a
' matching window is found and reports Ok, Already_Exist or Start_Error. The second RAExecute
' chooses how a file is opened: NativeApp reads current-user registry values and the OS name, then
' either calls Process.Start on the file or runs a separate starter executable with the file as
' its argument.
Imports galvolin.common.contracts

Public Class RAclsProgramStart

    Private Structure PROCESS_INFORMATION
        Dim hProcess As Integer
        Dim hThread As Integer
        Dim dwProcessId As Integer
        Dim dwThreadId As Integer
    End Structure


    Private Structure SECURITY_ATTRIBUTES
        Dim nLength As Integer
        Dim lpSecurityDescriptor As Integer
        Dim bInheritHandle As Integer
    End Structure

    Private Structure STARTUPINFO
        Dim cb As Integer
        Dim lpReserved As String
        Dim lpDesktop As String
        Dim lpTitle As String
        Dim dwX As Integer
        Dim dwY As Integer
        Dim dwXSize As Integer
        Dim dwYSize As Integer
        Dim dwXCountChars As Integer
        Dim dwYCountChars As Integer
        Dim dwFillAttribute As Integer
        Dim dwFlags As Integer
        Dim wShowWindow As Short
        Dim cbReserved2 As Short
        Dim lpReserved2 As Byte
        Dim hStdInput As Integer
        Dim hStdOutput As Integer
        Dim hStdError As Integer
    End Structure

    Private Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Integer) As Integer
    Private Declare Function CreateProcess Lib "kernel32" Alias "CreateProcessA" (ByVal lpApplicationName As String, ByVal lpCommandLine As String, ByRef lpProcessAttributes As SECURITY_ATTRIBUTES, ByRef lpThreadAttributes As SECURITY_ATTRIBUTES, ByVal bInheritHandles As Integer, ByVal dwCreationFlags As Integer, ByRef lpEnvironment As Object, ByVal lpCurrentDirectory As String, ByRef lpStartupInfo As STARTUPINFO, ByRef lpProcessInformation As PROCESS_INFORMATION) As Integer
    Private Declare Function GetExitCodeProcess Lib "kernel32" (ByVal hProcess As IntPtr, ByRef lpExitCode As UInteger) As Boolean
    Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hWnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
    Private Declare Function WaitForInputIdle Lib "user32" (ByVal hProcess As Integer, ByVal dwMilliseconds As Integer) As Integer
    Private Declare Function WaitForSingleObject Lib "kernel32" (ByVal hHandle As Integer, ByVal dwMilliseconds As Integer) As Integer
    Private Const mcsEMPTY As String = ""
    Private Const mcsASCII_032 As String = " "
    Private Const mcsASCII_034 As String = """"
    Private Const HWND_DESKTOP As Short = 0
    Private Const STARTF_USESHOWWINDOW As Integer = &H1
    Private Const NORMAL_PRIORITY_CLASS As Integer = &H20
    Private Const INFINITE As Integer = &HFFFFFFFF ' Infinite timeout
    Private Const WAIT_OBJECT_0 As Short = &H0
    Private Const SE_ERR_ACCESSDENIED As Short = &H5
    ''' <summary>
    ''' When True, RAExecute starts the program with Process.Start and can wait for it. When False,
    ''' it goes through ShellExecute, the only path that uses the working directory and the window
    ''' style.
    ''' </summary>
    Private mbUseCreateProcess As Boolean = True
    ''' <summary>
    ''' Used only on the Process.Start path, where it makes RAExecute block until the started
    ''' process ends.
    ''' </summary>
    Private mbWaitForTerminate As Boolean = False
    ''' <summary>
    ''' Together with a non-empty sWindowTitle, a non-zero value here turns on the running-instance
    ''' check in RAExecute.
    ''' </summary>
    Private mlhWndFirst As Integer = 0
    ''' <summary>
    ''' Written only after a waited Process.Start run; otherwise it keeps its previous value, which
    ''' is 0 at first.
    ''' </summary>
    Private mlProcessExitCode As UInteger = 0
    Private msClassName As String = mcsEMPTY
    Private msParameter As String = Nothing
    Private msWindowTitle As String = mcsEMPTY
    Private msWorkingDirectory As String = Nothing

    Public Property bUseCreateProcess() As Boolean
        Get
            Return mbUseCreateProcess
        End Get
        Set(ByVal Value As Boolean)
            mbUseCreateProcess = Value
        End Set
    End Property

    Public Property bWaitForTerminate() As Boolean
        Get
            Return mbWaitForTerminate
        End Get

        Set(ByVal Value As Boolean)
            mbWaitForTerminate = Value
        End Set
    End Property

    Public Property lhWndFirst() As Integer
        Get
            Return mlhWndFirst
        End Get
        Set(ByVal Value As Integer)
            mlhWndFirst = Value
        End Set
    End Property

    Public ReadOnly Property lProcessExitCode() As UInteger
        Get
            Return mlProcessExitCode
        End Get
    End Property

    Public Property sClassName() As String
        Get
            Return msClassName
        End Get
        Set(ByVal Value As String)
            msClassName = Value
        End Set
    End Property

    Public Property sParameter() As String
        Get
            Return msParameter
        End Get
        Set(ByVal Value As String)
            msParameter = Value
        End Set
    End Property

    Public Property sWindowTitle() As String
        Get
            Return msWindowTitle
        End Get
        Set(ByVal Value As String)
            msWindowTitle = Value
        End Set
    End Property

    Public Property sWorkingDirectory() As String
        Get
            Return msWorkingDirectory
        End Get
        Set(ByVal Value As String)
            msWorkingDirectory = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns Already_Exist when the window lookup finds something and Ok when a start succeeded.
    ''' Otherwise it shows a system-modal error box and returns Start_Error.
    ''' </summary>
    Public Function RAExecute(ByVal sProgramName As String, Optional ByVal xWindowStyle As AppWinStyle = AppWinStyle.NormalFocus) As RAPROGRAMSTARTRESULTS
        Dim lprocessId As Integer, lRetValue As Integer, lhProcess As Integer
        Dim sMsg As String
        Dim sTmpProgramName As String
        Dim proc As New Process
        Dim sFunktion As String

        sFunktion = "RAExecute"
        RARuntime.Instance.Trace(XPtraceSysDebug.Starte, sFunktion, sProgramName, xWindowStyle)

        lprocessId = 0
        lRetValue = 0

        ' The lookup runs only with a non-empty title and a non-zero first-window handle. A
        ' non-zero Handle_Window from it counts as an already running program and skips the start.
        If Not String.IsNullOrEmpty(msWindowTitle) And mlhWndFirst <> 0 Then
            Dim cls As New RAclsAppIsRunning
            cls.Handle_FirstWindow = mlhWndFirst
            cls.ClassName = msClassName
            cls.Caption = msWindowTitle
            cls.Activate = True
            cls.Visible = True
            cls.vbApp_Is_Running()
            lprocessId = cls.Handle_Window
        End If

        If lprocessId = 0 Then
            sTmpProgramName = sProgramName

            If mbUseCreateProcess Then
                Try
                    ' sParameter may be Nothing; the working directory and window style are
                    ' ignored on this path.
                    proc = Process.Start(sTmpProgramName, sParameter)
                    lhProcess = proc.Handle
                Catch ex As Exception
                    ' Any failure here, including reading Handle from a Nothing result, leaves the
                    ' handle at 0 and leads to Start_Error below.
                    lhProcess = 0
                End Try

                If lhProcess > 0 Then
                    If mbWaitForTerminate Then
                        ' Waits for the new process to finish initialising, then polls its handle
                        ' every 50 ms. Windows Forms messages are pumped in between so the calling
                        ' UI keeps responding while it waits.
                        WaitForInputIdle(proc.Handle, INFINITE)

                        Do
                            System.Windows.Forms.Application.DoEvents()
                        Loop While WaitForSingleObject(proc.Handle, 50) <> WAIT_OBJECT_0

                        ' The exit code is stored in mlProcessExitCode and exposed through
                        ' lProcessExitCode.
                        GetExitCodeProcess(proc.Handle, mlProcessExitCode)
                        CloseHandle(proc.Handle)
                    End If
                Else
                    ' The last Win32 error code is carried into the error message and the closing
                    ' trace.
                    lRetValue = Err.LastDllError
                End If
            Else
                ' Names containing a space are wrapped in double quotes, so C:\Program Files\x.exe
                ' becomes "C:\Program Files\x.exe".
                If InStr(sTmpProgramName, mcsASCII_032) > 0 Then
                    sTmpProgramName = mcsASCII_034 & sTmpProgramName & mcsASCII_034
                End If
                lhProcess = ShellExecute(0, Nothing, sTmpProgramName, sParameter, msWorkingDirectory, xWindowStyle)

                ' ShellExecute returns a value above 32 on success and an error code otherwise.
                ' Access denied (5) on WIN64 or WIN70 is counted as success by forcing 33. Any
                ' other code, such as 2, goes into lRetValue and zeroes the handle, so the box
                ' shows "Fehler: 2".
                If lhProcess < 33 Then
                    If (p_xWindowsVersion = RAWindowsVersion.WIN64 Or p_xWindowsVersion = RAWindowsVersion.WIN70) And lhProcess = SE_ERR_ACCESSDENIED Then
                        ' Access denied error netzwerkbetrieb
                        lhProcess = 33
                    Else
                        lRetValue = lhProcess
                        lhProcess = 0
                    End If
                End If
            End If

            If lhProcess = 0 Then
                sMsg = "Das Programm " & sProgramName & " kann nicht gestartet werden!"
                ' A non-zero lRetValue converts to True, so the error number is appended only when
                ' one was recorded.
                If lRetValue Then
                    sMsg &= vbCr & "Fehler: " & lRetValue
                End If
                MsgBox(sMsg, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.SystemModal, "Funktion: " & sFunktion)
                RAExecute = RAPROGRAMSTARTRESULTS.Start_Error
            Else
                RAExecute = RAPROGRAMSTARTRESULTS.Ok
            End If
        Else
            RAExecute = RAPROGRAMSTARTRESULTS.Already_Exist
        End If

        ' Traces the result, the recorded error code and the exit code, which stays unchanged
        ' unless a waited run set it.
        RARuntime.Instance.Trace(XPtraceSysDebug.Fertig, sFunktion, RAExecute, lRetValue, mlProcessExitCode)

    End Function

    ''' <summary>
    ''' Returns True only when a start reports success; every start exception is swallowed and
    ''' yields False.
    ''' </summary>
    Public Function RAExecute(filePath As String, startAs As RaExecuteAs) As Boolean

        Dim pr As Boolean = False
        Dim x64 As Boolean = True
        Select Case startAs
            Case RaExecuteAs.NativeApp

                Dim fi As IO.FileInfo
                fi = New IO.FileInfo(filePath)

                Dim app As String = ""
                ' Only .msg and the three spreadsheet extensions, compared in lower case, map to
                ' an application name. Any other extension leaves app empty, so the registry reads
                ' below use the bare base key.
                Select Case fi.Extension.ToLower
                    Case ".msg"
                        app = "Outlook"
                    Case ".xls", ".xlsx", ".csv"
                        app = "Excel"
                End Select
                Dim norm As String = RARegistry.CurrentUser.GetValue(Of String)("Software\SELVOLIO\SELVOLIO\" & app, "NoRmx", "")
                ' x64 stays True, meaning a direct Process.Start, unless NoRmx is "1", the OS name
                ' is exactly "Windows 8.1", or the application's Path value contains "Office15".
                ' Any of these sends the file through the starter executable.
                If Not String.IsNullOrEmpty(norm) AndAlso norm = "1" Then
                    x64 = False
                ElseIf OSVersion.Instance.Name = "Windows 8.1" Then
                    x64 = False
                Else
                    'hole dir pfad 
                    Dim pth As String = RARegistry.CurrentUser.GetValue(Of String)("Software\SELVOLIO\SELVOLIO\" & app, "Path", "")
                    If Not (String.IsNullOrEmpty(pth)) AndAlso pth.Contains("Office15") Then
                        x64 = False
                    End If
                End If

                If x64 Then
                    ' Both branches call this same method with a fixed mode, so NativeApp resolves
                    ' in one extra call and never loops.
                    pr = RAExecute(filePath, RaExecuteAs.Process)
                Else
                    pr = RAExecute(filePath, RaExecuteAs.RuntimeController)
                End If

            Case RaExecuteAs.RuntimeController

                ' The starter path is built from the Exera value. An empty value leaves strStarter
                ' empty, so the start below throws and the method returns False.
                Dim strStarter As String = RARegistry.CurrentUser.GetValue(Of String)("Software\SELVOLIO\SELVOLIO\Global\", "Exera", "")
                If Not String.IsNullOrEmpty(strStarter) Then
                    ' x:\ra\winexe\exe\rmx.officestarter.exe =>  xxx:\yra\ra\winexe\exe\rmx.officestarter.exe
                    If Not strStarter.ToLower.Contains("\ra") Then
                        strStarter = strStarter.CombinePath("ra")
                    End If
                    strStarter = strStarter.CombinePath("Winexe").CombinePath("exe")
                    strStarter = strStarter.CombinePath("rmx.officestarter.exe")
                    ' If the built path does not exist, the starter is taken from the local
                    ' install drive instead.
                    If RARuntime.Instance.RAFileExist(strStarter) = 0 Then
                        strStarter = RARuntime.Instance.RAPlatz.sLocalInstallDrive.CombinePath("Winexe\exe\rmx.officestarter.exe")
                    End If
                End If

                Dim p As New Process
                Try
                    ' Shell execute is turned off so the starter runs directly and CreateNoWindow
                    ' takes effect; filePath becomes its whole argument string.
                    p.StartInfo.UseShellExecute = False
                    p.StartInfo.FileName = strStarter
                    p.StartInfo.Arguments = filePath
                    p.StartInfo.CreateNoWindow = True
                    pr = p.Start
                Catch ex As Exception

                End Try

            Case RaExecuteAs.Process
                Try
                    ' Opens the file through the shell with its associated program. A Nothing
                    ' result, which Process.Start gives when no new process is started, returns
                    ' False.
                    Return Process.Start(filePath) IsNot Nothing
                Catch ex As Exception
                End Try

        End Select

        Return pr

    End Function

End Class

' Finds out whether Word, Excel, PowerPoint or Outlook is installed and where, returning the
' executable path and major version through ByRef arguments, and picks a PDF conversion engine per
' Office program from that. IsApplicationInstalled routes each program to a ProgID search that
' first tries the App Paths registry keys and then the COM class registration of the ProgID. That
' search runs through the user query first and through the machine query second. Word goes through
' GetActiveInstalledWordApplication, which first tries a version-specific ProgID derived from the
' configured word processor interface. The three engine properties run this detection once and
' keep the result in shared fields.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Text.RegularExpressions
Imports galvolin.common.ramain
Imports galvolin.common.contracts

Namespace RMEnvironment

    Public Class MSOffice

        Public Enum Applications
            MSWord
            MSExcel
            MSPowerPoint
            MSOutlook
        End Enum

        ''' <summary>
        ''' Cached engine choices where Undefined means detection has not run yet; each property
        ''' below replaces it on first read, so later reads skip the registry.
        ''' </summary>
        Private Shared _WordPDFConversionEngine As PDFConversionEngine = PDFConversionEngine.Undefined
        Private Shared _ExcelPDFConversionEngine As PDFConversionEngine = PDFConversionEngine.Undefined
        Private Shared _PowerPointPDFConversionEngine As PDFConversionEngine = PDFConversionEngine.Undefined

        Public Enum PDFConversionEngine
            Undefined = 0

            ''' <summary>
            ''' Chosen by the engine properties below whenever the matching Office program is
            ''' detected, except for PowerPoint when RADat(680) contains an A.
            ''' </summary>
            Application = 1

            ''' <summary>
            ''' PDFTron erlaubt die Konvertierung von Dokumentenformaten wo Office nicht geht. Aktuell nur PowerPoint!
            ''' </summary>
            PDFTron = 2

            ''' <summary>
            ''' Bei RMEnterprise kann man explizit den TXtextControl benutzen, ansonsten wird er standardmäßig benutzt, wenn  Word nicht installiert ist
            ''' </summary>
            TxTextControl = 3

            ''' <summary>
            ''' Dieser Zustand bedeutet, dass weder ein 'echtes' Office noch der integrierte Konverter verwendet werden kann.
            ''' </summary>
            NotAvailable = 4
        End Enum

        ''' <summary>
        ''' Prüft, ob eine Microsoft Officeanwendung auf dem Rechner installiert ist.<br></br>
        ''' </summary>
        ''' <remarks>
        ''' Code-Ersatz für winmacros
        ''' </remarks>
        Public Shared Function IsApplicationInstalled(app As Applications, ByRef executablepath As String, ByRef version As String) As Boolean
            If Trace.clsDebug.RADebugFlag(XPtraceSysDebug.cKERN) Then Trace.clsDebug.Monitor("IsApplicationInstalled", app.ToString)

            Select Case app
                Case Applications.MSExcel
                    Return IsOfficeProgrammInstalled("Excel.Application", executablepath, version)

                Case Applications.MSOutlook
                    Return IsOfficeProgrammInstalled("Outlook.Application", executablepath, version)

                Case Applications.MSPowerPoint
                    Return IsOfficeProgrammInstalled("PowerPoint.Application", executablepath, version)

                Case Applications.MSWord
                    ' Word counts as installed only when some Word ProgID resolves and no file
                    ' exists at c:\EAHideWord; creating that file makes Word look absent, so the
                    ' Word engine property falls back to TxTextControl.
                    Return (Not String.IsNullOrEmpty(GetActiveInstalledWordApplication(executablepath, version))) AndAlso (Not File.Exists("c:\EAHideWord"))

                Case Else
                    ' Reached only for values outside the four enum members, for example a cast
                    ' integer; it logs the exit and reports not installed with the ByRef arguments
                    ' untouched.
                    If Trace.clsDebug.RADebugFlag(XPtraceSysDebug.cDebugEntry) Then Trace.clsDebug.Monitor("IsApplicationInstalled")
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' Prüft, ob eine Microsoft Officeanwendung auf dem Rechner installiert ist.<br></br>
        ''' </summary>
        ''' <remarks>
        ''' Code-Ersatz für winmacros
        ''' </remarks>
        Public Shared Function IsApplicationInstalled(app As Applications) As Boolean
            ' Overload for callers that need only the yes/no answer; the path and version found
            ' are discarded.
            Dim executablepath As String = String.Empty
            Dim version As String = String.Empty
            Return IsApplicationInstalled(app, executablepath, version)
        End Function

        ''' <summary>
        ''' Lets the ProgID search run unchanged against either the user or the machine registry
        ''' query.
        ''' </summary>
        Private Delegate Function GetValueFromRegistry(reg As RAclsRegistry, Key As String, ValueName As String) As String

        Private Shared Function GetValueFromRegistry_User(reg As RAclsRegistry, Key As String, ValueName As String) As String
            Dim sTemp As String = String.Empty
            ' A zero result means the query succeeded. Trailing NUL characters are then stripped,
            ' so Word.Application.16 followed by two NUL characters becomes Word.Application.16.
            ' On any other result sTemp is passed on as the query left it.
            Dim res As Integer = reg.QueryUserInformationString(Key, ValueName, sTemp)
            If res = 0 Then
                If sTemp IsNot Nothing Then
                    While sTemp.EndsWith(Convert.ToChar(0), StringComparison.Ordinal)
                        sTemp = sTemp.Substring(0, sTemp.Length - 1)
                    End While
                End If
            End If

            Return sTemp.RANoNothing
        End Function

        Private Shared Function GetValueFromRegistry_LocalMachine(reg As RAclsRegistry, Key As String, ValueName As String) As String
            Dim sTemp As String = String.Empty
            ' Same steps as the user variant but through the machine query; the two must stay in
            ' step because the search calls whichever one it was handed.
            Dim res As Integer = reg.QueryMachineInformationString(Key, ValueName, sTemp)
            If res = 0 Then
                If sTemp IsNot Nothing Then
                    While sTemp.EndsWith(Convert.ToChar(0), StringComparison.Ordinal)
                        sTemp = sTemp.Substring(0, sTemp.Length - 1)
                    End While
                End If
            End If

            Return sTemp.RANoNothing
        End Function

        Private Shared Function IsOfficeProgrammInstalled(reg As RAclsRegistry, f As GetValueFromRegistry,
                                                   sApplication As String, ByRef executablepath As String, ByRef version As String) As Boolean
            If Trace.clsDebug.RADebugFlag(XPtraceSysDebug.cKERN) Then Trace.clsDebug.Monitor("Helper.IsOfficeProgrammInstalled", sApplication)

            Dim bRet As Boolean = False

            Try
                Dim filename As String = String.Empty
                ' Digits and trailing dots are removed so that versioned ProgIDs map to the same
                ' executable: Word.Application.14 becomes Word.Application. and then
                ' Word.Application, giving Winword.exe. An unknown ProgID leaves filename empty.
                Dim appPattern As String = Regex.Replace(sApplication, "\d", "").TrimEnd(CType(".", Char))
                Select Case appPattern
                    Case "Outlook.Application"
                        filename = "Outlook.exe"
                    Case "Word.Application"
                        filename = "Winword.exe"
                    Case "Excel.Application"
                        filename = "Excel.exe"
                    Case "PowerPoint.Application"
                        filename = "Powerpnt.exe"
                End Select

                Dim rootKey As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\" & filename
                Dim rootKey2 As String = "SOFTWARE\WOW6432Node\Microsoft\Windows\CurrentVersion\App Paths\" & filename

                ' The default value of the App Paths key holds the full executable path. If the
                ' key is missing, the null-conditional chain yields Nothing, and the WOW6432Node
                ' copy used by 32-bit registrations is tried next.
                executablepath = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(rootKey)?.GetValue("", "").ToString()
                If String.IsNullOrEmpty(executablepath) Then
                    executablepath = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(rootKey2)?.GetValue("", "").ToString()
                End If

                ' The major part of the file version becomes the version, so a file version of
                ' 16.0.x gives 16.
                If Not String.IsNullOrEmpty(executablepath) And File.Exists(executablepath) Then
                    Dim fvi As FileVersionInfo = FileVersionInfo.GetVersionInfo(executablepath)
                    version = CStr(fvi.FileMajorPart)
                End If

                ' A non-empty version ends the search successfully here; the later steps run only
                ' when App Paths gave no usable file.
                If Not String.IsNullOrEmpty(version) Then
                    bRet = True
                    Return True
                End If

                ' Second attempt: the key's Path value holds a folder, and the executable name is
                ' appended to it as is. CreateSubKey opens the key read-only and creates it if
                ' absent. If the resulting file does not exist, GetVersionInfo throws and the
                ' Catch below ends the search with False.
                Using baseKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\App Paths\" & filename, False)
                    If baseKey IsNot Nothing Then
                        executablepath = CStr(baseKey.GetValue("Path", ""))
                        If Not String.IsNullOrEmpty(executablepath) Then
                            executablepath = executablepath & filename
                            Dim fvi As FileVersionInfo = FileVersionInfo.GetVersionInfo(Path.Combine(executablepath))
                            version = CStr(fvi.FileMajorPart)
                        End If
                    End If
                End Using

                If Not String.IsNullOrEmpty(executablepath) And Not String.IsNullOrEmpty(version) Then
                    bRet = True
                    Return True
                End If

                ' Last attempt, through the COM registration: the ProgID's CLSID value is read
                ' with the delegate, then the LocalServer32 value of that CLSID.
                reg.Company = "Classes"
                reg.ProductName = sApplication
                Dim sValue As String = f.Invoke(reg, "CLSID", "")
                If Not String.IsNullOrEmpty(sValue) Then

                    reg.ProductName = "CLSID\" & sValue
                    sValue = f.Invoke(reg, "LocalServer32", "").ToLower()
                    If Not String.IsNullOrEmpty(sValue) Then
                        ' The lowercased command line is cut just after the first .exe to drop any
                        ' switches, so c:\office\winword.exe /automation becomes
                        ' c:\office\winword.exe.
                        Dim iPos As Integer = sValue.IndexOf(".exe")
                        executablepath = sValue.Substring(0, iPos + 4)
                        ' Success in this branch rests only on the file existing; a missing file
                        ' clears executablepath.
                        bRet = (RARuntime.Instance.RAFileExist(executablepath) <> 0)
                        If Not bRet Then executablepath = String.Empty
                        If bRet Then
                            ' version
                            reg.ProductName = sApplication
                            ' The version is the text after the last dot of the ProgID's CurVer
                            ' value, so Word.Application.16 gives 16. Without a dot the version is
                            ' left unchanged and the result stays True.
                            sValue = f.Invoke(reg, "CurVer", "")
                            If Not String.IsNullOrEmpty(sValue) Then
                                If sValue.Contains(".") Then
                                    version = sValue.Substring(sValue.LastIndexOf(".") + 1)
                                End If
                            End If
                        End If

                    End If

                End If

            Catch ex As Exception
                ' Any exception is logged and swallowed. The method then returns bRet as it stood,
                ' which is False unless the COM branch had already confirmed the file.
                If Trace.clsDebug.RADebugFlag(XPtraceSysDebug.cDebugErrors) Then Trace.clsDebug.Monitor("Helper.IsOfficeProgrammInstalled", ex.Message)
            Finally
                If Trace.clsDebug.RADebugFlag(XPtraceSysDebug.cDebugEntry) Then Trace.clsDebug.Monitor("Helper.IsOfficeProgrammInstalled", If(bRet, "Installed", "Not Installed"))
            End Try

            Return bRet
        End Function

        ''' <summary>
        ''' The user query is tried first and the machine query only when that fails, both sharing
        ''' one RAclsRegistry. The App Paths steps do not use the delegate, so the second call
        ''' repeats them unchanged.
        ''' </summary>
        Private Shared Function IsOfficeProgrammInstalled(sApplication As String, ByRef executablepath As String, ByRef version As String) As Boolean
            ' ersteller für Helper.IsOfficeProgrammInstalled um beide aufrufe in der projektdatei abzubilden
            Dim reg As RAclsRegistry = New RAclsRegistry()
            If Not IsOfficeProgrammInstalled(reg, AddressOf GetValueFromRegistry_User, sApplication, executablepath, version) Then
                Return IsOfficeProgrammInstalled(reg, AddressOf GetValueFromRegistry_LocalMachine, sApplication, executablepath, version)
            End If
            Return True
        End Function

        ''' <summary>
        ''' Liefert den Namen der entsprechenden Word-Anwendung (RA-Version vor 5.4, sonst z.B. "Word.Application.14")
        ''' </summary>
        ''' <remarks>
        ''' Code-Ersatz für winmacros
        ''' </remarks>
        Public Shared Function GetActiveInstalledWordApplication(ByRef executablepath As String, ByRef version As String) As String
            If Trace.clsDebug.RADebugFlag(XPtraceSysDebug.cKERN) Then Trace.clsDebug.Monitor("GetActiveInstalledWordApplication", RARuntime.Instance.RAPlatz.sWWSchnittstelle)

            Try
                Dim developmentName As String = "Word.Application"
                ' The configured word processor interface number picks a versioned ProgID only
                ' above 19. The number minus 12 is the ProgID suffix, so 28 gives
                ' Word.Application.16, while 27 is treated as 26 and gives Word.Application.14.
                Dim applicationVersion As Integer = RARuntime.Instance.RAPlatz.sWWSchnittstelle.RAToInteger(0)
                ' Word Special
                If applicationVersion > 19 Then
                    ' Conversion zu OfficeVersion
                    If applicationVersion = 27 Then applicationVersion = 26
                    Dim Test As String = developmentName + "." + (applicationVersion - 12).ToString
                    If IsOfficeProgrammInstalled(Test, executablepath, version) Then
                        Return Test
                    End If
                End If
                ' If the versioned ProgID is not found, or no version above 19 was configured, the
                ' generic ProgID is tried. The result is the ProgID that matched or an empty
                ' string; exceptions are logged and rethrown.
                If IsOfficeProgrammInstalled(developmentName, executablepath, version) Then
                    Return developmentName
                End If
                Return String.Empty
            Catch ex As Exception
                Trace.ErrorMessage(ex, True)
                Throw
            Finally
                If Trace.clsDebug.RADebugFlag(XPtraceSysDebug.cDebugEntry) Then Trace.clsDebug.Monitor("GetActiveInstalledWordApplication")
            End Try
        End Function

        ''' <summary>
        ''' Returns the configured Word path from sWPath, cut at its first slash through RAMid,
        ''' trimmed and stripped of double quotes. Only when no path is configured does it probe
        ''' Word versions 14 down to 9, append WINWORD.EXE and fill executablepath and version.
        ''' Otherwise both ByRef arguments are left untouched.
        ''' </summary>
        Private Shared Function GibWinwordPfad(ByRef executablepath As String, ByRef version As String) As String
            Dim sWWPath As String = RARuntime.Instance.RAPlatz.sWPath

            Try
                If Not String.IsNullOrEmpty(sWWPath) Then

                    Dim pos As Integer = sWWPath.IndexOf("/")
                    If pos >= 0 Then sWWPath = sWWPath.RAMid(1, pos - 1).Trim
                    sWWPath = sWWPath.Replace(Convert.ToChar(34), String.Empty)
                End If


                If String.IsNullOrEmpty(sWWPath) Then
                    ' version is set before each probe so that it names the one that matched; when
                    ' none match it is reset to empty below.
                    version = "14"
                    sWWPath = GetWordProgramPath(14) 'Office 2010
                    If String.IsNullOrEmpty(sWWPath) Then
                        version = "12"
                        sWWPath = GetWordProgramPath(12) 'Office 2007
                        If String.IsNullOrEmpty(sWWPath) Then
                            version = "11"
                            sWWPath = GetWordProgramPath(11) 'Office 2003
                            If String.IsNullOrEmpty(sWWPath) Then
                                version = "10"
                                sWWPath = GetWordProgramPath(10) 'Office XP
                                If String.IsNullOrEmpty(sWWPath) Then
                                    version = "9"
                                    sWWPath = GetWordProgramPath(9) 'Office 2000
                                End If
                            End If
                        End If
                    End If

                    If Not String.IsNullOrEmpty(sWWPath) Then
                        sWWPath = RARuntime.Instance.RAAddBackSlash(sWWPath) & "WINWORD.EXE"
                    Else
                        version = String.Empty
                    End If

                    executablepath = sWWPath
                End If

                Return sWWPath

            Catch ex As Exception
                Trace.ErrorMessage(ex, True)
                Return String.Empty
            End Try
        End Function

        Private Shared Function GetWordProgramPath(version As Long) As String
            Dim Result As String
            Dim lResult As Long = 0
            Dim Value As String = String.Empty
            ' Str puts a leading space before positive numbers, so Trim is needed: version 14
            ' gives the key 14.0\Word\Options.
            Dim Key As String = Trim(Str(version)) & ".0\" & "Word\Options"
            Dim r As RAclsRegistry

            ' With On Error Resume Next any failure is skipped. If the query fails, Result is
            ' never assigned and Nothing is returned, which callers test with IsNullOrEmpty.
            On Error Resume Next

            r = New RAclsRegistry()
            With r
                .Company = "Microsoft"
                .ProductName = "Office"
                lResult = .QueryUserInformationString(Key, "PROGRAMDIR", Value)
                If (lResult = 0) Then
                    Result = Value
                End If
            End With
            r = Nothing

            Return Result
        End Function

        Public Shared ReadOnly Property WordPDFConversionEngine() As PDFConversionEngine
            Get
                ' Word present selects the application; otherwise the TxTextControl converter is
                ' used, so this property never returns NotAvailable.
                If _WordPDFConversionEngine = PDFConversionEngine.Undefined Then
                    'Prüfen ob Word verfügbar ist
                    If RMEnvironment.MSOffice.IsApplicationInstalled(RMEnvironment.MSOffice.Applications.MSWord) Then
                        _WordPDFConversionEngine = PDFConversionEngine.Application
                    Else
                        _WordPDFConversionEngine = PDFConversionEngine.TxTextControl
                    End If
                End If
                Return _WordPDFConversionEngine
            End Get
        End Property

        Public Shared ReadOnly Property ExcelPDFConversionEngine() As PDFConversionEngine
            Get
                ' Excel has no fallback converter, so without Excel the result is NotAvailable.
                If _ExcelPDFConversionEngine = PDFConversionEngine.Undefined Then
                    'Prüfen ob Excel verfügbar ist
                    If RMEnvironment.MSOffice.IsApplicationInstalled(RMEnvironment.MSOffice.Applications.MSExcel) Then
                        _ExcelPDFConversionEngine = PDFConversionEngine.Application
                    Else
                        _ExcelPDFConversionEngine = PDFConversionEngine.NotAvailable
                    End If
                End If
                Return _ExcelPDFConversionEngine
            End Get
        End Property

        Public Shared ReadOnly Property PowerPointPDFConversionEngine() As PDFConversionEngine
            Get
                If _PowerPointPDFConversionEngine = PDFConversionEngine.Undefined Then
                    'Prüfen ob PowerPoint verfügbar ist
                    If RMEnvironment.MSOffice.IsApplicationInstalled(RMEnvironment.MSOffice.Applications.MSPowerPoint) Then
                        ' PDFTron is chosen only when PowerPoint is installed and RADat(680)
                        ' contains an A; without PowerPoint the result is NotAvailable regardless
                        ' of that flag.
                        If RARuntime.Instance.RADat(680).Contains("A") Then
                            _PowerPointPDFConversionEngine = PDFConversionEngine.PDFTron
                        Else
                            _PowerPointPDFConversionEngine = PDFConversionEngine.Application
                        End If
                    Else
                        _PowerPointPDFConversionEngine = PDFConversionEngine.NotAvailable
                    End If
                End If
                Return _PowerPointPDFConversionEngine
            End Get
        End Property

    End Class

End Namespace

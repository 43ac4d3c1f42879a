' Provides a single shared object for the desktop runtime that reads and writes the fixed
' 20-character parameter records of the pool's "datum" files, finds the data, pool and executable
' paths in the registry, and offers small path and string helpers. The two bulk readers,
' Parameter_einlesen and ReadParameters, take one lock and load the pool file and the
' user-numbered file into the dat array. User-local records come from the user file and all other
' records come from the pool file. Single-record reads and writes choose their file the same way,
' using IsLocalUserParameter and, for record 47, the value of record 108. Several methods send
' trace lines to an optional diagnostic logger, which is created only when a debug flag file
' exists at construction.
Imports System
Imports System.Environment
Imports System.Threading
Imports System.Windows.Forms
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Reflection

Imports galvolin.common
Imports galvolin.common.contracts
Imports galvolin.common.desktop

Imports galvolin.common.xptrace
Imports galvolin.common.logging


''' <summary>
''' SELVOLIO allgemeine Tools und Helferfunktionen
''' </summary>
''' <remarks></remarks>
Friend NotInheritable Class RAclsPublic

#Region "public instantiations"

    Friend pclsTrace As New xptrace.XPTrace("RAMAIN", XPtraceAssemblyDebug.NotSet)

    ''' <summary>
    ''' Stays Nothing unless TryInitializeLogger found a flag file. Every TryMonitorInLogFile path
    ''' checks it first, so tracing does nothing while logging is off.
    ''' </summary>
    Private _specialOperationLogger As SpecialOperationLogger = Nothing

#End Region

#Region "Instance members for actually RARuntime"

    ''' <summary>
    ''' Protect thread for reading parameters
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared ReadOnly ReadParameterLockObject As New Object

    ''' <summary>
    ''' create a singleton instance
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared ReadOnly m_Instance As New RAclsPublic

    ''' <summary>
    ''' singleton instance of
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property Instance As RAclsPublic
        Get
            Return RAclsPublic.m_Instance
        End Get
    End Property

#End Region

#Region "New/Init"

    ''' <summary>
    ''' Private, so Instance is the only object. It runs once, when the shared m_Instance
    ''' initializer runs.
    ''' </summary>
    Private Sub New()
        TryInitializeLogger()
    End Sub

#Region "Special logging"

    Private Sub TryInitializeLogger()
        ' Any exception, for example from the registry lookup in GetDatPathIntern or from the log
        ' path, is swallowed, so diagnostics cannot make construction of the singleton fail.
        Try
            ' Diagnostic logging is enabled only by a routines_debug.flg file in
            ' %TEMP%\SELVOLIO\logfiles or in the data path.
            Dim debugFlagFile = Path.Combine(GetDatPathIntern(), "routines_debug.flg")

            If File.Exists(Path.Combine(Path.Combine(Path.Combine(Path.GetTempPath(), "SELVOLIO"), "logfiles"), "routines_debug.flg")) OrElse File.Exists(debugFlagFile) Then
                Dim logPath As String = Factory.LogInfo.LogPath

                _specialOperationLogger = New SpecialOperationLogger(logPath)

                ' Cleanup of old log files runs only when logging is switched on.
                SpecialOperationLogger.TryCleanUp(logPath)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Takes producers instead of strings, so the arguments are formatted only when a logger
    ''' exists. The delegates are invoked in order, and no assembly information is added.
    ''' </summary>
    Public Sub TryMonitorInLogFileEx(ByVal functionName As String, ByVal ParamArray arguments() As Func(Of String))
        If _specialOperationLogger IsNot Nothing Then

            TryMonitorInLogFile(functionName, False, (From func In arguments Select func.Invoke()).ToArray())
        End If
    End Sub

    Public Sub TryMonitorInLogFile(ByVal functionName As String, ByVal ParamArray arguments() As String)
        TryMonitorInLogFile(functionName, False, arguments)
    End Sub

    ''' <summary>
    ''' Builds one pipe-separated message. When RaRuntimeGuid is set, the GUID becomes the log key
    ''' and functionName leads the text. Otherwise functionName is the key and the text starts with
    ''' the first argument. Example: name "F", arguments "In" and "x" give "F | In | x" with a GUID,
    ''' or "In | x" keyed by "F" without one.
    ''' </summary>
    Public Sub TryMonitorInLogFile(ByVal functionName As String, ByVal withAssemblyInfo As Boolean, ByVal ParamArray arguments() As String)
        Try
            If _specialOperationLogger Is Nothing Then
                Return
            End If

            Dim argumentList As New StringBuilder
            Dim guidString As String = String.Empty

            If RaRuntimeGuid <> Guid.Empty Then
                guidString = RaRuntimeGuid.ToString()

                argumentList.Append(functionName)
            End If

            For Each item As String In arguments
                If argumentList.Length = 0 Then
                    argumentList.Append(item)
                Else
                    argumentList.Append(" | " + item)
                End If
            Next

            ' Appends the versions of the entry, calling and executing assemblies. The leading
            ' separator is left out while the message is still empty, so it never starts with " |
            ' ".
            If withAssemblyInfo Then
                Dim separatorString As String = String.Empty

                If argumentList.Length > 0 Then
                    separatorString = " | "
                End If

                argumentList.Append(separatorString + "En=" + SpecialOperationLogger.TryGetVersionInfo(System.Reflection.Assembly.GetEntryAssembly()))
                argumentList.Append(" | Ca=" + SpecialOperationLogger.TryGetVersionInfo(System.Reflection.Assembly.GetCallingAssembly()))
                argumentList.Append(" | Ex=" + SpecialOperationLogger.TryGetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly()))
            End If

            _specialOperationLogger.LogInfo(Me, If(String.IsNullOrEmpty(guidString), functionName, guidString), argumentList.ToString())
        Catch ex As Exception
            ' Failures of logging itself only reach the console, so tracing does not throw into
            ' the caller.
            Console.WriteLine("RAclsPublic.TryMonitorInLogFile ERR:" & ex.Message)
        End Try
    End Sub

#End Region

#End Region

#Region "Implement"

#Region "Path handling"

    ''' <summary>
    ''' The overloads fill in defaults step by step: an empty pool path, which later means the
    ''' current pool, then the current user number, then ParameterScope.NotSet.
    ''' </summary>
    Public Function DatDollar_intern(ByVal parameterNumber As Integer, ByRef parameter As String) As Integer
        Return DatDollar_intern(parameterNumber, parameter, String.Empty)
    End Function

    Public Function DatDollar_intern(ByVal parameterNumber As Integer, ByRef parameter As String, ByVal poolPath As String) As Integer
        Return DatDollar_intern(parameterNumber, parameter, poolPath, mvarlBenutzerNr)
    End Function

    Public Function DatDollar_intern(ByVal parameterNumber As Integer, ByRef parameter As String, ByVal poolPath As String, ByVal userNumber As Integer) As Integer
        Return DatDollar_intern(parameterNumber, parameter, poolPath, userNumber, ParameterScope.NotSet)
    End Function

    ''' <summary>
    ''' read parameter from datum file
    ''' implement special handling for parameter 47 (470),
    ''' implement local and global parameters
    ''' </summary>
    ''' <param name="parameterNumber">number of parameter</param>
    ''' <param name="parameter">the return value</param>
    ''' <param name="poolPath">pool path, default is the current pool path</param>
    ''' <param name="userNumber">valid user number</param>
    ''' <returns>0 for success, otherwise the error number</returns>
    ''' <remarks></remarks>
    Public Function DatDollar_intern(ByVal parameterNumber As Integer, ByRef parameter As String, ByVal poolPath As String, _
                                     ByVal userNumber As Integer, ByVal scope As ParameterScope) As Integer
        Dim newKanal As Short
        ' FileGet on a random-access file with record length 20 fills this 20-space buffer with
        ' exactly one record.
        Dim b As String = New String(" "c, 20)
        Dim datPath As String = String.Empty
        Dim secondDatumString As String = String.Empty
        Dim errorCode As String
        Dim retry As Integer = 1
        Dim open As Boolean = False

        ' Errors jump to DatDollar_Err. It either re-executes the failing statement with Resume or
        ' stores the error and continues with Resume Next.
        On Error GoTo DatDollar_Err

        Err.Clear()

        ' A missing file, or a record beyond the end of the file, yields 0 with an empty
        ' parameter.
        DatDollar_intern = 0
        parameter = ""

        ' User numbers outside 1..250 fall back to the current user, so 0 or 251 reads the current
        ' user's file.
        If userNumber < 1 OrElse userNumber > 250 Then
            userNumber = mvarlBenutzerNr
        End If

        If String.IsNullOrEmpty(poolPath) Then
            poolPath = mvarsPoolPath
        End If

        ' Picks the file-name prefix: empty selects the pool-wide "datum", a number selects
        ' "<n>datum". User-local records, scope UserAndGlobal, and record 47 when record 108 is
        ' "100" or "101" use the user file. Any other scope leaves the prefix empty.
        Select Case scope
            Case ParameterScope.NotSet
                If IsLocalUserParameter(parameterNumber) Then
                    datPath = userNumber.ToString()
                Else
                    'datum.47 Sonderbehandlung
                    Select Case parameterNumber
                        Case 47
                            ' Reads record 108 through a nested call with the same pool and user
                            ' and ignores its return code. If that read fails, the string stays
                            ' empty and record 47 is read from the pool file.
                            DatDollar_intern(108, secondDatumString, poolPath, userNumber)
                            ' 100 und 101 haben Sonderbehandlung
                            If secondDatumString = "100" OrElse secondDatumString = "101" Then
                                ' 2. Satz lesen
                                datPath = userNumber.ToString()
                            End If
                    End Select
                End If
            Case ParameterScope.UserAndGlobal
                datPath = userNumber.ToString()

        End Select

        ' Example: pool P, user 12 and a local record give P\12datum. Otherwise the path is
        ' P\datum.
        datPath = datPath & "datum"

        datPath = Path.Combine(poolPath, datPath)

        ' A missing file is only logged, not reported. The function returns 0.
        If Not FileExist(datPath) Then
            TryMonitorInLogFile("DatDollar_intern", datPath & " fehlt")

            Exit Function
        End If

        newKanal = CShort(FreeFile())
        ' Random mode with record length 20 places record n at byte (n-1)*20+1. Shared read access
        ' lets other processes keep the file open at the same time.
        FileOpen(newKanal, ResolvePath(datPath), OpenMode.Random, OpenAccess.Read, OpenShare.Shared, 20)

        If Err.Number = 0 Then
            open = True

            ' Reads only whole existing records. LOF\20 is the record count, so a 2010-byte file
            ' holds 100 records and a request for record 101 stays empty.
            If parameterNumber <= LOF(newKanal) \ 20 Then
                FileGet(newKanal, b, parameterNumber, True)
                parameter = Trim(b)
            End If

            FileClose(newKanal)
            ' open tells the error handler whether the channel still has to be closed.
            open = False
        End If

        Exit Function

DatDollar_Err:

        ' Errors 57, 70 and 75 count as transient. The handler sleeps 100 ms, logs the retry and
        ' re-executes the failing statement.
        Select Case Err.Number

            Case 57, 70, 75 ' Datei ist stark ausgelastet
                ' After the 20th retry the counter resets and the user sees the error. Only Cancel
                ' ends the function with the error number; any other answer starts another round
                ' of 20 retries.
                If retry > 20 Then
                    retry = 1

                    errorCode = "Fehler: " & Err.Number & Chr(13) & Err.Description & Chr(13) & "Zeile: " & Erl() & Chr(13) & "Datei: " & datPath & Chr(13) & "Parameter: " & parameterNumber & Chr(13) & "Funktion: DatDollar_intern"
                    If (MsgBox(errorCode, MsgBoxStyle.Critical Or MsgBoxStyle.YesNo Or MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel) Then
                        If open Then
                            FileClose(newKanal)
                        End If

                        DatDollar_intern = Err.Number

                        Exit Function
                    End If
                Else
                    Sleep(100)
                    TryMonitorInLogFile("DatDollar_intern", "WARN", String.Format("RETRY {0}, Err {1}: {2}", retry, Err.Number, Err.Description))
                    retry += 1
                End If

                Resume
        End Select

        ' Any other error becomes the return value and is logged. Resume Next then continues after
        ' the failing statement.
        DatDollar_intern = Err.Number

        TryMonitorInLogFile("DatDollar_intern", "ERR", String.Format("{0}: {1}", DatDollar_intern, Err.Description))

        Resume Next

    End Function

    ''' <summary>
    ''' UNC Pfad
    ''' is using Windows Registry for finding the datpath
    ''' </summary>
    ''' <returns>empty or path to dat</returns>
    ''' <remarks></remarks>
    Public Function GetDatPathIntern() As String
        ' Prefers the UNC entry while p_bUseUNC is set. An empty UNC entry clears p_bUseUNC, so
        ' later lookups that read it use the plain entries. A trailing backslash is removed, so
        ' "X:\Dat\" becomes "X:\Dat".
        Dim result As String
        Dim datPath As String = String.Empty
        Dim registry As New RAclsRegistry

        If p_bUseUNC Then
            registry.QueryUserInformationString("Global", "DatPathUNC", datPath)
            If Len(datPath) = 0 Then p_bUseUNC = False
        End If

        If Not p_bUseUNC Then
            registry.QueryUserInformationString("Global", "DatPath", datPath)
        End If

        result = RemoveBackSlash(datPath)

        Return result
    End Function

    ''' <summary>
    ''' UNC Pfad
    ''' </summary>
    ''' <returns>empty or path to raw</returns>
    ''' <remarks></remarks>
    Public Function GetNetRAPathIntern() As String
        Dim result As String
        Dim netRaPath As String = String.Empty
        Dim registry As New RAclsRegistry

        ' Unlike the data and pool lookups, an empty UNC entry here falls back to NetRAPath
        ' without clearing p_bUseUNC.
        If p_bUseUNC Then
            registry.QueryUserInformationString("Global", "NetRAPathUNC", netRaPath)
        End If

        If Not p_bUseUNC Or Len(netRaPath) = 0 Then
            registry.QueryUserInformationString("Global", "NetRAPath", netRaPath)
        End If

        result = RemoveBackSlash(netRaPath)

        Return result
    End Function

    ''' <summary>
    ''' UNC Pfad
    ''' </summary>
    ''' <returns>empty or path to pool</returns>
    ''' <remarks></remarks>
    Public Function GetPoolPathIntern() As String
        ' When neither pool entry is set, the pool path falls back to the data path from
        ' GetDatPathIntern.
        Dim poolPath As String = String.Empty
        Dim registry As New RAclsRegistry

        If p_bUseUNC Then
            registry.QueryUserInformationString("Global", "PoolPathUNC", poolPath)
            If Len(poolPath) = 0 Then p_bUseUNC = False
        End If

        If Not p_bUseUNC Then
            registry.QueryUserInformationString("Global", "PoolPath", poolPath)
        End If

        If Len(poolPath) > 0 Then
            poolPath = RemoveBackSlash(poolPath)
        Else
            poolPath = GetDatPathIntern()
        End If

        Return poolPath
    End Function

    Public Function GetExePathIntern() As String
        Dim ExePath As String = String.Empty
        Dim registry As New RAclsRegistry

        registry.QueryUserInformationString("Global", "ExePath", ExePath)

        Return RemoveBackSlash(ExePath)
    End Function

    ''' <summary>
    ''' Val turns a missing or non-numeric value into 0 and reads leading digits only, so "12abc"
    ''' gives 12.
    ''' </summary>
    Public Function GetBenutzerIntern() As Integer
        Dim benutzerNummer As String = String.Empty

        RARegistry.CurrentUser.TryGetValue("BenutzerNummer", benutzerNummer)

        Return CInt(Val(benutzerNummer))
    End Function

#End Region

    ''' <summary>
    ''' Default indexed property. It is True when vWert matches any list element. DBNull and Nothing
    ''' match only the same kind. Other values are compared with loose equality and, for string
    ''' patterns other than a lone "*", with Like. Example: InListe("A12", "B*", "A##") is True
    ''' through "A##".
    ''' </summary>
    Default Public ReadOnly Property InListe(ByVal vWert As Object, ByVal ParamArray vaListe() As Object) As Boolean
        Get
            Dim bResult As Boolean
            Dim vCode As Object

            For Each vCode In vaListe
                If IsDBNull(vWert) Then
                    If IsDBNull(vCode) Then bResult = True
                ElseIf IsNothing(vWert) Then
                    If IsNothing(vCode) Then bResult = True
                ElseIf vWert = vCode Then
                    bResult = True
                ElseIf VarType(vCode) = VariantType.String AndAlso Not vCode = "*" AndAlso vWert Like vCode Then
                    bResult = True
                End If
                If bResult Then Exit For
            Next

            Return bResult
        End Get
    End Property

#Region "dat parameteter handling"

    ''' <summary>
    ''' Fills the whole dat array from the pool file (at most 20000 bytes) and the user's file (at
    ''' most 13180 bytes). It then derives mvarsDiktatzeichen, record 156 and the licence fields.
    ''' When the pool file is missing, it blanks every entry and returns False. A missing user file
    ''' only leaves the local records empty.
    ''' </summary>
    Public Function Parameter_einlesen() As Boolean
        Dim benutzerDatum, parameterString As String
        Dim Kanal As Short
        Dim imax1 As Integer
        Dim iMaxLen As Integer
        Dim iAnzahlPoolDatum As Integer
        Dim iAnzahlBenutzerDatum As Integer
        Dim iAnzahlLokalesDatum As Integer
        Dim iStartPos As Integer
        Dim sDiktatArray As String
        Dim errorCode As String
        Dim error_response As MsgBoxResult
        Dim dat_opened As Boolean = False

        On Error GoTo Parameter_einlesen_Err

        Dim function_name As String = "Parameter_einlesen"
        Dim caption As String = "RAMainNet." & function_name

        TryMonitorInLogFile(function_name, "In", mvarsPoolPath, Environment.Version.Major.ToString())

        ' Serialises loading with ReadParameters, so two loads never fill dat at the same time.
        SyncLock ReadParameterLockObject

            Err.Clear()

            Parameter_einlesen = False

            Dim lowcasePoolPath As String = mvarsPoolPath.ToLower()

            benutzerDatum = Path.Combine(lowcasePoolPath, "datum")

            ' With VPNWks, a copy under the local mirror is preferred. The part after the data
            ' path (or, when the pool mirror is on, after the pool path) is appended to the local
            ' root, so data path D and file D\pool\datum map to Local\pool\datum. The network file
            ' stays in use if no local copy exists.
            If UseVPNWks Then
                Dim datLocalFile As String = String.Empty

                If benutzerDatum.StartsWith(mvarsDatPath, System.StringComparison.OrdinalIgnoreCase) Then
                    datLocalFile = Path.Combine(VPNWksLocalPath.ToLower(), benutzerDatum.Substring(mvarsDatPath.Length + 1))
                ElseIf UseVPNWksDataPool AndAlso benutzerDatum.StartsWith(mvarsPoolPath, System.StringComparison.OrdinalIgnoreCase) Then
                    datLocalFile = Path.Combine(VPNWksLocalPoolPath.ToLower(), benutzerDatum.Substring(mvarsPoolPath.Length + 1))
                End If

                If datLocalFile.Length > 0 AndAlso File.Exists(datLocalFile) Then
                    benutzerDatum = datLocalFile
                End If
            End If

            If FileExist(benutzerDatum) Then
                Dim benutzerDatumPool As String = String.Empty
                iMaxLen = 20000
                ' iAnzahlLokalesDatum also serves as the retry counter of the error handler, so it
                ' is reset to 1 before each open.
                iAnzahlLokalesDatum = 1
                Kanal = CShort(FreeFile())
                FileOpen(Kanal, ResolvePath(benutzerDatum), OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
                dat_opened = True 'Ja
                imax1 = CInt(LOF(Kanal))

                ' Only the first 20000 bytes are read, which is at most 1000 records.
                If imax1 > iMaxLen Then
                    imax1 = iMaxLen
                End If

                ' Runtimes with a major version above 4 decode the raw bytes as code page 1252.
                ' Older ones let FileGet fill a space-padded string of the same length directly.
                If Environment.Version.Major > 4 Then

                    Dim tmpParameterByteArray As Byte() = New Byte(imax1 - 1) {}
                    FileGet(Kanal, tmpParameterByteArray)
                    benutzerDatumPool = System.Text.Encoding.GetEncoding(1252).GetString(tmpParameterByteArray, 0, imax1)

                Else
                    benutzerDatumPool = Space$(imax1)
                    FileGet(Kanal, benutzerDatumPool, 1, False)
                End If

                FileClose(Kanal)
                dat_opened = False 'Nein
                Dim benutzerDatumInhalt As String = String.Empty

                ' wenn benutzerdatum im Pool mehrfach definiert ist, dann gilt der erste Satz
                Dim benutzerNr As String = mvarlBenutzerNr.ToString()

                TryMonitorInLogFile(function_name, "Info", "Benutzer " & benutzerNr)

                ' Example: user 5 reads <pool>\5datum.
                benutzerDatum = Path.Combine(lowcasePoolPath, benutzerNr & "datum")

                If UseVPNWks Then
                    Dim datLocalFile As String = String.Empty

                    If benutzerDatum.StartsWith(mvarsDatPath, System.StringComparison.OrdinalIgnoreCase) Then
                        datLocalFile = Path.Combine(VPNWksLocalPath.ToLower(), benutzerDatum.Substring(mvarsDatPath.Length + 1))
                    ElseIf UseVPNWksDataPool AndAlso benutzerDatum.StartsWith(mvarsPoolPath, System.StringComparison.OrdinalIgnoreCase) Then
                        datLocalFile = Path.Combine(VPNWksLocalPoolPath.ToLower(), benutzerDatum.Substring(mvarsPoolPath.Length + 1))
                    End If

                    If datLocalFile.Length > 0 AndAlso File.Exists(datLocalFile) Then
                        benutzerDatum = datLocalFile
                    End If
                End If

                If FileExist(benutzerDatum) Then
                    ' The user file is capped at 13180 bytes, which is 659 records.
                    iMaxLen = 13180
                    iAnzahlLokalesDatum = 1
                    dat_opened = False 'Nein
                    Kanal = CShort(FreeFile())
                    FileOpen(Kanal, ResolvePath(benutzerDatum), OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
                    dat_opened = True 'Ja

                    imax1 = CInt(LOF(Kanal))

                    If imax1 > iMaxLen Then
                        imax1 = iMaxLen
                    End If

                    If Environment.Version.Major > 4 Then

                        Dim tmpParameterByteArray As Byte() = New Byte(imax1 - 1) {}
                        FileGet(Kanal, tmpParameterByteArray)
                        benutzerDatumInhalt = System.Text.Encoding.GetEncoding(1252).GetString(tmpParameterByteArray, 0, imax1)

                    Else
                        benutzerDatumInhalt = Space$(imax1)
                        FileGet(Kanal, benutzerDatumInhalt, 1, False)
                    End If

                    FileClose(Kanal)
                    dat_opened = False 'Nein
                End If

                ' Counts whole records only. A 2015-byte file counts as 100 records, and its last
                ' 15 bytes are ignored.
                iAnzahlPoolDatum = Len(benutzerDatumPool) \ 20
                iAnzahlBenutzerDatum = Len(benutzerDatumInhalt) \ 20

                ' Index 0 is not filled here. Entry i is bytes (i-1)*20+1 to i*20, trimmed. It
                ' comes from the user file for local records and from the pool file otherwise, and
                ' it is empty when that file is too short.
                For iAnzahlLokalesDatum = 1 To UBound(dat)

                    iStartPos = ((iAnzahlLokalesDatum - 1) * 20) + 1

                    If IsLocalUserParameter(iAnzahlLokalesDatum) Then

                        If iAnzahlBenutzerDatum >= iAnzahlLokalesDatum Then
                            dat(iAnzahlLokalesDatum) = Trim(Mid(benutzerDatumInhalt, iStartPos, 20))
                        Else
                            dat(iAnzahlLokalesDatum) = String.Empty
                        End If

                    Else

                        If iAnzahlPoolDatum >= iAnzahlLokalesDatum Then
                            dat(iAnzahlLokalesDatum) = Trim(Mid(benutzerDatumPool, iStartPos, 20))
                        Else
                            dat(iAnzahlLokalesDatum) = String.Empty
                        End If

                    End If

                Next

                ' 47 Sonderbehandlung
                If dat(108) = "100" OrElse dat(108) = "101" Then
                    ' Record 47 starts at (47-1)*20+1 = 921 in the user file. It replaces the pool
                    ' value only when record 108 is "100" or "101".
                    If iAnzahlBenutzerDatum >= 47 Then dat(47) = Trim(Mid(benutzerDatumInhalt, 921, 20)) Else dat(47) = String.Empty
                End If

                ' Takes up to five characters of record 116, removes NUL characters and converts
                ' them with OemToChar into mvarsDiktatzeichen. The appended Chr(0) terminates the
                ' source string for that call.
                parameterString = Left(dat(116), 5)

                If String.IsNullOrEmpty(parameterString) Then
                    mvarsDiktatzeichen = String.Empty
                Else
                    mvarsDiktatzeichen = Replace(parameterString, Chr(0), String.Empty)

                    sDiktatArray = mvarsDiktatzeichen & Chr(0)

                    OemToChar(sDiktatArray, mvarsDiktatzeichen)
                End If

                ' Record 156 always ends up containing "F": "AB" becomes "ABF", while "FX" is left
                ' as it is.
                If InStr(dat(156), "F") = 0 Then
                    dat(156) = dat(156) & "F"
                End If

                ' The licence state is reset before each load, so no earlier value survives.
                ' Character 5 of record 293 selects it: "B" gives level 1 with the basis flag, "L"
                ' gives level 2.
                mvarbBasis_Lizenz = False
                mvarlLizenz2001 = 0
                mvarsLizenzstring_2001 = String.Empty

                If Len(dat(293)) > 4 Then
                    If Mid(dat(293), 5, 1) = "B" Then mvarlLizenz2001 = 1 : mvarbBasis_Lizenz = True
                    If Mid(dat(293), 5, 1) = "L" Then
                        mvarlLizenz2001 = 2
                        ' For "L", the key is copied from pool position 9981, which is
                        ' (500-1)*20+1. It is 400 characters long, or 420 when record 273 lacks
                        ' "GG". The copy happens only if the pool data exceeds 10399 characters.
                        If Len(benutzerDatumPool) > 10399 Then
                            Dim iLen As Integer = 400 ' Länge der Schlüssel
                            If InStr(dat(273), "GG") = 0 Then iLen = iLen + 20 ' gesamten Schlüssel lesen
                            mvarsLizenzstring_2001 = Mid(benutzerDatumPool, 9981, iLen)
                        End If
                    End If
                End If

                Parameter_einlesen = True

            Else

                ' With no pool file, every entry, index 0 included, becomes an empty string.
                dat = (From V In dat Select String.Empty).ToArray()

            End If

        End SyncLock

        TryMonitorInLogFile(function_name, "Out", Parameter_einlesen.ToString())

        Exit Function

Parameter_einlesen_Err:

        error_response = MsgBoxResult.Cancel

        ' Errors 70, 53 and 5 wait one second and re-execute the failing statement, raising the
        ' counter each time. Once the counter is 3, the user is asked, and only a Retry answer
        ' resets it to 1. Any other error, or any other answer, closes an open file and returns
        ' False.
        If Err.Number = 70 OrElse Err.Number = 53 OrElse Err.Number = 5 Then '70 = locked, 53 = not found, 5 = zugriff verweigert

            BSleepIntern(1000)

            If iAnzahlLokalesDatum = 3 Then
                errorCode = "Fehler: " & Err.Number & Chr(13) & Err.Description & Chr(13) & "Zeile: " & Erl() & Chr(13) & "Datei: " & benutzerDatum

                error_response = MsgBox(errorCode, MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo Or MsgBoxStyle.OkCancel Or MsgBoxStyle.SystemModal, caption)

                If (error_response = MsgBoxResult.Retry) Then
                    iAnzahlLokalesDatum = 1
                End If
            Else
                iAnzahlLokalesDatum = iAnzahlLokalesDatum + 1
                error_response = MsgBoxResult.Retry
            End If
        Else

            errorCode = "Fehler: " & Err.Number & Chr(13) & Err.Description & Chr(13) & "Zeile: " & Erl()
            MsgBox(errorCode, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal Or MsgBoxStyle.Question, caption)
        End If

        If (error_response = MsgBoxResult.Retry) Then
            Resume
        End If

        If dat_opened Then FileClose(Kanal)

        TryMonitorInLogFile(function_name, "Err", Err.Number.ToString(), Err.Description)

        Parameter_einlesen = False

        TryMonitorInLogFile(function_name, "Out", Parameter_einlesen.ToString())

    End Function

    ''' <summary>
    ''' Calls ReadParameters until it stops answering Retry. Only Ok means success. retry is passed
    ''' ByRef so that HandleFileError's attempt count persists across calls.
    ''' </summary>
    Public Function Parameter_einlesenNeu() As Boolean
        Dim response As MsgBoxResult = MsgBoxResult.Retry
        Dim retry As Integer = 1

        While response = MsgBoxResult.Retry
            response = ReadParameters(retry)
        End While

        Return response = MsgBoxResult.Ok
    End Function

    ''' <summary>
    ''' Uses the same record layout and the same derivations as Parameter_einlesen, but with
    ''' exceptions instead of On Error. File-related exceptions are handed to HandleFileError, whose
    ''' answer decides whether the caller reads again.
    ''' </summary>
    Private Function ReadParameters(ByRef tries As Integer) As MsgBoxResult
        Dim datumFile As String = String.Empty
        Dim iAnzahlLokalesDatum, iAnzahlBenutzerDatum As Integer
        Dim anzahlLokalesDatum As Integer
        Dim iStartPos As Integer
        Dim response As MsgBoxResult = MsgBoxResult.Cancel

        Try
            SyncLock ReadParameterLockObject
                datumFile = StringExtensions.CombinePath(mvarsPoolPath.ToLower(), "datum")

                If UseVPNWks Then
                    Dim localFile As String = String.Empty

                    If datumFile.StartsWith(mvarsDatPath, StringComparison.OrdinalIgnoreCase) Then
                        localFile = Path.Combine(VPNWksLocalPath.ToLower(), datumFile.Substring(mvarsDatPath.Length + 1))
                    ElseIf UseVPNWksDataPool AndAlso datumFile.StartsWith(mvarsPoolPath, StringComparison.OrdinalIgnoreCase) Then
                        localFile = Path.Combine(VPNWksLocalPoolPath.ToLower(), datumFile.Substring(mvarsPoolPath.Length + 1))
                    End If


                    If localFile.Length > 0 AndAlso File.Exists(localFile) Then
                        datumFile = localFile
                    End If
                End If

                If FileExist(datumFile) Then
                    Dim maxLength As Integer = 20000

                    ' The length comes from the file information and is capped before ReadFile, so
                    ' a 25000-byte pool file is read as 20000 bytes.
                    Dim length As Long = My.Computer.FileSystem.GetFileInfo(datumFile).Length

                    If length > maxLength Then
                        length = maxLength
                    End If

                    Dim poolDatContent As String = ReadFile(datumFile, CInt(length))

                    Dim datumContent As String = String.Empty

                    datumFile = StringExtensions.CombinePath(mvarsPoolPath.ToLower(), mvarlBenutzerNr & "datum")

                    If UseVPNWks Then
                        Dim localFile As String = String.Empty

                        If datumFile.StartsWith(mvarsDatPath, StringComparison.OrdinalIgnoreCase) Then
                            localFile = Path.Combine(VPNWksLocalPath.ToLower(), datumFile.Substring(mvarsDatPath.Length + 1))
                        ElseIf UseVPNWksDataPool AndAlso datumFile.StartsWith(mvarsPoolPath, StringComparison.OrdinalIgnoreCase) Then
                            localFile = Path.Combine(VPNWksLocalPoolPath.ToLower(), datumFile.Substring(mvarsPoolPath.Length + 1))
                        End If


                        If localFile.Length > 0 AndAlso File.Exists(localFile) Then
                            datumFile = localFile
                        End If
                    End If

                    If FileExist(datumFile) Then
                        maxLength = 13180

                        length = My.Computer.FileSystem.GetFileInfo(datumFile).Length

                        If length > maxLength Then
                            length = maxLength
                        End If

                        datumContent = ReadFile(datumFile, CInt(length))
                    End If

                    ' Here iAnzahlLokalesDatum counts pool records and iAnzahlBenutzerDatum counts
                    ' user records. Both are whole multiples of 20.
                    iAnzahlLokalesDatum = poolDatContent.Length \ 20
                    iAnzahlBenutzerDatum = datumContent.Length \ 20

                    For anzahlLokalesDatum = 1 To dat.Length - 1

                        iStartPos = ((anzahlLokalesDatum - 1) * 20) + 1

                        If IsLocalUserParameter(anzahlLokalesDatum) Then

                            If iAnzahlBenutzerDatum >= anzahlLokalesDatum Then
                                dat(anzahlLokalesDatum) = Trim(Mid(datumContent, iStartPos, 20))
                            Else
                                dat(anzahlLokalesDatum) = ""
                            End If

                        Else

                            If iAnzahlLokalesDatum >= anzahlLokalesDatum Then
                                dat(anzahlLokalesDatum) = Trim(Mid(poolDatContent, iStartPos, 20))
                            Else
                                dat(anzahlLokalesDatum) = ""
                            End If

                        End If

                    Next

                    ' 47 Sonderbehandlung
                    If dat(108) = "100" OrElse dat(108) = "101" Then
                        ' IIf evaluates both branches, but Mid on a short string returns an empty
                        ' or partial string without failing, so the length check decides only
                        ' which value is kept.
                        dat(47) = CStr(IIf((iAnzahlBenutzerDatum >= 47), Trim(Mid(datumContent, 921, 20)), ""))
                    End If

                    Dim parameterString As String = Left(dat(116), 5)

                    If String.IsNullOrEmpty(parameterString) Then
                        mvarsDiktatzeichen = String.Empty
                    Else
                        mvarsDiktatzeichen = Replace(parameterString, Chr(0), "")

                        Dim sDiktatArray As String = mvarsDiktatzeichen & Chr(0)

                        OemToChar(sDiktatArray, mvarsDiktatzeichen)
                    End If

                    If InStr(dat(156), "F") = 0 Then
                        dat(156) = dat(156) & "F"
                    End If

                    mvarbBasis_Lizenz = False
                    mvarlLizenz2001 = 0
                    mvarsLizenzstring_2001 = ""

                    If Len(dat(293)) > 4 Then
                        If Mid(dat(293), 5, 1) = "B" Then mvarlLizenz2001 = 1 : mvarbBasis_Lizenz = True
                        If Mid(dat(293), 5, 1) = "L" Then
                            mvarlLizenz2001 = 2
                            If Len(poolDatContent) > 10399 Then
                                Dim iLen As Integer = 400 ' Länge der Schlüssel
                                If InStr(dat(273), "GG") = 0 Then iLen = iLen + 20 ' gesamten Schlüssel lesen
                                mvarsLizenzstring_2001 = Mid(poolDatContent, 9981, iLen)
                            End If
                        End If
                    End If

                    response = MsgBoxResult.Ok
                Else
                    ' Blanks every entry including index 0. response stays Cancel, so
                    ' Parameter_einlesenNeu reports failure without showing a dialog.
                    For anzahlLokalesDatum = 0 To UBound(dat)
                        dat(anzahlLokalesDatum) = String.Empty
                    Next
                End If
            End SyncLock
        Catch ex As ArgumentException
            ' Argument, file, I/O, security and access exceptions all go to HandleFileError and
            ' may be retried. Anything else shows a message and cancels.
            response = HandleFileError(datumFile, ex, tries)
        Catch ex As FileNotFoundException
            response = HandleFileError(datumFile, ex, tries)
        Catch ex As IOException
            response = HandleFileError(datumFile, ex, tries)
        Catch ex As Security.SecurityException
            response = HandleFileError(datumFile, ex, tries)
        Catch ex As UnauthorizedAccessException
            response = HandleFileError(datumFile, ex, tries)
        Catch ex As System.Exception
            MsgBox("Fehler: " & Err.Number & Chr(13) & Err.Description & Chr(13) & "Zeile: " & Erl(), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal Or MsgBoxStyle.Question, "RAMainNet.Parameter_einlesenNeu")
            response = MsgBoxResult.Cancel
        End Try

        Return response
    End Function

    ''' <summary>
    ''' Waits one second, then lets the caller retry silently until tries reaches 3, at which point
    ''' the user decides. Example: tries 1 returns Retry, tries 2 returns Retry, tries 3 shows the
    ''' dialog. A Retry answer resets tries to 1, and any other answer ends the loop.
    ''' </summary>
    Private Function HandleFileError(ByVal fileName As String, ByVal ex As Exception, ByRef tries As Integer) As MsgBoxResult
        BSleepIntern(1000)

        Dim result As MsgBoxResult

        If tries = 3 Then
            result = MsgBox("Fehler: " & Err.Number & Chr(13) & ex.Message & Chr(13) & "Zeile: " & Erl() & Chr(13) & "Datei: " & fileName, _
                            MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo Or MsgBoxStyle.OkCancel Or MsgBoxStyle.SystemModal Or MsgBoxStyle.Question, _
                            "RAMainNet.Parameter_einlesenNeu")

            If result = MsgBoxResult.Retry Then
                tries = 1
            End If
        Else
            tries = tries + 1
            result = MsgBoxResult.Retry
        End If

        Return result
    End Function

    ''' <summary>
    ''' Reads from the start with shared read access and maps each byte to a character with Chr. VB
    ''' array bounds are inclusive, so the buffer has maxLength+1 elements and the result is always
    ''' maxLength+1 characters long, with NUL characters for bytes not read.
    ''' </summary>
    Public Function ReadFile(ByVal fileName As String, ByVal maxLength As Integer) As String
        Dim poolDatContent As String

        Using stream As FileStream = New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read)
            Dim bytes(maxLength) As Byte

            stream.Seek(0, SeekOrigin.Begin)
            stream.Read(bytes, 0, maxLength)

            Dim byteConverter As Converter(Of Byte, Char) = New Converter(Of Byte, Char)(AddressOf ByteToChar)
            Dim chars As Char() = Array.ConvertAll(bytes, byteConverter)

            poolDatContent = New String(chars)
        End Using

        Return poolDatContent
    End Function

    Private Function ByteToChar(ByVal b As Byte) As Char
        Return Chr(b)
    End Function

    ''' <summary>
    ''' in bin mode content maximum length is 20 char
    ''' </summary>
    ''' <param name="Kanal"></param>
    ''' <param name="recnr"></param>
    ''' <param name="Datsatz"></param>
    ''' <param name="Locked"></param>
    ''' <remarks></remarks>
    Private Sub WriteDatSatz(ByVal Kanal As Short, ByVal recnr As Integer, ByRef Datsatz As String, ByVal Locked As Short)
        ' Builds the record by copying the value's characters over an array of 20 spaces, so "ab"
        ' becomes "ab" followed by 18 spaces.
        Dim str2() As Char = New Char(19) {}
        Dim str3 As String = New String(" "c, 20)

        str3.ToCharArray().CopyTo(str2, 0)
        Datsatz.ToCharArray().CopyTo(str2, 0)

        str3 = New String(str2)


        On Error GoTo WriteDatSatz_Err

        ' Callers pass -1, which is True, so the record is locked before FilePut and unlocked
        ' afterwards. Errors from Unlock are ignored.
        If Locked Then
            Lock(Kanal, recnr)
        End If

        FilePut(Kanal, str3, recnr, True)
        On Error Resume Next
        Unlock(Kanal, recnr, recnr)

        Exit Sub

WriteDatSatz_Err:

        ' On a write error the user may retry the failing statement. Cancel skips it and
        ' continues.
        If MsgBox(Err.Description & " Datums-Datei", MsgBoxStyle.RetryCancel) = MsgBoxResult.Retry Then
            Resume
        End If

        Resume Next

    End Sub

    ''' <summary>
    ''' The overloads default to the current pool, the current user and ParameterScope.NotSet.
    ''' </summary>
    Public Function WriteDatDollar(ByVal parameterNumber As Integer, ByVal parameter As String) As Integer
        Return WriteDatDollar(parameterNumber, parameter, String.Empty)
    End Function

    Public Function WriteDatDollar(ByVal parameterNumber As Integer, ByVal parameter As String, ByVal poolPath As String) As Integer
        Return WriteDatDollar(parameterNumber, parameter, poolPath, mvarlBenutzerNr)
    End Function

    Public Function WriteDatDollar(ByVal parameterNumber As Integer, ByVal parameter As String, ByVal userNumber As Integer) As Integer
        Return WriteDatDollar(parameterNumber, parameter, String.Empty, userNumber)
    End Function

    Public Function WriteDatDollar(ByVal parameterNumber As Integer, ByVal parameter As String, ByVal poolPath As String, ByVal userNumber As Integer) As Integer
        Return WriteDatDollar(parameterNumber, parameter, poolPath, userNumber, ParameterScope.NotSet)
    End Function

    ''' <summary>
    ''' write one parameter to datum file
    ''' implement special handling for parameter 47 (470)
    ''' respects pool path, user number, parameter scope (no/global, local or local and global)
    ''' </summary>
    ''' <param name="parameterNumber"></param>
    ''' <param name="parameter"></param>
    ''' <param name="poolPath"></param>
    ''' <param name="userNumber"></param>
    ''' <param name="scope"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WriteDatDollar(ByVal parameterNumber As Integer, ByVal parameter As String, ByVal poolPath As String, ByVal userNumber As Integer, ByVal scope As ParameterScope) As Integer
        Dim Kanal, Logkanal As Short
        Dim ii As Integer
        Dim längeDatumsdatei As Integer
        Dim laenge As Integer
        Dim len_Renamed As Integer
        Dim str_0 As String = String.Empty
        Dim smallString As String = String.Empty
        Dim alterWert As String = String.Empty
        Dim str_1, Username, Computername As String
        Dim cFuncBez As Byte
        Dim schreiben As Boolean
        Dim bFunktion_write_Benutzer As Boolean = False
        Dim parameterDifferent As String = String.Empty

        ' Every failing step is skipped. Success is judged only from Err.Number after each
        ' FileOpen.
        On Error Resume Next

        ' Returns 0 on success or when the pool file is missing, -1 when the datum file cannot be
        ' opened, and -2 when datum.log cannot be opened.
        WriteDatDollar = 0

        If userNumber < 1 OrElse userNumber > 250 Then
            userNumber = mvarlBenutzerNr
        End If

        If String.IsNullOrEmpty(poolPath) Then
            poolPath = mvarsPoolPath
        End If

        ' For the current pool, record 52 is taken from the in-memory dat array, and dat is
        ' updated only when the target user is also the current one. For another pool, record 52
        ' is read from that pool's file and dat is not touched.
        If String.IsNullOrEmpty(poolPath) OrElse poolPath.Equals(mvarsPoolPath, System.StringComparison.OrdinalIgnoreCase) Then
            bFunktion_write_Benutzer = True
            parameterDifferent = dat(52)
        Else
            DatDollar_intern(52, parameterDifferent, poolPath)
        End If

        ' Auditing is on when record 52 contains "C". Only then is the old value fetched and a
        ' line appended to datum.log.
        schreiben = parameterDifferent.Contains("C")
        Dim indexGleichAktuell As Boolean = userNumber.Equals(mvarlBenutzerNr)

        ' Records beyond the dat array are still written to the file, but nothing is cached and no
        ' old value is logged.
        If parameterNumber <= UBound(dat) Then
            '  2.  Original(alten Wert) lesen, beachtet auch pool Path und Benutzer Nummer
            If schreiben Then
                If bFunktion_write_Benutzer Then
                    '  2.  Wert im Speicher lesen, in Loginfo
                    alterWert = dat(parameterNumber)
                Else
                    ' Original(alten Wert) lesen, beachtet auch pool Path und Benutzer Nummer
                    DatDollar_intern(parameterNumber, alterWert, poolPath, userNumber, scope)
                End If
            End If
            ' 3.  dat Variable  setzen, nur wenn kein anderer Pool oder anderer Benutzer verwendet wurde
            If bFunktion_write_Benutzer Then
                If indexGleichAktuell Then dat(parameterNumber) = parameter
            End If
        End If

        ' Log marker: 'l' for a record in a user file, 'z' otherwise. With scope UserAndGlobal it
        ' stays 'z' even though the user file is written.
        cFuncBez = Asc("z")

        ' When the target is a user file, a missing file is not checked here; the random-mode open
        ' is still attempted. For the pool file, or with scope UserAndGlobal, a missing file ends
        ' the function with 0.
        Dim lookInCurrentDatum As Boolean = True

        Select Case scope

            Case ParameterScope.NotSet

                If IsLocalUserParameter(parameterNumber) Then
                    str_0 = userNumber.ToString()
                    cFuncBez = Asc("l")
                    lookInCurrentDatum = False
                Else
                    Select Case parameterNumber

                        ' Unlike DatDollar_intern, this read of record 108 uses the current user
                        ' rather than userNumber.
                        Case 47
                            ' dat.108 nachlesen, wird benötigt für 47
                            DatDollar_intern(108, smallString, poolPath)
                            ' 100 und 101 haben Sonderbehandlung
                            If smallString = "100" OrElse smallString = "101" Then
                                str_0 = userNumber.ToString()
                                cFuncBez = Asc("l")
                                lookInCurrentDatum = False
                            End If
                    End Select
                End If

            Case ParameterScope.UserAndGlobal
                str_0 = userNumber.ToString()

        End Select

        str_0 &= "datum"

        ' Example: pool P, user 3 and a local record give P\3datum.
        str_0 = Path.Combine(poolPath, str_0)

        If lookInCurrentDatum AndAlso Not FileExist(str_0) Then

            TryMonitorInLogFile("WriteDatDollar", str_0 & " fehlt")

            Exit Function

        End If

        Err.Clear()
        ' 4.  Neuen Wert schreiben, wenn geändert
        Kanal = CShort(FreeFile())
        FileOpen(Kanal, ResolvePath(str_0), OpenMode.Random, OpenAccess.Write, OpenShare.Shared, 20)
        If Err.Number = 0 Then

            ' Fills gaps first. With a 10-record file and parameter 15, records 11 to 14 are
            ' written as 20 spaces before record 15.
            längeDatumsdatei = CInt(LOF(Kanal) \ 20)
            If längeDatumsdatei < parameterNumber Then
                For ii = längeDatumsdatei + 1 To parameterNumber - 1
                    WriteDatSatz(Kanal, ii, Space$(20), -1)
                Next
            End If
            WriteDatSatz(Kanal, parameterNumber, parameter, -1)
            FileClose(Kanal)
            ' 4.  Update bei Änderung eingetragen, um ein SysUpdate-Callback zu ermöglichen.
            '     Code steht in CheckIsDatSet
            If schreiben Then
                ' # Program ermitteln
                str_1 = New String(Chr(0), 260)
                ' A null module handle returns the path of the running executable, so
                ' "C:\x\App.exe" becomes "APP". If the call yields nothing, the assembly name is
                ' used instead.
                laenge = GetModuleFileName(IntPtr.Zero, str_1, 260)
                str_1 = Left(str_1, laenge)

                If Len(str_1) = 0 Then
                    str_1 = My.Application.Info.AssemblyName
                Else
                    str_1 = UCase(StripExtension(StripPath(str_1)))
                End If

                Username = New String(Chr(0), 260)
                len_Renamed = 260
                ' GetUserNameA counts the terminating NUL in its returned length, hence len-1.
                ' GetComputerNameA returns the length without it.
                If (GetUserNameA(Username, len_Renamed) <> 0) And (len_Renamed > 0) Then
                    Username = Left(Username, len_Renamed - 1)
                Else
                    Username = ""
                End If

                Computername = New String(Chr(0), 260)
                len_Renamed = 260
                If GetComputerNameA(Computername, len_Renamed) <> 0 Then
                    Computername = Left(Computername, len_Renamed)
                Else
                    Computername = ""
                End If

                str_0 = Path.Combine(poolPath, "datum.log")
                Err.Clear()
                Logkanal = CShort(FreeFile())
                ' LockReadWrite makes a concurrent writer fail to open the log rather than share
                ' it. Such a failure returns -2 even though the value has already been written.
                FileOpen(Logkanal, str_0, OpenMode.Append, OpenAccess.Write, OpenShare.LockReadWrite)
                If Err.Number = 0 Then
                    ' The line holds the time, the current user, the program, the marker with a
                    ' three-digit number (for example l047), the new value and the target pool and
                    ' user. The old value, the Windows user name and the computer name follow when
                    ' present.
                    Print(Logkanal, Now.ToString("dd.MM.yyyy HH:mm:ss") &
                          " Benutzer " & mvarlBenutzerNr.ToString("000") &
                          " Programm " & str_1 &
                          " Parameter " & Chr(cFuncBez) & parameterNumber.ToString("000") &
                          " Wert " & parameter &
                          " (für Pool " & poolPath &
                          ", für Benutzer " & userNumber &
                          ")")
                    If Len(alterWert) > 0 Then Print(Logkanal, " (" & alterWert & ")")
                    If Len(Username) > 0 Then Print(Logkanal, " UserName: " & Username)
                    If Len(Computername) > 0 Then Print(Logkanal, " ComputerName: " & Computername)
                    PrintLine(Logkanal, "")
                    FileClose(Logkanal)

                Else
                    WriteDatDollar = -2
                End If

            End If

        Else
            WriteDatDollar = -1
        End If

    End Function

    ' -------------------------------------------------------------------------

    Public Function AddBackSlash(ByVal sPath As String) As String
        ' Trims before checking, so " C:\a " becomes "C:\a\", and an empty string becomes "\".
        sPath = Trim(sPath)
        If Right(sPath, 1) <> "\" Then sPath = sPath & "\"
        AddBackSlash = sPath
    End Function

    ''' <summary>
    ''' removes backslash at end
    ''' </summary>
    ''' <param name="sPath"></param>
    ''' <returns>path withou backslash </returns>
    ''' <remarks></remarks>
    Public Function RemoveBackSlash(ByVal sPath As String) As String
        ' Removes at most one trailing backslash, so "C:\a\\" becomes "C:\a\". Nothing and an
        ' empty string come back unchanged.
        Dim lLen As Integer

        lLen = Len(sPath)

        If lLen > 0 Then
            If Right(sPath, 1) = "\" Then
                sPath = Left(sPath, lLen - 1)
            End If
        End If

        RemoveBackSlash = sPath

    End Function

    ''' <summary>
    ''' Paths with * or ? go to FilesFound. Plain paths are resolved for case first. Any exception,
    ''' including one from a Nothing path, yields False.
    ''' </summary>
    Public Function FileExist(ByVal sPath As String) As Boolean
        Dim bTemp As Boolean = False

        Try
            If sPath.IndexOf("*") > -1 OrElse sPath.IndexOf("?") > -1 Then
                bTemp = If(FilesFound(sPath), True, False)
            Else
                bTemp = If(File.Exists(ResolvePath(sPath)), True, False)
            End If
        Catch
            bTemp = False
        End Try

        Return bTemp
    End Function

    ''' <summary>
    ''' On a file system that tells case apart (Mono), the existing file or folder whose path differs
    ''' only in case or in its backslashes; else the path as given.
    ''' </summary>
    Friend Shared Function ResolvePath(ByVal sPath As String) As String
        If String.IsNullOrEmpty(sPath) OrElse Path.DirectorySeparatorChar = "\"c Then Return sPath
        ' A leading slash or backslash starts the walk at "/", otherwise at "." (the current
        ' directory). For example, "\pool\Datum" is checked as "/pool" and then "/pool/Datum".
        Dim sCurrent As String = If(sPath.StartsWith("\") OrElse sPath.StartsWith("/"), "/", ".")
        Dim sParts As String() = sPath.Split({"\"c, "/"c}, StringSplitOptions.RemoveEmptyEntries)
        For i As Integer = 0 To sParts.Length - 1
            Dim sPart As String = sParts(i)
            Dim sNext As String = Path.Combine(sCurrent, sPart)
            If Not File.Exists(sNext) AndAlso Not Directory.Exists(sNext) Then
                ' If an earlier component matched nothing, the walk cannot go on, so the input is
                ' returned as given.
                If Not Directory.Exists(sCurrent) Then Return sPath
                ' Matches the component without regard to case. If several entries differ only in
                ' case, the first one enumerated wins.
                sNext = Directory.EnumerateFileSystemEntries(sCurrent).FirstOrDefault(Function(e) String.Equals(Path.GetFileName(e), sPart, StringComparison.OrdinalIgnoreCase))
                ' A missing file in an existing folder keeps its name, so it can be created.
                If sNext Is Nothing Then Return If(i = sParts.Length - 1, Path.Combine(sCurrent, sPart), sPath)
            End If
            sCurrent = sNext
        Next
        Return sCurrent
    End Function

    Private Function FilesFound(ByVal sPath As String) As Boolean
        Dim folder As String
        Dim pattern As String
        Dim found As Boolean
        Dim backSlash As Integer

        ' Splits at the last backslash, so "C:\dat\*.ini" gives folder "C:\dat" and pattern
        ' "*.ini". With no backslash, Substring throws, which FileExist reports as False.
        backSlash = sPath.LastIndexOf("\")
        folder = sPath.Substring(0, backSlash)
        pattern = sPath.Substring(backSlash + 1)

        If backSlash > 0 Then
            Dim di As New DirectoryInfo(folder)
            found = di.GetFiles(pattern, SearchOption.TopDirectoryOnly).Count() > 0 OrElse di.GetFiles().Any(Function(f) f.Name.ToUpperInvariant() Like pattern.ToUpperInvariant()) ' any case, as on Windows
        Else
            found = False
        End If

        Return found
    End Function

    ''' <summary>
    ''' Sleeps in 25 ms steps and pumps the message loop between them. 1000 gives 40 steps, values
    ''' are rounded down to multiples of 25, and anything up to 25, even 0, gives one step.
    ''' </summary>
    Public Sub BSleepIntern(ByVal lMillisekunden As Integer)
        Dim intervalle, i As Integer

        intervalle = 1

        If lMillisekunden > 25 Then
            intervalle = lMillisekunden \ 25
        End If

        For i = 1 To intervalle
            Sleep(25)
            Application.DoEvents()
        Next

    End Sub

    ''' <summary>
    ''' Returns the part before the last backslash, so "C:\a\b.txt" gives "C:\a". No backslash, or
    ''' one only at the first position, gives "".
    ''' </summary>
    Public Function StripFileName(ByVal sFileName As String) As String
        Dim lenFilename As Integer

        lenFilename = InStrRev(sFileName, "\")

        If lenFilename > 1 Then
            StripFileName = Left(sFileName, lenFilename - 1)
        Else
            StripFileName = ""
        End If

    End Function

    ''' <summary>
    ''' Returns the part after the last backslash, so "C:\a\b.txt" gives "b.txt". Without a
    ''' backslash after the first character, the input is returned whole.
    ''' </summary>
    Public Function StripPath(ByVal sFileName As String) As String
        Dim lenFilename As Integer

        lenFilename = InStrRev(sFileName, "\")

        If lenFilename > 1 Then
            StripPath = Mid(sFileName, lenFilename + 1)
        Else
            StripPath = sFileName
        End If

    End Function

    ''' <summary>
    ''' Cuts at the last dot, so "APP.EXE" gives "APP" and "a.b.c" gives "a.b". A name with no dot,
    ''' or a dot only at the first character, is unchanged.
    ''' </summary>
    Private Function StripExtension(ByVal sFileName As String) As String
        Dim lenFilename As Integer

        lenFilename = InStrRev(sFileName, ".")

        If lenFilename > 1 Then
            StripExtension = Left(sFileName, lenFilename - 1)
        Else
            StripExtension = sFileName
        End If

    End Function

#End Region

#Region "user ini file handling"

    Public Function GetAppDataRAPath() As String
        Return Path.Combine(GetFolderPath(Environment.SpecialFolder.ApplicationData), "SELVOLIO\SELVOLIO")
    End Function

    Public Function RestoreBenutzerIni() As String
        Dim iTmp As Integer
        Dim iniPath As String = String.Empty

        ' The path is upper-cased so the later Replace calls match the extension.
        iniPath = Path.Combine(mvarsDatPath, "Benutzer\Benutzer.INI").ToUpper()

        ' Tries .INI, then .BAK, then .SIC. If none exists, the path becomes empty, and the
        ' FileExist check below is False for it.
        While Not FileExist(iniPath)

            iTmp = iTmp + 1

            Select Case iTmp
                Case 1
                    iniPath = iniPath.ToUpper.Replace(".INI", ".BAK")
                Case 2
                    iniPath = iniPath.ToUpper.Replace(".BAK", ".SIC")
                Case Else
                    iniPath = String.Empty
                    Exit While
            End Select

        End While

        If (FileExist(iniPath)) Then
            Select Case iTmp
                Case 1
                    ' Copies the backup to .INI only when no .INI file exists. Otherwise the
                    ' backup path itself is returned.
                    If Not FileExist(iniPath.Replace(".BAK", ".INI")) Then
                        TryMonitorInLogFile("RestoreBenutzerINI", "benutzer.ini fehlt", iniPath & " -> .INI", "Benutzer " & RARuntime.Instance.RABenutzer.lNummer)
                        File.Copy(iniPath, iniPath.Replace(".BAK", ".INI"))
                        iniPath = iniPath.Replace(".BAK", ".INI")
                    End If
                Case 2
                    If Not FileExist(iniPath.Replace(".SIC", ".INI")) Then
                        TryMonitorInLogFile("RestoreBenutzerINI", "benutzer.ini fehlt", iniPath & " -> .INI", "Benutzer " & RARuntime.Instance.RABenutzer.lNummer)
                        File.Copy(iniPath, iniPath.Replace(".SIC", ".INI"))
                        iniPath = iniPath.Replace(".SIC", ".INI")
                    End If
            End Select

        End If

        Return iniPath
    End Function

#End Region

#End Region

End Class

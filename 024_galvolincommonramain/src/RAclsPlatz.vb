Imports System.Diagnostics
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports galvolin.common.contracts
Imports galvolin.common.logging

''' <summary>
''' Klasse PlatzData
''' </summary>
''' <remarks>
''' Enthält alle sonst unterbringbaren Systemparameter.
''' </remarks>
Public NotInheritable Class RAclsPlatz
    ''' <summary>
    ''' Taken once when the instance is created.
    ''' </summary>
    Private modPublicInstance As RAclsPublic = RAclsPublic.Instance
    '
    Private _currency As New Lazy(Of String)(AddressOf ReadCurrency)

    ''' <summary>
    ''' Prefix for log source names, followed by NameOf the method.
    ''' </summary>
    Private Const csClassName As String = "RAclsPlatz."
    Const ERROR_FILE_NOT_FOUND As Int32 = 2
    Private Const _ASCII_059 As String = ";"
    ''' <summary>
    ''' Parameter number of DpP, used both with dat() and with RADatDollarEx.
    ''' </summary>
    Private Const ParameterDpp As Integer = 678

    ''' <summary>
    ''' internal, nicht-public Konstruktor erzeugt verhindert unbeabsichtigt Instanzen
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Friend Sub New()
    End Sub

    ''' <summary>
    ''' RAversion
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' </remarks>
    Public ReadOnly Property Version As VersionInfo
        Get
            ' Recomputed on every access: the version files are read and log entries written
            ' each time.
            Return GetVersionInfo()
        End Get
    End Property

    ''' <summary>
    ''' Get Turbo Version Informationen
    ''' </summary>
    ''' <returns>Turbo Version Informationen</returns>
    ''' <remarks>
    ''' </remarks>
    Private Function GetTurboVersionInfo() As VersionInfo
        '
        If String.IsNullOrEmpty(sExePath) Then
            modPublicInstance.TryMonitorInLogFile(csClassName + NameOf(GetTurboVersionInfo), "no exePath")
            Return New VersionInfo() With {.IsValid = False}
        End If
        ' The version file is looked up in the parent directory of sExePath.
        Dim versionFile As String = Path.Combine(Directory.GetParent(sExePath).FullName, "rmx.prg.exe.ver")
        If Not File.Exists(versionFile) Then
            modPublicInstance.TryMonitorInLogFile(csClassName + NameOf(GetTurboVersionInfo), "missing file " + versionFile)
            Return New VersionInfo() With {.IsValid = False}
        End If
        Try
            ' diese Aktion macht vermutlich kein Sinn, denn die Informationen in Zeile eins sollten nicht weitergegeben werden,
            ' da sie nahezu ohne Bedeutung für Dritte sein dürften.
            ' eine Datei kann auch von einem Prozess markiert sein. In diesem Status kann die Information nicht gelesen werden.
            ' Ein weiterer User startet SelvoLio und erhält keine Versioninformation
            Dim tmpInfos As String() = File.ReadAllText(versionFile).Split(New Char() {" "c})
            Dim sVersionInfo As String = String.Empty   ' enthält die .info
            Dim sVersion As String = String.Empty       ' enthält den Versionsstring als Ganzes
            Dim sMajorNumber As String = String.Empty   ' enthält den Teil der Versionsnummer vor dem ersten Punkt
            Dim dtReleaseDate As Date = Nothing         ' enthält das Datum der Kompilierung
            Dim bValidReleaseDate As Boolean = False    ' Für Debug Zwecke
            Dim tmpMinorNumber As String = String.Empty

            For nInd As Integer = 0 To tmpInfos.Length - 1
                Select Case nInd
                    Case 0
                        sVersion = tmpInfos(nInd)
                        If sVersion.Contains(".") Then
                            Dim s As String() = sVersion.Split("."c)

                            sMajorNumber = s(0)
                            tmpMinorNumber = s(1)
                        Else
                            sMajorNumber = sVersion
                        End If

                    Case 1
                        bValidReleaseDate = Date.TryParse(tmpInfos(nInd), dtReleaseDate)

                    Case 2
                        Dim tmpTs As TimeSpan
                        If bValidReleaseDate Then
                            If Not TimeSpan.TryParse(tmpInfos(nInd), tmpTs) Then
                                ' kann die exe nicht gelesen werden -> darf keinen Fehler auslösen!
                                Continue For
                            End If
                            dtReleaseDate = dtReleaseDate.Add(tmpTs)
                        End If

                    Case 3
                        ' Major and Minor are still the ones taken from token 0.
                        sVersion = tmpInfos(nInd)

                End Select   'nInd
            Next

            If bValidReleaseDate Then
                sVersionInfo = sVersion & " vom " & String.Format(CultureInfo.CreateSpecificCulture("de-DE"), "{0:dd.MM.yyyy HH:mm}", dtReleaseDate) & " "
            End If
            Return New VersionInfo() With {.IsValid = True, .Number = New VersionNumber() With {.Full = sVersion, .Major = sMajorNumber, .Minor = tmpMinorNumber}, .Info = sVersionInfo, .ReleaseDate = dtReleaseDate}
        Catch ex As Exception
            ' Any exception while reading or parsing yields an invalid result instead of
            ' propagating.
            modPublicInstance.TryMonitorInLogFile(csClassName + NameOf(GetTurboVersionInfo), "ERR", ex.Message)
            Return New VersionInfo() With {.IsValid = False}
        End Try
    End Function
    ''' <summary>
    ''' aktuelle Server/Cloud Version ermitteln
    ''' </summary>
    ''' <returns>VersionInfo</returns>
    Private Function GetDirektVersionNumber() As VersionInfo
        Try
            ' Andere implementation der Version
            Const csVerFileName = "rm.update.ver"
            Const csPatchVerFileName = "rm.patch.ver"
            ' The install drive is read through RARuntime.Instance.RAPlatz, not through this
            ' instance.
            Dim csVerFilePath As String = Path.Combine(RARuntime.Instance.RAPlatz.sLocalInstallDrive, "ra", "upd", csVerFileName)
            Dim csPatchVerFilePath As String = Path.Combine(RARuntime.Instance.RAPlatz.sLocalInstallDrive, "ra", "upd", csPatchVerFileName)

            Dim bUpdateTime = True
            Dim bPatchTime = True

            Dim sVersionInfo As String = String.Empty
            Dim sReleaseDate As Date = Nothing
            Dim sPatchDate As Date = Nothing
            Dim sPatchDateString As String = String.Empty
            ' This is a Structure, so the undeclared value starts as default with IsValid
            ' False.
            Dim resultInfo As VersionInfo

            Try
                If IO.File.Exists(csVerFilePath) Then
                    ' An empty file gives Nothing here. ParseExact then throws, which clears
                    ' bUpdateTime through the catch below.
                    sVersionInfo = IO.File.ReadLines(csVerFilePath).FirstOrDefault()?.Trim()
                    sReleaseDate = DateTime.ParseExact(sVersionInfo, "yyyy.MM.dd", CultureInfo.InvariantCulture)
                Else
                    bUpdateTime = False
                    modPublicInstance.TryMonitorInLogFile(csClassName + NameOf(GetDirektVersionNumber), "Missing file " + csVerFilePath)
                End If
            Catch ex As Exception
                bUpdateTime = False
                modPublicInstance.TryMonitorInLogFile(csClassName + NameOf(GetDirektVersionNumber), "file read exception in:" + csVerFilePath + ":" + ex.Message)
            End Try
            Try
                If IO.File.Exists(csPatchVerFilePath) Then
                    sPatchDateString = IO.File.ReadLines(csPatchVerFilePath).FirstOrDefault()?.Trim()
                    sPatchDate = DateTime.ParseExact(sPatchDateString, "yyyy.MM.dd", CultureInfo.InvariantCulture)
                Else
                    ' A missing patch file is not logged, unlike a missing update file.
                    bPatchTime = False
                End If
            Catch ex As Exception
                bPatchTime = False
                modPublicInstance.TryMonitorInLogFile(csClassName + NameOf(GetDirektVersionNumber), "file read exception in:" + csPatchVerFilePath + ":" + ex.Message)
            End Try
            If Not bPatchTime AndAlso Not bUpdateTime Then
                resultInfo.IsValid = False
                resultInfo.Info = "Version nicht erkannt"
            Else
                resultInfo.IsValid = True
                ' The later date wins; on equal dates the patch string is used. A file that
                ' failed leaves its date at the minimum value, so the other file wins.
                resultInfo.Info = If(sReleaseDate > sPatchDate, sVersionInfo, sPatchDateString)
                ' This source carries no split version, so Major and Minor are fixed to "0".
                resultInfo.Number = New VersionNumber() With {.Full = resultInfo.Info, .Major = "0", .Minor = "0"}
                resultInfo.ReleaseDate = If(sReleaseDate > sPatchDate, sReleaseDate, sPatchDate)
            End If
            Return resultInfo
        Catch ex As Exception
            modPublicInstance.TryMonitorInLogFile(csClassName + NameOf(GetDirektVersionNumber), "ERR", ex.Message)
            Return New VersionInfo() With {.IsValid = False, .Info = "Version nicht erkannt"}
        End Try
    End Function

#Region "Touch/Digitalisierer Handling"
    ''' <summary>
    ''' Gibt an, ob auf dem PC (auch) ein Digitalisierer (Touchscreen/-Panel, Digitizer, Mobile-Saver usw.) betrieben wird
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' zum Umgang mit Klassen siehe auch die *Ex-Member
    ''' </remarks>
    Public ReadOnly Property IsAdminWorkStation As Boolean
        Get
            Return modVariablen.IsAdminWorkStationIntern
        End Get
    End Property
    ''' <summary>
    ''' verhaltensgleichwertig zu RMimcro 32 Version 4.2.00
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' von der 64er Expressbox gibt es die 4001 und die 4002;  4002 kann touch
    ''' </remarks>
    Public ReadOnly Property IsMobileBox As Boolean
        Get
            Return modVariablen.IsMobileBoxIntern
        End Get
    End Property
    ''' <summary>
    ''' verhaltensgleichwertig zu RMimcro 32 Version 4.2.00
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' </remarks>
    Public ReadOnly Property IsMobileView As Boolean
        Get
            Return modVariablen.IsMobileViewIntern
        End Get
    End Property
    ''' <summary>
    ''' Gibt an, ob bisher auf diesen PC der Touchbildschirm und der Roller gehandled wurden.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' </remarks>
    <Obsolete("This is always disabled! Please use IsTouchHandlingEx")>
    Public ReadOnly Property IsTouchHandling As Boolean
        Get
            ' Constant False; IsTouchHandlingEx carries the real value.
            Return False
        End Get
    End Property

    Public ReadOnly Property IsTouchHandlingEx As Boolean
        Get
            Try
                ' The value is computed once per instance under the lock and then cached.
                ' ReadTouchHandlingEx returns False on its own errors, and that False is
                ' cached too.
                SyncLock isTouchHandlingExInitLocker
                    If Not _isTouchHandlingEx.HasValue Then
                        _isTouchHandlingEx = ReadTouchHandlingEx()
                    End If

                    Return _isTouchHandlingEx.Value
                End SyncLock
            Catch ex As Exception
                modPublicInstance.TryMonitorInLogFile(NameOf(IsTouchHandlingEx), "ERR", ex.Message)
                Return False
            End Try
        End Get
    End Property

    Public ReadOnly Property IsvVersion As Boolean
        Get
            Return modVariablen.IsvVersionIntern
        End Get
    End Property

    Private Function ReadTouchHandlingEx() As Boolean
        Try
            ' 1st condition, TouchHandling is activated by RMX engine
            Dim isActivatedByRMX = Function() (glRMX And RARMXStatus.cTouchByRMX) = RARMXStatus.cTouchByRMX
            ' 2nd condition, user configured in his settings
            Dim isManualSet = Function()
                                  Dim settingsFile = Environment.ExpandEnvironmentVariables("%USERPROFILE%\SELVOLIO\einstellungen.ini")
                                  Return RARuntime.Instance.RAGetProfileBoolean("Bedienung", "Touch", False, settingsFile)
                              End Function

            ' Both conditions are required: the RMX touch flag and the "Bedienung"/"Touch"
            ' entry in the user's settings ini. AndAlso skips reading the ini when the flag is
            ' off.
            Return isActivatedByRMX() AndAlso isManualSet()
        Catch ex As Exception
            modPublicInstance.TryMonitorInLogFile(NameOf(IsTouchHandlingEx), "ERR", ex.Message)
            Return False
        End Try
    End Function

    Dim isTouchHandlingExInitLocker As New Object
    Dim _isTouchHandlingEx As Boolean?
#End Region


    ''' <summary>
    ''' Enthält den Wert der Konvertierung aus der $131
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' </remarks>
    Public Property lKonvertierung As Int32
        Get
            Dim lKonvertT As Integer = mvarlKonvertierung
            Return lKonvertT
        End Get
        Set(ByVal value As Integer)
            ' A write happens only with rpAllowed; otherwise a system-modal message appears
            ' and the value stays unchanged.
            If EnumExtensions.Contains(p_lChangeProperties, RAChangeProperties.rpAllowed) Then
                mvarlKonvertierung = value
            Else
                MsgBox("Es wurde versucht, eine schreibgeschützte Eigenschaft zu beschreiben.", MsgBoxStyle.SystemModal, "RAMainNet.RAclsPlatz.lKonvertierung")
            End If
        End Set
    End Property
    '
    Public ReadOnly Property lStartLizenz As Integer
        Get
            Return mvarlStartLizenz
        End Get
    End Property

    ''' <summary>
    ''' Das Durchreichen des PoolPathes an das Sperrdateihandling.
    ''' </summary>
    ''' <value></value>
    ''' <returns>ein Directory-String</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property LockFilePath As String
        Get
            Dim lockfileStorage As String = mvarsPoolPath

            ' Plain And evaluates both sides, so dat(664) is always read. A mobile box also
            ' moves lock files to the local "ra" folder.
            If (glRMX And RARMXStatus.cSelvoLio2000RunningInRMX) = RARMXStatus.cSelvoLio2000RunningInRMX And InStr(dat(664), "pb") > 0 Then
                lockfileStorage = StringExtensions.CombinePath(sLocalInstallDrive, "ra")
            ElseIf IsMobileBoxIntern Then
                lockfileStorage = StringExtensions.CombinePath(sLocalInstallDrive, "ra")
            End If
            Return lockfileStorage
        End Get
    End Property

    ''' <summary>
    ''' Pfad der Protokollierungsdatei
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' </remarks>
    Public ReadOnly Property LogfilePath As String
        Get
            Return Factory.LogInfo.LogPath
        End Get
    End Property

    ''' <summary>
    ''' Pfad der Protokollierungsdatei
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' </remarks>
    Public ReadOnly Property LogfilePathCentral As String
        Get
            Return Factory.LogInfo.LogPathCentral
        End Get
    End Property
    '
    Public Property sPoolPath As String
        Get
            Dim sPoolP As String = mvarsPoolPath

            Return sPoolP
        End Get
        Set(ByVal value As String)
            ' A write happens only while p_lChangeProperties has rpAllowed. Otherwise a
            ' system-modal message appears and the value is left unchanged. The other setters
            ' follow the same rule.
            If (p_lChangeProperties And RAChangeProperties.rpAllowed) = RAChangeProperties.rpAllowed Then
                mvarsPoolPath = value

                ' Clearing the cached name makes the next sPoolName get derive it again from
                ' the new path.
                If Len(p_sPoolName) Then
                    p_sPoolName = ""
                End If

                On Error Resume Next
                Err.Clear()

                If Err.Number > 0 Then  ' Invalid property value
                    If mvarbDebugMessages Then
                        Dim sMsg As String = ""

                        sMsg = "Fehler: " & Err.Number & vbCr & Err.Description & vbCr & "Eigenschaft: PlatzData Klasse: XPCMain DLL: ramainc.dll"
                        MsgBox(sMsg, MsgBoxStyle.SystemModal, "RAMainNet.RAclsPlatz.sPoolPath")
                    End If
                End If
            Else
                MsgBox("Es wurde versucht, eine schreibgeschützte Eigenschaft zu beschreiben.", MsgBoxStyle.SystemModal, "RAMainNet.RAclsPlatz.sPoolPath")
            End If
        End Set
    End Property
    '
    Public Property sExePath As String
        Get
            Dim ExeP As String = mvarsExePath

            Return ExeP
        End Get
        Set(ByVal value As String)
            If EnumExtensions.Contains(p_lChangeProperties, RAChangeProperties.rpAllowed) Then
                mvarsExePath = value
            Else
                MsgBox("Es wurde versucht, eine schreibgeschützte Eigenschaft zu beschreiben.", MsgBoxStyle.SystemModal, "RAMainNet.RAclsPlatz.sExePath")
            End If
        End Set
    End Property
    '
    Public Property sDatPath As String
        Get
            Dim DatP As String = mvarsDatPath

            Return DatP
        End Get
        Set(ByVal value As String)
            If (p_lChangeProperties And RAChangeProperties.rpAllowed) = RAChangeProperties.rpAllowed Then
                mvarsDatPath = value
            Else
                MsgBox("Es wurde versucht, eine schreibgeschützte Eigenschaft zu beschreiben.", MsgBoxStyle.SystemModal, "RAMainNet.RAclsPlatz.sDatPath")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Pfad zu SelvoLio.NET Pfadangabe)
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' SelvoLio.NET liegt in der Regel auf einem Ressourcenpool auf dem Server = Netzplatz und kann nur gelesen aus den einzelnen Plätzen ausgeführt werden. Alle an das Programm angeschlossenen Daten sind Schreib-/Lesemedien.
    ''' Im Terminaldienst wird NET von der lokalen Start-Platte geladen!
    ''' </remarks>
    Public Property sNetRAPath As String
        Get
            Dim NetRAP As String = mvarsNetRAPath

            Return NetRAP
        End Get
        Set(ByVal value As String)
            If (p_lChangeProperties And RAChangeProperties.rpAllowed) = RAChangeProperties.rpAllowed Then
                mvarsNetRAPath = value
            Else
                MsgBox("Es wurde versucht, eine schreibgeschützte Eigenschaft zu beschreiben.", MsgBoxStyle.SystemModal, "RAMainNet.RAclsPlatz.sNetRAPath")
            End If
        End Set
    End Property
    '
    Public ReadOnly Property sSQLServerName As String
        Get
            Dim sServerName As String = mvarsSQLServerName

            Return sServerName
        End Get
    End Property
    '
    Public ReadOnly Property sSQLServerBenutzer As String
        Get
            Dim sServerUser As String = mvarsSQLServerBenutzer

            Return sServerUser
        End Get
    End Property
    '
    Public ReadOnly Property sSQLServerPWD As String
        Get
            Dim sServerPWD As String = mvarsSQLServerPWD

            Return sServerPWD
        End Get
    End Property
    ''' <summary>
    ''' Eigenschaft liefert einen fest vorgegebenen Wert (str. PassW, Rechte-Managment)
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property sSQL_sa_PWD As String
        Get
            Dim resultPWD As String = "<SQL_SA_PASSWORD>"
            If (mvarbStrongPassword) Then
                resultPWD = resultPWD & "<SQL_SA_PASSWORD_SUFFIX>"
            End If

            Return resultPWD
        End Get
    End Property
    ''' <summary>
    ''' Eigenschaft liefert stabilen MSSQL.Administrator (related to sSQL_sa_PWD)
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property sSQL_sa_Name As String
        Get
            Return "RAAdmin"
        End Get
    End Property
    '
    Public ReadOnly Property sSQLServerIP As String
        Get
            Dim sIP As String = mvarsSQLServerIP

            Return sIP
        End Get
    End Property
    '
    Public ReadOnly Property lSQLServerPort As Integer
        Get
            Dim lPort As Integer = mvarlSQLServerPort

            Return lPort
        End Get
    End Property
    '
    Public ReadOnly Property sSQLPoolName As String
        Get
            Dim sPool As String = mvarsSQLPoolName

            Return sPool
        End Get
    End Property
    '
    Public ReadOnly Property sSQLInstanceName As String
        Get
            Dim sInstance As String = mvarsSQLInstanceName

            Return sInstance
        End Get
    End Property
    '
    Public ReadOnly Property sSQLComputerName As String
        Get
            Dim sComp As String = mvarsSQLComputerName

            Return sComp
        End Get
    End Property
    '
    Public ReadOnly Property sSQLProviderName As String
        Get
            ' Den SQL-Native Client verwenden
            Dim connstring As String
            ' Data[695][Anzahl SQL-Benutzer]
            If RARuntime.Instance.RADat(695).Contains("H") Then
                ' The same "H" test in SQLConnectionString picks the provider there; both must
                ' change together.
                connstring = "MSOLEDBSQL"
            Else
                connstring = "SQLOLEDB"
            End If
            Return connstring
        End Get
    End Property
    ''' <summary>
    ''' 
    ''' </summary>
    ''' <param name="sDatabaseName"></param>
    ''' <returns></returns>
    ''' <remarks>Ermöglicht es, unabhängig von der vorhandenen und nachher zusätzlich geöffneten Datenbank, für die 
    ''' weitere, neue Datenbank eine adäquate Connection als String zu erhalten.</remarks>
    Public Function SQLConnectionString(ByVal sDatabaseName As String) As String
        Dim resultConString As String

        ' Only the trusted value selects integrated security. Any other value, including an
        ' undefined number, uses the stored user and password.
        If (SQLAuthentifizierungsMode = RASQLAuthentifizierung.rasqlauTrustedConnection) Then
            ' Must stay in step with sSQLProviderName: "H" in dat(695) selects MSOLEDBSQL,
            ' otherwise SQLOLEDB.
            If RARuntime.Instance.RADat(695).Contains("H") Then ' neu in Data [695]
                resultConString = "Provider=MSOLEDBSQL;" + "Server=" + sSQLServerName + ";" + "Database=" + sDatabaseName + ";" +
                                     "User ID=;" + "Password=;" + "Trusted_Connection=yes;"
            Else
                resultConString = "Provider=SQLOLEDB;" & "Persist Security Info=False;" & "User ID=;" & "Password=;" &
                             "Integrated Security=SSPI;" & "Initial Catalog=" + sDatabaseName + ";" + "Data Source=" + sSQLServerName
            End If

        Else
            If RARuntime.Instance.RADat(695).Contains("H") Then ' neu in Data [695]
                resultConString = "Provider=MSOLEDBSQL;" & "Server=" + sSQLServerName + ";" & "Database=" + sDatabaseName + ";" &
                                         "UID=" + sSQLServerBenutzer + ";" + "PWD=" + sSQLServerPWD + ";"
            Else
                resultConString = "Provider=SQLOLEDB;" & "Persist Security Info=False;" & "User ID=" + sSQLServerBenutzer + ";" + "Password=" + sSQLServerPWD + ";" &
                             "Initial Catalog=" + sDatabaseName + ";" + "Data Source=" + sSQLServerName
            End If

        End If

        Return resultConString
    End Function
    ''' <summary>
    ''' Liefert die konfigurierte SQL-Authentifizierung
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' </remarks>
    Public ReadOnly Property SQLAuthentifizierungsMode As RASQLAuthentifizierung
        Get
            ' Enum.ToObject does not validate, so an undefined stored number passes through as
            ' an unnamed enum value.
            Return CType([Enum].ToObject(GetType(RASQLAuthentifizierung), mvarlSQLAuthentifizierung), RASQLAuthentifizierung)
        End Get
    End Property
    ''' <summary>
    ''' liefert den Namen des aktuellen Pools
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' </remarks>
    Public Property sPoolName As String
        Get
            Dim sMsg As String = ""
            Dim hFile As Integer
            Dim bPoolOpen As Boolean
            '
            If Len(p_sPoolName) = 0 Then
                ' The name is derived only while the cache is empty. A derivation that finds
                ' no match leaves it empty, so every later get reads pool.txt again.
                Dim sPath As String = LCase(mvarsPoolPath)

                ' LCase makes the comparison case-insensitive. Trailing backslashes are not
                ' normalized here.
                If LCase(mvarsDatPath) = sPath Then
                    p_sPoolName = "Hauptpool"
                Else
                    If sPath = "a:" Or sPath = "b:" Then
                        p_sPoolName = "Diskette " & modPublicInstance.AddBackSlash(UCase(sPath))
                    Else
                        Dim sPoolPath As String
                        On Error GoTo LocalError
                        Err.Clear()
                        ' pool.txt is looked up under "standard" in the folder that
                        ' StripFileName returns for the pool path.
                        sPoolPath = modPublicInstance.AddBackSlash(modPublicInstance.StripFileName(sPath)) + "standard\pool.txt"
                        '
                        If modPublicInstance.FileExist(sPoolPath) Then
                            hFile = FreeFile()
                            bPoolOpen = False
                            Dim sBuffer As String
                            FileOpen(hFile, sPoolPath, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
                            bPoolOpen = True
                            '
                            sBuffer = Space(Convert.ToInt32(My.Computer.FileSystem.GetFileInfo(sPoolPath).Length))
                            FileGet(hFile, sBuffer, 1)
                            FileClose(hFile)
                            bPoolOpen = False
                            '
                            sPath = modPublicInstance.AddBackSlash(modPublicInstance.StripPath(sPath))
                            '
                            Dim lLen As Integer
                            Dim lEnd As Integer = Len(sPath)
                            '
                            If lEnd < 4 Then
                                sPath = " " & sPath
                                lEnd = Len(sPath)
                            End If
                            Dim sTemp() As String
                            sTemp = Split(sBuffer, vbCrLf)
                            Dim nIndex As Integer
                            For nIndex = 0 To UBound(sTemp)
                                sTemp(nIndex) = Trim(sTemp(nIndex))
                                ' Jetzt den Platz finden ...
                                lLen = Len(sTemp(nIndex))
                                If lLen > 0 Then
                                    ' A line matches when its lowercased end equals the
                                    ' segment. The text before it, trimmed, is the pool name.
                                    ' Example: "Archiv   pool1\" gives "Archiv".
                                    If Right(LCase(sTemp(nIndex)), lEnd) = sPath Then
                                        p_sPoolName = Trim(Left(sTemp(nIndex), lLen - lEnd))
                                        modVariablen.OemToChar(p_sPoolName & vbNullChar, p_sPoolName)
                                        Exit For
                                    End If
                                End If
                            Next nIndex
                        End If
                        On Error GoTo 0
                    End If
                End If
            End If
            ' Returns before the label, so the error handler runs only after an error.
            Return p_sPoolName
LocalError:
            ' The file handle is closed only if it was opened. A message appears only with
            ' debug messages on. The getter then ends without a Return and yields Nothing.
            If bPoolOpen Then FileClose(hFile)
            If mvarbDebugMessages Then
                sMsg = "Fehler: " & Err.Number & vbCr & Err.Description & vbCr & "Zeile: " & Erl()
                MsgBox(sMsg, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal + MsgBoxStyle.Question, "RAMainNet.RAclsPlatz.sPoolName")
            End If
        End Get
        Set(ByVal value As String)
            If EnumExtensions.Contains(p_lChangeProperties, RAChangeProperties.rpAllowed) Then
                p_sPoolName = value
            Else
                MsgBox("Es wurde versucht, eine schreibgeschützte Eigenschaft zu beschreiben.", MsgBoxStyle.SystemModal, "RAMainNet.RAclsPlatz.sPoolName")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Zeigt auf den Hilfe-Pfad (ausführbare .chm)-Datei
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' korrektes Bemühen um Treffer!
    ''' </remarks>
    Public ReadOnly Property sHelpPath As String
        Get

            If Not p_bHelpPathRead Then
                ' This is an equality test, not a bit test, so any set flag counts as an RMX
                ' install.
                If glRMX = RARMXStatus.cInstallKeine Then
                    p_sHelpPath = modPublicInstance.AddBackSlash(mvarsExePath) + "hilfe"
                    ' Falls back to the NetRA winexe\hilfe folder when FileExist finds no
                    ' .chm. The path is cached even if neither folder exists.
                    If Not modPublicInstance.FileExist(modPublicInstance.AddBackSlash(p_sHelpPath) + "*.chm") Then p_sHelpPath = modPublicInstance.AddBackSlash(mvarsNetRAPath) + "winexe\hilfe"
                Else
                    p_sHelpPath = modPublicInstance.AddBackSlash(modVariablen.gsLocalInstallDrive) + "ra\winexe\hilfe"
                End If
                p_bHelpPathRead = True
            End If
            Return p_sHelpPath
        End Get
    End Property
    ''' <summary>
    ''' sAS200Schnittstelle zu Winword ermitteln
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' Umlegung auf modVariablen erzwungener Remotemöglichkeit
    ''' </remarks>
    Public ReadOnly Property sWWSchnittstelle As String
        Get
            Dim oReg As RAclsRegistry = New RAclsRegistry
            Dim lAns As Integer

            If (Not p_bWWSchnittstelleGelesen) Then
                If (glRMX = RARMXStatus.cInstallKeine) Then
                    ' 2 is the same value as ERROR_FILE_NOT_FOUND. With no RMX install the
                    ' user query is skipped and only the machine value is read.
                    lAns = 2
                Else
                    lAns = oReg.QueryUserInformationString("Word", "WWSchnittstelle", p_sWWSchnittstelle)
                End If

                ' The machine query's result is not checked. The flag is set regardless, so
                ' the value is never read again.
                If (lAns = 2) Then oReg.QueryMachineInformationString("Word", "WWSchnittstelle", p_sWWSchnittstelle)
                p_bWWSchnittstelleGelesen = True
            End If
            Return p_sWWSchnittstelle
        End Get
    End Property
    ''' <summary>
    ''' Pfad zum Winwordprogramm - lokalInstallDrive drauf geschaufelt
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' 
    ''' </remarks>
    Public ReadOnly Property sWPath As String
        Get
            Dim oReg As New RAclsRegistry

            If Not p_bWPathGelesen Then
                Dim Ergebnis As Long

                ' erweiters Rechtemanagment beachten!
                If glRMX = RARMXStatus.cInstallKeine Then
                    Ergebnis = 2
                Else

                    Ergebnis = oReg.QueryUserInformationString("Word", "WPath", p_sWPath)
                End If

                ' Same fallback as sWWSchnittstelle: result 2, or no RMX install, reads the
                ' machine value once.
                If Ergebnis = 2 Then oReg.QueryMachineInformationString("Word", "WPath", p_sWPath)
                p_bWPathGelesen = True
            End If
            Return p_sWPath
        End Get
    End Property
    ''' <summary>
    ''' Laufwerk der lokalen Installation (OSDrive=LocalInstallDrive!)
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' beziehungsweise lokales Rammel-Directory
    ''' </remarks>
    Public ReadOnly Property sLocalInstallDrive As String
        Get
            Return modVariablen.gsLocalInstallDrive
        End Get
    End Property
    ''' <summary>
    ''' liefert Basisverzeichnis für SelvoLioNET-Installation
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' Property belegt aus oReg.QueryMachineInformationString("", "InstallDir", modVariablen.p_sNETProgramDir)
    ''' </remarks>
    Public ReadOnly Property sNETProgramDir As String
        Get
            Dim oReg As New RAclsRegistry, sUrsprung As String = String.Empty
            ' The cache lives in modVariablen, so it is shared beyond this instance. The
            ' registry is read at most once.
            If Not modVariablen.p_bNETProgramDirRead Then
                oReg.ProductName = "SELVOLIONET"
                oReg.QueryMachineInformationString(String.Empty, "InstallDir", sUrsprung)
                RARuntime.Instance.Trace(NameOf(sNETProgramDir), "reg:" + sUrsprung)
                modPublicInstance.TryMonitorInLogFile(NameOf(sNETProgramDir), "reg:" + sUrsprung)
                ' An empty registry value falls back to the x86 Program Files folder plus the
                ' fixed subfolder.
                If String.IsNullOrEmpty(sUrsprung) Then
                    Const csSelvoLioFolderName As String = "selvolio\selvolionet"
                    Dim programFiles As String
                    programFiles = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86)
                    sUrsprung = Path.Combine(programFiles, csSelvoLioFolderName)
                    modPublicInstance.TryMonitorInLogFile(NameOf(sNETProgramDir), "programFiles: " + programFiles + ", combined path: " + sUrsprung)
                    RARuntime.Instance.Trace(NameOf(sNETProgramDir), "pf: " + programFiles)
                    RARuntime.Instance.Trace(NameOf(sNETProgramDir), "comb: " + sUrsprung)
                End If
                ' Stored without a trailing backslash.
                modVariablen.p_sNETProgramDir = modPublicInstance.RemoveBackSlash(sUrsprung)
                modVariablen.p_bNETProgramDirRead = True
            End If

            Return modVariablen.p_sNETProgramDir
        End Get
    End Property

    ''' <summary>
    ''' sagt aus, ob E-Workflow verfügbar ist, respektive benötigt wird
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' damit verändert der StartLizenzen Pool nicht mehr die Verfügbarkeit der STammdatenerfassung
    ''' </remarks>
    Public ReadOnly Property IsEWorkflowUseable As Boolean
        Get
            ' Case-insensitive, but without trailing-backslash normalization, unlike
            ' IsDataPoolPlus.
            If String.Equals(sDatPath, sPoolPath, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If

            ' Without "I" in dat(673) the check is not restricted. Only then does the pool's
            ' DpP parameter decide.
            If (dat(673).Contains("I")) = False Then
                Return True
            End If
            ' für den Fall, dass sonst nichts läuft, zumindest den IsDataPoolPlus() aufrufen
            Return IsDataPoolPlus()
        End Get
    End Property
    ''' <summary>
    ''' returns current Currency from RADAT(690), default: EUR
    ''' </summary>
    ''' <value></value>
    ''' <remarks>not only for this property: use for Konstanten-System. so there's another place again, where RADAT(690) appears - 
    ''' easy IS an Extension-refactoring
    ''' </remarks>
    Public ReadOnly Property Currency As String
        Get
            ' First access triggers ReadCurrency; every later access returns the cached code.
            Return _currency.Value
        End Get
    End Property
    ''' <summary>
    ''' gibt an, ob das aktuelle Platzobjekt auf einem (VPC-)Testgerät "ausgeführt" wird
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property IsVPc As Boolean
        Get
            ' Windows baut aus dem Hostnamen den Netbiosnamen. Im Domain-Betrieb können sich die unterstrichenen Stellen nicht ändern.
            Const csComputerRegEx As String = "^vST-.{0,8}-\d{1,2}$"
            ' Case-insensitive match: "vST-", up to 8 characters, "-", then 1 or 2 digits.
            ' Example: "VST-ABC-12" matches. The longest match, 15 characters, equals the
            ' NetBIOS name limit.
            Return Regex.IsMatch(Environment.MachineName.Trim(), csComputerRegEx, RegexOptions.IgnoreCase)
        End Get
    End Property
    ''' <summary>
    ''' Pfad des Datenpools plus /prot angehängt 
    ''' </summary>
    ''' <remarks>
    ''' für alle Fälle geeignet, in denen die Pfadangabe auf Protokolldateien notwendig ist
    ''' </remarks>
    Public ReadOnly Property ProtFilesPath As String
        Get
            ' Always under the data path, not the pool path; no trailing separator.
            Return Path.Combine(mvarsDatPath, "prot")
        End Get
    End Property
    ''' <summary>
    ''' enthält je nach aktueller VPN Einstellungen den Laufwerksbuchstab des lokalen KonzernDat-Laufwerks (oder das Standart-Pool Laufwerk)
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property WorkingDatPath As String
        Get
            ' With a VPN workstation, data is taken from the local VPN path instead of the
            ' data path.
            If UseVPNWks Then
                Return VPNWksLocalPath
            Else
                Return mvarsDatPath
            End If
        End Get
    End Property

    ''' <summary>
    ''' enthält je nach aktueller VPN Einstellungen den Laufwerksbuchstab des lokalen KonzernPool-Laufwerks (oder das Standart-Pool Laufwerk)
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property WorkingPoolPath As String
        Get
            If UseVPNWksDataPool Then
                Return VPNWksLocalPoolPath
            Else
                ' Under VPN the main pool, identified by equality with the data path, follows
                ' WorkingDatPath.
                If UseVPNWks AndAlso mvarsPoolPath.Equals(mvarsDatPath, StringComparison.OrdinalIgnoreCase) Then
                    Return VPNWksLocalPath
                Else
                    Return mvarsPoolPath
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Hauptvariablen vorsichtiger/gerenderter abfragen
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Function IsDataPoolPlus() As Boolean
        Return IsDataPoolPlus(0)
    End Function

    ''' <summary>
    ''' Hauptvariablen vorsichtiger/gerenderter abfragen
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Function IsDataPoolPlus(ByRef assignedUser As Integer) As Boolean
        ' Parameter "DpP"
        Return IsDataPoolPlus(sPoolPath, dat(ParameterDpp), assignedUser)
    End Function
    ''' <summary>
    ''' Hauptvariablen vorsichtiger/gerenderter abfragen
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Function IsDataPoolPlus(ByVal poolPath As String) As Boolean
        Return IsDataPoolPlus(poolPath, 0)
    End Function
    ''' <summary>
    ''' Hauptvariablen vorsichtiger/gerenderter abfragen
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Function IsDataPoolPlus(ByVal poolPath As String, ByRef assignedUser As Integer) As Boolean
        ' Reset first, so every False result leaves assignedUser at 0.
        assignedUser = 0

        If String.IsNullOrEmpty(poolPath) Then
            Return False
        End If

        Dim result As String = String.Empty
        ' Parameter DpP, Constantens DpP Anz Benutzer
        If RARuntime.Instance.RADatDollarEx(ParameterDpp, result, poolPath) <> galvolin.common.contracts.ResMethodError.rternSuccess Then
            modPublicInstance.TryMonitorInLogFile(csClassName + NameOf(IsDataPoolPlus), "WARN", String.Format("error reading parameter {0} ({1}), inconsistent data possible", ParameterDpp, poolPath))
            Return False
        End If

        Return IsDataPoolPlus(poolPath, result, assignedUser)
    End Function


    ''' <summary>
    ''' Enthält alle verfügbaren Informationen der aktuellen SelvoLioAnwendung.
    ''' </summary>
    Private Function GetVersionInfo() As VersionInfo
        Dim resultInfo As New VersionInfo With {.IsValid = False}

        modPublicInstance.TryMonitorInLogFile("RAclsPlatz.GetVersionInfo", "In")
        Dim dMajor As Double = 0
        Dim dMinor As Double = 0
        Try
            Dim rmxVersionFile As String = IO.Path.Combine(gsLocalInstallDrive, "ra", "upd", "rmx.prg.exe.ver")
            Dim versionFileExists As Boolean = IO.File.Exists(rmxVersionFile)
            modPublicInstance.TryMonitorInLogFile("RAclsPlatz.GetVersionInfo", "Exists", rmxVersionFile, versionFileExists.ToString())
            ' Nothing is compared unless rmx.prg.exe.ver exists. Without it the result stays
            ' invalid, even if the other version files exist.
            If versionFileExists Then
                ' Only the first line of the file counts. It is read as code page 1252 and
                ' split on single spaces.
                Dim infos As String() = IO.File.ReadAllText(rmxVersionFile, Encoding.GetEncoding(1252)).Split(New String() {Environment.NewLine}, StringSplitOptions.None)(0).Split(" "c)
                If infos.Length > 0 Then
                    If Not Double.TryParse(infos(0).Replace(".", ","), dMajor) Then
                        dMajor = 0
                    End If
                End If
                rmxVersionFile = IO.Path.Combine(IO.Path.GetDirectoryName(rmxVersionFile), "rmx.32ra.exe.ver")
                versionFileExists = IO.File.Exists(rmxVersionFile)
                modPublicInstance.TryMonitorInLogFile("RAclsPlatz.GetVersionInfo", "Exists", rmxVersionFile, versionFileExists.ToString())
                If versionFileExists Then
                    Dim infos1 As String() = IO.File.ReadAllText(rmxVersionFile, Encoding.GetEncoding(1252)).Split(New String() {Environment.NewLine}, StringSplitOptions.None)(0).Split(" "c)
                    If infos1.Length > 0 Then
                        If Not Double.TryParse(infos1(0).Replace(".", ","), dMinor) Then
                            dMinor = 0
                        End If
                        ' Compared as Doubles after "." is replaced by ",". The parse uses the
                        ' current culture, so "4.25" becomes 4.25 only where "," is the
                        ' decimal separator.
                        If dMinor > dMajor Then
                            ' CopyTo overwrites infos from index 0 and keeps its length.
                            ' Tokens of infos beyond the length of infos1 remain from the
                            ' earlier file.
                            infos1.CopyTo(infos, 0)
                            dMajor = dMinor
                        End If
                    End If
                End If
                rmxVersionFile = IO.Path.Combine(IO.Path.GetDirectoryName(rmxVersionFile), "selvolio-p.exe.ver")
                versionFileExists = IO.File.Exists(rmxVersionFile)
                modPublicInstance.TryMonitorInLogFile("RAclsPlatz.GetVersionInfo", "Exists", rmxVersionFile, versionFileExists.ToString())
                If versionFileExists Then
                    Dim infos2 As String() = IO.File.ReadAllText(rmxVersionFile, Encoding.GetEncoding(1252)).Split(New String() {Environment.NewLine}, StringSplitOptions.None)(0).Split(" "c)
                    If infos2.Length > 0 Then
                        If Not Double.TryParse(infos2(0).Replace(".", ","), dMinor) Then
                            dMinor = 0
                        End If
                        If dMinor > dMajor Then
                            infos2.CopyTo(infos, 0)
                        End If
                    End If
                End If
                Dim sVersionInfo As String = String.Empty         ' enthält die .info
                Dim sVersion As String = String.Empty       ' enthält den Versionsstring als Ganzes
                Dim sMajorNumber As String = String.Empty   ' enthält den Teil der Versionsnummer vor dem ersten Punkt
                Dim sMinorNumber As String = String.Empty   ' enthält den Teil der Versionsnummer nach dem ersten Punkt
                Dim dtReleaseDate As Date = Nothing         ' enthält das Datum der Kompilierung
                Dim bValidReleaseDate As Boolean = False    ' Für Debug Zwecke

                ' Token 0 is the version, token 1 the date, token 2 the time and token 3 the
                ' full version string. Tokens past index 3 are ignored.
                For nInd As Integer = 0 To infos.Length - 1
                    Select Case nInd
                        Case 0
                            sVersion = infos(nInd)
                            ' Major is the part before the first dot and Minor the part
                            ' between the first and second dot. Example: "4.25.1" gives Major
                            ' "4" and Minor "25".
                            If sVersion.Contains(".") Then
                                Dim s As String() = sVersion.Split("."c)

                                sMajorNumber = s(0)
                                sMinorNumber = s(1)
                            Else
                                sMajorNumber = sVersion
                            End If

                        Case 1
                            bValidReleaseDate = Date.TryParse(infos(nInd), dtReleaseDate)

                        Case 2
                            Dim tmpTs As TimeSpan
                            If bValidReleaseDate Then
                                ' An unparsable time leaves the date at midnight, and the date
                                ' still counts as valid.
                                If Not TimeSpan.TryParse(infos(nInd), tmpTs) Then
                                    ' kann die exe nicht gelesen werden -> darf keinen Fehler auslösen!
                                    Continue For
                                End If

                                dtReleaseDate = dtReleaseDate.Add(tmpTs)
                            End If

                        Case 3
                            ' The full string is replaced, but Major and Minor stay as taken
                            ' from token 0.
                            sVersion = infos(nInd)

                    End Select   'nInd
                Next

                ' Info stays empty when no date parsed. With a date it reads "<version> vom
                ' dd.MM.yyyy HH:mm " in the German format, including the trailing space.
                If bValidReleaseDate Then
                    sVersionInfo = sVersion & " vom " & String.Format(CultureInfo.CreateSpecificCulture("de-DE"), "{0:dd.MM.yyyy HH:mm}", dtReleaseDate) & " "
                End If

                ' IsValid is True even when the date failed to parse. In that case ReleaseDate
                ' is the default value.
                resultInfo = New VersionInfo() With {.IsValid = True, .Number = New VersionNumber() With {.Full = sVersion, .Major = sMajorNumber, .Minor = sMinorNumber}, .Info = sVersionInfo, .ReleaseDate = dtReleaseDate}
            End If
        Catch ex As Exception
            modPublicInstance.TryMonitorInLogFile("RAclsPlatz.GetVersionInfo", "Err", ex.Message)
        End Try
        modPublicInstance.TryMonitorInLogFile("RAclsPlatz.GetVersionInfo", "Out", resultInfo.IsValid.ToString())
        Return resultInfo
    End Function

    ''' <summary>
    ''' Decides DataPool-plus from the DpP parameter text. It is False on an empty path or
    ''' value, and when the pool is the data path, where a trailing backslash and case are
    ''' ignored. Otherwise the value needs at least 7 characters, must contain "DPN+", and must
    ''' start with a 3-digit user count between 1 and 250. Example: "005-DPN+" gives 5 users and
    ''' True; "000-DPN+" and "300-DPN+" give 0 and False.
    ''' </summary>
    Private Function IsDataPoolPlus(ByVal poolPath As String, ByVal parameterValue As String, Optional ByRef assignedUser As Integer = 0) As Boolean
        assignedUser = 0

        If String.IsNullOrEmpty(poolPath) OrElse String.IsNullOrEmpty(parameterValue) Then
            Return False
        End If

        ' esp. nötig bei Zugangsdaten und Fusiontest
        ' da SqlDatenPool aber auch pool.txt Eintrag
        If String.Equals(modPublicInstance.RemoveBackSlash(sDatPath), modPublicInstance.RemoveBackSlash(poolPath), StringComparison.OrdinalIgnoreCase) Then
            Return False     ' Kein dataPool-plus, datPfad ist Default gewählt
        End If

        ' Zuerst mal die Mindestbedingung (MiniCheck..) untersuchen 41-DPN+| 
        ' wenn nicht mal die Sysconst vorhanden ist, dann machts auch keinen Sinn, in z.B. 510-% zu suchen
        If parameterValue.Length < 7 Then
            Return False
        End If

        If parameterValue.Contains("DPN+") = False Then
            Return False
        End If

        ' Innerhalb des $ hat es 1 eine nummerische Zahl gegeben, DRUM IST DAS der DataPoolPlus... Variable oder Konstante
        If Integer.TryParse(parameterValue.Substring(0, 3), assignedUser) = False Then
            Return False
        End If

        ' alles andere als ein data-string, der mit einer Zahl beginnt soll selbstverständlich <> DataPool drinnen sein...
        If (assignedUser < 0 OrElse assignedUser > 250) Then
            assignedUser = 0
        End If

        ' Logged only when every check passes.
        modPublicInstance.TryMonitorInLogFile(csClassName + NameOf(IsDataPoolPlus), String.Format("{0} ({1})", parameterValue, poolPath))
        ' Callers see the count through assignedUser; it is non-zero only when True is
        ' returned.
        Return assignedUser > 0
    End Function

    Private Function ReadCurrency() As String
        Dim UseCurrency = dat(690)

        ' Exactly 3 characters are kept as they are; shorter values become "EUR"; longer
        ' values keep their first 3. Example: "EURUSD" gives "EUR".
        Select Case UseCurrency.Length
            Case 3
                'Exakt 3 Stellen sind als Waehrungssymbol zulaessig.
            Case Is < 3
                'Kann bei alten Datenbeständen vorkommen.
                UseCurrency = "EUR"
            Case Else
                'Es können mehrere Symbole enthalten sein. Es werden die ersten 3 Zeichen verwendet.
                UseCurrency = UseCurrency.Substring(0, 3)
        End Select

        Return UseCurrency
    End Function

    ''' <summary>
    ''' A value type: a default instance has IsValid False and Info Nothing.
    ''' </summary>
    Public Structure VersionInfo
        ''' <summary>
        ''' Gibt an, ob der Sinn dieser Strukturvariablen gefüllt ist.
        ''' </summary>
        ''' <remarks></remarks>
        Public IsValid As Boolean
        ''' <summary>
        ''' SelvoLio Release/Build Datum und Zeit
        ''' </summary>
        Public ReleaseDate As DateTime
        ''' <summary>
        ''' die aufgesplitteten Versionsnummern
        ''' </summary>
        Public Number As VersionNumber
        ''' <summary>
        ''' die vorausgefüllte Versionsinformation
        ''' </summary>
        Public Info As String
    End Structure
    ''' <summary>
    ''' Major and Minor are text; they may be empty when the version has no dot, and are "0" for
    ''' the update/patch source.
    ''' </summary>
    Public Structure VersionNumber
        Public Major As String
        Public Minor As String
        Public Full As String
    End Structure
End Class

' Manages the access data for the WebAkte connection, which covers the server, URL, SSL flag,
' login, password and KanzleiID, and converts between two file-list types. Load prefers an INI
' login file and falls back to the Windows registry. The registry path reads one of two layouts: a
' current-user key holding either a plain password or an encrypted tab-separated record, or a
' machine-wide key holding plain values. Both registry paths finish by calling Save, so data found
' there is written back to the INI file. Codier and DeCodier encrypt the login and password with a
' random key that is stored as a prefix of the cipher text.
Imports galvolin.bu.dms.Data.COMWrapper
Imports galvolin.common.ramain.StringExtensions
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports RAWebakteClient

Namespace Data
''' <summary>
''' A list of WebAkteFile objects that can be converted to and from a clsFiles collection, wrapping
''' each element in a new clsFile along the way.
''' </summary>
Public Class WebAkteFileCollection
    Inherits List(Of WebAkteFile)

    Friend Function ToClsFiles() As clsFiles
        Dim colFiles As New clsFiles
        For Each FoundFile As WebAkteFile In Me
            colFiles.Add(New clsFile(FoundFile))
        Next
        ToClsFiles = colFiles
    End Function

    ''' <summary>
    ''' Clears the list first, so afterwards it holds only the converted entries of fileCol; an
    ''' empty fileCol leaves the list empty.
    ''' </summary>
    Friend Sub FromClsFiles(ByVal fileCol As clsFiles)
        Dim iCount As Integer
        iCount = fileCol.Count
        Clear()
        Dim iFile As Integer
        For iFile = 0 To iCount - 1 Step 1
            Add(New WebAkteFile(New clsFile(fileCol(iFile))))
        Next
    End Sub

End Class

Friend Class WebAkteUserCollection
    Inherits List(Of WebAkteUser)
End Class

''' <summary>
''' Holds one set of WebAkte access data together with two state flags, and loads or saves it
''' through the INI file or the registry.
''' </summary>
Public Class WebAkteZugang
    ''' <summary>
    ''' True when usable access data was found by the last load or save; exposed through WebAkte and
    ''' WebAkte_Vorhanden.
    ''' </summary>
    Private m_WebAkte As Boolean = False
    ''' <summary>
    ''' True when WebAkte counts as activated. The registry path can set it from a flag remembered
    ''' in the settings INI even when no access data was found.
    ''' </summary>
    Private m_HatWebAkte As Boolean = False

#Region "Localize"
    Private Const HKEY_CURRENT_USER = "HKEY_CURRENT_USER" 'Do not localize
    Private Const HKEY_LOCAL_MACHINE = "HKEY_LOCAL_MACHINE" 'Do not localize

    Private regKeyCU As String = HKEY_CURRENT_USER & "\Software\e.Consult AG\SelvoLio" ' Zugangsdaten je Windows-Benutzer
    Private regKeyLM As String = HKEY_LOCAL_MACHINE & "\Software\e.Consult AG\SelvoLio" ' Zugangsdaten je Windows-Maschine

#End Region

#Region "Members"

    ''' <summary>
    ''' Relative path for OpenSubKey under CurrentUser or LocalMachine; regKeyCU and regKeyLM carry
    ''' the root name because Registry.GetValue expects a full key path.
    ''' </summary>
    Private Const regKeyBase As String = "Software\e.Consult AG\SelvoLio"

    Private _Server As String
    Private _URL As String = String.Empty
    Private _kanzleiid As String = String.Empty

#End Region

    ''' <summary>
    ''' Starts with the first entry of ServerList as the default server; the other fields keep their
    ''' initialisers.
    ''' </summary>
    Public Sub New()
        Server = _ServerList(0)
    End Sub

    ''' <summary>
    ''' Encrypts sText with a fresh key from RAGetGuid and returns key plus cipher text, so DeCodier
    ''' can recover the key from the value itself.
    ''' </summary>
    Private Function Codier(ByVal sText As String) As String
        Dim sS As String = RARuntime.Instance.RAGetGuid(False)
        Dim rAcrypt As New galvolin.common.ramain.RAclsCrypto
        If Not rAcrypt Is Nothing Then
            sText = rAcrypt.EncryptString(sText, sS, True)
            sText = sS + sText
        End If
        rAcrypt = Nothing
        Codier = sText
    End Function

    ''' <summary>
    ''' Reverses Codier by splitting the stored key off the front and decrypting the rest; the
    ''' result is empty when the text is too short to hold a full key.
    ''' </summary>
    Private Function DeCodier(ByVal sCipherText As String) As String
        ' The key prefix must be exactly 32 characters; any shorter input skips decryption
        ' entirely.
        Dim sS As String = RALeft(sCipherText, 32)
        If sS.Length = 32 Then

            sCipherText = sCipherText.Substring(32)

            Dim rAcrypt As New galvolin.common.ramain.RAclsCrypto
            Dim sTemp = sCipherText
            If rAcrypt IsNot Nothing Then
                sCipherText = rAcrypt.DecryptString(sTemp, sS, True)
            End If
            rAcrypt = Nothing
            DeCodier = sCipherText
        Else
            DeCodier = String.Empty
        End If
    End Function

    ''' <summary>
    ''' Path of the INI file that holds the access data, placed under the data path's "benutzer"
    ''' folder.
    ''' </summary>
    Private Shared ReadOnly Property LoginFile As String
        Get
            ' When setting 673 contains "M", each program user gets a subfolder named after the
            ' user number, for example benutzer\7\webaktelogin.ini; otherwise all users share
            ' benutzer\webaktelogin.ini.
            If RARuntime.Instance.RADat(673).Contains("M") Then
                Return CombinePath(CombinePath(CombinePath(RARuntime.Instance.RAPlatz.sDatPath, "benutzer"), RARuntime.Instance.RABenutzer.lNummer.ToString()), "webaktelogin.ini")
            Else
                Return CombinePath(CombinePath(RARuntime.Instance.RAPlatz.sDatPath, "benutzer"), "webaktelogin.ini")
            End If
        End Get
    End Property

    ''' <summary>
    ''' The INI file takes priority: the registry is read only when that file does not exist. Any
    ''' exception yields False.
    ''' </summary>
    Function Load() As Boolean
        Try
            If System.IO.File.Exists(LoginFile) Then
                Load = LoadFromFile()
            Else
                Load = LoadFromRegistry()
            End If
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the DefaultAccessData section and decrypts Login and PWD. It returns False without
    ''' reading anything when the WebAkte license is missing; both flags have already been reset by
    ''' then.
    ''' </summary>
    Private Function LoadFromFile() As Boolean
        m_WebAkte = False
        m_HatWebAkte = False

        If Not DMSLicenses.WebAkte Then Return False

        Dim FileName = LoginFile
        Dim keyCategory = "DefaultAccessData"

        With RARuntime.Instance
            ' The current values are passed as defaults, so keys that are absent from the file
            ' leave the properties unchanged; an empty server falls back to the first ServerList
            ' entry.
            Server = .RAGetProfile(keyCategory, "Server", Server, FileName)
            If String.IsNullOrEmpty(Server) Then
                Server = _ServerList(0)
            End If

            ' KanzleiID must be read before URL, because the KanzleiID setter rebuilds URL;
            ' reading URL afterwards lets a stored URL win.
            KanzleiID = .RAGetProfile(keyCategory, "KanzleiID", KanzleiID, FileName)
            URL = .RAGetProfile(keyCategory, "URL", URL, FileName)

            Login = .RAGetProfile(keyCategory, "Login", String.Empty, FileName)
            If Not String.IsNullOrEmpty(Login) Then Login = DeCodier(Login)

            PWD = .RAGetProfile(keyCategory, "PWD", PWD, FileName)
            If Not String.IsNullOrEmpty(PWD) Then PWD = DeCodier(PWD)
        End With

        ' WebAkte counts as available only when a login was decrypted; the password may still be
        ' empty.
        m_WebAkte = Not String.IsNullOrEmpty(Login)
        m_HatWebAkte = m_WebAkte

        Return True
    End Function

    ''' <summary>
    ''' Writes the access data to the INI file, encrypting Login and PWD with Codier. URL and
    ''' KanzleiID are always written.
    ''' </summary>
    Private Function SaveToFile() As Boolean
        Dim FileName = LoginFile
        Dim keyCategory = "DefaultAccessData"

        With RARuntime.Instance
            .RAPutProfile(keyCategory, "URL", URL, FileName)
            .RAPutProfile(keyCategory, "KanzleiID", KanzleiID, FileName)

            ' Without a login, the Server, Login and PWD entries are blanked so that a later
            ' LoadFromFile finds no access data.
            If Not String.IsNullOrEmpty(Login) Then
                .RAPutProfile(keyCategory, "Server", Server, FileName)

                .RAPutProfile(keyCategory, "Login", Codier(Login), FileName)

                If Not String.IsNullOrEmpty(PWD) Then
                    .RAPutProfile(keyCategory, "PWD", Codier(PWD), FileName)
                Else
                    .RAPutProfile(keyCategory, "PWD", String.Empty, FileName)
                End If
            Else
                .RAPutProfile(keyCategory, "Server", String.Empty, FileName)
                .RAPutProfile(keyCategory, "Login", String.Empty, FileName)
                .RAPutProfile(keyCategory, "PWD", String.Empty, FileName)
            End If
        End With

        ' HatWebAkte becomes True even when the login is empty, so saving once marks WebAkte as
        ' activated.
        m_WebAkte = Not String.IsNullOrEmpty(Login)
        m_HatWebAkte = True

        Return True
    End Function

#Region "Winreg"

    ''' <summary>
    ''' Reads a string value from the current-user key. It returns 0 on success and -1 when the
    ''' value or key is missing or reading throws; on failure value is left as it was.
    ''' </summary>
    Private Function QueryUserInformationString(ByVal valueName As String, ByRef value As String) As Integer
        Try
            Dim tempValue = Microsoft.Win32.Registry.GetValue(regKeyCU, valueName, Nothing)
            If tempValue IsNot Nothing Then
                value = tempValue.ToString
                Return 0 ' ERROR_SUCCESS
            End If
        Catch e As Exception
            ' Programming Note: The catching of all exceptions is done for
            ' two reasons:
            ' 1) All possible exceptions are not documented. 
            ' 2) The later versions of the runtime may throw exceptions
            '    that were not documented at the time of writing.
        End Try
        Return -1 ' ERROR_FAILURE
    End Function

    ''' <summary>
    ''' Same contract as QueryUserInformationString, but reads from the machine-wide key.
    ''' </summary>
    Private Function QueryMachineInformationString(ByVal valueName As String, ByRef value As String) As Integer
        Try
            Dim tempValue = Microsoft.Win32.Registry.GetValue(regKeyLM, valueName, Nothing)
            If tempValue IsNot Nothing Then
                value = tempValue.ToString
                Return 0 ' ERROR_SUCCESS
            End If
        Catch e As Exception
            ' Programming Note: The catching of all exceptions is done for
            ' two reasons:
            ' 1) All possible exceptions are not documented. 
            ' 2) The later versions of the runtime may throw exceptions
            '    that were not documented at the time of writing.
        End Try
        Return -1 ' ERROR_FAILURE
    End Function

    ''' <summary>
    ''' Returns True when the base key exists under CurrentUser or LocalMachine, and always False
    ''' when module 32 is not licensed.
    ''' </summary>
    Private Function CheckMainKeyInRegistry(ByRef foundInCurrentUser As Boolean) As Boolean

        CheckMainKeyInRegistry = False

        If RARuntime.Instance.RAb_ModulIstLizenziert(32) = False Then
            Exit Function
        End If

        Dim regkey As Microsoft.Win32.RegistryKey
        Try
            regkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(Me.regKeyBase, False)
            If regkey Is Nothing Then
                CheckMainKeyInRegistry = False
            Else
                regkey.Close()
                CheckMainKeyInRegistry = True
            End If
        Catch e As Exception
            CheckMainKeyInRegistry = False
        End Try
        EA_DeBug("GetWebAkteClientLogin", "bWebAkte1=" & CheckMainKeyInRegistry)
        ' foundInCurrentUser reflects only the CurrentUser check; the LocalMachine result below
        ' changes the return value but not this flag.
        foundInCurrentUser = CheckMainKeyInRegistry

        If Not CheckMainKeyInRegistry Then
            regkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Me.regKeyBase, False)
            If regkey Is Nothing Then
                CheckMainKeyInRegistry = False
            Else
                regkey.Close()
                CheckMainKeyInRegistry = True
            End If
        End If
        EA_DeBug("GetWebAkteClientLogin", "bWebAkte2=" & CheckMainKeyInRegistry)
    End Function

    ''' <summary>
    ''' Fills the properties from the registry and returns True when no step failed. bError makes
    ''' every later read skip once one read has failed. A failure also clears m_WebAkte.
    ''' </summary>
    Private Function GetWebAkteClientLogin() As Boolean

        Dim sValue As String = String.Empty

        Dim bError As Boolean = False
        Dim bFoundCU As Boolean = False

        Try
            Trace(clsDebug, XPtraceSysDebug.Api, "WebAkteZugang.GetWebAkteClientLogin")

            ' bFoundCU selects which of the two registry layouts is read below.
            m_WebAkte = CheckMainKeyInRegistry(bFoundCU)

            ' With license value 2 and module 86 licensed, WebAkte is switched off even when the
            ' registry key exists.
            If RARuntime.Instance.RAlLizenz2001 > 0 Then
                If RARuntime.Instance.RAlLizenz2001 = 2 Then ' UI WebAkte muss unterdrückt werden!
                    If RARuntime.Instance.RAb_ModulIstLizenziert(86) Then
                        m_WebAkte = False
                    End If
                    Tools.EA_DeBug("GetWebAkteClientLogin", "bWebAkte3=" & m_WebAkte)
                End If
            End If

            If m_WebAkte Then

                If bFoundCU Then
                    Tools.EA_DeBug("GetWebAkteClientLogin", "CurrentUser")

                    sValue = String.Empty
                    If bError = False And QueryUserInformationString("Server", sValue) = 0 Then
                        Me.Server = sValue
                    Else
                        bError = True
                        EA_DeBug("GetWebAkteClientLogin", "Failure: Err reading 'Server'")
                    End If

                    sValue = String.Empty
                    Dim idx As Integer
                    ' The KanzleiID is cut out of the stored URL. For example,
                    ' "/e.consult.1234/VApp/interface2.asp" gives the index after the marker; the
                    ' substring from there is "1234/VApp/interface2.asp", which is cut at the next
                    ' "/" to "1234".
                    If bError = False And QueryUserInformationString("Url", sValue) = 0 Then
                        Me.URL = sValue

                        idx = sValue.ToLower.IndexOf("/e.consult.")
                        If idx >= 0 Then idx = idx + "/e.consult.".Length
                        ' Setting KanzleiID also replaces URL with the standard path built from
                        ' the extracted ID.
                        Me.KanzleiID = sValue.Substring(idx)
                        idx = Me.KanzleiID.IndexOf("/")
                        If idx >= 0 Then Me.KanzleiID = Me.KanzleiID.RALeft(idx)
                    Else
                        bError = True
                        EA_DeBug("GetWebAkteClientLogin", "Failure: Err reading 'Url'")
                    End If

                    sValue = String.Empty
                    If bError = False And QueryUserInformationString("SSL", sValue) = 0 Then
                        Me.SSL = (sValue = "Yes")
                    Else
                        bError = True
                        EA_DeBug("GetWebAkteClientLogin", "Failure: Err reading 'SSL'")
                    End If

                    If bError = False Then
                        sValue = String.Empty

                        ' A plain PWD value marks the older layout, where Login and PWD are stored
                        ' unencrypted; the data is then written to the INI file through Save.
                        If QueryUserInformationString("PWD", sValue) = 0 Then
                            Me.PWD = sValue

                            ' bError is set in advance so that it stays True when the Login value
                            ' is missing; only a successful Save clears it.
                            bError = True
                            EA_DeBug("GetWebAkteClientLogin", "Failure: Err reading 'Login'?")

                            sValue = String.Empty
                            If QueryUserInformationString("Login", sValue) = 0 Then
                                Me.Login = sValue

                                bError = Not Save()
                                EA_DeBug("GetWebAkteClientLogin", "Failure:" & bError & " SaveWebAkteClientLogin")
                            End If
                        Else
                            EA_DeBug("GetWebAkteClientLogin", "No PWD-Item'")

                            ' Without a PWD value, Login holds the encrypted tab-separated record
                            ' written by SaveToRegistry, which GetLogin decodes and checks.
                            sValue = String.Empty
                            If QueryUserInformationString("Login", sValue) = 0 Then

                                bError = Not GetLogin(sValue)
                                EA_DeBug("GetWebAkteClientLogin", "Failure:" & bError & " GetLogin")

                            Else
                                bError = True
                                EA_DeBug("GetWebAkteClientLogin", "Failure: Err reading 'Login'")
                            End If

                        End If
                    End If
                Else
                    ' The machine-wide layout stores Login and PWD as plain values and reads them
                    ' before Server, Url and SSL.
                    EA_DeBug("GetWebAkteClientLogin", "LocalMachine")

                    sValue = String.Empty
                    If QueryMachineInformationString("Login", sValue) = 0 Then
                        Me.Login = sValue
                    Else
                        bError = True
                        EA_DeBug("GetWebAkteClientLogin", "Failure: Err reading 'Login'")
                    End If

                    sValue = String.Empty
                    If bError = False And QueryMachineInformationString("PWD", sValue) = 0 Then
                        Me.PWD = sValue
                    Else
                        bError = True
                        EA_DeBug("GetWebAkteClientLogin", "Failure: Err reading 'PWD'")
                    End If

                    sValue = String.Empty
                    If bError = False And QueryMachineInformationString("Server", sValue) = 0 Then
                        Me.Server = sValue
                    Else
                        bError = True
                        EA_DeBug("GetWebAkteClientLogin", "Failure: Err reading 'Server'")
                    End If

                    sValue = String.Empty
                    Dim idx As Integer
                    If bError = False And QueryMachineInformationString("Url", sValue) = 0 Then
                        Me.URL = sValue

                        idx = sValue.ToLower.IndexOf("/e.consult.")
                        If idx >= 0 Then idx = idx + "/e.consult.".Length
                        If idx >= 0 Then Me.KanzleiID = sValue.Substring(idx)
                        idx = Me.KanzleiID.IndexOf("/")
                        If idx >= 0 Then Me.KanzleiID = Me.KanzleiID.RALeft(idx)
                    Else
                        bError = True
                        EA_DeBug("GetWebAkteClientLogin", "Failure: Err reading 'Url'")
                    End If

                    sValue = String.Empty
                    If bError = False And QueryMachineInformationString("SSL", sValue) = 0 Then
                        Me.SSL = (sValue = "Yes")
                    Else
                        bError = True
                        EA_DeBug("GetWebAkteClientLogin", "Failure: Err reading 'SSL'")
                    End If

                    ' Save runs only when all five values were read, and it copies them into the
                    ' INI file.
                    If Not bError Then
                        bError = Not Save()
                    End If
                    EA_DeBug("GetWebAkteClientLogin", "Failure:" & bError & " SaveWebAkteClientLogin")
                End If

                ' Any failed step leaves WebAkte unavailable, even though the registry key exists.
                If bError Then
                    m_WebAkte = False
                End If
            End If

            Return Not bError

        Catch e As Exception
            ErrorMessageWithMessagebox(e)
            If clsDebug.RADebugFlag(XPtraceSysDebug.Execute) Then clsDebug.Monitor("WebAkteZugang.GetWebAkteClientLogin", e.Message)
            Return False
        Finally
            Trace(clsDebug, XPtraceSysDebug.ApiExit, "WebAkteZugang.GetWebAkteClientLogin")
        End Try

    End Function

    ''' <summary>
    ''' Decrypts the record written by SaveToRegistry and takes Login and PWD from it only when it
    ''' belongs to this computer, this Windows user and the current KanzleiID.
    ''' </summary>
    Private Function GetLogin(ByVal sCipherText As String) As Boolean
        Trace(clsDebug, XPtraceSysDebug.Api, "WebAkteZugang.GetLogin")
        GetLogin = False

        Try

            ' Expected fields, separated by tabs: "1", machine name, Windows user name, KanzleiID,
            ' login, password.
            Dim values() As String = Split(DeCodier(sCipherText), vbTab)

            ' UBound of 5 means exactly six fields. Any other count, including an empty
            ' decryption, returns False.
            If UBound(values) = 5 Then
                ' Machine and user names are compared case-insensitively, while the KanzleiID must
                ' match exactly. Each mismatch is logged under its own tag.
                GetLogin = (values(1).ToUpper.Equals(System.Environment.MachineName.ToUpper))
                If GetLogin Then
                    GetLogin = (values(2).ToUpper.Equals(System.Environment.UserName.ToUpper))
                    If GetLogin Then
                        GetLogin = (values(3).Equals(Me.KanzleiID))
                        If GetLogin Then
                            Me.Login = values(4)
                            Me.PWD = values(5)

                        Else
                            If clsDebug.RADebugFlag(XPtraceSysDebug.Execute) Then clsDebug.Monitor("GetLogin", "KanzleiID")
                        End If
                    Else
                        If clsDebug.RADebugFlag(XPtraceSysDebug.Execute) Then clsDebug.Monitor("GetLogin", "WindowsUserName")
                    End If
                Else
                    If clsDebug.RADebugFlag(XPtraceSysDebug.Execute) Then clsDebug.Monitor("GetLogin", "RAComputerName")
                End If
            Else

                Return False

            End If

        Catch e As Exception
            ErrorMessageWithMessagebox(e)
        Finally
            Trace(clsDebug, XPtraceSysDebug.ApiExit, "WebAkteZugang.GetLogin")
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Loads the access data from the registry, shows a message box built from the settings right,
    ''' and then sets HatWebAkte.
    ''' </summary>
    Private Function LoadFromRegistry() As Boolean
        Trace(clsDebug, XPtraceSysDebug.Api, "WebAkteZugang.InitWebAkteFromRegistry")

        Dim bError As Boolean

        Try
            bError = GetWebAkteClientLogin()

            If Not bError Then

                Dim sMsg As String = "Die Einstellungen zur WebAkte beinhalten falsche Werte!" & System.Environment.NewLine
                ' Users holding the WebAkte settings right are asked to check the settings
                ' themselves; all others are referred to their administrator.
                If (RARuntime.Instance.RAIsRecht(Rechtvariable.WebAkte_Einstellungen)) Then
                    sMsg = sMsg & "Bitte überprüfen Sie die "
                Else
                    sMsg = sMsg & "Bitte wenden Sie sich an Ihren Verwalter, zur Überprüfung der "
                End If
                sMsg = sMsg & "Einstellungen der WebAkte im Einstellungsfenster der E-Akte." & System.Environment.NewLine
                sMsg = sMsg & "Achtung! Die Einstellungen sind Arbeitsplatz und Windows-Benutzer abhängig."

                RARuntime.Instance.RAMsgBoxEx(sMsg, MsgBoxStyle.Critical, "SELVOLIO WebAkte", "", 0)
            End If

            ' When access data was found, the activation is remembered as WebAkte=1 in the
            ' settings INI. Otherwise the remembered flag decides HatWebAkte, where only the value
            ' 1 counts.
            If Me.m_WebAkte Then
                Me.m_HatWebAkte = True
                Main.Settings.RAPutProfile("Allgemein", "WebAkte", "1", Main.Settings.IniName_PP_32EloAkt)
            Else
                Me.m_HatWebAkte = RAToInteger(Main.Settings.RAGetProfile("Allgemein", "WebAkte", "0", Main.Settings.IniName_PP_32EloAkt), 0).Equals(1)
            End If

            Return bError = False

        Catch e As Exception
            ErrorMessageWithMessagebox(e)
            Return False
        Finally
            Trace(clsDebug, XPtraceSysDebug.ApiExit, "WebAkteZugang.InitWebAkteFromRegistry")
        End Try
    End Function

    ''' <summary>
    ''' Writes the access data to the current-user registry key, with Login replaced by the
    ''' encrypted record that GetLogin expects.
    ''' </summary>
    Private Function SaveToRegistry() As Boolean
        Trace(clsDebug, XPtraceSysDebug.Api, "WebAkteZugang.SaveToRegistry")

        Try
            Dim registry As New RAclsRegistry
            Dim sValue As String = String.Empty

            ' The field order here must match the indices GetLogin reads: 1 = machine, 2 = user, 3
            ' = KanzleiID, 4 = login, 5 = password.
            sValue = Codier(String.Join(
                vbTab,
                New String() {"1",
                              System.Environment.MachineName,
                              System.Environment.UserName,
                              KanzleiID,
                              Me.Login,
                              Me.PWD}))

            Dim iStatus As Integer = 0

            With registry
                .Company = "e.Consult AG"

                ' Deleting the machine-wide key and the old plain PWD value is done with errors
                ' ignored, so a missing key or value does not stop the write.
                .ProductName = String.Empty
                Try
                    .DeleteMachineInformationKey("")
                Catch
                End Try

                .ProductName = "SelvoLio"
                Try
                    .DeleteUserInformationValue("", "PWD")
                Catch
                End Try

                ' Each write runs only while every earlier write returned 0, so the first non-zero
                ' status skips the rest and becomes the result.
                If iStatus = 0 Then iStatus = .WriteUserInformationString("", "DebugFile", "c:\radebug.htm")
                If iStatus = 0 Then iStatus = .WriteUserInformationString("", "Server", Me.Server)
                If iStatus = 0 Then iStatus = .WriteUserInformationString("", "SSL", If(Me.SSL, "Yes", "No"))
                ' The Url is always stored in the standard form built from KanzleiID, which
                ' GetWebAkteClientLogin parses again to recover the ID.
                If iStatus = 0 Then iStatus = .WriteUserInformationString("", "Url", "/e.consult." & Me.KanzleiID & "/VApp/interface2.asp")
                If iStatus = 0 Then iStatus = .WriteUserInformationString("", "Login", sValue)
            End With

            If iStatus = 0 Then
                SaveToRegistry = True
            Else
                Trace(clsDebug, XPtraceSysDebug.Execute, "WebAkteZugang.SaveToRegistry", "Kann keine Daten in die Registry speichern.")
                SaveToRegistry = False
            End If

        Catch e As Exception
            ErrorMessageWithMessagebox(e)
            Return False
        Finally
            Trace(clsDebug, XPtraceSysDebug.ApiExit, "WebAkteZugang.SaveToRegistry")
        End Try
    End Function

    Public Property Server As String
        Get
            Return Me._Server
        End Get
        Set(Value As String)
            Me._Server = Value
        End Set
    End Property

    ''' <summary>
    ''' An empty URL is replaced on read with the standard path built from KanzleiID and kept. For
    ''' example, ID "1234" gives "/e.consult.1234/VApp/interface2.asp".
    ''' </summary>
    Public Property URL As String
        Get
            If String.IsNullOrEmpty(Me._URL) Then
                Me._URL = String.Format("/e.consult.{0}/VApp/interface2.asp", Me._kanzleiid)
            End If
            Return Me._URL
        End Get
        Set(Value As String)
            _URL = Value
        End Set
    End Property

    Public Property SSL As Boolean = True

    Public Property Login As String = String.Empty

    Public Property PWD As String = String.Empty

    ''' <summary>
    ''' Setting the ID also overwrites URL with the standard path, so any custom URL must be
    ''' assigned after the ID.
    ''' </summary>
    Public Property KanzleiID As String
        Get
            Return Me._kanzleiid
        End Get
        Set(Value As String)
            Me._kanzleiid = Value
            URL = String.Format("/e.consult.{0}/VApp/interface2.asp", Me._kanzleiid)
        End Set
    End Property

    ''' <summary>
    ''' True only when both Login and PWD are non-empty.
    ''' </summary>
    Public ReadOnly Property Zugangsdaten_vorhanden As Boolean
        Get
            Return Not String.IsNullOrEmpty(Login) AndAlso Not String.IsNullOrEmpty(Me.PWD)
        End Get
    End Property

    ''' <summary>
    ''' Writes the access data to the INI file. When ID, login and password are all set, it first
    ''' asks the server whether the login has admin rights.
    ''' </summary>
    Public Function Save() As Boolean
        Trace(clsDebug, XPtraceSysDebug.Api, "WebAkteZugang.Save")
        Try
            If Not String.IsNullOrEmpty(KanzleiID) _
                AndAlso Not String.IsNullOrEmpty(Login) _
                AndAlso Not String.IsNullOrEmpty(PWD) Then
                Dim caller = New WebAkteCalls()
                ' The KanzleiID is converted with 0 as the fallback value.
                Dim isAdmin As Boolean = caller.IsAdminLogin(Me.Server,
                                                             Me.URL,
                                                             True,
                                                             Me.Login,
                                                             Me.PWD,
                                                             RAToInteger(Me.KanzleiID, 0))
                ' A non-admin login only produces a warning; the data is still saved.
                If Not isAdmin Then
                    RARuntime.Instance.RAMsgBoxEx("Warnung! Kein WebAkte-Admin-Zugang", MsgBoxStyle.Critical, "WebAkte-Zugangsdaten", "", 0)
                End If
            End If

            Return SaveToFile()

        Catch e As Exception
            ErrorMessage(e)
            Return False
        Finally
            Trace(clsDebug, XPtraceSysDebug.ApiExit, "WebAkteZugang.Save")
        End Try
    End Function

    ''' <summary>
    ''' Copies all access fields from WebClient, but not the two state flags.
    ''' </summary>
    Friend Sub Copy(ByVal WebClient As WebAkteZugang)
        Me.Server = WebClient.Server
        Me.URL = WebClient.URL
        Me.SSL = WebClient.SSL
        Me.Login = WebClient.Login
        Me.PWD = WebClient.PWD
        ' This last assignment rebuilds URL from the copied ID, so the URL copied above is
        ' replaced by the standard path.
        Me.KanzleiID = WebClient.KanzleiID
    End Sub

    ''' <summary>
    ''' Same value as WebAkte_Vorhanden, but visible only inside the assembly.
    ''' </summary>
    Friend ReadOnly Property WebAkte As Boolean
        Get
            Return m_WebAkte
        End Get
    End Property

    Public ReadOnly Property WebAkte_Vorhanden As Boolean
        Get
            Return Me.m_WebAkte
        End Get
    End Property

    ''' <summary>
    ''' Same value as bWebAkte_Aktiviert, but visible only inside the assembly.
    ''' </summary>
    Friend ReadOnly Property HatWebAkte As Boolean
        Get
            Return m_HatWebAkte
        End Get
    End Property

    ''' <summary>
    ''' true, if WebAkte is activated (in General-Settings)
    ''' </summary>
    Public ReadOnly Property bWebAkte_Aktiviert As Boolean
        Get
            Return Me.m_HatWebAkte
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return $"{MyBase.ToString()}{{Server:{Server}, Url:{URL}, SSL:{SSL}, Login:{Login}, PWD:{PWD}, KanzleiID:{KanzleiID}}}"
    End Function

    ''' <summary>
    ''' The first entry is the default server, used by the constructor and by LoadFromFile when the
    ''' file holds no server.
    ''' </summary>
    Public Shared ReadOnly Property ServerList As String() = New String() {"secure.e-consult-ag.de", "secure.webakte.de"}
End Class
End Namespace

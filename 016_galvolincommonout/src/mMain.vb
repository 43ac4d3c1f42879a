' Provides process-wide helpers for this assembly: a tracer that tags messages with the calling
' thread, lookup of the shared INI files, and wrappers that read and write profile values. Every
' profile wrapper first passes its section and file to Checkfile. Checkfile redirects the generic
' shared INI to a per-user file for the current user's own sections, and the wrapper then hands
' the possibly changed name to RARuntime. Help exposes the tracer to classes, swallows tracing
' errors and starts the runtime module once before reading the license. raeBriefMain locates
' rae.brief.Exe and prepares the sender value from runtime data.
Imports System.IO
Imports galvolin.common.routines
Imports galvolin.common.ramain

Friend Module mMain
    ''' <summary>
    ''' Raw gdi32 imports for creating and releasing a memory device context; a DC obtained from
    ''' CreateCompatibleDC has to be released with DeleteDC.
    ''' </summary>
    Public Declare Ansi Function CreateCompatibleDC Lib "gdi32" (ByVal hdc As IntPtr) As IntPtr
    Public Declare Ansi Function DeleteDC Lib "gdi32" (ByVal hdc As IntPtr) As Integer

    Public Sub main()

    End Sub
    '###########################################################################
    '#Debuggingsupport
    '###########################################################################
    Public clsDebug As MYXPTrace = New MYXPTrace("output", CType(1024, contracts.XPtraceAssemblyDebug))
    ' I introduced this private class to extend the normal trace classes to obey the 
    ' context information.
    ' For this purpose a new 'method' called "Format" had to be introduced.
    ' Some overrides and overloads accommodate this solution.
    Friend Class MYXPTrace
        Inherits common.xptrace.XPTrace
        ' Constructor
        Public Sub New(ByVal sNameSpace As String, ByVal eDebug As contracts.XPtraceAssemblyDebug)
            MyBase.New(sNameSpace, eDebug)
        End Sub
        ''' <summary>
        ''' Prefixes text with the managed thread id so that interleaved output from several threads
        ''' can be told apart; thread 7 and "start" give "[7] start".
        ''' </summary>
        Private Function Format(text As String) As String
            Return String.Format("[{0}] {1}", Threading.Thread.CurrentThread.ManagedThreadId, text)
        End Function
        ''' <summary>
        ''' Only the first argument gets the prefix. With no argument an empty one is formatted, so
        ''' the base still receives "[7] ". These overloads take effect only for calls made through
        ''' a MYXPTrace reference.
        ''' </summary>
        Public Overloads Sub Monitor(ByVal sFunction As String)
            MyBase.Monitor(sFunction, Format(""))
        End Sub
        Public Overloads Sub Monitor(ByVal sFunction As String, ByVal sArg1 As String)
            MyBase.Monitor(sFunction, Format(sArg1))
        End Sub
        Public Overloads Sub Monitor(ByVal sFunction As String, ByVal sArg1 As String, ByVal sArg2 As String)
            MyBase.Monitor(sFunction, Format(sArg1), sArg2)
        End Sub
        Public Overloads Sub Monitor(ByVal sFunction As String, ByVal sArg1 As String, ByVal sArg2 As String, ByVal sArg3 As String)
            MyBase.Monitor(sFunction, Format(sArg1), sArg2, sArg3)
        End Sub
        Public Overloads Sub Monitor(ByVal sFunction As String, ByVal sArg1 As String, ByVal sArg2 As String, ByVal sArg3 As String, ByVal sArg4 As String)
            MyBase.Monitor(sFunction, Format(sArg1), sArg2, sArg3, sArg4)
        End Sub
    End Class
#Region "Ini-Files"
    '########################################################################################
    '#New Ini-Files-Functions                                                               #
    '# Verwendung von Benutzereigenen Ini-Dateien                                           #
    '########################################################################################

    Public ReadOnly Property g_sPoolEloAktIni As String
        Get
            ' The Static local keeps the path for the whole process: it is built on the first
            ' read, and later changes to the runtime's pool path are not seen. The whole result,
            ' suffix included, is lower case, which Checkfile relies on when it lower-cases its
            ' own argument before comparing.
            Static aktINIFile As String = Nothing
            If aktINIFile Is Nothing Then
                aktINIFile = System.IO.Path.Combine(DMSPoolIniPath, "32EloAkt.INI").ToLower
                ' **** temp
                aktINIFile = aktINIFile & ".neu"
            End If
            Return aktINIFile
        End Get
    End Property
    Public ReadOnly Property g_sEloAktIni As String
        Get
            ' Cached the same way as the pool variant, but built from DMSIniPath.
            Static aktINIFile As String = Nothing
            If aktINIFile Is Nothing Then
                aktINIFile = System.IO.Path.Combine(DMSIniPath, "32EloAkt.INI").ToLower
                ' **** temp
                aktINIFile = aktINIFile & ".neu"
            End If
            Return aktINIFile
        End Get
    End Property

    Private ReadOnly Property DMSIniPath As String
        Get
            Dim sIniDir As String
            With RARuntime.Instance.RAPlatz
                ' A file named datum in the data path decides the layout. Without it, the benutzer
                ' directory comes from the program path by a case-sensitive replace, so
                ' d:\app\winexe becomes d:\app\benutzer; a program path without lower-case winexe
                ' is returned unchanged.
                If Not File.Exists(Path.Combine(.sDatPath, "datum")) Then
                    ' This is a remote mashine.. 
                    ' The table winexe holds the path to the directory server
                    sIniDir = .sExePath.Replace("winexe", "benutzer")
                Else
                    sIniDir = Path.Combine(.sDatPath, "benutzer")
                End If
                Return sIniDir
            End With
        End Get
    End Property
    Private ReadOnly Property DMSPoolIniPath As String
        Get
            Dim sIniDir As String
            With RARuntime.Instance.RAPlatz
                ' Applies the same rule as DMSIniPath, but tests the pool path instead of the data
                ' path.
                If Not File.Exists(Path.Combine(.sPoolPath, "datum")) Then
                    ' This is a remote mashine.. 
                    ' The table winexe holds the path to the directory server
                    sIniDir = .sExePath.Replace("winexe", "benutzer")
                Else
                    sIniDir = Path.Combine(.sPoolPath, "benutzer")
                End If
                Return sIniDir
            End With
        End Get
    End Property

    Private Sub Checkfile(ByVal sSection As String, ByRef sFile As String)
        ' Translates Generic settingfile to active user's settingfile

        ' for generic application settings we provide a user exclusive file
        Dim sBenutzernummer As String = RARuntime.Instance.RABenutzer.lNummer.ToString
        ' Both names are lower-cased before comparing, so the caller's casing does not matter.
        ' sFile is ByRef, so the wrapper's copy of the file name ends up lower case even when no
        ' redirect happens.
        sFile = sFile.ToLower ' normiert
        If sFile.Equals(g_sEloAktIni) Or sFile.Equals(g_sPoolEloAktIni) Then
            ' generisches EloAkt.ini
            Dim sIniPath As String = Path.GetDirectoryName(g_sPoolEloAktIni)
            ' Three section names are redirected: the bare user number, and the E-PostfachPE_ and
            ' E-PostfachDok_ sections for that number. Any other section keeps the shared file.
            ' For user 42, section E-PostfachDok_42 is redirected to <pool dir>\42\EAkte_B42.INI.
            Select Case sSection.ToLower ' normiert
                Case sBenutzernummer
                    sFile = GetBenutzerIniName(sIniPath, sBenutzernummer)
                Case ("E-PostfachPE_" & sBenutzernummer).ToLower
                    sFile = GetBenutzerIniName(sIniPath, sBenutzernummer)
                Case ("E-PostfachDok_" & sBenutzernummer).ToLower
                    sFile = GetBenutzerIniName(sIniPath, sBenutzernummer)
            End Select
        End If
    End Sub
    Public Function GetBenutzerIniName(ByVal sIniPath As String, ByVal sBenutzernummer As String) As String
        Const cININame = "EAkte_B{0}.INI"
        ' The template uses {0} twice, so a single format call fills both the folder and the file
        ' name with the same number; ini path d:\app\benutzer and 42 give
        ' d:\app\benutzer\42\EAkte_B42.INI.
        Dim sBasepath As String = sIniPath & System.IO.Path.DirectorySeparatorChar & "{0}" & System.IO.Path.DirectorySeparatorChar & cININame
        ' An empty or Nothing number falls back to the current user's number.
        If String.IsNullOrEmpty(sBenutzernummer) Then
            Return String.Format(sBasepath, RARuntime.Instance.RABenutzer.lNummer.ToString)
        End If

        Return String.Format(sBasepath, sBenutzernummer)
    End Function

    Public Function RAGetProfileIntegerIntern(ByVal sSection As String, ByVal sEntry As String, ByVal iDefault As Integer, ByVal sIniDatei As String) As Integer
        Dim iRet As Integer
        ' Every read and write wrapper below redirects first, so values for a user's own sections
        ' in the generic file go to that user's file.
        Checkfile(sSection, sIniDatei)
        iRet = RARuntime.Instance.RAGetProfileInteger(sSection, sEntry, iDefault, sIniDatei)
        Return iRet
    End Function
    Public Function RAGetProfileBooleanIntern(ByVal sSection As String, ByVal sEntry As String, ByVal bDefault As Boolean, ByVal sIniDatei As String) As Boolean
        Dim bRet As Boolean
        Checkfile(sSection, sIniDatei)
        bRet = RARuntime.Instance.RAGetProfileBoolean(sSection, sEntry, bDefault, sIniDatei)
        Return bRet
    End Function

    Public Function RAGetProfileIntern(ByVal sSection As String, ByVal sEntry As String, ByVal sDefault As String, ByVal sIniDatei As String) As String
        Dim sRet As String
        Checkfile(sSection, sIniDatei)
        sRet = RARuntime.Instance.RAGetProfile(sSection, sEntry, sDefault, sIniDatei)
        Return sRet
    End Function
    Public Sub RAPutProfileIntegerIntern(ByVal sSection As String, ByVal sEntry As String, ByVal iInhalt As Integer, ByVal sIniDatei As String)
        Checkfile(sSection, sIniDatei)
        RARuntime.Instance.RAPutProfileInteger(sSection, sEntry, iInhalt, sIniDatei)
    End Sub
    Public Sub RAPutProfileBooleanIntern(ByVal sSection As String, ByVal sEntry As String, ByVal bInhalt As Boolean, ByVal sIniDatei As String)
        Checkfile(sSection, sIniDatei)
        RARuntime.Instance.RAPutProfileBoolean(sSection, sEntry, bInhalt, sIniDatei)
    End Sub
    Public Sub RAPutProfileIntern(ByVal sSection As String, ByVal sEntry As String, ByVal sInhalt As String, ByVal sIniDatei As String)
        Checkfile(sSection, sIniDatei)
        RARuntime.Instance.RAPutProfile(sSection, sEntry, sInhalt, sIniDatei)
    End Sub

#End Region
End Module

Class Help
    Public Shared ReadOnly Property clsDebug() As mMain.MYXPTrace
        Get
            Return mMain.clsDebug
        End Get
    End Property
    ''' <summary>
    ''' Each overload checks the tracer's flag and swallows any exception, so a tracing failure
    ''' cannot break the calling code. The arguments are passed on unchanged, and MYXPTrace adds the
    ''' thread prefix to the first comment only.
    ''' </summary>
    Public Shared Sub EA_DeBug(ByVal sFunction As String, ByVal sComment1 As String, ByVal sComment2 As String, ByVal sComment3 As String, ByVal sComment4 As String)
        Try
            If clsDebug.RADebugFlag Then
                clsDebug.Monitor(sFunction, sComment1, sComment2, sComment3, sComment4)
            End If
        Catch ex As Exception
        End Try
    End Sub
    Public Shared Sub EA_DeBug(ByVal sFunction As String, ByVal sComment1 As String, ByVal sComment2 As String, ByVal sComment3 As String)
        Try
            If clsDebug.RADebugFlag Then
                clsDebug.Monitor(sFunction, sComment1, sComment2, sComment3)
            End If
        Catch ex As Exception
        End Try
    End Sub
    Public Shared Sub EA_DeBug(ByVal sFunction As String, ByVal sComment1 As String, ByVal sComment2 As String)
        Try
            If clsDebug.RADebugFlag Then
                clsDebug.Monitor(sFunction, sComment1, sComment2)
            End If
        Catch ex As Exception
        End Try
    End Sub
    Public Shared Sub EA_DeBug(ByVal sFunction As String, ByVal sComment1 As String)
        Try
            If clsDebug.RADebugFlag Then
                clsDebug.Monitor(sFunction, sComment1)
            End If
        Catch ex As Exception
        End Try
    End Sub
    Public Shared Sub EA_DeBug(ByVal sFunction As String)
        Try
            If clsDebug.RADebugFlag Then
                clsDebug.Monitor(sFunction)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs RAbStartModul at most once per process, on the first read, and ignores any error it
    ''' raises; every read then returns the license freshly taken from RARuntime.
    ''' </summary>
    Shared ReadOnly Property RALizenz() As galvolin.common.ramain.LizenzTyp
        Get
            Dim Lizenz As galvolin.common.ramain.LizenzTyp
            If Not _RALizenzInitialized Then
                If Lizenz.Anzahl.Equals(0) Then
                    ' überhaupt noch keine Lizenz geholt
                    Try
                        galvolin.common.ramain.RARuntime.Instance.RAbStartModul((CInt(0)), (CInt(0)))
                    Catch ex As Exception
                    End Try
                End If
                _RALizenzInitialized = True
            End If
            Lizenz = galvolin.common.ramain.RARuntime.Instance.RALizenz
            Return Lizenz
        End Get
    End Property
    Private Shared _RALizenzInitialized As Boolean = False

End Class

Class raeBriefMain
    Public m_sRAEAbsender As String
    Public m_sPasswort As String
    Public Const c_SELVOLIO_EPost_EBrief As String = "SELVOLIO.EPost.EBrief"
    Public sExeName As String
    Public sFehlermeldung As String
    Private bInstalled As Boolean

    ''' <summary>
    ''' Splits a GUID string without hyphens into groups of 8, 4, 4 and 4 characters and appends the
    ''' rest, so 32 hex digits become the usual 8-4-4-4-12 form. Input shorter than 20 characters
    ''' makes Substring throw ArgumentOutOfRangeException.
    ''' </summary>
    Public Function MacheGuid(ByVal sGuid As String) As String
        Dim sRet As String = sGuid.Substring(0, 8) & "-"
        sGuid = sGuid.Substring(8)
        sRet = sRet & sGuid.Substring(0, 4) & "-"
        sGuid = sGuid.Substring(4)
        sRet = sRet & sGuid.Substring(0, 4) & "-"
        sGuid = sGuid.Substring(4)
        sRet = sRet & sGuid.Substring(0, 4) & "-"
        sGuid = sGuid.Substring(4)
        Return sRet & sGuid
    End Function

    ''' <summary>
    ''' Sets sExeName to rae.brief.Exe in the runtime's .NET program directory and clears
    ''' sFehlermeldung. Only a result of -1 from RAFileExist counts as found; any other value sets
    ''' the message and returns False.
    ''' </summary>
    Public Function GetRaeExePath() As Boolean
        Dim bRet As Boolean = False
        If clsDebug.RADebugFlag Then
            clsDebug.Monitor("Teste raeStation")
        End If
        sFehlermeldung = String.Empty
        sExeName = RARuntime.Instance.RAPlatz.sNETProgramDir & "\rae.brief.Exe"
        If RARuntime.Instance.RAFileExist(sExeName) = -1 Then
            bRet = True
        Else
            sFehlermeldung = "In Vorbereitung"
            bRet = False
        End If
        Return bRet
    End Function

    Public Sub New()
        Dim sChiffre As String
        Dim sDummy As String = ""
        If clsDebug.RADebugFlag Then
            clsDebug.Monitor("Main")
        End If
        ' Slashes are turned into dashes before the comparison, so a stored 1/81 is caught as well
        ' and replaced by 8000-80.
        m_sRAEAbsender = RARuntime.Instance.RADat(199)
        m_sRAEAbsender = Replace(m_sRAEAbsender, "/", "-")
        If m_sRAEAbsender = "1-81" Then
            m_sRAEAbsender = "8000-80"
        End If
        sChiffre = RARuntime.Instance.RAGetProfile("RAEPost", "Chiffre", "", "GLOBAL.INI")
        If sChiffre <> "" Then
            If clsDebug.RADebugFlag Then
                clsDebug.Monitor("Main", "Create Crypto")
            End If
            Dim oCrypto As New RAclsCrypto()
            Throw New Exception("Verschlüsslung fehlt noch! out.common in fkt raepostMain")
        End If
        RARuntime.Instance.RAEPostVerwenden(sDummy)
        If clsDebug.RADebugFlag Then
            clsDebug.Monitor("Main")
        End If
    End Sub
End Class

' Holds the settings of a document-management module and works out where they live. It builds
' paths to ini files in the data and pool directories, and it supplies database timeouts, captions
' and mailbox labels, the user list, image resources and environment flags. Most values are
' computed from RAMain.RARuntime.Instance on first read and then cached in fields or Static
' locals, so later runtime changes are not seen by the same instance. The profile read and write
' wrappers send their file name through Checkfile, which moves user-specific sections of the pool
' 32EloAkt ini to a per-user ini. Several getters read through Main.Settings rather than Me.
Imports RAMain = galvolin.common.ramain

''' <summary>
''' Each instance keeps its own caches, including the Static locals inside property getters, so two
''' Settings objects can compute and hold their values separately.
''' </summary>
Class Settings

#Region "Internal Fields"

    ''' <summary>
    ''' Empty means not yet computed. sDMSArchivPath fills it on first read, and it then ends with a
    ''' backslash.
    ''' </summary>
    Private m_sDMSArchivPath As String = String.Empty
    Private m_sPool As String = RAMain.RARuntime.Instance.RAPlatz.sPoolPath
    Private m_sWebPool As String = String.Empty
    ''' <summary>
    ''' Zero marks an unloaded timeout. The getters never store zero, so a loaded value always stays
    ''' in place.
    ''' </summary>
    Private m_iConnectionTimeout As Integer = 0
    Private m_iCommandTimeout As Integer = 0
    ''' <summary>
    ''' Nothing means the conversion state has not been asked for yet. After the first read of
    ''' bSQLServer it holds True or False.
    ''' </summary>
    Private m_bSQLServer As Boolean?
    Private m_sTmpPath As String = String.Empty
    Private m_sIniName_EloAkte As String = String.Empty
    Private m_sIniName_Global As String = String.Empty
    Private m_sIniName_PP_Global As String = String.Empty
    Private m_sIniName_GBK As String = String.Empty
    Private m_sIniPath_GBK As String = String.Empty
    Private m_sIniName_RAWord As String = String.Empty
    Private m_sIniName_DMSJunkMail As String = String.Empty
    Private m_sIniName_32EAkte As String = String.Empty
    Private m_sIniName_PP32EAkte As String = String.Empty
    Private m_bELO As Boolean = False
    Private m_sDMSCaption As String = String.Empty
    Private m_sEPostfach As String = String.Empty
    Private m_sEPostfachAmpersand As String = String.Empty
    Private m_bOhneNetz As Boolean = False
    ''' <summary>
    ''' Keyed by user number and filled on demand by arBenutzer. The 250 is only the starting
    ''' capacity, not a limit.
    ''' </summary>
    Private m_arBenutzer As New Dictionary(Of Short, EABenutzer)(250)
    Private m_sUserString As String = String.Empty
    Private m_BevorzugteTV As Textverarbeitung?
    ''' <summary>
    ''' Holds either 0 or a value between 65 and 90 once LoadDMSSettings has run, because values
    ''' outside that range are reset to 0.
    ''' </summary>
    Private m_iLWLokaleEAkte As Integer
    Friend m_WebAkteZugangdaten As Data.WebAkteZugang
    Friend m_HatWebAkte As Boolean
    Friend m_WebAkte As Boolean
    Private m_ImageList As ImageList
    Private m_EloSpeicherPfad As String = String.Empty
    Private m_EloDatenPfad As String = String.Empty
    Private m_ERVEndung() As String = Nothing

    ''' <summary> This IconConverter is used to convert an icon from the resources to an image </summary>
    Friend IconConverter As New System.Drawing.IconConverter

    Private _isRM8 As Boolean?
    Private _isCurrentPoolExtern As Boolean?
    ''' <summary>
    ''' Fixed relative subdirectory name. No code here ever assigns it, so sDMSRelativeSubDir2022
    ''' always returns this value.
    ''' </summary>
    Private _sDMSRelativeSubDir2022 As String = "ea"


#End Region

    Private _Kundennummer As String = ""
    Private _lKundenNummer As Integer = 0
    Private _lKundenJahrgang As Integer = 0

    Sub New()
        Dim sNameKurz As String = ""
        With RAMain.RARuntime.Instance
            ' RAErzeuge_KdNr fills the three customer fields through ByRef arguments. Its return
            ' value is ignored, so fields it does not set keep their starting values of "" and 0.
            ' The short name comes back as well but is thrown away.
            .RAErzeuge_KdNr(.RADat(199), _Kundennummer, sNameKurz, _lKundenNummer, _lKundenJahrgang)
        End With
    End Sub

    Public ReadOnly Property sDMSRelativeSubDir2022 As String
        Get
            Return _sDMSRelativeSubDir2022
        End Get
    End Property

    Public ReadOnly Property sDMSArchivPath() As String
        Get
            ' Computed once. After the first read the field is not empty, so later changes to
            ' RADatDollar(264) or sDatPath are not picked up.
            If m_sDMSArchivPath = String.Empty Then
                With RAMain.RARuntime.Instance
                    ' When entry 264 does not start with "?", its leading character replaces the
                    ' first character of sDatPath. For example, an entry starting with "E" and a
                    ' sDatPath of "c:\ra\dat" give "E:\ra\dat", which becomes "e:\ra\dat\" after
                    ' lower-casing and RAAddBackSlash.
                    If Not .RADatDollar(264).StartsWith("?") Then
                        m_sDMSArchivPath = .RADatDollar(264).RALeft(1) & .RAPlatz.sDatPath.Substring(1)
                    Else
                        m_sDMSArchivPath = .RAPlatz.sDatPath
                    End If
                    m_sDMSArchivPath = .RAAddBackSlash(m_sDMSArchivPath.ToLower)
                End With
            End If
            Return m_sDMSArchivPath
        End Get
    End Property

    Public ReadOnly Property sPool() As String
        Get
            ' GetShortPool is called only when the field is empty, and it is passed that empty
            ' value. Otherwise the field's starting value, the pool path, is returned unchanged.
            If m_sPool.IsEmpty Then
                m_sPool = Main.GetShortPool(m_sPool)
            End If
            Return m_sPool
        End Get
    End Property

    Public ReadOnly Property sWebPool() As String
        Get
            If m_sWebPool.IsEmpty Then
                ' With no web pool of its own, the web pool falls back to sPool and keeps that
                ' value from then on.
                m_sWebPool = Me.sPool
            End If
            Return m_sWebPool
        End Get
    End Property

    Public ReadOnly Property iConnectionTimeout() As Integer
        Get
            If m_iConnectionTimeout = 0 Then
                ' Reads section DB of the pool 32EloAkt ini through Main.Settings. The section
                ' name never matches a user number, so Checkfile does not redirect it. If the ini
                ' yields 0, the value is forced to 60; otherwise the zero would make every call
                ' read the ini again. Negative values are kept as they are.
                m_iConnectionTimeout = Main.Settings.RAGetProfileInteger("DB", "ConnectionTimeout", 60, Me.IniName_PP_32EloAkt)
                If m_iConnectionTimeout = 0 Then m_iConnectionTimeout = 60
            End If
            Return m_iConnectionTimeout
        End Get
    End Property

    Public ReadOnly Property iCommandTimeout() As Integer
        Get
            If m_iCommandTimeout = 0 Then
                ' Same scheme as iConnectionTimeout, but with key CommandTimeout and the same 60
                ' fallback.
                m_iCommandTimeout = Main.Settings.RAGetProfileInteger("DB", "CommandTimeout", 60, Me.IniName_PP_32EloAkt)
                If m_iCommandTimeout = 0 Then m_iCommandTimeout = 60
            End If
            Return m_iCommandTimeout
        End Get
    End Property

    Public ReadOnly Property bSQLServer() As Boolean
        Get
            If m_bSQLServer Is Nothing Then
                ' Asks the runtime once for the SQL conversion state and caches the answer in the
                ' nullable field.
                m_bSQLServer = RAMain.RARuntime.Instance.RAbWelcherKonvertierungsStand(galvolin.common.contracts.Konvertierungsstand.ktsSQL_EAKTE)
            End If
            ' Traces on every call, including calls answered from the cache.
            clsDebug.Trace("bSQLServer", m_bSQLServer.ToString)
            Return m_bSQLServer
        End Get
    End Property

#Region "Initializing"

    ' Gibt es denn irgendwo den Positiven Fall?
    ' ( Ich dachte immer da gibt es doch mehrere ...)
    ''' <summary>
    ''' Dienstet als Standardpfad für die Ini-Datei, welche zu Beginn geöffnet wird.
    ''' Bei Produktiven Daten steht diese Ini in DP\Benutzer, bei Musterdaten im Pool
    ''' </summary>
    Private ReadOnly Property DMSIniPath() As String
        Get
            With RAMain.RARuntime.Instance.RAPlatz
                ' A "datum" file in the data directory marks that directory as the one to use.
                ' Otherwise every "winexe" in the executable path is replaced by "benutzer", and
                ' this replacement is case-sensitive.
                If IO.File.Exists(IO.Path.Combine(.sDatPath, "datum")) Then
                    Return IO.Path.Combine(.sDatPath, "benutzer")
                Else
                    Return .sExePath.Replace("winexe", "benutzer")
                End If
            End With
        End Get
    End Property

    ''' <summary>
    ''' Dienstet als Standardpfad für die Ini-Datei, welche zu Beginn geöffnet wird.
    ''' Bei Produktiven Daten steht diese Ini in PP\Benutzer, bei Musterdaten im Pool
    ''' </summary>
    Private ReadOnly Property DMSPoolIniPath() As String
        Get
            With RAMain.RARuntime.Instance.RAPlatz
                ' Same rule as DMSIniPath, but it tests the pool directory for the "datum" file.
                If IO.File.Exists(IO.Path.Combine(.sPoolPath, "datum")) Then
                    Return IO.Path.Combine(.sPoolPath, "benutzer")
                Else
                    Return .sExePath.Replace("winexe", "benutzer")
                End If
            End With
        End Get
    End Property

    Public ReadOnly Property g_sPoolEloAktIni As String
        Get
            Static sIni As String = Nothing
            If sIni Is Nothing Then
                ' The path is lower-cased before ".neu" is appended. Checkfile relies on this,
                ' because it lower-cases the incoming file name and then compares it with this
                ' value using Equals.
                sIni = IO.Path.Combine(DMSPoolIniPath, "32EloAkt.INI").ToLower
                sIni &= ".neu"
            End If
            Return sIni
        End Get
    End Property

    Public ReadOnly Property g_sEloAktIni As String
        Get
            Static sIni As String = Nothing
            If sIni Is Nothing Then
                ' Same construction as g_sPoolEloAktIni, but based on DMSIniPath.
                sIni = IO.Path.Combine(DMSIniPath, "32EloAkt.INI").ToLower
                sIni &= ".neu"
            End If
            Return sIni
        End Get
    End Property

    Private Sub Checkfile(ByVal sSection As String, ByRef sFile As String)
        ' The current user number as text, for example "12". Sections equal to it, or to the two
        ' E-Postfach names ending in it, are redirected.
        Dim Bnr As String = RAMain.RARuntime.Instance.RABenutzer.lNummer.ToString
        ' ByRef, so the caller's file name becomes lower case even when no redirection happens,
        ' and the runtime then receives the lower-cased path.
        sFile = sFile.ToLower
        ' Only the two 32EloAkt ini names are redirected. Any other file passes through with only
        ' its case changed.
        If sFile.Equals(Me.g_sEloAktIni) Or sFile.Equals(Me.g_sPoolEloAktIni) Then
            Dim sPoolDir As String = IO.Path.GetDirectoryName(Me.g_sPoolEloAktIni)
            ' Example: for user 12 and section "E-PostfachPE_12", the lower-cased section matches
            ' "e-postfachpe_12", and the file becomes <pool ini dir>\12\EAkte_B12.INI.
            Select Case sSection.ToLower
                Case Is = Bnr
                    sFile = GetBenutzerIniName(sPoolDir, Bnr)
                Case Is = ("E-PostfachPE_" & Bnr).ToLower
                    sFile = GetBenutzerIniName(sPoolDir, Bnr)
                Case Is = ("E-PostfachDok_" & Bnr).ToLower
                    sFile = GetBenutzerIniName(sPoolDir, Bnr)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Pfad und Dateinamen einer Benutzer-Ini zurückgeben
    ''' </summary>
    Private Function GetBenutzerIniName(ByVal sIniPath As String, ByVal sBenutzernummer As String) As String
        ' The {0} placeholder appears twice, so the user number is used both as the subdirectory
        ' and inside the file name. For example, "c:\pool\benutzer" and "7" give
        ' "c:\pool\benutzer\7\EAkte_B7.INI".
        Dim sFile = sIniPath & IO.Path.DirectorySeparatorChar & "{0}" & IO.Path.DirectorySeparatorChar & "EAkte_B{0}.INI"
        ' A null or empty number falls back to the current user's number.
        If String.IsNullOrEmpty(sBenutzernummer) Then Return String.Format(sFile, RAMain.RARuntime.Instance.RABenutzer.lNummer.ToString)
        Return String.Format(sFile, sBenutzernummer)

    End Function

    ' Gibt es denn irgendwo den Positiven Fall?
    ' ( Ich dachte immer da gibt es doch mehrere ...)
    ''' <summary>
    ''' Wie Runtime aber mit abgewandelter Behandlung für 32EloAkt.ini
    ''' </summary>
    Public Function RAGetProfileInteger(ByVal sSection As String, ByVal sEntry As String, ByVal iDefault As Integer, ByVal sIniDatei As String) As Integer
        ' Checkfile runs first so the runtime reads from the per-user ini whenever the section
        ' belongs to the current user. The same order applies to every wrapper below.
        Checkfile(sSection, sIniDatei)
        Return RAMain.RARuntime.Instance.RAGetProfileInteger(sSection, sEntry, iDefault, sIniDatei)
    End Function

    Public Function RAGetProfileBoolean(ByVal sSection As String, ByVal sEntry As String, ByVal bDefault As Boolean, ByVal sIniDatei As String) As Boolean
        Checkfile(sSection, sIniDatei)
        Return RAMain.RARuntime.Instance.RAGetProfileBoolean(sSection, sEntry, bDefault, sIniDatei)
    End Function

    ''' <summary>
    ''' Routes through Checkfile just like the other wrappers. Only this getter has a default file.
    ''' </summary>
    Public Function RAGetProfile(ByVal sSection As String, ByVal sEntry As String, ByVal sDefault As String, Optional ByVal sIniDatei As String = Nothing) As String
        ' Without an ini the DMS's own 32EloAkt.INI is read.
        If sIniDatei Is Nothing Then sIniDatei = IniName_PP_32EloAkt
        Checkfile(sSection, sIniDatei)
        Return RAMain.RARuntime.Instance.RAGetProfile(sSection, sEntry, sDefault, sIniDatei)
    End Function

    ' Lustig, das gleiche wie in RAGetProfileInteger
    ' Könnte man mit eigener Eingabe erweitern
    ' Hat sich jemand schon mal gemerkt und sich gewundert, 
    ' dass Dateien TO.INI heissen und doch
    ' immer 32EloAkt verlangen :-)
    Public Sub RAPutProfileInteger(ByVal sSection As String, ByVal sEntry As String, ByVal iInhalt As Integer, ByVal sIniDatei As String)
        ' Writes go through the same redirection, so values written for a user section end up in
        ' that user's EAkte_B ini and not in the shared pool ini.
        Checkfile(sSection, sIniDatei)
        RAMain.RARuntime.Instance.RAPutProfileInteger(sSection, sEntry, iInhalt, sIniDatei)
    End Sub

    Public Sub RAPutProfileBoolean(ByVal sSection As String, ByVal sEntry As String, ByVal bInhalt As Boolean, ByVal sIniDatei As String)
        Checkfile(sSection, sIniDatei)
        RAMain.RARuntime.Instance.RAPutProfileBoolean(sSection, sEntry, bInhalt, sIniDatei)
    End Sub

    Public Sub RAPutProfile(ByVal sSection As String, ByVal sEntry As String, ByVal sInhalt As String, ByVal sIniDatei As String)
        Checkfile(sSection, sIniDatei)
        RAMain.RARuntime.Instance.RAPutProfile(sSection, sEntry, sInhalt, sIniDatei)
    End Sub

    ''' <summary>
    ''' Standard-Ini32EloAkt im Poolpfad
    ''' Man beachte, dass es auch eine User-Ini geben kann
    ''' </summary>
    Public ReadOnly Property IniName_PP_32EloAkt() As String
        Get
            ' Returns the cached, lower-cased pool path ending in ".neu", so it can be compared
            ' directly inside Checkfile.
            Return g_sPoolEloAktIni
        End Get
    End Property

    ''' <summary>
    ''' Die -mbox.ini-Datei
    ''' </summary>
    Public ReadOnly Property IniName_MBox() As String
        Get
            Static _MboxIni As String
            If String.IsNullOrEmpty(_MboxIni) Then
                ' Built as pool\Benutzer\<user number>\-mbox.ini and cached in a per-instance
                ' Static local on first use.
                _MboxIni = $"{RAMain.RARuntime.Instance.RAPlatz.sPoolPath}\Benutzer\{RAMain.RARuntime.Instance.RABenutzer.lNummer}\-mbox.ini"
            End If
            Return _MboxIni
        End Get
    End Property

    ''' <summary>
    ''' Die Ini mit den Scannereinstellungen.
    ''' </summary>
    ''' <summary>The DMS INI file of a pool (IniName_PP_32EloAkt of that pool).</summary>
    Default Public ReadOnly Property Item(ByVal pool As String) As String
        Get
            ' Delegates to the parameterised IniName_PP_32EloAkt, which returns g_sPoolEloAktIni.
            Return IniName_PP_32EloAkt(pool)
        End Get
    End Property

    Public ReadOnly Property IniName_ScannerSettings() As String
        Get
            Static _ScannerIni As String
            If String.IsNullOrEmpty(_ScannerIni) Then

                ' The choice is made once, using Main.Settings.IsMobileBox: a mobile box gets the
                ' -mbox.ini, and any other setup gets the pool 32EloAkt ini.
                If Main.Settings.IsMobileBox Then

                    _ScannerIni = Me.IniName_MBox
                Else
                    _ScannerIni = Me.IniName_PP_32EloAkt

                End If
            End If
            Return _ScannerIni
        End Get
    End Property

    Public ReadOnly Property IniName_PP_32EloAkt(ByVal pool As String) As String
        Get
            Return g_sPoolEloAktIni
        End Get
    End Property

    ''' <summary>
    ''' welches poolverzeichnis ist das Heimatverzeichnis der EloAkte eines Benutzers?
    ''' </summary>
    Public ReadOnly Property IniName_PP_EloAkte() As String
        Get
            ' Shares m_sIniName_EloAkte with the overload that takes a pool, so whichever of the
            ' two runs first decides the cached value for both.
            If m_sIniName_EloAkte = String.Empty Then
                m_sIniName_EloAkte = IO.Path.Combine(IO.Path.Combine(RAMain.RARuntime.Instance.RAPlatz.sPoolPath, "Benutzer"), "EloAkte.ini").ToLower()
            End If
            Return m_sIniName_EloAkte
        End Get
    End Property

    Public ReadOnly Property IniName_PP_EloAkte(ByVal pool As String) As String
        Get
            If m_sIniName_EloAkte = String.Empty Then
                ' The pool argument is turned into a path with GetPoolPathFromShort, but this
                ' happens only while the shared field is still empty.
                m_sIniName_EloAkte = IO.Path.Combine(IO.Path.Combine(GetPoolPathFromShort(pool), "Benutzer"), "EloAkte.ini").ToLower()
            End If
            Return m_sIniName_EloAkte
        End Get
    End Property

#End Region

#Region "Ini's"

    Public ReadOnly Property IniName_DP_32EAkte() As String
        Get
            If m_sIniName_32EAkte = String.Empty Then
                ' data\Benutzer\<user number>\32eakte.ini in lower case. It is cached, so a later
                ' change of the runtime user does not change it.
                m_sIniName_32EAkte = IO.Path.Combine(IO.Path.Combine(IO.Path.Combine(RAMain.RARuntime.Instance.RAPlatz.sDatPath, "Benutzer"), Me.sRABenutzer), "32eakte.ini").ToLower()
            End If
            Return m_sIniName_32EAkte
        End Get
    End Property

    Public ReadOnly Property IniName_PP_32EAkte() As String
        Get
            If m_sIniName_PP32EAkte = String.Empty Then
                ' The same as IniName_DP_32EAkte, but rooted in the pool path.
                m_sIniName_PP32EAkte = IO.Path.Combine(IO.Path.Combine(IO.Path.Combine(RAMain.RARuntime.Instance.RAPlatz.sPoolPath, "Benutzer"), Me.sRABenutzer), "32eakte.ini").ToLower()
            End If
            Return m_sIniName_PP32EAkte
        End Get
    End Property

    Public ReadOnly Property IniName_DP_Benutzer() As String
        Get
            ' Not cached and not lower-cased. It goes through GetBenutzerIniName with
            ' DMSPoolIniPath, giving for example <pool>\benutzer\12\EAkte_B12.INI.
            Return GetBenutzerIniName(DMSPoolIniPath, sRABenutzer)
        End Get
    End Property

    Public ReadOnly Property IniName_DP_Global() As String
        Get
            If m_sIniName_Global = String.Empty Then
                ' data\Benutzer\global.ini in lower case, computed once.
                m_sIniName_Global = IO.Path.Combine(IO.Path.Combine(RAMain.RARuntime.Instance.RAPlatz.sDatPath, "Benutzer"), "global.ini").ToLower()
            End If
            Return m_sIniName_Global
        End Get
    End Property

    Public ReadOnly Property IniName_PP_Global() As String
        Get
            If m_sIniName_PP_Global = String.Empty Then
                ' pool\Benutzer\global.ini in lower case, computed once.
                m_sIniName_PP_Global = IO.Path.Combine(IO.Path.Combine(RAMain.RARuntime.Instance.RAPlatz.sPoolPath, "Benutzer"), "global.ini").ToLower()
            End If
            Return m_sIniName_PP_Global
        End Get
    End Property

    Public ReadOnly Property IniPath_PP_GBK() As String
        Get
            If m_sIniPath_GBK = String.Empty Then
                m_sIniPath_GBK = IO.Path.Combine(RAMain.RARuntime.Instance.RAPlatz.sPoolPath, "gbk_ini").ToLower()
                ' Makes sure there is a trailing separator so that callers can append file names
                ' directly.
                If Not m_sIniPath_GBK.EndsWith(IO.Path.DirectorySeparatorChar) Then
                    m_sIniPath_GBK &= IO.Path.DirectorySeparatorChar
                End If
            End If
            Return m_sIniPath_GBK
        End Get
    End Property
    Public ReadOnly Property IniName_PP_GBK() As String
        Get
            If m_sIniName_GBK = String.Empty Then
                ' Path.Combine works with or without the trailing separator added in
                ' IniPath_PP_GBK.
                m_sIniName_GBK = IO.Path.Combine(IniPath_PP_GBK, "elrev.ini").ToLower()
            End If
            Return m_sIniName_GBK
        End Get
    End Property

    Public ReadOnly Property IniName_PP_RAWord() As String
        Get
            If m_sIniName_RAWord = String.Empty Then
                ' The numeric user number is converted to text when it is combined. The result is
                ' pool\Benutzer\<nr>\raword.ini after lower-casing.
                m_sIniName_RAWord = IO.Path.Combine(IO.Path.Combine(RAMain.RARuntime.Instance.RAPlatz.sPoolPath, "Benutzer"), RAMain.RARuntime.Instance.RABenutzer.lNummer)
                m_sIniName_RAWord = IO.Path.Combine(m_sIniName_RAWord, "RAWORD.INI").ToLower()
            End If
            Return m_sIniName_RAWord
        End Get
    End Property

    Public ReadOnly Property IniName_PP_DMSJunkMail() As String
        Get
            If m_sIniName_DMSJunkMail = String.Empty Then
                ' Same layout as IniName_PP_RAWord, with the file dmsjunkmailadress.ini.
                m_sIniName_DMSJunkMail = IO.Path.Combine(IO.Path.Combine(RAMain.RARuntime.Instance.RAPlatz.sPoolPath, "Benutzer"), RAMain.RARuntime.Instance.RABenutzer.lNummer)
                m_sIniName_DMSJunkMail = IO.Path.Combine(m_sIniName_DMSJunkMail, "DMSJunkMailAdress.ini").ToLower()
            End If
            Return m_sIniName_DMSJunkMail
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Global.ini im Hauptpool
    ''' Müssen letztendlich alle DMSDaten weg, um dies zu verwenden.
    ''' </summary>
    Public ReadOnly Property IniName_GlobalINI_Hauptpool() As String
        Get
            ' Not cached and not lower-cased, unlike the other ini names.
            Return RAMain.RARuntime.Instance.RAPlatz.sDatPath.CombinePath("benutzer\Global.ini")
        End Get
    End Property

    Public ReadOnly Property sRABenutzer() As String
        Get
            ' Read from the runtime on every call and not cached here. The cached paths built from
            ' it keep the number that was current when they were first built.
            Return RAMain.RARuntime.Instance.RABenutzer.lNummer.ToString()
        End Get
    End Property

    Public Property ELO() As Boolean
        Get
            Return m_bELO
        End Get
        Set(ByVal Value As Boolean)
            If m_bELO <> Value Then
                m_bELO = Value
            End If
        End Set
    End Property

    Public Property DMSCaption() As String
        Get
            If m_sDMSCaption = String.Empty Then
                ' An empty caption, whether it was never set or was set to "", is replaced by the
                ' fixed default on the next read.
                m_sDMSCaption = "SELVOLIO DMS"
            End If
            Return m_sDMSCaption
        End Get
        Set(ByVal value As String)
            If Not m_sDMSCaption = value Then
                m_sDMSCaption = value
            End If
        End Set
    End Property


#Region "EPostkorb und Postfach"

    Public ReadOnly Property EPostkorb_Zentral() As String
        Get
            Return "Zentraler E-Postkorb"
        End Get
    End Property

    Public ReadOnly Property EPostkorb_AktenSB() As String
        Get
            Return "Akten-SB E-Postkorb"
        End Get
    End Property

    ''' <summary>Bezeichnung Postkorb/Postfach</summary>
    Public Property EPostfach_Text() As String
        Get
            ' ----------------------------------------
            '  Postfachbezeichnung wird in ini bei 
            '  jedem aufruf geprüft 
            ' ----------------------------------------
            Dim Idx As Integer = 0
            ' The label index is read from the DP global ini on every call, with 140 as the
            ' default. An index that RABetween reports as outside 140 to 143 falls back to 140,
            ' and the label text then comes from RAGetText.
            Idx = RAMain.StringExtensions.RAToInteger(Main.Settings.RAGetProfile(DMSEntry.DMSSection, DMSEntry.PENameIdx, CInt(140), IniName_DP_Global), Nothing)
            If Not RAMain.RARuntime.Instance.RABetween(Idx, 140, 143) Then
                Idx = 140
            End If

            ' This overwrites the field, so a value given to the setter is replaced at the next
            ' read.
            m_sEPostfach = RAMain.RARuntime.Instance.RAGetText(Idx)
            Return m_sEPostfach
        End Get
        Set(ByVal value As String)
            ' The setter also overwrites the ampersand variant. The ampersand getter recomputes
            ' it, however, so both assignments last only until the next read.
            If Not m_sEPostfach = value Then
                m_sEPostfach = value
                m_sEPostfachAmpersand = value
            End If
        End Set
    End Property

    Public Property EPostfach_TextAmpersand() As String
        Get
            ' ----------------------------------------
            '  Postfachbezeichnung wird in ini bei 
            '  jedem aufruf geprüft 
            ' ----------------------------------------
            Select Case EPostfach_Text
                Case Is = "E-Fach"
                    m_sEPostfachAmpersand = "E-&Fach"
                Case Is = "E-Kanzleifach"
                    m_sEPostfachAmpersand = "E-Kanzlei&fach"
                Case Is = "ZKEPF"
                    m_sEPostfachAmpersand = "ZKPE&F"
                Case Else
                    m_sEPostfachAmpersand = "E-Post&fach"
            End Select
            Return m_sEPostfachAmpersand
        End Get
        Set(ByVal value As String)
            If Not m_sEPostfachAmpersand = value Then
                m_sEPostfachAmpersand = value
            End If
        End Set
    End Property

#End Region

    Public Property OhneNetz() As Boolean
        Get
            Return m_bOhneNetz
        End Get
        Set(ByVal Value As Boolean)
            m_bOhneNetz = Value
        End Set
    End Property

    <Obsolete("Direkt aus DMSLicenses nehmen.")>
    Public Property Lizenz_EPostfach() As Boolean
        Get
            ' Forwards to DMSLicenses, so reads and writes here act on that shared state, not on a
            ' field of this instance.
            Return DMSLicenses.EPostfach
        End Get
        Set(ByVal value As Boolean)
            DMSLicenses.EPostfach = value
        End Set
    End Property
    <Obsolete("Direkt aus DMSLicenses nehmen.")>
    Public Property RAKompakt() As Boolean
        Get
            Return DMSLicenses.RAKompakt
        End Get
        Set(ByVal Value As Boolean)
            DMSLicenses.RAKompakt = Value
        End Set
    End Property

    Public ReadOnly Property ERVEndung() As String()
        Get
            ' Built once as a one-element array. The same array instance is returned every time,
            ' so a caller that changes an element changes it for every later caller.
            If m_ERVEndung Is Nothing Then
                m_ERVEndung = New String(0) {}
                m_ERVEndung(0) = ".PKCS7"
            End If
            Return m_ERVEndung
        End Get
    End Property

    Public Function arBenutzer() As Dictionary(Of Short, EABenutzer)

        ' Loads only while the dictionary is empty. If the user list is empty, it is reloaded on
        ' every call.
        If m_arBenutzer.Count = 0 Then
            Dim arBnr As New galvolin.common.ramain.RABenutzerListe(False, False)
            With arBnr
                For Each A As RAMain.IRABenutzer In arBnr
                    Dim iU As Short = A.Benutzernummer
                    ' The display name is "Nachname, Vorname", or just Nachname when Vorname is
                    ' empty.
                    Dim sB As New System.Text.StringBuilder(A.Nachname)
                    If Not String.IsNullOrEmpty(A.Vorname) Then
                        sB.Append(", ")
                        sB.Append(A.Vorname)
                    End If
                    ' A user counts as having a workstation path when BenutzerPfad is not empty.
                    Dim bHasWSPath As Boolean = A.BenutzerPfad.Length > 0
                    ' Dictionary.Add throws on a repeated user number, and that exception leaves
                    ' this method.
                    m_arBenutzer.Add(iU, New EABenutzer(iU, sB.ToString, String.Empty, A.BenutzerKuerzel, bHasWSPath))
                Next
            End With
        End If
        Return m_arBenutzer
    End Function

    Public Function SetCmbBenutzerDaten(ByRef ctrlCombo As galvolin.ui.XPCombo) As Boolean
        Try
            For Each Benutzer In arBenutzer()
                ' Example: user 7 named "Muster, Anna" appears as "007     Muster, Anna", with the
                ' number padded to three digits.
                ctrlCombo.AddItem(String.Format("{0:000}     {1}", Benutzer.Value.BenutzerNummer, Benutzer.Value.Name))
            Next
            Return True
        Catch Ex As Exception
            ' Any exception gives False, and the items added before the failure stay in the combo.
            Return False
        End Try
    End Function

    <Obsolete("Direkt DMSLicenses und/ oder DMSRights verwenden.")>
    Public Sub CheckDMSLizenzen()
        ' Licenses are checked before rights.
        DMSLicenses.CheckDMSLicenses()
        DMSRights.CheckDMSRights()
    End Sub

    Public Sub LoadDMSSettings()
        ' The registry value is read into the field through Main.EintragRegistry.
        Main.EintragRegistry("Lokal", m_iLWLokaleEAkte, False, "Aktenarchiv")
        ' Only values from 65 to 90 are kept. For example, 70 stays as it is, while 91 or 0
        ' becomes 0.
        If m_iLWLokaleEAkte < 65 Or m_iLWLokaleEAkte > 90 Then
            m_iLWLokaleEAkte = 0
        End If
    End Sub

    ''' <summary>
    ''' KTV/ MS Word TEXVERARBEITUNG EINSTELLUNG
    ''' </summary>
    Public ReadOnly Property BevorzugteTV() As Textverarbeitung
        Get
            If m_BevorzugteTV Is Nothing Then
                m_BevorzugteTV = Textverarbeitung.KTV
                ' Contains is case-sensitive, so only an upper-case "B" in entry 173 selects
                ' MSWord. The choice is cached after the first read.
                If RAMain.RARuntime.Instance.RADat(173).Contains("B") Then
                    m_BevorzugteTV = Textverarbeitung.MSWord
                End If
            End If
            Return m_BevorzugteTV
        End Get
    End Property

    Public ReadOnly Property ImageList() As ImageList
        Get
            If m_ImageList Is Nothing Then
                m_ImageList = New ImageList
                With m_ImageList.Images
                    ' Tries the resources DMS_0 to DMS_142 and stores each one under its index as
                    ' the key, for example "5" for DMS_5.
                    For i As Integer = 0 To 142
                        Try
                            Dim oObject As Object = My.Resources.DMSImages.ResourceManager.GetObject("DMS_" & i, My.Application.Culture)
                            Try
                                ' A resource is added as a Bitmap first and, if that fails, as an
                                ' Icon. Any resource that is missing or has another type is
                                ' skipped silently, so the keys can have gaps.
                                .Add(i.ToString, CType(oObject, System.Drawing.Bitmap))
                            Catch
                                Try
                                    .Add(i.ToString, CType(oObject, System.Drawing.Icon))
                                Catch
                                End Try
                            End Try

                        Catch
                        End Try
                    Next
                End With
            End If
            Return m_ImageList
        End Get
    End Property

    Public ReadOnly Property Image(ByVal ID As Integer) As System.Drawing.Image
        Get
            Try
                ' The lookup uses the string key built by ImageList. A missing key ends up in the
                ' Catch and gives Nothing.
                Dim Result As Object = ImageList.Images(ID.ToString())
                ' Images that are not already of type Image go through IconConverter.
                Return If(TryCast(Result, System.Drawing.Image),
                    CType(IconConverter.ConvertTo(Result, GetType(System.Drawing.Image)), System.Drawing.Image))
            Catch
                Return Nothing
            End Try
        End Get
    End Property


    Public ReadOnly Property Image(ByVal ID As String) As System.Drawing.Image
        Get
            Try
                Dim Result As Object = Nothing
                ' The ImageList key is checked first, and then a resource with exactly this name.
                If ImageList.Images.ContainsKey(ID.ToString()) Then
                    Result = ImageList.Images(ID.ToString())
                Else
                    Result = My.Resources.DMSImages.ResourceManager.GetObject(ID, My.Application.Culture)
                End If
                ' Example: for ID "007", with no key or resource of that name, the text is
                ' converted with RAToInteger; if that gives 7, Image(7) looks up key "7". IDs that
                ' convert to 0 or less get no fallback.
                If Result Is Nothing Then
                    Dim iID = RAMain.StringExtensions.RAToInteger(CStr(ID))
                    If iID > 0 Then
                        Return Image(iID)
                    End If
                End If
                Return If(TryCast(Result, System.Drawing.Image),
                    CType(IconConverter.ConvertTo(Result, GetType(System.Drawing.Image)), System.Drawing.Image))
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    Public ReadOnly Property Icon(ByVal ID As Integer) As System.Drawing.Icon
        Get
            Try
                ' Mirrors Image(Integer), but converts to Icon.
                Dim Result As Object = ImageList.Images(ID.ToString())
                Return If(TryCast(Result, System.Drawing.Icon),
                    CType(IconConverter.ConvertTo(Result, GetType(System.Drawing.Icon)), System.Drawing.Icon))
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    Public ReadOnly Property Icon(ByVal ID As String) As System.Drawing.Icon
        Get
            Try
                Dim Result As Object = Nothing
                ' Mirrors Image(String), and its numeric fallback calls Icon(Integer).
                If ImageList.Images.ContainsKey(ID.ToString()) Then
                    Result = ImageList.Images(ID.ToString())
                Else
                    Result = My.Resources.DMSImages.ResourceManager.GetObject(ID, My.Application.Culture)
                End If
                If Result Is Nothing Then
                    Dim iID = RAMain.StringExtensions.RAToInteger(CStr(ID))
                    If iID > 0 Then
                        Return Icon(iID)
                    End If
                End If
                Return If(TryCast(Result, System.Drawing.Icon),
                    CType(IconConverter.ConvertTo(Result, GetType(System.Drawing.Icon)), System.Drawing.Icon))
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    Public Property LWLokaleEAkte() As Integer
        Get
            Return m_iLWLokaleEAkte
        End Get
        Set(ByVal value As Integer)
            m_iLWLokaleEAkte = value
        End Set
    End Property

    Public ReadOnly Property ZentraleDDSpeicherung() As Boolean
        Get
            ' True unless entry 108 is exactly "100" or "101". Both comparisons are always
            ' evaluated because the code uses And.
            Return RAMain.RARuntime.Instance.RADat(108) <> "100" And RAMain.RARuntime.Instance.RADat(108) <> "101"
        End Get
    End Property

    ''' <summary>
    ''' Gibt es RM8?
    ''' </summary>
    Friend ReadOnly Property IsRM8() As Boolean
        Get
            ' Not cached; the runtime status is checked on every call.
            Return RAMain.RARuntime.Instance.RARMXStatus.Contains(RAMain.RARMXStatus.eL8)
        End Get
    End Property

    Friend ReadOnly Property IsRMJunior() As Boolean
        Get
            Return RAMain.RARuntime.Instance.RARMXStatus.Contains(RAMain.RARMXStatus.eLJunior)
        End Get
    End Property


    Friend ReadOnly Property isCurrentPoolExtern() As Boolean
        Get
            ' Cached per instance after the first call to Tools.IsExternalPool.
            If _isCurrentPoolExtern Is Nothing Then
                _isCurrentPoolExtern = Tools.IsExternalPool(RAMain.RARuntime.Instance.RAPlatz.sPoolPath)
            End If
            Return _isCurrentPoolExtern
        End Get
    End Property

#Region "Cloudbox"

    ''' <summary>
    ''' hat die Kanzlei eine WebAkte?
    ''' </summary>
    Public ReadOnly Property WebAkteZugangdaten() As Data.WebAkteZugang
        Get
            ' Loads the access data on first use, so the returned object is never Nothing unless
            ' creating it fails.
            InitWebAkteZugangsdaten()
            Return m_WebAkteZugangdaten
        End Get
    End Property


    Private Sub InitWebAkteZugangsdaten()

        If m_WebAkteZugangdaten Is Nothing Then
            Dim oWebAkteZugangdaten As New Data.WebAkteZugang
            ' The field is assigned before Load runs. If Load throws, later calls see a non-null
            ' object and do not load again.
            m_WebAkteZugangdaten = oWebAkteZugangdaten
            oWebAkteZugangdaten.Load()
            ' The two flags are copied only when WebAkte_Vorhanden is set. Otherwise they keep
            ' their earlier values, which are False by default.
            If oWebAkteZugangdaten.WebAkte_Vorhanden Then
                m_HatWebAkte = oWebAkteZugangdaten.HatWebAkte
                m_WebAkte = oWebAkteZugangdaten.WebAkte
            End If
        End If
    End Sub

    Public ReadOnly Property HatWebAkte() As Boolean
        Get
            ' Builds a new DMSSettings on every call and does not use the m_HatWebAkte field.
            Return New DMSSettings().WebAkte_Aktiviert
        End Get
    End Property

    Public ReadOnly Property WebAkte() As Boolean
        Get
            ' Also builds a new DMSSettings on every call and does not use the m_WebAkte field.
            Return New DMSSettings().WebAkte_Vorhanden
        End Get
    End Property


    Friend ReadOnly Property IsCloudBox() As Boolean
        Get
            ' Not cached. The marker in entry 283 decides first; otherwise entry 664 or a
            ' "cloudbox" file in data\benutzer\<user number> decides, checked anew on every call.
            If RAMain.RARuntime.Instance.RADat(283).Contains("xxCBxx") Then Return True
            Return RAMain.RARuntime.Instance.RADat(664).Contains("pb") _
        OrElse System.IO.File.Exists(RAMain.StringExtensions.CombinePath(RAMain.StringExtensions.CombinePath(RAMain.StringExtensions.CombinePath(RAMain.RARuntime.Instance.RAPlatz.sDatPath, "benutzer"), RAMain.RARuntime.Instance.RABenutzer.lNummer.ToString), "cloudbox"))
        End Get
    End Property

    Public ReadOnly Property IsCloudboxInhouse() As Boolean
        Get
            ' Worked out once. It stays False unless IsCloudBox is true, RAErzeuge_KdNr succeeds
            ' and the customer number equals one of the three listed values.
            If Not m_IsCloudboxInhouse.HasValue Then
                m_IsCloudboxInhouse = False
                'Kdnr im Pool prüfen    
                If IsCloudBox() Then
                    Dim sKdNr As String = ""
                    Dim sNameKurz = ""
                    Dim Kdnr As Integer = 0
                    Dim Kdjahrgang As Integer = 0

                    With RAMain.RARuntime.Instance
                        If .RAErzeuge_KdNr(.RADat(199), sKdNr, sNameKurz, Kdnr, Kdjahrgang) Then
                            If sKdNr = "1/80" Or sKdNr = "117/80" Or sKdNr = "101/80" Then
                                m_IsCloudboxInhouse = True
                            End If
                        End If
                    End With
                End If
            End If
            Return m_IsCloudboxInhouse.Value
        End Get
    End Property

    Dim m_IsCloudboxInhouse As Boolean?
    Dim _IsMobileBox_ As Boolean?


#End Region
    Friend ReadOnly Property IsReadOnlyUser() As Boolean
        Get
            ' -1 means unknown, and 1 or 0 is the cached answer for this instance. If an exception
            ' occurs, iRet stays -1, so the call returns False and the next call tries again.
            Static iRet As Integer = -1
            Dim bRet As Boolean = False
            Try
                If iRet <> -1 Then Return (iRet = 1)
                ' When entry 283 carries the cloud box marker, only the longer marker makes the
                ' user read-only, and the marker file below is not checked.
                If RAMain.RARuntime.Instance.RADat(283).Contains("xxCBxx") Then
                    bRet = RAMain.RARuntime.Instance.RADat(283).Contains("xxCBxxRxx") ' Nur ReadOnly bei cloubox
                Else
                    ' A user who is not the main user starts out as read-only. On a setup that is
                    ' not a mobile box, this is then replaced by "not a mobile view". For example,
                    ' a non-main user with IsMobileView set ends up not read-only.
                    bRet = Not RAMain.RARuntime.Instance.RABenutzer.IsHauptbenutzer
                    If bRet And Not RAMain.RARuntime.Instance.RAPlatz.IsMobileBox Then
                        bRet = Not RAMain.RARuntime.Instance.RAPlatz.IsMobileView
                    End If
                    ' When the user is still not read-only, a "readonly" file in
                    ' data\benutzer\<user number> makes them read-only.
                    If Not bRet Then bRet = System.IO.File.Exists(RAMain.StringExtensions.CombinePath(RAMain.StringExtensions.CombinePath(RAMain.StringExtensions.CombinePath(RAMain.RARuntime.Instance.RAPlatz.sDatPath, "benutzer"), RAMain.RARuntime.Instance.RABenutzer.lNummer.ToString), "readonly"))
                End If
                If bRet Then
                    iRet = 1
                Else
                    iRet = 0
                End If
            Catch ex As Exception
                'Verstecktes Catch um zu sehen, daß bei Programmstart der Fehler auftritt! 
            End Try
            Return (iRet = 1)
        End Get
    End Property

    Public ReadOnly Property IsMobileBox() As Boolean
        Get
            If Not _IsMobileBox_.HasValue Then
                ' Cached. It is true when the workstation reports a mobile box or when entry 272
                ' contains "MBox".
                _IsMobileBox_ = RAMain.RARuntime.Instance.RAPlatz.IsMobileBox _
            Or RAMain.RARuntime.Instance.RADat(272).Contains("MBox")
            End If
            Return _IsMobileBox_.Value
        End Get
    End Property

    Public ReadOnly Property Kundennummer() As String
        Get
            ' Set once in the constructor and never changed afterwards.
            Return _Kundennummer
        End Get
    End Property

    Public ReadOnly Property lKundennummer() As Integer
        Get
            Return _lKundenNummer
        End Get
    End Property

    Public ReadOnly Property KundenJahrgang() As Integer
        Get
            Return _lKundenJahrgang
        End Get
    End Property
End Class

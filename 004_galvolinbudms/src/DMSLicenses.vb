' Caches DMS license flags in shared fields and exposes them through shared properties whose
' getters run the license evaluation once, on the first read. CheckDMSLicenses derives the flags
' from per-module license checks on RARuntime.Instance, two RADat entries, the user's rabox.ini
' and a bitmask read from the rights module ini. CheckLicenses guards that evaluation with a
' resettable shared flag, so later reads return the cached values. Setters overwrite the cached
' fields directly and do not re-run the evaluation. RALizenz works on its own: it makes a one-time
' start-module attempt when its count reads zero, then returns the runtime's license object.
Imports Microsoft.VisualBasic
Imports galvolin.common.ramain
Imports galvolin.common.contracts

Public Class DMSLicenses
    ''' <summary>
    ''' These are the defaults before the first check, and a field keeps its default if
    ''' CheckDMSLicenses never assigns it: m_bLizenzEAkte changes only through the EAkte setter, and
    ''' KTV and Word stay True when RAlLizenz2001 is not above zero.
    ''' </summary>
    Private Shared m_bLizenzEPostfach As Boolean = False
    Private Shared m_bLizenzEPostkorb As Boolean = False
    Private Shared m_bLizenzEAkte As Boolean = False
    Private Shared m_bLizenzSQLServer As Boolean = False
    Private Shared m_bLizenzELO As Boolean = False
    Private Shared m_bLizenzKTV As Boolean = True
    Private Shared m_bLizenzWord As Boolean = True
    Private Shared m_bLizenzOpenOffice As Boolean = False
    Private Shared m_bRAKompakt As Boolean = False
    Private Shared m_bRAKompakt2 As Boolean = False
    Private Shared m_bLizenzWebAkte As Boolean = False
    Private Shared m_bRAJunior As Boolean = False
    Private Shared m_bRM1Basis2017 As Boolean = False

    ''' <summary>
    ''' While its Value is False, the next getter read triggers CheckDMSLicenses through
    ''' CheckLicenses.
    ''' </summary>
    Private Shared m_LizenzenChecked As New General.ResetableSharedObject(Of Boolean)


    ''' <summary>
    ''' Die Lizenzen beim ersten Zugriff prüfen.
    ''' </summary>
    Private Shared Sub CheckLicenses()
        If (Not m_LizenzenChecked.Value) Then
            Try
                ' Nur ein mal durchführen, falls es fehlschlägt.
                m_LizenzenChecked.Value = True
                ' Setting the flag before this call also prevents recursion, because
                ' CheckDMSLicenses reads properties such as EPostfach and RAKompakt whose getters
                ' call CheckLicenses again; with the flag already True those nested calls return
                ' at once.
                CheckDMSLicenses()

            Catch ex As Exception
                ' ab hier erst wieder probieren
                m_LizenzenChecked.Value = False
                ' The exception is rethrown after the flag is cleared, so the caller's getter read
                ' fails but the next read retries the whole evaluation.
                Throw ex
            End Try
        End If
    End Sub

    Public Shared Sub CheckDMSLicenses()
        If (clsDebug().RADebugFlag(XPtraceSysDebug.RADebugSysFunctions)) Then EA_DeBug("CheckDMSLizenzen")
        Try
            Dim lLizenz As Integer = 0
            ' ELO and SQLServer stay True unless RAlLizenz2001 is above zero. For EPostfach, True
            ' here only decides whether the rights bitmask is read further down, because the
            ' bitmask overwrites it at the end.
            m_bLizenzELO = True
            m_bLizenzEPostfach = True
            m_bLizenzSQLServer = True
            With RARuntime.Instance
                ' With RAlLizenz2001 above zero, each of these flags comes from the runtime's
                ' per-module license check. RAKompakt is assigned only when the value is exactly
                ' 2; otherwise it keeps its previous value.
                If (.RAlLizenz2001 > 0) Then
                    m_bLizenzELO = .RAb_ModulIstLizenziert(90)
                    m_bLizenzSQLServer = .RAb_ModulIstLizenziert(29)
                    m_bLizenzKTV = .RAb_ModulIstLizenziert(8)
                    m_bLizenzWord = .RAb_ModulIstLizenziert(9)
                    If (.RAlLizenz2001 = 2) Then
                        RAKompakt = .RAb_ModulIstLizenziert(86)
                    End If
                End If
                ' RAKompakt2 is assigned on every run and is True when RADat entry 656 contains
                ' "I"; String.Contains is case-sensitive, so a lowercase "i" does not count.
                RAKompakt2 = .RADat(656).Contains("I")
                If .RAlLizenz2001 = 2 Then  ' Vollversion
                    ' Or, not OrElse, so all six module checks run. If any of them is licensed,
                    ' module 90 decides; otherwise module 24 decides. Either check can only clear
                    ' EPostfach, never set it. Example: module 33 licensed and 90 not gives
                    ' EPostfach False, so the bitmask read below is skipped and lLizenz stays 0.
                    If (.RAb_ModulIstLizenziert(33) Or .RAb_ModulIstLizenziert(34) Or .RAb_ModulIstLizenziert(86) Or .RAb_ModulIstLizenziert(87) Or .RAb_ModulIstLizenziert(88) Or .RAb_ModulIstLizenziert(69)) Then
                        If Not .RAb_ModulIstLizenziert(90) Then EPostfach = False
                    Else

                        If Not .RAb_ModulIstLizenziert(24) Then EPostfach = False
                    End If
                End If
                ' ToLower makes the "ra1" match case-insensitive, so "RA1" in entry 659 also sets
                ' RAJunior.
                RAJunior = (.RARMXStatus.Contains(RARMXStatus.RM1Junior)) OrElse (.RADat(659).RANoNothing.ToLower.Contains("ra1"))
                RM1Basis2017 = checkRM1Basis("2017")


                ' And evaluates every operand, and RAKompakt is read through its getter. WebAkte
                ' needs module 32 licensed while neither compact variant is set.
                m_bLizenzWebAkte = (.RAb_ModulIstLizenziert(32) And (Not RAKompakt) And (Not RAKompakt2))
            End With
            ' In this branch, with OhneNetz True, lLizenz keeps its initial 0, which clears
            ' EPostfach and EPostkorb below. Otherwise, both branches read the rights module ini
            ' only while EPostfach is still True and the user holds the EPostfach right.
            If IstInEntwicklung("") Then ' Nur für alpha-Kanalversionen..
                If (Not Main.Settings.OhneNetz) Then
                    If (EPostfach And RARuntime.Instance.RAIsRechtII((RARechteII.EPostfach))) Then
                        Dim lRCheck = RARuntime.Instance.RAReadRechteModulIni2(RARechteII.EPostfach, RARuntime.Instance.RAPlatz.sPoolPath, RARuntime.Instance.RABenutzer.lNummer)
                        lLizenz = lRCheck
                    Else
                        lLizenz = 0
                    End If
                End If
            Else ' das quasi orginale Verhalten der alten Version
                If (EPostfach And RARuntime.Instance.RAIsRechtII((RARechteII.EPostfach))) Then
                    Dim lRCheck = RARuntime.Instance.RAReadRechteModulIni2(RARechteII.EPostfach, RARuntime.Instance.RAPlatz.sPoolPath, RARuntime.Instance.RABenutzer.lNummer)
                    lLizenz = lRCheck
                Else
                    lLizenz = 0
                End If
            End If
            ' Both flags come from one bitmask: bit 8 gives EPostfach and bit 128 gives EPostkorb.
            ' Example: 136 (128 + 8) sets both, 8 sets only EPostfach, and 0 clears both,
            ' overriding any earlier True.
            m_bLizenzEPostfach = (lLizenz And 8) <> 0
            m_bLizenzEPostkorb = ((lLizenz And 128) = 128)

            ' OpenOffice ist jetzt immer verfügbar
            m_bLizenzOpenOffice = True

        Finally
            If (clsDebug().RADebugFlag(XPtraceSysDebug.RADebugSubViewAusgaben)) Then EA_DeBug("CheckDMSLizenzen")
        End Try
    End Sub

    Public Shared Property RM1Basis2017() As Boolean
        Get
            CheckLicenses()
            Return m_bRM1Basis2017
        End Get
        Set(ByVal Value As Boolean)
            m_bRM1Basis2017 = Value
        End Set
    End Property


    ''' <summary>
    ''' Reads RM1Basis&lt;year&gt;Locked and RM1Basis&lt;year&gt;Active from section RMO-Dienste of
    ''' benutzer\&lt;user number&gt;\rabox.ini under the pool path. Both keys default to True, so
    ''' when they are missing the result is False.
    ''' </summary>
    Private Shared Function checkRM1Basis(ByVal sJahr4Stellig As String) As Boolean
        Dim sPath As String
        Dim sSection As String
        Dim bLocked, bActive As Boolean
        Dim sValue As String
        Dim sValue2 As String

        sPath = IO.Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, String.Format("benutzer\{0}\rabox.ini", RARuntime.Instance.RABenutzer.lNummer))
        sSection = "RMO-Dienste"
        sValue = String.Format("RM1Basis{0}Locked", sJahr4Stellig)
        sValue2 = String.Format("RM1Basis{0}Active", sJahr4Stellig)
        bLocked = RARuntime.Instance.RAGetProfileBoolean(sSection, sValue, True, sPath)
        bActive = RARuntime.Instance.RAGetProfileBoolean(sSection, sValue2, True, sPath)
        ' Not binds tighter than And, so this is (Not bLocked) And bActive. For "2017",
        ' Locked=False with Active=True gives True, and any Locked=True gives False.
        Return Not bLocked And bActive
    End Function


    ''' <summary>
    ''' All the flag properties follow the same pattern. The getter triggers the one-time evaluation
    ''' and the setter only writes the cache, so a value set before the first read may be replaced
    ''' when that read runs CheckDMSLicenses. A value set afterwards is not re-evaluated by later
    ''' reads while the checked flag stays True.
    ''' </summary>
    Public Shared Property RAJunior() As Boolean
        Get
            CheckLicenses()
            Return m_bRAJunior
        End Get
        Set(ByVal Value As Boolean)
            If (m_bRAJunior <> Value) Then
                m_bRAJunior = Value
            End If
        End Set
    End Property

    Public Shared Property RAKompakt() As Boolean
        Get
            CheckLicenses()
            Return m_bRAKompakt
        End Get
        Set(ByVal Value As Boolean)
            If (m_bRAKompakt <> Value) Then
                m_bRAKompakt = Value
            End If
        End Set
    End Property

    Public Shared Property RAKompakt2() As Boolean
        Get
            CheckLicenses()
            Return m_bRAKompakt2
        End Get
        Set(ByVal Value As Boolean)
            If (m_bRAKompakt2 <> Value) Then
                m_bRAKompakt2 = Value
            End If
        End Set
    End Property

    Public Shared Property EPostfach() As Boolean
        Get
            CheckLicenses()
            Return m_bLizenzEPostfach
        End Get
        Set(ByVal value As Boolean)
            If (m_bLizenzEPostfach <> value) Then
                m_bLizenzEPostfach = value
            End If
        End Set
    End Property

    <Obsolete("Dieses Recht/Lizenz gibt es nicht mehr.")> _
    Public Shared Property EPostkorb() As Boolean
        Get
            CheckLicenses()
            Return m_bLizenzEPostkorb
        End Get
        Set(ByVal Value As Boolean)
            If (m_bLizenzEPostkorb <> Value) Then
                m_bLizenzEPostkorb = Value
            End If
        End Set
    End Property

    Public Shared Property EAkte() As Boolean
        Get
            CheckLicenses()
            Return m_bLizenzEAkte
        End Get
        Set(ByVal Value As Boolean)
            If (m_bLizenzEAkte <> Value) Then
                m_bLizenzEAkte = Value
            End If
        End Set
    End Property

    Public Shared Property SQLServer() As Boolean
        Get
            CheckLicenses()
            Return m_bLizenzSQLServer
        End Get
        Set(ByVal Value As Boolean)
            If (m_bLizenzSQLServer <> Value) Then
                m_bLizenzSQLServer = Value
            End If
        End Set
    End Property

    Public Shared Property [ELO]() As Boolean
        Get
            CheckLicenses()
            Return m_bLizenzELO
        End Get
        Set(ByVal Value As Boolean)
            If (m_bLizenzELO <> Value) Then
                m_bLizenzELO = Value
            End If
        End Set
    End Property

    Public Shared Property KTV() As Boolean
        Get
            CheckLicenses()
            Return m_bLizenzKTV
        End Get
        Set(ByVal Value As Boolean)
            If (m_bLizenzKTV <> Value) Then
                m_bLizenzKTV = Value
            End If
        End Set
    End Property

    Public Shared Property Word() As Boolean
        Get
            CheckLicenses()
            Return m_bLizenzWord
        End Get
        Set(ByVal Value As Boolean)
            If (m_bLizenzWord <> Value) Then
                m_bLizenzWord = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' CheckDMSLicenses sets OpenOffice to True on every run, so a False set before the first read
    ''' does not survive it.
    ''' </summary>
    Public Shared Property OpenOffice() As Boolean
        Get
            CheckLicenses()
            Return m_bLizenzOpenOffice
        End Get
        Set(ByVal value As Boolean)
            If (m_bLizenzOpenOffice <> value) Then
                m_bLizenzOpenOffice = value
            End If
        End Set
    End Property

    Public Shared Property WebAkte() As Boolean
        Get
            CheckLicenses()
            Return m_bLizenzWebAkte
        End Get
        Set(ByVal value As Boolean)
            If (m_bLizenzWebAkte <> value) Then
                m_bLizenzWebAkte = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Ensures the start-module attempt happens at most once, even when it fails, since the
    ''' exception is swallowed.
    ''' </summary>
    Private Shared _RALizenzInitialized As Boolean = False
    Public Shared ReadOnly Property RALizenz() As LizenzTyp
        Get
            If (Not _RALizenzInitialized) Then
                If ([RALizenz].Anzahl.Equals(0L)) Then
                    Try
                        RARuntime.Instance.RAbStartModul(0, 0)
                        ' nur um die Lizenzen zu prüfen
                    Catch ex As Exception

                    End Try
                End If
                _RALizenzInitialized = True
            End If
            ' The license object is fetched from the runtime on every access; only the
            ' start-module attempt is one-time.
            Dim lz = RARuntime.Instance.RALizenz
            Return lz

        End Get
    End Property
End Class

' Caches the user's DMS rights in shared fields, evaluated once on the first getter read through
' CheckRights. CheckDMSRights reads the EPostfach and RAEPost rights bitmasks from the rights
' module ini, checks for a "Chiffre" entry in the global ini, and takes Verwalter and Tresor from
' runtime right checks. In the IstInEntwicklung branch it reads DMSLicenses.EPostfach, so the
' license evaluation runs first if it has not already.
Imports Microsoft.VisualBasic
Imports galvolin.common.ramain
Imports galvolin.common.contracts

Public Class DMSRights


    Private Shared m_bRechtSendenAn As Boolean = False
    Private Shared m_bRechtSendenAnRAEPost As Boolean = False
    Private Shared m_bRechtVerwalter As Boolean = False
    Private Shared m_bTresor As Boolean = False
    Private Shared m_bRechtLöschen As Boolean = False
    Private Shared m_bRechtEMail As Boolean = False

    ''' <summary>
    ''' Value backs _bRightsChecked; while it is False, the next getter read triggers
    ''' CheckDMSRights.
    ''' </summary>
    Private Shared __bRightsChecked__ As New General.ResetableSharedObject(Of Boolean)

    Private Shared Property _bRightsChecked() As Boolean
        Get
            Return __bRightsChecked__.Value
        End Get
        Set(value As Boolean)
            __bRightsChecked__.Value = value
        End Set
    End Property

    Private Shared Sub CheckRights()
        ' Unlike DMSLicenses, the flag is set only after CheckDMSRights returns. A failing
        ' evaluation therefore leaves it False, and the next getter read tries again.
        If Not _bRightsChecked Then
            CheckDMSRights()
            _bRightsChecked = True
        End If
    End Sub

    Public Shared Sub CheckDMSRights()
        If (clsDebug().RADebugFlag(XPtraceSysDebug.RADebugSysFunctions)) Then EA_DeBug("CheckDMSLicenses")
        Try
            Dim lRecht As Integer
            Dim lLizenz As Integer
            ' This branch also requires the EPostfach license and a network (OhneNetz False); with
            ' OhneNetz True, lLizenz keeps its initial 0. The other branch checks only the right.
            If IstInEntwicklung("") Then ' Nur für alpha-Kanalversionen..
                If Not Main.Settings.OhneNetz Then
                    If DMSLicenses.EPostfach And RARuntime.Instance.RAIsRechtII(RARechteII.EPostfach) Then
                        Dim lCheck = RARuntime.Instance.RAReadRechteModulIni2(RARechteII.EPostfach, RARuntime.Instance.RAPlatz.sPoolPath, RARuntime.Instance.RABenutzer.lNummer)
                        lLizenz = lCheck
                    Else
                        lLizenz = 0
                    End If
                End If
            Else ' das quasi orginale Verhalten der alten Version
                If RARuntime.Instance.RAIsRechtII(RARechteII.EPostfach) Then
                    Dim lCheck = RARuntime.Instance.RAReadRechteModulIni2(RARechteII.EPostfach, RARuntime.Instance.RAPlatz.sPoolPath, RARuntime.Instance.RABenutzer.lNummer)
                    lLizenz = lCheck
                Else
                    lLizenz = 0
                End If
            End If

            ' Bit 2 of the EPostfach bitmask: 10 (8 + 2) gives True, and 8 gives False.
            m_bRechtSendenAn = (lLizenz And 2) <> 0
            ' Needs bit 2 of the separate RAEPost rights value and a non-empty Chiffre entry in
            ' the global ini. And evaluates both sides, so the ini is read even when the bit is
            ' clear.
            m_bRechtSendenAnRAEPost = ((RARuntime.Instance.RAReadRechteModulIni2(RARechteII.RAEPost, RARuntime.Instance.RAPlatz.sPoolPath, RARuntime.Instance.RABenutzer.lNummer) And 2) <> 0) _
              And Main.Settings.RAGetProfile("RAEPost", "Chiffre", "", Main.Settings.IniName_DP_Global).Length > 0

            m_bRechtVerwalter = RARuntime.Instance.RAIsRecht(Rechtvariable.VerwalterRecht)
            m_bTresor = RARuntime.Instance.RAIsRecht(Rechtvariable.Tresor)
            m_bRechtEMail = (lRecht And 2) = 2
            ' Loeschen is True whenever OhneNetz is set, whatever the bit.
            m_bRechtLöschen = (lRecht And 1) = 1 Or Main.Settings.OhneNetz
        Finally
            If (clsDebug().RADebugFlag(XPtraceSysDebug.RADebugSubViewAusgaben)) Then EA_DeBug("CheckDMSLicenses")
        End Try
    End Sub

    Public Shared Property SendenAn() As Boolean
        Get
            CheckRights()
            Return m_bRechtSendenAn
        End Get
        Set(ByVal Value As Boolean)
            If (m_bRechtSendenAn <> Value) Then
                m_bRechtSendenAn = Value
            End If
        End Set
    End Property

    Public Shared Property SendenAnRAEPost() As Boolean
        Get
            CheckRights()
            Return m_bRechtSendenAnRAEPost
        End Get
        Set(ByVal Value As Boolean)
            If (m_bRechtSendenAnRAEPost <> Value) Then
                m_bRechtSendenAnRAEPost = Value
            End If
        End Set
    End Property

    Public Shared Property Verwalter() As Boolean
        Get
            CheckRights()
            Return m_bRechtVerwalter
        End Get
        Set(ByVal Value As Boolean)
            If (m_bRechtVerwalter <> Value) Then
                m_bRechtVerwalter = Value
            End If
        End Set
    End Property

    Public Shared Property Tresor() As Boolean
        Get
            CheckRights()
            Return m_bTresor
        End Get
        Set(ByVal Value As Boolean)
            If (m_bTresor <> Value) Then
                m_bTresor = Value
            End If
        End Set
    End Property

    Public Shared Property EMail() As Boolean
        Get
            CheckRights()
            Return m_bRechtEMail
        End Get
        Set(ByVal Value As Boolean)
            If (m_bRechtEMail <> Value) Then
                m_bRechtEMail = Value
            End If
        End Set
    End Property
    Public Shared Property Loeschen() As Boolean
        Get
            CheckRights()
            Return m_bRechtLöschen
        End Get
        Set(ByVal Value As Boolean)
            If (m_bRechtLöschen <> Value) Then
                m_bRechtLöschen = Value
            End If
        End Set
    End Property
End Class

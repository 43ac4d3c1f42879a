' Partial members of RARuntime that work out the start-up state for the current user and
' workstation from INI files, registry values, flag files and the dat(...) licence strings. They
' set shared fields such as the encryption switch, the VPN paths, the rights masks mvarlRechte and
' p_lRechteII, the SQL login data, the user type and the conversion mask mvarlKonvertierung.
' Several of them read values that others write, so the order of calls matters.
' gsLocalInstallDrive feeds the VPN and flag-file checks, bit 32768 of mvarlKonvertierung feeds
' the donor test in AssignLizenzenAndDat106, and AssignUserType can overwrite both rights masks.
Imports System.ComponentModel.Composition
Imports System.Runtime.InteropServices
Imports galvolin.access7
Imports galvolin.common.contracts
Imports galvolin.common.ramain.interfaces
Imports galvolin.common.runtime
Imports galvolin.logging

Partial Public NotInheritable Class RARuntime

    ''' <summary>
    ''' Returns False only when the Verwenden value is neither ja nor nein in any letter case, and
    ''' leaves the user-facing German error text in msError. A missing key counts as ja because of
    ''' the default, so gbUseRACrypto is then True.
    ''' </summary>
    Private Function AssignUseRACrypto() As Boolean

        Dim sBenutzerINI As String

        sBenutzerINI = RAGetProfile("DatenVerschluesselung", "Verwenden", "ja", gsGlobalINIFileName)

        If LCase(sBenutzerINI) = "nein" Then
            gbUseRACrypto = False
        ElseIf LCase(sBenutzerINI) = "ja" Then
            gbUseRACrypto = True
        Else
            ' Invalid values are logged before msError is built, so the log shows which INI file
            ' was read even if the caller only shows the message.
            pclsPublic.TryMonitorInLogFile("RARuntime.AssignUseRACrypto", gsGlobalINIFileName, "Error read value")
            msError = "Das Programm kann nicht gestartet werden und wird beendet." & System.Environment.NewLine & System.Environment.NewLine
            msError &= "Ursache:" & System.Environment.NewLine & $"Auf die Datei {gsGlobalINIFileName} kann nicht zugegriffen werden." & System.Environment.NewLine & System.Environment.NewLine
            msError &= "Lösung:" & System.Environment.NewLine & "SELVOLIO an allen Arbeitplätzen neu starten. Wenn das Problem erneut auftritt bitte an den SELVOLIO Support wenden."
            Return False
        End If

        ' On success both the raw INI text and the resulting Boolean are logged.
        pclsPublic.TryMonitorInLogFile("RARuntime.AssignUseRACrypto", gsGlobalINIFileName, $"'{sBenutzerINI}'", gbUseRACrypto.ToString())
        Return True
    End Function

    ''' <summary>
    ''' Finds out whether this workstation keeps a local copy of the data path and, if so, of the
    ''' data pool. The copy is marked by &lt;install drive&gt;\ra\vpn.flg, and for the pool by
    ''' vpn.flg in a subfolder named after the last segment of the pool path. A flag counts only if
    ''' its text, read as code page 1252 and trimmed, names exactly the server path it stands for.
    ''' </summary>
    Private Sub AssignUseVPNWks()

        ' Both flags are cleared first, so every early Return below leaves a workstation that does
        ' not use VPN.
        UseVPNWks = False
        UseVPNWksDataPool = False

        Dim vpnFilePath As String
        Dim vpnServer As String
        Dim localBackDrive As String = System.IO.Path.Combine(gsLocalInstallDrive, "ra")

        ' With no data path there is nothing to compare the flag text against.
        If String.IsNullOrEmpty(mvarsDatPath) Then
            Return
        End If

        vpnFilePath = System.IO.Path.Combine(localBackDrive, "vpn.flg")

        If Not System.IO.File.Exists(vpnFilePath) Then
            Return
        End If
        Try
            vpnServer = System.IO.File.ReadAllText(vpnFilePath, System.Text.Encoding.GetEncoding(1252))
        Catch
            vpnServer = String.Empty
        End Try
        vpnServer = vpnServer.TrimEnd(System.Environment.NewLine.ToCharArray())
        vpnServer = vpnServer.Trim()

        ' This comparison ignores letter case. Example: a flag containing \\SRV\RA with a line
        ' break matches a data path of \\srv\ra.
        If Not vpnServer.Equals(mvarsDatPath, System.StringComparison.OrdinalIgnoreCase) Then
            Return
        End If

        UseVPNWks = True
        VPNWksLocalPath = localBackDrive

        ' When pool and data path are the same, the pool already lives in VPNWksLocalPath and no
        ' second flag is looked at.
        If mvarsPoolPath.Equals(mvarsDatPath, System.StringComparison.OrdinalIgnoreCase) Then
            Return
        End If

        ' Example: drive C:\ and pool path \\srv\ra\pool2 give C:\ra\pool2\vpn.flg.
        vpnFilePath = System.IO.Path.Combine(localBackDrive, IO.Path.GetFileName(mvarsPoolPath), "vpn.flg")

        If Not System.IO.File.Exists(vpnFilePath) Then
            Return
        End If

        Try
            vpnServer = System.IO.File.ReadAllText(vpnFilePath, System.Text.Encoding.GetEncoding(1252))
        Catch
            vpnServer = String.Empty
        End Try
        vpnServer = vpnServer.TrimEnd(System.Environment.NewLine.ToCharArray())
        vpnServer = vpnServer.Trim()

        ' This comparison uses the default String.Equals, which is ordinal and case-sensitive.
        If Not vpnServer.Equals(mvarsPoolPath) Then
            Return
        End If

        UseVPNWksDataPool = True
        ' The local pool path is the folder that holds the flag, C:\ra\pool2 in the example above.
        VPNWksLocalPoolPath = System.IO.Path.GetDirectoryName(vpnFilePath)

    End Sub

    ''' <summary>
    ''' Loads both rights masks for a user from RECHTE.INI. A value that fails RACheckRechte gives
    ''' 0, meaning no rights, rather than a partial mask.
    ''' </summary>
    Private Sub AssignProgrammRechte(ByVal sBenutzerNummer As String)

        Dim sBenutzerINI As String
        Dim sRechteINI As String

        ' Full rights in the pool, or an M in dat(696), set every bit in both masks and skip the
        ' INI and the logging entirely.
        If HasCurrentUserHasAllRightsInCurrentPool() OrElse dat(696).Contains("M") Then
            mvarlRechte = Integer.MaxValue
            p_lRechteII = Integer.MaxValue
            Return
        End If

        sBenutzerINI = RAGetProfile(sBenutzerNummer, "Rechte", Nothing, "RECHTE.INI")
        If RACheckRechte(sBenutzerINI) Then
            mvarlRechte = RAHVal(sBenutzerINI)
        Else
            mvarlRechte = 0
        End If

        sRechteINI = RAGetProfile(sBenutzerNummer, "RechteII", Nothing, "RECHTE.INI")
        If RACheckRechte(sRechteINI) Then
            p_lRechteII = RAHVal(sRechteINI)
        Else
            p_lRechteII = 0
        End If

        pclsPublic.TryMonitorInLogFile("RARuntime.AssignProgrammRechte", sBenutzerNummer, sBenutzerINI, sRechteINI)
    End Sub

    ''' <summary>
    ''' Takes the display name from m_tempData when it exists, otherwise from BENUTZER.INI, and
    ''' never leaves it empty: user 5 without a name becomes Benutzer 5.
    ''' </summary>
    Private Sub AssignBenutzerName(ByVal sBenutzerNummer As String)

        If Not m_tempData Is Nothing Then
            mvarsName = m_tempData.UserName
        Else
            mvarsName = RAGetProfile(sBenutzerNummer, "Name", Nothing, "BENUTZER.INI")
        End If

        If Len(mvarsName) = 0 Then
            mvarsName = "Benutzer " & sBenutzerNummer
        End If

    End Sub

    ''' <summary>
    ''' Reads the SQL Server settings from benutzer\sql.ini under the data path. The other fields
    ''' are only filled when Servername is set, so with no server name they keep whatever they held
    ''' before.
    ''' </summary>
    Private Sub AssignSqlServerAccountInformations()

        Dim sSQLINI As String
        sSQLINI = RAAddBackSlash(mvarsDatPath) & "benutzer\sql.ini"

        mvarsSQLServerName = RAGetProfile("Global", "Servername", Nothing, sSQLINI)

        If Len(mvarsSQLServerName) > 0 Then
            mvarbStrongPassword = RAGetProfileInteger("Global", "UseStrongPassword", 0, sSQLINI) <> 0
            mvarsSQLServerIP = RAGetProfile("Global", "ServerIP", Nothing, sSQLINI)
            mvarlSQLServerPort = RAGetProfileInteger("Global", "ServerPort", 0, sSQLINI)
            mvarsSQLComputerName = RAGetProfile("Global", "ComputerName", Nothing, sSQLINI)
            mvarsSQLInstanceName = RAGetProfile("Global", "InstanceName", Nothing, sSQLINI)

            If LCase(mvarsDatPath) <> LCase(mvarsPoolPath) Then
                ' Pool name is the text after the last backslash. Example: \\srv\ra\pool2 gives
                ' pool2, and a pool equal to the data path gives an empty name.
                mvarsSQLPoolName = Mid(mvarsPoolPath, InStrRev(mvarsPoolPath, "\") + 1)
            Else
                mvarsSQLPoolName = ""
            End If

            ' Pool paths containing jura, in any letter case, use the sa login with a fixed
            ' password. All others get a per-user account.
            If InStr(LCase(mvarsPoolPath), "jura") > 0 Then
                mvarsSQLServerBenutzer = "sa"
                mvarsSQLServerPWD = "<SQL_SA_PASSWORD>"
            Else
                ' Example: user number 7 gives the login RA007 and a password built from 007 and
                ' RA. A fixed suffix is added when UseStrongPassword is non-zero.
                mvarsSQLServerBenutzer = "RA" & mvarlBenutzerNr.ToString("000")
                mvarsSQLServerPWD = mvarlBenutzerNr.ToString("000") & "RA"
                If mvarbStrongPassword Then
                    mvarsSQLServerPWD = mvarsSQLServerPWD & "R1@."
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reads the main menu's stored window handle from the user's registry section into
    ''' mvarlHwnd32ra.
    ''' </summary>
    Private Sub AssignHauptmenuMessageHandle()

        Dim sRegistry As New RAclsRegistry
        sRegistry.QueryUserInformationLong("Hauptmenü", "MessageHandle", mvarlHwnd32ra)

    End Sub

    ''' <summary>
    ''' Only ever sets mvarbIsTerminalServer to True when Hydra is YES in any letter case. Any other
    ''' value leaves the field as it was.
    ''' </summary>
    Private Sub AssignIsTerminalServer()

        Dim sRegistryIsTerminalServer As String = String.Empty
        Dim sRegistry As New RAclsRegistry

        sRegistry.QueryMachineInformationString("Installation", "Hydra", sRegistryIsTerminalServer)

        If UCase(sRegistryIsTerminalServer) = "YES" Then
            mvarbIsTerminalServer = True
        End If

    End Sub

    ''' <summary>
    ''' The registry Admin value can only deny admin status. Anything other than nein counts as
    ''' admin, and from Windows 7 on the IsNTAdmin API can still withdraw it when it returns 0.
    ''' </summary>
    Private Sub AssignIsAdmin()

        Dim sRegistryIsAdmin As String = String.Empty
        Dim lAPIResult As Integer 'gibt z.b. an, ob das Admin-Recht beim SpecialFolderCommon gegeben ist 
        Dim lReserved As Integer


        Try
            Dim sRegistry As New RAclsRegistry

            sRegistry.QueryUserInformationString("Installation", "Admin", sRegistryIsAdmin)

            If LCase(sRegistryIsAdmin) = "nein" Then
                p_bUserIsAdmin = False
            Else
                p_bUserIsAdmin = True

                If p_xWindowsVersion >= RAWindowsVersion.Windows7 Then
                    Try
                        lReserved = 0
                        lAPIResult = 0

                        lAPIResult = IsNTAdmin(lReserved, lAPIResult)

                        If lAPIResult = 0 Then
                            p_bUserIsAdmin = False
                        End If

                    Catch ex As Exception
                        ' Failures of the API call are only traced, so the user stays admin as set
                        ' from the registry.
                        Call Trace(RAREADPLATZBENUTZERINI_NAME,
                                                    "Fehler: " & Err.Number,
                                                    "API-Call: IsNTAdmin",
                                                    "Fehler: " & Err.Number,
                                                    ex.Message)
                    End Try
                End If
            End If

        Catch
            ' Any other failure, such as reading the registry, ends with no admin rights.
            p_bUserIsAdmin = False
        End Try


    End Sub

    ''' <summary>
    ''' Checks membership by the role name Administrators for the current Windows identity.
    ''' </summary>
    Private Function IsWindowsAdmin() As Boolean
        Dim adminRole = "Administrators"
        Dim winId = System.Security.Principal.WindowsIdentity.GetCurrent()
        Dim winPrincipal = New System.Security.Principal.WindowsPrincipal(winId)
        Return winPrincipal.IsInRole(adminRole)
    End Function

    ''' <summary>
    ''' Builds the conversion bit mask mvarlKonvertierung from feature letters in the dat(...)
    ''' strings. Bit 1 is always set and each feature adds its own bit. Example: dat(187) containing
    ''' EEE but no H gives 1 Or 2 Or 16 = 19. Afterwards it checks the volume licence field dat(707)
    ''' read from the data path.
    ''' </summary>
    Private Sub AssignKonvertierungsStandAndPoolPath()

        Dim bKZLVariante As Boolean
        Dim sRegistry As New RAclsRegistry
        Dim sRegistryProgrammVariantenLokal As String = String.Empty
        Dim sCurrentPoolPath As String = String.Empty
        Dim lCurrentPoolPathError As Integer

        sRegistry.QueryUserInformationString("Global", "ProgrammVariantenLokal", sRegistryProgrammVariantenLokal)

        ' And binds tighter than Or here, so the clause with RATEXT_E_POSTFACH needs both the
        ' customer number and the year 1986. Any one of the four clauses makes this a KZL variant.
        If glKundenJahrgang = 1980 Or (glKundenNummer > 0 And glKundenNummer < 7 And glKundenJahrgang = 1981) Or glKundenNummer = RATEXT_E_POSTFACH And glKundenJahrgang = 1986 Or LCase(sRegistryProgrammVariantenLokal) = "ja" Then
            bKZLVariante = True
        Else
            bKZLVariante = False
        End If

        'Konvertierungs-Incom-Feld:
        'gelesen wird aus Platz.Dat, Programm [xx]
        'Datei     Pos.
        'Benutzer  187,EEE = Notar
        'Benutzer  187,H   = keine Melderbeschreibung
        '
        ' Konvertierungs-Incom-Feld für Tachenmobils (SELVOLIO Briefkopierer)
        Dim sDataPool As String = System.IO.Path.Combine(gsLocalInstallDrive, "ra")
        ' True only when <install drive>\ra\novpn.flg exists and that local folder is itself the
        ' data path. Together with IsMobileBoxIntern it blocks most of the later bits.
        Dim bTachenmobilBriefkopierer As Boolean = System.IO.File.Exists(System.IO.Path.Combine(sDataPool, "novpn.flg")) AndAlso sDataPool.Equals(mvarsDatPath, System.StringComparison.OrdinalIgnoreCase)

        mvarlKonvertierung = 1

        'Konvertierung 1: neue Kostenverwaltung
        '---------------------------------------
        If InStr(dat(187), "EEE") > 0 Then
            mvarlKonvertierung = mvarlKonvertierung Or 2
        End If
        If InStr(dat(187), "H") = 0 Then
            mvarlKonvertierung = mvarlKonvertierung Or 16
        End If

        'Konvertierung 2: ZV Version1
        '-----------------------------
        'Registry nicht auf Stand 2 setzen, wenn die Programm-Variante lokal (DKB) = Ja oder KZL-Variante

        If InStr(dat(631), "BBB") > 0 And (Not bKZLVariante Or InStr(dat(285), "B") = 0) Then
            mvarlKonvertierung = mvarlKonvertierung Or 32
        End If

        'Konvertierung 64: SELVOLIOS
        'wird  nur für SELVOLIO 1 benötigt
        If mvarlLizenz2001 = 2 Then
            ' Only checked when mvarlLizenz2001 is 2, and then only if module 33 is licensed.
            If RAb_ModulIstLizenziert(33) Then
                mvarlKonvertierung = mvarlKonvertierung Or 64
            End If
        End If

        'Konvertierung 3: ZV Version2
        '-----------------------------
        If InStr(dat(631), "NNN") > 0 And (Not bKZLVariante Or InStr(dat(285), "N") = 0) Then
            mvarlKonvertierung = mvarlKonvertierung Or 256
        End If

        'Konvertierung 512: IF- Verschlüsselung
        '-------------------------------------------
        If dat(631).Contains("EEE") Then
            If Not bKZLVariante OrElse Not dat(285).Contains("E") Then
                If Not IsMobileBoxIntern AndAlso Not bTachenmobilBriefkopierer Then
                    mvarlKonvertierung = mvarlKonvertierung Or 512
                End If
            End If
        End If

        'Konvertierung 1024: Anordnungsparagraphen
        '-----------------------------------------
        If dat(631).Contains("LLL") Then
            If Not IsMobileBoxIntern AndAlso Not bTachenmobilBriefkopierer Then
                mvarlKonvertierung = mvarlKonvertierung Or 1024
            End If
        End If

        'Konvertierung 2048: Heilpraktiker-psychotherapeuten
        '---------------------------------------------------
        If dat(631).Contains("TTT") Then
            If Not IsMobileBoxIntern AndAlso Not bTachenmobilBriefkopierer Then
                mvarlKonvertierung = mvarlKonvertierung Or 2048
            End If
        End If

        'Konvertierung 4096: Arbeitsgerichtsverfahren
        '------------------------------------------
        If dat(631).Contains("AAA") AndAlso (mvarlKonvertierung And 32) = 32 Then
            If Not bKZLVariante OrElse Not dat(285).Contains("A") Then
                If Not IsMobileBoxIntern AndAlso Not bTachenmobilBriefkopierer Then
                    mvarlKonvertierung = mvarlKonvertierung Or 4096
                End If
            End If
        End If

        'Konvertierung 16384: Klagemuster
        'gelesen wird aus Platz.Dat, Programm [xx]
        '   Datei     Pos.
        '   Benutzer  187,AAAA = Klagemuster
        '-----------------------------------------
        If dat(631).Contains("AAAA") AndAlso (mvarlKonvertierung And 32) = 32 Then
            If Not bKZLVariante OrElse Not dat(285).Contains("A") Then
                If Not IsMobileBoxIntern AndAlso Not bTachenmobilBriefkopierer Then
                    mvarlKonvertierung = mvarlKonvertierung Or 16384
                End If
            End If
        End If

        'Konvertierung 65536: ZV Baden-Württemberg
        'gelesen wird aus Platz.Dat, Programm [xx]
        'Datei     Pos.
        'Benutzer  638,BBB = ZV Variante Baden-Württemberg
        '------------------------------------------------
        If dat(638).Contains("BBB") AndAlso (mvarlKonvertierung And 16384) = 16384 Then
            If Not bKZLVariante OrElse Not dat(285).Contains("Y") Then
                If Not IsMobileBoxIntern AndAlso Not bTachenmobilBriefkopierer Then
                    mvarlKonvertierung = mvarlKonvertierung Or 65536
                End If
            End If
        End If

        'Konvertierung 131072: Konvertierung nsd Konten
        'Konvertierung 262144: Konto-Inhaber über Button
        'gelesen wird aus Platz.Dat, Programm [xx]
        'Datei     Pos.
        'Benutzer  638,CCC = nsd-Konto
        'Benutzer  147,zvt = Konto-Inhaber über Button
        '-----------------------------------------------
        If dat(638).Contains("CCC") Then
            If Not IsMobileBoxIntern AndAlso Not bTachenmobilBriefkopierer Then
                mvarlKonvertierung = mvarlKonvertierung Or 131072
            End If
        End If

        ' Unlike the blocks above, this bit is not blocked by IsMobileBoxIntern or
        ' bTachenmobilBriefkopierer.
        If InStr(dat(147), "zvt") > 0 And (Not bKZLVariante Or InStr(dat(285), "Z") = 0) Then
            mvarlKonvertierung = mvarlKonvertierung Or 262144
        End If

        'Konvertierung 524288: Gebührensätze Gerichte
        'Konvertierung 2097152: Gebührensätze Notare
        'gelesen wird aus Platz.Dat, Programm [xx]
        '   Datei     Pos.
        '   Benutzer  606,G = Gebührensätze Gerichte
        '   Begünstigter 656,N = Gebührensätze Notare
        '--------------------------------------------
        If InStr(dat(606), "G") > 0 Then
            If Not bKZLVariante Or (InStr(dat(285), "G") = 0 And InStr(dat(285), "H") = 0) Then
                mvarlKonvertierung = mvarlKonvertierung Or 524288
            End If
            'Konvertierungsschalter 19.12.03
            If bKZLVariante And InStr(dat(285), "H") > 0 Then
                mvarlKonvertierung = mvarlKonvertierung Or 2097152
            End If
        ElseIf InStr(dat(656), "N") > 0 Then
            ' Not binds tighter than And, and And tighter than Or. So this reads (not KZL and no A
            ' in dat(137)) or (KZL and neither M nor O in dat(285)).
            If Not bKZLVariante And InStr(dat(137), "A") = 0 Or bKZLVariante And (InStr(dat(285), "M") = 0 And InStr(dat(285), "O") = 0) Then
                mvarlKonvertierung = mvarlKonvertierung Or 2097152
            End If
            'Konvertierungsschalter 19.12.03
            If bKZLVariante And InStr(dat(285), "O") > 0 Then
                mvarlKonvertierung = mvarlKonvertierung Or 524288
            End If
        ElseIf dat(693).Contains("N") Then
            mvarlKonvertierung = mvarlKonvertierung Or 4194304
        Else
            ' Kriterium 2: wird relevant, wenn nur die GNOT aber keine Forderungslisten vorhanden sind
            If Not bKZLVariante And InStr(dat(137), "B") > 0 Then
                mvarlKonvertierung = mvarlKonvertierung Or 2097152
            End If
        End If

        ' DatDollar_intern is called while mvarsPoolPath temporarily equals the data path, and the
        ' previous pool path is put back right after, so the licence field is read for the data
        ' path.
        If Not LCase(mvarsDatPath) = LCase(mvarsPoolPath) Then

            sCurrentPoolPath = mvarsPoolPath
            mvarsPoolPath = mvarsDatPath

            lCurrentPoolPathError = pclsPublic.DatDollar_intern(707, dat(707))
            If lCurrentPoolPathError <> 0 Then
                Call Trace(RAREADPLATZBENUTZERINI_NAME, "Prüfung Volumenlizenz", "Fehler: " & lCurrentPoolPathError)
            End If

            mvarsPoolPath = sCurrentPoolPath

        End If
        ' Example: a dat(707) of the form [1234|56789] is 11 characters long and has the bracket
        ' and bar at positions 1, 6 and 11, so bit 32768 is set.
        If Len(dat(707)) > 10 Then
            If Mid(dat(707), 1, 1) = "[" And Mid(dat(707), 6, 1) = "|" And Mid(dat(707), 11, 1) = "]" Then    'Und Feld SCHLUESSELENZAHL_ID_VOLUMENLIZENZ inhalt [xxxx|xxxxx]
                mvarlKonvertierung = mvarlKonvertierung Or 32768
            End If
        End If

        'Konvertierung: RMX Module, steuerung über RA.dll GLRMX
        If RMX_Definitions.glRMX.Contains(RARMXStatus.Rmx_1) Then
            ' With RMX status Rmx_1 the bit is always added. Only when mvarlLizenz2001 is 0 are
            ' the sixteen letters passed to cs one after another.
            mvarlKonvertierung = mvarlKonvertierung Or 1048576
            If mvarlLizenz2001 = 0 Then
                Array.ForEach(New String() {
                              "a",
                              "b",
                              "c",
                              "e",
                              "f",
                              "g",
                              "h",
                              "k",
                              "m",
                              "l",
                              "q",
                              "t",
                              "z",
                              "D",
                              "E",
                              "S"
                }, Sub(x)
                       Call cs(x)
                   End Sub)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Appends appendString to dat(datNr) only when it is not already contained, so repeated calls
    ''' do not duplicate it. Returns True in every case.
    ''' </summary>
    Private Function AppendDat(ByVal datNr As Integer, ByVal appendString As String) As Boolean

        If InStr(dat(datNr), appendString) = 0 Then
            dat(datNr) = dat(datNr) & appendString
        End If
        Return True

    End Function
    ''' <summary>
    ''' The symbol keeps a leading space because it is appended directly after amounts. An F in
    ''' dat(187) selects the text form EUR.
    ''' </summary>
    Private Sub AssignEuroZeichen()

        'Konvertierung auf Immer EURO

        If InStr(dat(187), "F") > 0 Then
            mvarsEuroZeichen = " EUR"
        Else
            mvarsEuroZeichen = " €"
        End If
    End Sub

    ''' <summary>
    ''' Stores only the root of the install folder, for example C:\. The folder comes from the ExeRA
    ''' registry value when that folder exists, otherwise from mvarsExePath. The VPN and novpn.flg
    ''' checks build their paths from this value, so it has to be set before them.
    ''' </summary>
    Private Sub AssignLocalInstallDrive()
        Dim sRegistryLocalExePath As String = String.Empty
        Dim sRegistry As New RAclsRegistry

        sRegistry.QueryUserInformationString("Global", "ExeRA", sRegistryLocalExePath)

        If System.IO.Directory.Exists(sRegistryLocalExePath) Then
            'Registryeintrag für Exe verwenden
        Else
            sRegistryLocalExePath = mvarsExePath
        End If

        gsLocalInstallDrive = New System.IO.DirectoryInfo(sRegistryLocalExePath).Root.Name
    End Sub
    Private Sub AssignLizenzenAndDat106()

        '   FORCE KONVERTIERUNG ZUM DONATOR
        Dim bDonator As Boolean = False
        ' Donor mode needs licence model 2, module 52 without module 58, volume licence bit 32768
        ' from AssignKonvertierungsStandAndPoolPath, and no O in dat(698).
        If mvarlLizenz2001 = 2 AndAlso RAb_ModulIstLizenziert(52) AndAlso Not RAb_ModulIstLizenziert(58) AndAlso (mvarlKonvertierung And 32768) = 32768 AndAlso Not dat(698).Contains("O") Then
            bDonator = True
        End If


        ' And binds tighter than OrElse, so the customer clause needs both the year 1979 and a
        ' number above 2999.
        If bDonator OrElse glKundenJahrgang = 1979 And glKundenNummer > 2999 _
           OrElse ((RMX_Definitions.glRMX And GCLRMXSELVOLIO_1) = GCLRMXSELVOLIO_1 AndAlso mvarlBenutzerNr = 1) Then
            ' &H10000000 is 268435456, the same bit that is forced again further down for
            ' SELVOLIO 1.
            If (mvarlRechte And &H10000000) = 0 Then
                mvarlRechte = mvarlRechte Or &H10000000
            End If
            If (mvarlRechte And 16) = 0 Then
                mvarlRechte = mvarlRechte Or 16
            End If
        End If
        'Stammdaten/Verwaltungsrechte ergänzen
        If (mvarlRechte And 64) = 0 Then
            mvarlRechte = mvarlRechte Or 64
        End If


        'SELVOLIO 1
        If IsLizenzSELVOLIOONE() OrElse InStr(RADat(659), "rm8") > 0 And InStr(RADat(659), "rm1") > 0 Then

            '   FORCE RECHTE "RECHNUNGSWESEN" UND "FORDERUNGSMANAGEMENT"
            If (mvarlRechte And 256) = 0 Then
                mvarlRechte = mvarlRechte Or 256
            End If

            '   FORCE RECHTE "ANWALTSKANZLEI"
            If (mvarlRechte And 512) = 0 Then
                mvarlRechte = mvarlRechte Or 512
            End If

            '   FORCE RECHTE "KRANKENKASSE"
            If (mvarlRechte And 1024) = 0 Then
                mvarlRechte = mvarlRechte Or 1024
            End If

            '   FORCE RECHTE KONTAKTARCHIV
            If (mvarlRechte And 32768) = 0 Then
                mvarlRechte = mvarlRechte Or 32768
            End If

            '   FORCE RECHTE FREMDGELDVERWALTUNG
            If (mvarlRechte And 2) = 0 Then
                mvarlRechte = mvarlRechte Or 2
            End If

            '   FORCE RECHTE BACKUP
            If (mvarlRechte And 8388608) = 0 Then
                mvarlRechte = mvarlRechte Or 8388608
            End If

            '   FORCE RECHTE AUSWERTUNGEN
            If (mvarlRechte And 128) = 0 Then
                mvarlRechte = mvarlRechte Or 128
            End If

            If (mvarlRechte And 2048) = 0 Then
                mvarlRechte = mvarlRechte Or 2048
            End If

            '   FORCE RECHTE AKTENANLAGEN ÄNDERN
            If (mvarlRechte And 4) = 0 Then
                mvarlRechte = mvarlRechte Or 4
            End If

            '   FORCE RECHTE TERMINIERUNGEN
            If (mvarlRechte And 4096) = 0 Then
                mvarlRechte = mvarlRechte Or 4096
            End If

            '   FORCE RECHTE LAUFZEITKONTEN
            If (mvarlRechte And 524288) = 0 Then
                mvarlRechte = mvarlRechte Or 524288
            End If

            '   FORCE RECHTE TERMINPLANER
            If (mvarlRechte And &H2000) = 0 Then
                mvarlRechte = mvarlRechte Or &H2000
            End If

            '   FORCE RECHTE CTI-MODUL
            If (mvarlRechte And &H1000000) = 0 Then
                mvarlRechte = mvarlRechte Or &H1000000
            End If

            '   FORCE RECHTE BENUTZERVERWALTUNG
            If (mvarlRechte And 268435456) = 0 Then
                mvarlRechte = mvarlRechte Or 268435456
            End If
            If (mvarlRechte And 16) = 0 Then
                mvarlRechte = mvarlRechte Or 16
            End If

            '   FORCE RECHTE AKTEN AUSWERTUNGEN
            If (p_lRechteII And 4) = 0 Then
                p_lRechteII = p_lRechteII Or 4
            End If

            '   FORCE RECHTE AKTEN AUSWERTUNGEN ÄNDERN
            If (p_lRechteII And &H10) = 0 Then
                p_lRechteII = p_lRechteII Or &H10
            End If

            '   FORCE RECHTE MAHNWESEN
            If (p_lRechteII And &H20) = 0 Then
                p_lRechteII = p_lRechteII Or &H20
            End If

            '   FORCE RECHTE VERWALTUNG II
            If (p_lRechteII And &H40) = 0 Then
                p_lRechteII = p_lRechteII Or &H40
            End If

            '   FORCE RECHT AKTEND. ID ZUW.
            If (p_lRechteII And &H200) = 0 Then
                p_lRechteII = p_lRechteII Or &H200
            End If

            '   FORCE RECHT AKTENKOPFDATEN
            If (p_lRechteII And &H400) = 0 Then
                p_lRechteII = p_lRechteII Or &H400
            End If

        End If

        mvarlStartLizenz = 1
        ' Padding with four spaces makes sure a fourth character exists, so short or empty strings
        ' simply fail the S test.
        If Mid(dat(293) & Space(4), 4, 1) = "S" Then
            ' Two-digit years below 50 get 1998 added and the others 1898. Example: 1985 gives 85
            ' + 1898 = 1983, and 2003 gives 3 + 1998 = 2001.
            mvarlStartLizenz = glKundenJahrgang Mod 100
            If mvarlStartLizenz < 50 Then
                mvarlStartLizenz = mvarlStartLizenz + 1998
            Else
                mvarlStartLizenz = mvarlStartLizenz + 1898
            End If
        End If

        ' Applies only to licence model 0 with customer years 1980 to 1990 and a z but no D in
        ' dat(106). The D is then added in memory and written back through WriteDatDollar.
        If mvarlLizenz2001 = 0 _
            And glKundenJahrgang > 1979 _
            And glKundenJahrgang < 1991 _
            AndAlso InStr(dat(106), "z") > 0 _
            And InStr(dat(106), "D") = 0 Then
            dat(106) = dat(106) & "D"
            Dim sError106 As Integer = pclsPublic.WriteDatDollar(106, dat(106))
            ' Only a return value of -1 is traced.
            If sError106 = -1 Then
                Call Trace(RAREADPLATZBENUTZERINI_NAME, "Aktualisierung Modullizenz", "Fehler: " & sError106, "", "")
            End If

        End If

    End Sub
    ''' <summary>
    ''' Always False unless built with ENABLE_SELVOLIO_ONE_LIZENSIERUNG.
    ''' </summary>
    Private Function IsLizenzSELVOLIOONE() As Boolean
        Dim bIsSelvoLioOneLicensed As Boolean = False

#If ENABLE_SELVOLIO_ONE_LIZENSIERUNG Then
        ' Without the build constant this call is left out, so the function returns False.
        bIsSelvoLioOneLicensed = IsSELVOLIO1Licensed()
#End If
        Return bIsSelvoLioOneLicensed
    End Function

    ''' <summary>
    ''' Needs licence model 2 and both modules 52 and 59. And evaluates both module checks even when
    ''' the first is False.
    ''' </summary>
    Private Function IsSELVOLIO1Licensed() As Boolean

        If mvarlLizenz2001 <> 2 Then
            Return False
        Else
            Return RAb_ModulIstLizenziert(52) And RAb_ModulIstLizenziert(59)
        End If

    End Function
    ''' <summary>
    ''' Appearance 2 is chosen by an M in dat(247), otherwise 1.
    ''' </summary>
    Private Sub AssignRAAppearance()

        If InStr(dat(247), "M") = 0 Then
            mvarlAppearance = 1
        Else
            mvarlAppearance = 2
        End If

    End Sub

    ''' <summary>
    ''' A D in dat(239) selects authentication mode 1, otherwise 0.
    ''' </summary>
    Private Sub AssignSQLAuthentifizierung()

        If InStr(dat(239), "D") > 0 Then
            mvarlSQLAuthentifizierung = 1
        Else
            mvarlSQLAuthentifizierung = 0
        End If

    End Sub

    ''' <summary>
    ''' Decides whether the user is a browser user based on the Typ value in BENUTZER.INI, which
    ''' defaults to 1. glUserType is only ever set to 0 here, and in the branches that set nothing
    ''' it keeps its earlier value.
    ''' </summary>
    Private Sub AssignUserType()

        Dim sBenutzerNummer As String
        Dim lTempUserType As Single
        Dim bIsWTSCSBrowserUser As Boolean

        sBenutzerNummer = CStr(mvarlBenutzerNr)
        bIsWTSCSBrowserUser = False

        If IsMobileBoxIntern Then
            glUserType = 0
        ElseIf IsLizenzSELVOLIOONE() AndAlso InStr(dat(664), "pb") > 0 Then
            lTempUserType = RAEVal(RAGetProfile(sBenutzerNummer, "Typ", "1", "BENUTZER.INI"))
            If lTempUserType > 0 Then
                bIsWTSCSBrowserUser = True
            Else
                glUserType = 0
            End If
        Else
            lTempUserType = RAEVal(RAGetProfile(sBenutzerNummer, "Typ", "1", "BENUTZER.INI"))
            ' After Windows 7, or on Windows 7 with a C in dat(664), only Typ 2 marks a browser
            ' user and Typ 0 resets the user type. Typ 1 changes nothing.
            If p_xWindowsVersion > RAWindowsVersion.Windows7 Or p_xWindowsVersion = RAWindowsVersion.Windows7 And InStr(dat(664), "C") > 0 Then
                If lTempUserType = 2 Then
                    bIsWTSCSBrowserUser = True
                ElseIf lTempUserType = 0 Then
                    glUserType = 0
                End If
            End If
        End If

        If bIsWTSCSBrowserUser Then
            ' Browser users with nbrechte.ini present reload both masks straight from RECHTE.INI.
            ' This replaces any bits forced elsewhere, including the all-rights value from
            ' AssignProgrammRechte.
            If RAFileExist(StringExtensions.CombinePath(gsLocalInstallDrive, "ra\nbrechte.ini")) <> 0 Then
                glUserType = 0
                Dim sBenutzerINI As String
                Dim sRechteINI As String

                sBenutzerINI = RAGetProfile(sBenutzerNummer, "Rechte", Nothing, "RECHTE.INI")
                If RACheckRechte(sBenutzerINI) Then
                    mvarlRechte = RAHVal(sBenutzerINI)
                Else
                    mvarlRechte = 0
                End If

                sRechteINI = RAGetProfile(sBenutzerNummer, "RechteII", Nothing, "RECHTE.INI")
                If RACheckRechte(sRechteINI) Then
                    p_lRechteII = RAHVal(sRechteINI)
                Else
                    p_lRechteII = 0
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Both paths are cleared first, so they stay empty unless dat(604) contains TS and an AppData
    ''' path is found. The user path is that folder plus the user number, for example &lt;AppData
    ''' path&gt;\7.
    ''' </summary>
    Private Sub AssignAppDataPathes(ByVal sBenutzerNummer As String)

        gsAppDataRAPath = ""
        gsAppDataRABenutzerPath = ""

        If InStr(dat(604), "TS") > 0 Then
            gsAppDataRAPath = pclsPublic.GetAppDataRAPath()
            If Len(gsAppDataRAPath) > 0 Then
                gsAppDataRABenutzerPath = pclsPublic.AddBackSlash(gsAppDataRAPath) & sBenutzerNummer
            End If
        End If

    End Sub

    ''' <summary>
    ''' With encryption on, the stored password is decoded and used to encrypt the rights INI.
    ''' Nothing happens when no password is stored or gclsRACrypto is missing. With encryption off,
    ''' Nothing is written to RechteChiffriert in 32PA.INI.
    ''' </summary>
    Private Sub EncryptRechteIniOrResetRechte(ByVal sBenutzerNummer As String)
        Dim sEncryptedBenutzerPasswort As String

        If gbUseRACrypto Then
            sEncryptedBenutzerPasswort = RAGetProfile(sBenutzerNummer, "Passwort", String.Empty, "BENUTZER.INI")
            ' The log shows only *** in place of a stored password, so the encrypted value never
            ' reaches the log file.
            pclsPublic.TryMonitorInLogFile("RARuntime.EncryptRechteIniOrResetRechte", "mvarsDatPath=" & mvarsDatPath, "sDatPath=" & RAPlatz.sDatPath, "EncPW=" & If(String.IsNullOrEmpty(sEncryptedBenutzerPasswort), "", "***"))
            If Not String.IsNullOrEmpty(sEncryptedBenutzerPasswort) AndAlso Not gclsRACrypto Is Nothing Then
                Call RAEncryptRechteIni(RADecodier(sEncryptedBenutzerPasswort))
            End If
        Else
            RAPutProfile(sBenutzerNummer, "RechteChiffriert", Nothing, "32PA.INI")
        End If
    End Sub


End Class

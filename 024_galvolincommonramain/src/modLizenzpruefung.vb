' Works out which license the program runs under and what it allows, keeping the results in shared
' module state. bStartModul is the entry point: it calls Set_Modus to set RA_DOS_FLAG and the
' version fields, checks that starting is allowed, and only then calls GetLizenz2. GetLizenz2
' fills the shared gLizenz record with the name, workstation count, module bit mask and customer
' data. Because GetLizenz2 reads RA_DOS_FLAG, Set_Modus has to run first. The workstation count
' comes from the LizenzierteArbeitsplaetze property, which decrypts the 32ltool.exe and
' 32xtool.exe key files through GetLicenceString and GetLicenceParts. Module permissions are
' single bits in an 8-character string, read and written by TestBit and SetBit.
Option Strict Off
Option Explicit On

Imports talrevik.central.logging
Imports galvolin.common.contracts.enums
Imports galvolin.common.contracts
Imports galvolin.helpers
Imports galvolin.common.ramain.Exceptions


Friend Module modLizenzpruefung

#Region "---------- MODUL-KENNUNG FUER FUNKTIONEN ----- "
    ''' <summary>
    ''' Each module id is also a bit position in gLizenz.Modul for SetBit and TestBit. For example,
    ''' MOD_NOTAR (9) is bit 1 of the second character, because 9 \ 8 + 1 = 2 and 9 Mod 8 = 1.
    ''' </summary>
    Public Const MOD_MAIN As Short = 0
    Public Const MOD_INFO As Short = 1
    Public Const MOD_TEXT As Short = 2
    Public Const MOD_WINWORD As Short = 3
    Public Const MOD_FAXVW As Short = 4
    Public Const MOD_FAXDRUCK As Short = 5
    Public Const MOD_FAXSEND As Short = 6
    Public Const MOD_GELD As Short = 7
    Public Const MOD_MAIL As Short = 8
    Public Const MOD_NOTAR As Short = 9
    Public Const MOD_ZV As Short = 10
    Public Const MOD_USER As Short = 11
    Public Const MOD_POOL As Short = 12
    Public Const MOD_PLATZ As Short = 13
    Public Const MOD_BKKB As Short = 14
    Public Const MOD_LOHN As Short = 15
    Public Const MOD_OPL As Short = 16
    Public Const MOD_AKTBUCH As Short = 17
    Public Const MOD_FINBUCH As Short = 18
    Public Const MOD_AKTREG As Short = 19
    Public Const MOD_ADRVERW As Short = 20
    Public Const MOD_TERMIN As Short = 21
    Public Const MOD_GEB As Short = 22
    Public Const MOD_POST As Short = 23
    Public Const MOD_FAXSRV As Short = 24
    Public Const MOD_HEIM As Short = 25
    Public Const MOD_ELOAKTE As Short = 26
    Public Const MOD_TEXTGESETZ As Short = 27
    Public Const MOD_INSOLVENZ As Short = 28
#End Region

#Region "---------- VERSIONSMODUS FUER SELVOLIO ----- "

    ' Versionsmodi:
    Public Const VF_BUSINESS As Short = 5
    Public Const RALIZENZ_STATUS_NORMAL As Short = 0
    Public Const RALIZENZ_STATUS_GEKUENDIGT As Short = 1


#End Region

#Region "---------- ZEGA-LIZENZ-ID-FUER SELVOLIO ----- "
    ''' <summary>
    ''' Set_Modus copies this into VERSIONS_ID whenever RA_DOS_FLAG is True.
    ''' </summary>
    Public Const RA_ID As String = "SELVOLIO Windows"

#End Region

    ''' <summary>
    ''' Shared license record. GetLizenz2 fills it, and LizenzierteArbeitsplaetze also writes its
    ''' lStatus and AnzahlAktenAbwicklungsvertrag fields as a side effect.
    ''' </summary>
    Public gLizenz As LizenzTyp

    ''' <summary>
    ''' Set_Modus sets this to VF_BUSINESS for a licensed installation and to 0 otherwise.
    ''' </summary>
    Public VERSIONS_MODUS As Integer
    Public VERSIONS_ID As String

    ''' <summary>
    ''' Set by Set_Modus and read by GetLizenz2 to decide whether the demo record is used.
    ''' </summary>
    Public RA_DOS_FLAG As Boolean

    ''' <summary>
    ''' bStartModul resets this to False on every call and sets it to True only when it refuses the
    ''' start.
    ''' </summary>
    Public p_bLizenzFalsch As Boolean

    ''' <summary>
    ''' Fills gLizenz in one of two ways. It writes a fixed demo record, or it builds the record
    ''' from the RADat data and the key files. Set_Modus must have run before this so that
    ''' RA_DOS_FLAG is current.
    ''' </summary>
    Public Sub GetLizenz2()
        Dim sLizenz As String
        Dim j As Integer
        Dim lAnzahl As Integer
        With gLizenz
            ' The demo record is used only when both conditions fail: the command line has no
            ' Chr(27) and RA_DOS_FLAG is False.
            If InStr(Environment.CommandLine, Chr(27)) = 0 AndAlso Not RA_DOS_FLAG Then
                'meldung
                RAclsPublic.Instance.TryMonitorInLogFile("modLizenzpruefung.GetLizenz2", True, {"Unlizensierte Demoversion, 1 AP",
                                                             $"cmd='{Environment.CommandLine}'",
                                                             "RaDosFlag=" & RA_DOS_FLAG})
                .Demo = True
                .Anzahl = 1
                .Nam = "Unlizensierte Demoversion"
                ' Eight Chr(0) characters clear all 64 module bits, so TestBit returns False for
                ' every module id in demo mode.
                .Modul = New String(Chr(0), 8)
                .Akten = 10
                .Von = Now
                .Bis = Now
                .Nr = "0"
                Return
            End If
        End With
        With gLizenz
            .Demo = False
            .Akten = Integer.MaxValue
            .Von = Now
            .Bis = Now

            ' RADat(23) holds a name followed by a digit count. A trailing Chr(250) is removed
            ' first so that it does not stop the digit scan below.
            sLizenz = RARuntime.Instance.RADat(23)
            If Right(sLizenz, 1) = Chr(250) Then
                sLizenz = Left(sLizenz, Len(sLizenz) - 1)
            End If
            ' Scans backwards to the last non-digit character. For "Office Alpha 5" the loop stops
            ' at the space (j = 13), so Nam becomes "Office Alpha" and Val(" 5") gives 5. If every
            ' character is a digit, j ends at 0, Nam is empty and Anzahl keeps its earlier value.
            For j = Len(sLizenz) To 1 Step -1
                If InStr("0123456789", Mid(sLizenz, j, 1)) = 0 Then
                    Exit For
                End If
            Next
            .Nam = RARuntime.Instance.RAToAnsi(Trim(Left(sLizenz, j)))
            If j > 0 Then
                .Anzahl = CInt(Val(Mid(sLizenz, j)))
            End If

            ' A positive count read from the key files overrides the count parsed from the name. A
            ' result of 0 means no usable key file was found, and the parsed count stays.
            lAnzahl = LizenzierteArbeitsplaetze
            If lAnzahl > 0 Then
                If Not lAnzahl = .Anzahl Then
                    .Anzahl = lAnzahl
                End If
            End If

            'PIRO-1583: PIB Lizenz
            If InStr(dat(664), "pb") > 0 Then

                Dim m As Integer
                Dim y As Integer
                ' m and y are read after this call as its outputs. If m = 1 and y = 1980, or if
                ' RADat(666) contains "UAP", the count becomes 250; otherwise it becomes 10.
                RARuntime.Instance.RAErzeuge_KdNr(dat(199), "", "", m, y)
                .Anzahl = If((m = 1 AndAlso y = 1980) OrElse RARuntime.Instance.RADat(666).Contains("UAP"), 250, 10)
            End If

            'minimum festlegen
            If .Anzahl <= 0 OrElse .Anzahl > 250 Then
                ' Any count outside 1 to 250 becomes 250, including 0 when nothing could be read.
                .Anzahl = 250
            End If

            ' Every module bit starts set. Only the installations checked below (RAlLizenz2001 =
            ' 0) have bits cleared.
            .Modul = New String(Chr(255), 8)
            ' Each missing letter clears one module. If RADat(106) lacks "b", bit 18 (MOD_FINBUCH)
            ' is cleared; "h" controls bit 15 (MOD_LOHN) and "m" controls bit 17 (MOD_AKTBUCH). A
            ' missing "n" in RADat(111) clears bit 9, and a missing "z" in RADat(106) clears bit
            ' 10.
            If RARuntime.Instance.RAlLizenz2001 = 0 Then

                If InStr(RARuntime.Instance.RADat(106), "b") = 0 Then
                    .Modul = SetBit(.Modul, 18, False)
                End If
                If InStr(RARuntime.Instance.RADat(106), "h") = 0 Then
                    .Modul = SetBit(.Modul, 15, False)
                End If
                If InStr(RARuntime.Instance.RADat(106), "m") = 0 Then
                    .Modul = SetBit(.Modul, 17, False)
                End If
                If InStr(RARuntime.Instance.RADat(111), "n") = 0 Then
                    .Modul = SetBit(.Modul, 9, False) 'MOD_NOTAR
                End If
                If InStr(RARuntime.Instance.RADat(106), "z") = 0 Then
                    .Modul = SetBit(.Modul, 10, False) 'MOD_ZV
                End If
            End If

            ' The same RADat(199) value is passed to RAErzeuge_KdNr elsewhere in this module to
            ' derive the customer code and number.
            .Nr = RARuntime.Instance.RADat(199)
        End With

    End Sub

    ''' <summary>
    ''' Returns True and loads gLizenz when the module may start. Otherwise it shows a message, sets
    ''' p_bLizenzFalsch, and leaves gLizenz unchanged.
    ''' </summary>
    Public Function bStartModul(ByVal lModul As Integer, ByVal lhWnd As Integer) As Boolean
        Dim lSession = RARuntime.Instance.RAPlatz
        Dim lBenutzer = RARuntime.Instance.RABenutzer

        bStartModul = False
        p_bLizenzFalsch = False

        Call Set_Modus()
        ' The main module, or a command line containing Chr(27), skips the check for a running
        ' main menu. Because Or does not short-circuit, the command line is read in every case.
        If lModul = MOD_MAIN Or InStr(Command(), Chr(27)) > 0 Then
            bStartModul = True
        Else
            ' Looks for the main menu window by its caption and class name. A nonzero
            ' Handle_Window afterwards means the window was found.
            Dim oRunning As New RAclsAppIsRunning
            With oRunning
                .Activate = False
                .Caption = RARuntime.Instance.RAGetText(RAResStringID.ra_resstrHAUPTMENUE_TITEL) & RARuntime.Instance.RAGetText(RAResStringID.ra_resstrVERSION_RAMAIN)
                .ClassName = RARuntime.Instance.RAGetText(RAResStringID.ra_resstrHAUPTMENUE_KLASSENNAME)
                .Handle_FirstWindow = lhWnd
                .vbApp_Is_Running()
                If .Handle_Window = 0 Then
                    ' If no main menu is running, the start is still allowed when the current
                    ' user's "Linke" entry in rechte.ini under the pool path equals this fixed
                    ' value.
                    Dim sLinke As String = "23876"
                    If RARuntime.Instance.RAGetProfile(CStr(RARuntime.Instance.RABenutzer.lNummer), "Linke", Nothing, System.IO.Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "rechte.ini")) = sLinke Then
                        bStartModul = True
                    End If
                Else
                    bStartModul = True
                End If
            End With
        End If


        If bStartModul Then
            GetLizenz2()
        Else
            MsgBox("Starten Sie bitte zuerst das Hauptmenü!", MsgBoxStyle.OkOnly, My.Application.Info.AssemblyName)
            p_bLizenzFalsch = True
        End If

    End Function

    ''' <summary>
    ''' A nonzero RAlLizenz2001 counts as licensed without the checksum test. Otherwise
    ''' Teste_DOS_Lizenz decides.
    ''' </summary>
    Public Sub Set_Modus()

        If RARuntime.Instance.RAlLizenz2001 <> 0 Then
            RA_DOS_FLAG = True
        Else
            RA_DOS_FLAG = Teste_DOS_Lizenz()
        End If

        If RA_DOS_FLAG Then
            VERSIONS_ID = RA_ID
            VERSIONS_MODUS = VF_BUSINESS
        Else
            VERSIONS_MODUS = 0
            VERSIONS_ID = VERSIONS_ID & " DEMO"
        End If

    End Sub


    ''' <summary>
    ''' Returns a copy of sModul with one bit changed, so callers must assign the result. The
    ''' character index is lModul \ 8 + 1 and the bit is lModul Mod 8. For example, lModul 18 gives
    ''' character 3 with mask 4. A short string is padded with Chr(0) first.
    ''' </summary>
    Public Function SetBit(ByVal sModul As String, ByVal lModul As Integer, ByVal bFlag As Boolean) As String
        Dim lBitHeim As Integer
        Dim iBitRA As Integer
        Dim iInt As Integer

        lBitHeim = lModul \ 8 + 1
        iBitRA = lModul Mod 8

        If Len(sModul) < lBitHeim Then
            sModul = sModul & New String(Chr(0), lBitHeim - Len(sModul))
        End If
        iInt = Asc(Mid(sModul, lBitHeim, 1))
        If bFlag Then
            iInt = iInt Or CInt(2 ^ iBitRA)
        Else
            iInt = iInt And Not CInt(2 ^ iBitRA)
        End If
        ' Rebuilds the string and replaces only the affected character. All other bytes stay as
        ' they were.
        SetBit = Left(sModul, lBitHeim - 1) & Chr(iInt) & Mid(sModul, lBitHeim + 1)
    End Function

    ''' <summary>
    ''' Appending lBitHeim Chr(0) characters means that ids beyond the end of the string read as
    ''' unset instead of causing an error. For example, id 63 on an 8-character string tests bit 7
    ''' of character 8.
    ''' </summary>
    Public Function TestBit(ByVal sModul As String, ByVal lModul As Integer) As Boolean
        Dim lBitHeim As Integer
        Dim iBitRA As Integer

        lBitHeim = lModul \ 8 + 1
        iBitRA = lModul Mod 8

        TestBit = (Asc(Mid(sModul & New String(Chr(0), lBitHeim), lBitHeim, 1)) And CInt(2 ^ iBitRA)) = 2 ^ iBitRA

    End Function

    ''' <summary>
    ''' Returns True when the number in RADat(24) matches a checksum computed from the name in
    ''' RADat(23). The name must be at least 10 characters long and must not start with a number,
    ''' and the stored number must be positive.
    ''' </summary>
    Public Function Teste_DOS_Lizenz() As Boolean
        Dim sNam As String
        Dim sNr As String
        Dim fNr As Single
        Dim iI As Integer
        Dim iGenau As Integer = 6

        Teste_DOS_Lizenz = False
        sNam = RARuntime.Instance.RADat(23)
        sNr = RARuntime.Instance.RADat(24)
        If Len(sNam) >= 10 Then
            If Val(sNam) = 0 Then
                If Val(sNr) > 0 Then
                    fNr = 0
                    ' Walks over the last ten characters from the end. Each step adds the
                    ' character code, scales the total, subtracts the second character's code and
                    ' rounds to six decimals, all in Single precision.
                    For iI = 1 To 10
                        fNr = fNr + Asc(Mid(sNam, Len(sNam) - iI + 1, 1))
                        fNr = Math.Round(fNr + fNr * 19458991.0, iGenau) - Asc(Mid(sNam, 2, 1))
                        fNr = Math.Round(fNr / 1456687, iGenau)
                        iI.ToString()
                    Next iI
                    ' The 0.2 tolerance allows for Single rounding when the result is compared
                    ' with the stored value.
                    If System.Math.Abs(Val(Str(fNr)) - Val(sNr)) <= 0.2 Then
                        Teste_DOS_Lizenz = True
                        ' A name starting with "RA-" is rejected whenever the current year is
                        ' after 1994, even if its checksum matches.
                        If Left(sNam, 3) = "RA-" Then
                            If Year(Now) > 1994 Then
                                Teste_DOS_Lizenz = False
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Function

    Public Const GCLMAX_CLOUDBOX_AP_CREATED_BY_SELVOLIO_1 As Long = 2

    Const MCSEMPTY As String = ""

    Const MCSASCII_100 As String = "d"  'CHR(100)

    ''' <summary>
    ''' Returns the licensed workstation count from the key files, or 0. It returns 0 when
    ''' 32ltool.exe is missing, the customer code is empty, the customer number is neither 1979 nor
    ''' above 1985, or an error occurs. As side effects it sets gLizenz.lStatus and
    ''' AnzahlAktenAbwicklungsvertrag and may delete 32xtool.exe. Each read repeats all of the file
    ''' work.
    ''' </summary>
    Public ReadOnly Property LizenzierteArbeitsplaetze() As Integer
        'PIRO-1102 Ausgliederung der Lizenzanzahl aus Koiimmt_lizenz(...)
        Get

            Dim sLicenceKeyFilename As String 'PIRO-896 Dateiname für lizenzschlüsseldatei 32ltool.exe
            Dim sVersionFilename As String
            Dim bCheckLicences = False
            Dim sLicenceText As String
            Dim sLicenceParts() As String
            Dim lCount As Integer
            Dim iGrenze As Integer
            Dim lAnzahl As Integer
            Dim iKdNr As Integer
            Dim iStatus As Integer 'PIRO-1117
            Dim iAnzahlAbwicklungsvertraege As Integer 'PIRO-1117

            Dim liste() As String
            Dim sErrMsg As String = ""    'Fehlertexte werden zum Schluss zusammengesetzt
            Dim bDebugmode As Boolean     'Debug-Modus abgefragt


            Dim oRAkey As New RAclsRAKeys   'Zur Lizenzprüfung

            ' Reset first, so a failed or skipped read leaves 0 here and not a value from an
            ' earlier call.
            gLizenz.AnzahlAktenAbwicklungsvertrag = 0

            Try
                ' The key object's debug messages are turned off during the check and restored in
                ' Finally. The saved flag also decides whether errors are shown to the user.
                bDebugmode = oRAkey.RADebugMessages
                If bDebugmode Then oRAkey.RADebugMessages = False
                sErrMsg = ""

                Dim sConnectionstring = RARuntime.Instance.RADat(199)
                Dim _LizenzKuer As String = String.Empty
                ' Fills the customer code _LizenzKuer and the customer number iKdNr from
                ' RADat(199).
                RARuntime.Instance.RAErzeuge_KdNr(sConnectionstring, _LizenzKuer, "", 0, iKdNr)

                sLicenceKeyFilename = StringExtensions.CombinePath(RARuntime.Instance.RAPlatz.sExePath, "32ltool.exe")

                If RARuntime.Instance.RAFileExist(sLicenceKeyFilename) <> 0 AndAlso
                Not String.IsNullOrEmpty(_LizenzKuer) Then
                    If iKdNr = 1979 OrElse iKdNr > 1985 Then
                        'PIRO-896 AP aus elektron. Aktenverwaltungslizenz aus 32ltool.exe lesen
                        sLicenceText = GetLicenceString(sLicenceKeyFilename)

                        If Not String.IsNullOrEmpty(sLicenceText) Then
                            ' In the selected section, index 1 is the workstation count and index
                            ' 2 is the status flags. Index 4 is the AnzahlAktenAbwicklungsvertrag
                            ' count, read only when the LicenceStatusUnlimited flag is set.
                            ' Non-numeric parts count as 0.
                            sLicenceParts = GetLicenceParts(sLicenceText)
                            If sLicenceParts.Length > 1 Then
                                If Not Integer.TryParse(sLicenceParts(1), iGrenze) Then iGrenze = 0
                                lAnzahl = iGrenze
                                If sLicenceParts.Length > 2 Then
                                    If Not Integer.TryParse(sLicenceParts(2), iGrenze) Then iGrenze = 0

                                    'PIRO-1102 Auf "lizenzstatus and 2" prüfen ...
                                    gLizenz.lStatus = iGrenze
                                    If (gLizenz.lStatus And LicenceStatus.LicenceStatusUnlimited) = LicenceStatus.LicenceStatusUnlimited Then
                                        If sLicenceParts.Length > 4 Then
                                            If Not Integer.TryParse(sLicenceParts(4), iGrenze) Then iGrenze = 0

                                            gLizenz.AnzahlAktenAbwicklungsvertrag = iGrenze
                                        End If
                                    End If
                                End If

                            End If

                        End If
                        ' bCheckLicences is reused for two purposes. First it means that
                        ' 32xtool.exe is more than nine days older than the last update. Later it
                        ' means that the 32xtool.exe copy should be deleted.
                        bCheckLicences = False

                        'ggf. Lizenzdateien prüfen PIRO-896
                        sLicenceKeyFilename = StringExtensions.CombinePath(RARuntime.Instance.RAPlatz.sDatPath, "winexe\32xtool.exe")
                        If RARuntime.Instance.RAFileExist(sLicenceKeyFilename) <> 0 Then
                            Dim iXtoolFileDate As Date
                            Dim iLastUpdateDate As Date
                            Try
                                ' An unreadable file date falls back to the default Date, which
                                ' the check below treats as unknown.
                                iXtoolFileDate = FileDateTime(sLicenceKeyFilename)
                            Catch ex As Exception
                                iXtoolFileDate = New Date
                            End Try

                            'ermittle ob die 32xtool.exe neuer oder älter ist als last-update 
                            sVersionFilename = StringExtensions.CombinePath(RARuntime.Instance.RAPlatz.sLocalInstallDrive, "ra\upd\rmx.prg.exe.ver")
                            If RARuntime.Instance.RAFileSize(sVersionFilename) > 0 Then
                                ' The version file holds space-separated values, and the second
                                ' value is read as the date of the last update.
                                liste = Split(Trim(My.Computer.FileSystem.ReadAllText(sVersionFilename)), " ")
                                If liste.Length > 1 Then
                                    If RARuntime.Instance.RAIsDatum(liste(1)) Then
                                        Try
                                            iLastUpdateDate = DateValue(liste(1))
                                        Catch ex As Exception
                                            iLastUpdateDate = New Date
                                        End Try
                                    End If
                                End If
                            End If

                            If iXtoolFileDate > Date.MinValue AndAlso iLastUpdateDate > Date.MinValue Then
                                ' Worked example: with the xtool file on day 0 and the update on
                                ' day 12, the file's date plus 9 is day 9. DateDiff then gives 3,
                                ' which is above 0, so the file is skipped and deleted as stale.
                                iXtoolFileDate = DateAdd("d", 9, iXtoolFileDate)
                                If DateDiff("d", iXtoolFileDate, iLastUpdateDate) > 0 Then
                                    bCheckLicences = True
                                End If
                            End If
                        End If

                        'lizenzen prüfen bzw 32xtool.exe neu einlesen
                        If Not bCheckLicences Then
                            'Prüfe ob es Lizenzen gibt
                            sLicenceText = GetLicenceString(sLicenceKeyFilename)
                            ' Reads 32xtool.exe the same way as 32ltool.exe, so that its values
                            ' can be compared with those already read.
                            If Not String.IsNullOrEmpty(sLicenceText) Then
                                sLicenceParts = GetLicenceParts(sLicenceText)
                                If sLicenceParts.Length > 1 Then
                                    lCount = 0
                                    If Not Integer.TryParse(sLicenceParts(1), lCount) Then
                                        lCount = 0
                                    End If
                                    iStatus = 0  'PIRO-1117
                                    If sLicenceParts.Length() > 2 Then
                                        If Not Integer.TryParse(sLicenceParts(2), iStatus) Then
                                            iStatus = 0
                                        End If
                                    End If
                                    iAnzahlAbwicklungsvertraege = 0 'PIRO-1117
                                    If (iStatus And LicenceStatus.LicenceStatusUnlimited) = LicenceStatus.LicenceStatusUnlimited Then
                                        If sLicenceParts.Length > 4 Then
                                            If Not Integer.TryParse(sLicenceParts(4), iGrenze) Then iGrenze = 0
                                            iAnzahlAbwicklungsvertraege = iGrenze
                                        End If
                                    End If
                                    'prüfe ob sich gespeicherte Lizenz von neuen werten unterscheidet
                                    If lCount > 0 Then
                                        ' If the values match those from 32ltool.exe, the copy
                                        ' adds nothing, and only the main user marks it for
                                        ' deletion. Otherwise the xtool values replace the stored
                                        ' ones. A count of 0 is never adopted.
                                        If (lCount = lAnzahl AndAlso
                                            iStatus = gLizenz.lStatus AndAlso
                                            iAnzahlAbwicklungsvertraege = gLizenz.AnzahlAktenAbwicklungsvertrag) Then
                                            'Für Benutzer die nicht Hauptbenutzer sind die Kopie der XTool nicht löschen!
                                            If RAclsBenutzer.Instance.IsHauptbenutzer Then bCheckLicences = True
                                        Else
                                            'wert speichern
                                            If Not lCount = lAnzahl Then
                                                lAnzahl = lCount
                                            End If
                                            If Not iStatus = gLizenz.lStatus Then
                                                gLizenz.lStatus = iStatus
                                            End If
                                            If Not iAnzahlAbwicklungsvertraege = gLizenz.AnzahlAktenAbwicklungsvertrag Then
                                                gLizenz.AnzahlAktenAbwicklungsvertrag = iAnzahlAbwicklungsvertraege
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' Read-only or hidden attributes are replaced by Archive so that Kill can
                        ' remove the file. Any failure is ignored, and the count is still
                        ' returned.
                        If bCheckLicences Then
                            '  Xtool-Datei löschen
                            Try
                                'filesystemfehler behandeln
                                If (GetAttr(sLicenceKeyFilename) And vbReadOnly) = vbReadOnly Then
                                    SetAttr(sLicenceKeyFilename, vbArchive)
                                End If
                                If (GetAttr(sLicenceKeyFilename) And vbHidden) = vbHidden Then
                                    SetAttr(sLicenceKeyFilename, vbArchive)
                                End If
                                Kill(sLicenceKeyFilename)
                            Catch ex As Exception
                                'ignore
                            End Try
                        End If

                    End If
                End If

            Catch ex As LizenzException
                'fehlerfall
                If bDebugmode Then
                    ' Errors are shown only in debug mode. In either case the property returns
                    ' whatever lAnzahl had reached before the error.
                    sErrMsg = "Fehler: " & Err.Number & Chr(13) & Err.Description & Chr(13) & "Zeile: " & Erl() & ex.Message
                    MsgBox(sErrMsg, MsgBoxStyle.Question + MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, "Lizenzierte Arbeitsplätze prüfen")
                End If
            Catch ex As Exception
                'fehlerfall
                If bDebugmode Then
                    sErrMsg = "Fehler: " & Err.Number & Chr(13) & Err.Description & Chr(13) & "Zeile: " & Erl() & sErrMsg
                    MsgBox(sErrMsg, MsgBoxStyle.Question + MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, "Lizenzierte Arbeitsplätze prüfen")
                End If
            Finally
                'PIRO-2498
                If bDebugmode Then
                    If Not oRAkey Is Nothing Then
                        oRAkey.RADebugMessages = bDebugmode
                    End If
                End If

            End Try

            Return lAnzahl
        End Get
    End Property

    ''' <summary>lest die lizenzzeichenfolge aus der 32ltool.exe anhand der kanzlej-nr aus rades.dat</summary>
    ''' <param name="sFileName">vollständiger dateiname der 32ltool.exe</param>
    ''' <returns>lizenzstring oder leerstring</returns>
    ''' <remarks>exceptions:
    ''' <see cref="RAclsCrypto.DecryptString">crypto.DecryptString(text, clearendtext)</see></remarks>
    Private Function GetLicenceString(sFileName As String) As String
        ' Returns an empty string when the file is missing or empty. Otherwise it returns the
        ' decrypted contents of the whole file.
        Dim s As String = String.Empty
        GetLicenceString = String.Empty

        'schlüsseltextdatei einlesen
        If RARuntime.Instance.RAFileExist(sFileName) <> 0 Then
            s = My.Computer.FileSystem.ReadAllText(sFileName)
        End If

        If Not String.IsNullOrEmpty(s) Then
            'nummern aus datendatei lesen
            Dim sKz As String = String.Empty
            Dim iJahr As Integer
            RARuntime.Instance.RAErzeuge_KdNr(RARuntime.Instance.RADat(199), sKz, "", 0, iJahr)

            ' A decryption failure is raised again as a LizenzException, with the original
            ' exception kept as the inner exception. LizenzierteArbeitsplaetze catches it
            ' separately.
            Try
                'entschlüssel den verfügbaren text
                Dim oCrypto As New RAclsCrypto()
                Dim key As String = "<licence-key>"
                GetLicenceString = oCrypto.DecryptString(s, key, False)
            Catch ex As Exception
                Throw New LizenzException("Methode: DecryptString Klasse: galvolin.common.ramain.RAclsCrypto", ex)
            End Try
        End If
    End Function

    ''' <summary>analysiert die lizenzzeichenfolge auf einen abschnitt mit der nummer von person AuftrBearb.KuerzelOOo, d.h. der RA-Schlüssel</summary>
    ''' <param name="licenceString">lizenzzeichenfolge des aktuellen services</param>
    ''' <returns>array mit einzelwerten, indexbasis 1 in aufzählungsreihenfolge</returns>
    ''' <remarks>aufbau des string des/der lizenzschlüssel:
    ''' Zeile* ::= label \r\n lizenzschlüssel \r\n
    ''' lizenzschlüssel ::= numberlist ; authorization
    ''' numberlist ::= <see cref="AuthorizationInt64.AuthorizationNumberAsString"></see>[;]* 
    ''' authorization ::= <see cref="AuthorizationInt64.AuthorizationListAsString">(indexbasis 1)</see></remarks>
    Private Function GetLicenceParts(licenceString As String) As String()
        ' Returns an empty array when the customer code is not found, which is why callers check
        ' Length before indexing.
        GetLicenceParts = New String() {}
        Dim sSchluessel As String = String.Empty

        'kz aus RADat-Daten
        Dim iJahr As Integer
        RARuntime.Instance.RAErzeuge_KdNr(RARuntime.Instance.RADat(199), sSchluessel, "", 0, iJahr)

        'kz suchen und kz-abschnitt selektieren
        Dim iPos = InStr(vbCrLf & licenceString, vbCrLf & sSchluessel)
        ' Putting vbCrLf in front of both strings restricts matches to the start of a line. The
        ' returned position is then exactly where the code starts in licenceString.
        If iPos > 0 Then

            ' Cuts the section from the code up to the next line break. For example, with "K1;5;0"
            ' & vbCrLf & "K2;8;0" and code "K2", iPos is 9 and no break follows, so the section
            ' "K2;8;0" splits into {"K2","8","0"}.
            Dim iPos2 = InStr(iPos, licenceString, vbCrLf)
            'haystack wird auf den betreffenden abschnitt reduziert
            If iPos2 > iPos Then
                Dim pos = iPos2 - iPos
                licenceString = Mid(licenceString, iPos, pos)
            Else
                licenceString = Mid(licenceString, iPos)
            End If

            'aufteilen des betreffenden lizenzschlüssels
            'kopf;lizenz;lizenzart;rezert;rezertend;dbs1;end1;end2;end3;end4
            GetLicenceParts = Split(licenceString, ";")

        End If
    End Function


End Module

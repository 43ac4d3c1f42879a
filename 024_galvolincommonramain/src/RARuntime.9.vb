' Runtime helpers for the RARuntime class. They cover registry reading of the global project list,
' trace forwarding, locating benutzer.ini, computing rights bit masks from a pool's RECHTE.INI,
' and a set of string, rounding, type-conversion, OEM/ANSI and parameter-write utilities. Tracing
' runs in two steps: Trace checks pclsPublic.pclsTrace and its debug flag, then Monitor fits the
' variable argument list onto the trace object's fixed-arity Monitor overloads. Both rights
' readers return -1 for privileged contexts. Otherwise they read a per-user profile entry, clear
' two high flag bits, and may OR in fixed default bits per program flag. The RAWriteDatDollarEx
' overloads all funnel into a five-argument overload, filling in defaults for pool path, user
' number and scope.
Imports System.IO
Imports galvolin.common.contracts
Imports galvolin.common.contracts.Provider
Imports galvolin.common.legacyWrapper.utils
Imports galvolin.common.security
Imports galvolin.exceptions.security

Partial Public NotInheritable Class RARuntime

    Private Sub AssignGlobalProjekte()
        ' The registry value is written straight into gsProjekte, then wrapped in commas. For
        ' example "A,B" becomes ",A,B,", while an empty value stays empty.
        Dim clsReg As New RAclsRegistry

        clsReg.QueryUserInformationString("Global", "Projekte", gsProjekte)
        REM führende und schliessende Komma einsetzen
        If Len(gsProjekte) > 0 Then
            If Left$(gsProjekte, 1) <> "," Then
                gsProjekte = "," & gsProjekte
            End If
            If Right$(gsProjekte, 1) <> "," Then
                gsProjekte = gsProjekte & ","
            End If
        End If
    End Sub

    ''' <summary>
    ''' Forwards to Monitor only when the trace object exists and its general debug flag is set. A
    ''' Nothing function name is passed on as an empty string.
    ''' </summary>
    Friend Sub Trace(functionName As String, ParamArray sArgs() As String)
        If pclsPublic IsNot Nothing AndAlso pclsPublic.pclsTrace IsNot Nothing _
            AndAlso pclsPublic.pclsTrace.RADebugFlag() Then
            Monitor(If(String.IsNullOrEmpty(functionName), String.Empty, functionName), sArgs)
        End If
    End Sub

    ''' <summary>
    ''' Same gate as the other overload, but tests a specific debug category, and passes
    ''' functionName through unchanged, even if it is Nothing.
    ''' </summary>
    Friend Sub Trace(debugFlag As XPtraceSysDebug, functionName As String, ParamArray sArgs() As String)
        If pclsPublic IsNot Nothing AndAlso pclsPublic.pclsTrace IsNot Nothing _
         AndAlso pclsPublic.pclsTrace.RADebugFlag(debugFlag) Then
            Monitor(functionName, sArgs)
        End If
    End Sub

    ''' <summary>
    ''' Maps zero to four arguments onto the trace overload with the same count. With more, the
    ''' first two stay separate and the rest are joined into the third. For example, six arguments a
    ''' to f give (name, a, b, "c, d, e, f").
    ''' </summary>
    Private Sub Monitor(functionName As String, ParamArray sArgs() As String)
        Dim sb As New System.Text.StringBuilder

        If pclsPublic IsNot Nothing Then
            If pclsPublic.pclsTrace IsNot Nothing Then
                Select Case sArgs.Length
                    Case 0
                        pclsPublic.pclsTrace.Monitor(functionName, String.Empty)
                    Case 1
                        pclsPublic.pclsTrace.Monitor(functionName, sArgs(0))
                    Case 2
                        pclsPublic.pclsTrace.Monitor(functionName, sArgs(0), sArgs(1))
                    Case 3
                        pclsPublic.pclsTrace.Monitor(functionName, sArgs(0), sArgs(1), sArgs(2))
                    Case 4
                        pclsPublic.pclsTrace.Monitor(functionName, sArgs(0), sArgs(1), sArgs(2), sArgs(3))
                    Case Else
                        For i As Integer = 2 To sArgs.Length - 1
                            sb.Append(sArgs(i))
                            sb.Append(", ")
                        Next
                        ' The loop leaves a trailing ", " after the last joined argument, so the
                        ' last two characters are cut off.
                        pclsPublic.pclsTrace.Monitor(functionName, sArgs(0), sArgs(1), sb.ToString().Substring(0, sb.ToString().Length - 2))
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks in the VPN workstation path first, but only when UseVPNWks is set and the file really
    ''' exists there. Otherwise it falls back to mvarsDatPath\benutzer\benutzer.ini, so the error
    ''' message always names the data-path location.
    ''' </summary>
    Private Function BenutzerIniExistsAndReportErrorIfNot() As Boolean
        Dim fileExists As Boolean = False
        Dim strIniPath As String = String.Empty

        If UseVPNWks Then
            strIniPath = Path.Combine(VPNWksLocalPath, "benutzer", "benutzer.ini")
            If File.Exists(strIniPath) Then
                fileExists = True
            End If
        End If

        If Not fileExists Then
            strIniPath = Path.Combine(mvarsDatPath, "benutzer", "benutzer.ini")
        End If

        ' Uppercasing happens before both the existence check and the error text, so the message
        ' shows the uppercased path.
        strIniPath = strIniPath.ToUpper()

        ' On failure the message is stored in msError and traced under the critical-error category
        ' before returning False.
        If Not IniExists(strIniPath) Then
            msError = My.Resources.str104 & vbCr & "Eigenschaft: DatPath" & vbCr & "Datei """ & strIniPath & """ nicht gefunden"
            Trace(XPtraceSysDebug._KritischerFehler, RAREADPLATZBENUTZERINI_NAME, msError)

            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' No file is read here: the check runs against the cached mask mvarlRechte. lFlag 0 skips the
    ''' check. On success the whole mask is returned, not just the tested bit. For example,
    ''' mvarlRechte = 6 with lFlag = 4 returns 6. With lFlag = 8 the user sees a critical message
    ''' naming sPfad, and the function returns 0.
    ''' </summary>
    Public Function RAReadRechteIni(ByVal lFlag As Integer, ByVal sPfad As String, ByVal lBenuNr As Integer) As Integer
        If lFlag <> 0 AndAlso (mvarlRechte And lFlag) = 0 Then
            Call RAMsgBoxEx("Sie haben für dieses Programm keine Berechtigung, oder Ihnen wurden für dieses Programm vom Verwalter noch keine Rechte eingeräumt." & vbCr & "Beachten Sie, daß Ihre Rechte für jeden Datenpool unterschiedlich sein können." & vbCr & "PoolPfad=" & sPfad, MsgBoxStyle.Critical, My.Application.Info.Title, "", 0)
            RAReadRechteIni = 0
        Else
            RAReadRechteIni = mvarlRechte
        End If
    End Function

#Region "ReadRechteIni"
    ''' <summary>
    ''' Returns -1 (all bits set) in two cases: the current user has all rights in the current pool
    ''' and the number and path match the current context, or dat(696) contains "M" and sPfad begins
    ''' with the data path (a case-insensitive prefix test). Otherwise the mask comes from the
    ''' pool's RECHTE.INI, keyed by user number and program flag.
    ''' </summary>
    Public Function RAReadRechteModulIni(ByVal lProgrammFlag As Integer, ByVal sPfad As String, ByVal lBenutzerNummer As Integer) As Integer
        Dim sRecht As String
        Dim lRecht As Integer

        If (HasCurrentUserHasAllRightsInCurrentPool() AndAlso IsCurrentContext(lBenutzerNummer, sPfad)) OrElse (dat(696).Contains("M") AndAlso sPfad.StartsWith(mvarsDatPath, StringComparison.OrdinalIgnoreCase)) Then 'SI-4618
            RAReadRechteModulIni = -1 'dann dürfen wir alle Programmteile sehen!
        Else
            sRecht = RAGetProfile(lBenutzerNummer, lProgrammFlag, Nothing, pclsPublic.AddBackSlash(sPfad) & "RECHTE.INI")
            ' An entry that RACheckRechte rejects counts as no rights at all (0), not as an error.
            If RACheckRechte(sRecht) Then
                lRecht = RAHVal(sRecht)
            Else
                lRecht = 0
            End If
            ' &H60000000 covers bits 29 and 30. For example, a stored &H60000003 becomes 3.
            lRecht = lRecht And Not &H60000000 REM ganz links 2 Bits ausmaskieren (Adminrecht und TotalverbotRecht)

            ' Under this license condition, or when RADat(659) contains both "rm8" and "rm1",
            ' fixed default bits are ORed onto whatever the file granted. Program flags not listed
            ' keep the file value. Each If only sets a bit that is missing, so the net effect is
            ' lRecht Or (sum of listed bits).
            If IsLizenzSELVOLIOONE() OrElse (InStr(RADat(659), "rm8") > 0 AndAlso InStr(RADat(659), "rm1") > 0) Then
                Select Case lProgrammFlag

                    ' Adds the bits summing to 7991. A file value of 0 therefore becomes 7991.
                    Case 512
                        If (lRecht And 1) = 0 Then lRecht = lRecht Or 1
                        If (lRecht And 2) = 0 Then lRecht = lRecht Or 2
                        If (lRecht And 4) = 0 Then lRecht = lRecht Or 4
                        If (lRecht And 16) = 0 Then lRecht = lRecht Or 16
                        If (lRecht And 32) = 0 Then lRecht = lRecht Or 32
                        If (lRecht And 256) = 0 Then lRecht = lRecht Or 256
                        If (lRecht And 512) = 0 Then lRecht = lRecht Or 512
                        If (lRecht And 1024) = 0 Then lRecht = lRecht Or 1024
                        If (lRecht And 2048) = 0 Then lRecht = lRecht Or 2048
                        If (lRecht And 4096) = 0 Then lRecht = lRecht Or 4096

                    Case 256

                        If (lRecht And 1) = 0 Then lRecht = lRecht Or 1

                    ' Adds the bits summing to 9151.
                    Case 1024

                        If (lRecht And 1) = 0 Then lRecht = lRecht Or 1
                        If (lRecht And 2) = 0 Then lRecht = lRecht Or 2
                        If (lRecht And 4) = 0 Then lRecht = lRecht Or 4
                        If (lRecht And 8) = 0 Then lRecht = lRecht Or 8
                        If (lRecht And 16) = 0 Then lRecht = lRecht Or 16
                        If (lRecht And 32) = 0 Then lRecht = lRecht Or 32
                        If (lRecht And 128) = 0 Then lRecht = lRecht Or 128
                        If (lRecht And 256) = 0 Then lRecht = lRecht Or 256
                        If (lRecht And 512) = 0 Then lRecht = lRecht Or 512
                        If (lRecht And 8192) = 0 Then lRecht = lRecht Or 8192

                    ' Adds the bits summing to 13823. Bits 512 and 2048 are not among them.
                    Case 8388608

                        If (lRecht And 1) = 0 Then lRecht = lRecht Or 1
                        If (lRecht And 2) = 0 Then lRecht = lRecht Or 2
                        If (lRecht And 4) = 0 Then lRecht = lRecht Or 4
                        If (lRecht And 8) = 0 Then lRecht = lRecht Or 8
                        If (lRecht And 16) = 0 Then lRecht = lRecht Or 16
                        If (lRecht And 32) = 0 Then lRecht = lRecht Or 32
                        If (lRecht And 64) = 0 Then lRecht = lRecht Or 64
                        If (lRecht And 128) = 0 Then lRecht = lRecht Or 128
                        If (lRecht And 256) = 0 Then lRecht = lRecht Or 256
                        If (lRecht And 1024) = 0 Then lRecht = lRecht Or 1024
                        If (lRecht And 4096) = 0 Then lRecht = lRecht Or 4096
                        If (lRecht And 8192) = 0 Then lRecht = lRecht Or 8192

                    ' Adds 1 and 2. For example, a file value of 4 becomes 7.
                    Case 128

                        If (lRecht And 1) = 0 Then lRecht = lRecht Or 1
                        If (lRecht And 2) = 0 Then lRecht = lRecht Or 2

                    ' Program flags 2048 and 4096 both add bits 1 to 8, i.e. 15.
                    Case 2048

                        If (lRecht And 1) = 0 Then lRecht = lRecht Or 1
                        If (lRecht And 2) = 0 Then lRecht = lRecht Or 2
                        If (lRecht And 4) = 0 Then lRecht = lRecht Or 4
                        If (lRecht And 8) = 0 Then lRecht = lRecht Or 8

                    Case 4096

                        If (lRecht And 1) = 0 Then lRecht = lRecht Or 1
                        If (lRecht And 2) = 0 Then lRecht = lRecht Or 2
                        If (lRecht And 4) = 0 Then lRecht = lRecht Or 4
                        If (lRecht And 8) = 0 Then lRecht = lRecht Or 8

                End Select
            End If
            ' The result can still be 0 when the file grants nothing and no default applies.
            RAReadRechteModulIni = lRecht
        End If
    End Function

    ''' <summary>
    ''' Works like RAReadRechteModulIni, but the profile key is mcsID_RECHTEII followed by the
    ''' enum's numeric value. An enum value of 5 reads the key mcsID_RECHTEII &amp; "5".
    ''' </summary>
    Public Function RAReadRechteModulIni2(ProgrammRecht As RARechteII, sPfad As String, lBenutzerNummer As Integer) As Integer
        Dim sRecht As String
        Dim lRecht As Integer

        If (HasCurrentUserHasAllRightsInCurrentPool() AndAlso IsCurrentContext(lBenutzerNummer, sPfad)) OrElse (dat(696).Contains("M") AndAlso sPfad.StartsWith(mvarsDatPath, StringComparison.OrdinalIgnoreCase)) Then 'SI-4618
            RAReadRechteModulIni2 = -1 'dann dürfen wir alle Programmteile sehen!
        Else
            sRecht = RAGetProfile(lBenutzerNummer, mcsID_RECHTEII & CInt(ProgrammRecht), Nothing, pclsPublic.AddBackSlash(sPfad) & "RECHTE.INI")
            If RACheckRechte(sRecht) Then
                lRecht = RAHVal(sRecht)
            Else
                lRecht = 0
            End If
            lRecht = lRecht And Not &H60000000 REM ganz links 2 Bits ausmaskieren (Adminrecht und TotalverbotRecht)

            If IsLizenzSELVOLIOONE() OrElse (InStr(RADat(659), "rm8") > 0 AndAlso InStr(RADat(659), "rm1") > 0) Then
                Select Case ProgrammRecht
                    Case RARechteII.RARecht_Anwendung_M_Rechte_Aendern

                        If (lRecht And 1) = 0 Then lRecht = lRecht Or 1
                        If (lRecht And 2) = 0 Then lRecht = lRecht Or 2
                        If (lRecht And 4) = 0 Then lRecht = lRecht Or 4

                    Case RARechteII.RARecht_Funktions_OBJK_starten

                        If (lRecht And 1) = 0 Then lRecht = lRecht Or 1

                    ' Adds the bits summing to 1871.
                    Case RARechteII.RARecht_Textklassen_Aendern

                        If (lRecht And 1) = 0 Then lRecht = lRecht Or 1
                        If (lRecht And 2) = 0 Then lRecht = lRecht Or 2
                        If (lRecht And 4) = 0 Then lRecht = lRecht Or 4
                        If (lRecht And 8) = 0 Then lRecht = lRecht Or 8
                        If (lRecht And 64) = 0 Then lRecht = lRecht Or 64
                        If (lRecht And 256) = 0 Then lRecht = lRecht Or 256
                        If (lRecht And 512) = 0 Then lRecht = lRecht Or 512
                        If (lRecht And 1024) = 0 Then lRecht = lRecht Or 1024

                    Case RARechteII.RARecht_Extern_Referenz_HinzufügenBearbeiten

                        If (lRecht And 1) = 0 Then lRecht = lRecht Or 1
                        If (lRecht And 2) = 0 Then lRecht = lRecht Or 2
                        If (lRecht And 4) = 0 Then lRecht = lRecht Or 4
                        If (lRecht And 8) = 0 Then lRecht = lRecht Or 8

                    Case RARechteII.RARecht_Shell_Layout_DLL

                        If (lRecht And 1) = 0 Then lRecht = lRecht Or 1
                        If (lRecht And 2) = 0 Then lRecht = lRecht Or 2
                        If (lRecht And 4) = 0 Then lRecht = lRecht Or 4

                    Case RARechteII.RARecht_Matchcode_Erweitert

                        If (lRecht And 1) = 0 Then lRecht = lRecht Or 1
                        If (lRecht And 2) = 0 Then lRecht = lRecht Or 2
                        If (lRecht And 4) = 0 Then lRecht = lRecht Or 4
                End Select
            End If
            Return lRecht
        End If
    End Function

    <Obsolete("Die Methode RAReadRechteModulIniII ist veraltet. Bitte verwenden Sie stattdessen die Methode RAReadRechteModulIni2")>
    Public Function RAReadRechteModulIniII(lProgrammRecht As Integer, sPfad As String, lBenutzerNummer As Integer) As Integer
        ' The integer is cast to the enum without range checking. A value that is not defined in
        ' the enum still reads its profile entry, but it matches none of the default-bit cases.
        Return Me.RAReadRechteModulIni2(DirectCast(lProgrammRecht, RARechteII), sPfad, lBenutzerNummer)
    End Function

#End Region

    ''' <summary>
    ''' Removes the last character in place. An empty string, or Nothing (Len gives 0), is left
    ''' untouched.
    ''' </summary>
    Public Sub RARechtsEinsKuerzer(ByRef sText As String)
        Dim lLen As Integer

        lLen = Len(sText)
        If lLen > 0 Then
            sText = Left$(sText, lLen - 1)
        End If
    End Sub

    Public Sub RARefresh()
        ' Logs to the log file only, then clears the cached pool name, customer number and year,
        ' and the flag recording that the workstation/user read has run.
        pclsPublic.TryMonitorInLogFile("RARuntime.RARefresh")
        REM Trace hier nicht eingebaut, weil RADebugFlag 'RARuntime.RARefresh' bewirkt
        bReadPlatzBenutzerAusgefuehrt = False
        p_sPoolName = ""
        lExistiertjahrgang = 0
        glKundenNummer = 0
        glKundenJahrgang = 0
    End Sub

    <Obsolete("Please use the Replace method of the String object instead.")>
    Public Function RAReplaceAll(ByVal s As String, ByVal c As String, ByVal rs As String) As String
        Dim i As Integer
        Dim lLen As Short
        Dim lrsLen As Short

        ' An empty input returns vbNullString, i.e. Nothing rather than "".
        If Len(s) = 0 Then RAReplaceAll = vbNullString : Exit Function

        ' When the search and replacement strings are equal, nothing can change, so the input is
        ' returned as is.
        If c = rs Then
            RAReplaceAll = s
            Exit Function
        End If

        lLen = CShort(Len(c))
        lrsLen = CShort(Len(rs))

        i = InStr(1, s, c)
        Do While i > 0
            s = Mid$(s, 1, i - 1) & rs & Mid$(s, i + lLen)
            ' The next search starts after the inserted replacement, so text inside rs is never
            ' matched again. For example, s = "aXbX", c = "X", rs = "YY" gives "aYYbX", then the
            ' search resumes at position 4 and produces "aYYbYY".
            i = InStr(i + lrsLen, s, c)
        Loop

        RAReplaceAll = s
    End Function

    ''' <summary>
    ''' Returns everything after the first occurrence of search, e.g. ("a=b", "=") gives "b". When
    ''' search is absent, the full input comes back.
    ''' </summary>
    Public Function RARest(ByVal kette As String, ByVal search As String) As String
        Dim suchPos As Short

        suchPos = CShort(InStr(kette, search))
        If 0 < suchPos Then
            RARest = Mid$(kette, suchPos + Len(search))
        Else
            RARest = kette
        End If
    End Function

    ''' <summary>
    ''' Rounds to two decimals, with halves going away from zero, by working on the absolute value
    ''' and reapplying the sign. It returns both the number and a string with "." as the separator.
    ''' </summary>
    Public Sub RARund(ByRef dValue As Double, Optional ByRef sValue As String = Nothing)
        Dim lPos As Integer
        Dim sMinus As String

        ' Magnitudes below 0.005 become 0 first, so they cannot end up as "-0.00".
        If Math.Abs(dValue) < 0.005 Then
            dValue = 0
        End If
        If dValue < 0 Then
            sMinus = "-"
        Else
            sMinus = vbNullString
        End If
        dValue = Math.Abs(dValue)

        ' The fraction plus 0.005 is scaled by 100 and truncated. For example, 2.345 gives 2 +
        ' Int(0.35 * 100) / 100 = 2.35.
        dValue = Int(dValue) + Int((dValue - Int(dValue) + 0.005) * 100) / 100
        ' Str puts a leading space before a non-negative number, and Mid from 2 removes it. Then
        ' ".5" becomes "0.5", whole numbers get ".00", and one decimal digit is padded, so 0.5
        ' ends as "0.50".
        sValue = Mid$(Str(dValue), 2)
        If Left$(sValue, 1) = "." Then sValue = "0." & Mid$(sValue, 2)
        If Int(dValue) = dValue Then sValue = sValue & ".00"
        If Left$(Right$(sValue, 2), 1) = "." Then sValue = sValue & "0"

        lPos = InStr(sValue, ".")
        ' Runs when floating-point noise leaves more than two decimals. Only the fraction is
        ' re-rounded and reattached to the integer part. In VB a True comparison counts as -1, so
        ' the Mid start drops from 3 to 1 when the re-rounded fraction is 0.
        If lPos < Len(sValue) - 2 Then
            dValue = Val(Mid$(sValue, lPos))
            dValue = Int(dValue * 100 + 0.5) / 100
            sValue = Left$(sValue, lPos) & Left$(Mid$(Str(dValue), 3 +
            (dValue = 0) + (dValue = 0)) & mcsNULLNULL, 2)
            If Val(sValue) = 0 Then sValue = "0.00" : sMinus = vbNullString
        End If
        sValue = sMinus & sValue
        ' dValue is re-read from the final string, so the number and sValue always agree.
        dValue = Val(sValue)

    End Sub

    Public Function RARunde(ByVal z As Double) As String
        REM Ab VB5 hat Format standardmässig das Wert-Komma verwendet
        REM (vorher: Anzeigekomma). Mit Option "." konnte man daran so viel
        REM drehen wie man wollte, vollständig zurückstellen konnte man es
        REM nicht. Jetzt geht es mit einem Schlag ...
        RARunde = z.ToString("###,###,###0.00")
    End Function

    Public Function RARundeKaufm(ByVal dBetrag As Double) As Double
        ' Same truncation scheme as RARund, with a tiny extra offset so values like 2.345, stored
        ' slightly low, still reach 2.35. There is no sign handling: Int floors, so -2.345 gives
        ' -3 + 0.66 = -2.34.
        Return Int(dBetrag) + Int((dBetrag - Int(dBetrag) + 0.00500000001) * 100) / 100
    End Function

    Public Function RARundGebühr(ByVal z As Double) As String
        ' Rounds to one decimal and appends a literal 0, e.g. 12.34 gives "12.30" and 12.36 gives
        ' "12.40".
        RARundGebühr = z.ToString("###,###,###0.0\0")
    End Function

    Public Function RASchaltJahr(ByVal Jahr As Integer) As Boolean
        ' DateTime.IsLeapYear throws for years outside 1 to 9999.
        Return DateTime.IsLeapYear(Jahr)
    End Function

    ''' <summary>
    ''' Splits a at the first occurrence of c: a keeps the left part and b receives the rest. For
    ''' example, a = "key=val", c = "=" gives a = "key", b = "val". When c is absent, a is unchanged
    ''' and b is empty.
    ''' </summary>
    Public Sub RASplitABC(ByRef a As String, ByRef b As String, ByVal c As String)
        Dim n As Integer

        n = InStr(a, c)
        If n Then
            b = Mid$(a, n + Len(c))
            a = Left$(a, n - 1)
        Else
            b = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Returns the directory part before the last backslash, e.g. "C:\x\y.txt" gives "C:\x". It
    ''' returns empty when there is no backslash or the only one is the first character.
    ''' </summary>
    Public Function RAStripFilename(ByVal sFileName As String) As String
        Dim iPos As Integer

        iPos = InStrRev(sFileName, "\")
        If iPos > 1 Then
            RAStripFilename = Left$(sFileName, iPos - 1)
        Else
            RAStripFilename = String.Empty
        End If
    End Function

    ''' <summary>
    ''' Counterpart of RAStripFilename: "C:\x\y.txt" gives "y.txt". An input with no backslash, or
    ''' with its last backslash first (such as "\y.txt"), is returned whole.
    ''' </summary>
    Public Function RAStripPath(ByVal sFileName As String) As String
        Dim iPos As Integer

        iPos = InStrRev(sFileName, "\")
        If iPos > 1 Then
            RAStripPath = Mid$(sFileName, iPos + 1)
        Else
            RAStripPath = sFileName
        End If
    End Function

    Public Function RASubString(ByVal sText As String, ByVal startIndex As Integer) As String
        ' Delegates to the string extension of the same name.
        Return sText.RASubString(startIndex)
    End Function

    Public Function RASubString(ByVal sText As String, ByVal startIndex As Integer, ByVal length As Integer) As String
        Return sText.RASubString(startIndex, length)
    End Function

    Public Sub RASwap(ByRef a As Object, ByRef b As Object)
        Dim Temp As Object

        Temp = a
        a = b
        b = Temp
    End Sub

    Public Function RATagesName(ByVal lTagNr As Integer) As String
        ' 1 is Sunday through 7 is Saturday, the order of VB's Weekday with its default first day.
        ' Any other value, including 0 and negatives, throws.
        Select Case lTagNr
            Case 1
                RATagesName = "Sonntag"
            Case 2
                RATagesName = "Montag"
            Case 3
                RATagesName = "Dienstag"
            Case 4
                RATagesName = "Mittwoch"
            Case 5
                RATagesName = "Donnerstag"
            Case 6
                RATagesName = "Freitag"
            Case 7
                RATagesName = "Samstag"
            Case Else
                Throw New ArgumentOutOfRangeException("You can't commit a value greater than 7 to this function.")
        End Select
    End Function

    Public Function RAToAnsi(ByVal s As String) As String
        Dim sNum As String
        Dim bEuro As Boolean

        ' The euro sign is swapped for the m_sASCII_003 placeholder before the OEM-to-ANSI call
        ' and restored afterwards, so it survives the conversion unchanged.
        bEuro = (InStr(s, "€") > 0)
        If bEuro Then
            s = Replace(s, "€", m_sASCII_003)
        End If

        ' The appended null character terminates the source buffer for the API call.
        sNum = s & vbNullChar
        Call OemToChar(sNum, s)

        If bEuro Then
            s = Replace(s, m_sASCII_003, "€")
        End If

        REM SI-2402
        If InStr(s, m_sASCII_004) > 0 Then
            s = Replace(s, m_sASCII_004, "Ç")
        End If
        RAToAnsi = s
    End Function

#Region "RAToXXX()"
    <Obsolete("Bitte benutzen Sie die Boolean.Parse- oder Boolean.TryParse-Funktionen des .NET-Frameworks oder passen Sie Ihren Code an den geänderten Wertebereich des .NET-Frameworks an.")>
    Public Function RAToBoolean(ByVal Value As Object) As Boolean
        If RAIsBoolean(Value) Then
            RAToBoolean = CBool(Value)
        ElseIf VarType(Value) = VariantType.String Then
            ' For string values, the decision is left to pclsPublic's default member, which is
            ' given the accepted words "Ja" and "True". Every other non-boolean value yields
            ' False.
            RAToBoolean = pclsPublic(Value, "Ja", "True")
        Else
            RAToBoolean = False
        End If
    End Function

    <Obsolete("Bitte benutzen Sie die Byte.Parse- oder Byte.TryParse-Funktionen des .NET-Frameworks oder passen Sie Ihren Code an den geänderten Wertebereich des .NET-Frameworks an.")>
    Public Function RAToByte(ByVal Value As Object) As Byte
        If RAIsByte(Value) Then
            ' The value is converted to Short first and then narrowed to Byte.
            RAToByte = CByte(CShort(Value))
        Else
            RAToByte = 0
        End If
    End Function

    <Obsolete("Currency wird in .NET nicht mehr unterstützt. Verwenden Sie stattdessen den 'Decimal'-Type!")>
    Public Function RAToCurrency(ByVal Value As Object) As Decimal
        If RAIsCurrency(Value) Then
            RAToCurrency = CDec(Value)
        Else
            RAToCurrency = New Decimal(0)
        End If
    End Function

    Public Function RAToDate(ByVal Value As Object) As Object
        ' Returns Nothing rather than a default date, so callers can tell "no date" apart from a
        ' real date.
        If RAIsDatum(Value) Then
            RAToDate = CDate(Value)
        Else
            RAToDate = Nothing
        End If
    End Function

    Public Function RAToDouble(ByVal Value As Object) As Double
        ' A value that is not numeric yields 0.0, which cannot be told apart from a real zero.
        If RAIsDouble(Value) Then
            RAToDouble = CDbl(Value)
        Else
            RAToDouble = 0.0#
        End If
    End Function

    <Obsolete("Bitte benutzen Sie die Short.Parse- oder Short.TryParse-Funktionen des .NET-Frameworks oder passen Sie Ihren Code an den geänderten Wertebereich des .NET-Frameworks an.")>
    Public Function RAToInteger(ByVal Value As Object) As Short
        If RAIsInteger(Value) Then
            RAToInteger = CShort(Value)
        Else
            RAToInteger = 0
        End If
    End Function

    <Obsolete("Bitte benutzen Sie die Int32.Parse- oder Int32.TryParse-Funktionen des .NET-Frameworks oder passen Sie Ihren Code an den geänderten Wertebereich des .NET-Frameworks an.")>
    Public Function RAToLong(ByVal Value As Object) As Integer
        If RAIsLong(Value) Then
            RAToLong = CInt(Value)
        Else
            RAToLong = 0
        End If
    End Function
#End Region

    Public Function RAToOem(ByVal s As String) As String
        Dim sNum As String
        Dim bEuro As Boolean

        ' Only the input length is traced, not the text itself.
        Trace("RAToOem", CStr(Len(s)))
        bEuro = (InStr(s, "€") > 0)
        If bEuro Then
            s = Replace(s, "€", m_sASCII_003)
        End If

        REM SI-2402
        If InStr(s, "Ç") > 0 Then
            s = Replace(s, "Ç", m_sASCII_004)
        End If

        sNum = s & vbNullChar
        ' The euro sign gets the same placeholder treatment as in RAToAnsi, and is restored right
        ' after the call.
        Call CharToOem(sNum, s)

        If bEuro Then
            s = Replace(s, m_sASCII_003, "€")
        End If
        RAToOem = s
    End Function

    Public Function RAToSingle(ByVal Value As Object) As Single
        If RAIsSingle(Value) Then
            RAToSingle = CSng(Value)
        Else
            RAToSingle = 0.0!
        End If
    End Function

    Public Function RAToString(ByVal Value As Object) As String
        ' Both DBNull and Nothing give Nothing, so callers never see the text form of DBNull.
        If IsDBNull(Value) Or IsNothing(Value) Then
            RAToString = Nothing
        Else
            RAToString = CStr(Value)
        End If
    End Function

    Public Function RAUCaseSS(ByVal s As String) As String
        ' ß is replaced before upper-casing, e.g. "Straße" gives "STRASSE".
        RAUCaseSS = UCase(Replace(s, "ß", "ss"))
    End Function

    Public Function RAUmschrift(ByVal s As String) As String
        REM RAUmschrift nimmt Sonderzeichen an "AUF" weg --- bei Matchcodeabfrage ---

        Trace("RAUmschrift")

        ' Expands umlauts to two-letter forms with their case kept, e.g. "Größe" gives "Groesse",
        ' so text written either way compares equal.
        s = Replace(s, "Ä", "Ae")
        s = Replace(s, "Ö", "Oe")
        s = Replace(s, "Ü", "Ue")
        s = Replace(s, "ä", "ae")
        s = Replace(s, "ö", "oe")
        s = Replace(s, "ü", "ue")

        RAUmschrift = Replace(s, "ß", "ss")
    End Function

    <Obsolete("Please use System.Environment.UserName instead")>
    Public Function RAUserName() As String
        Dim sBuffer As String
        Dim lSize As Integer

        ' A 260-character null-filled buffer is passed with its size. On success the first lSize
        ' characters, as returned by the API, are kept. On failure the result is an empty string.
        lSize = 260
        sBuffer = New String(CChar(vbNullChar), 260)

        If GetUserNameA(sBuffer, lSize) Then
            RAUserName = Left$(sBuffer, lSize)
        Else
            RAUserName = ""
        End If
    End Function

    Public Function RAvntNotNULL(ByVal vntValue As Object, ByRef vntNULLValue As Object) As Object
        ' Only DBNull is replaced by the fallback; Nothing passes through unchanged.
        If IsDBNull(vntValue) Then
            RAvntNotNULL = vntNULLValue
        Else
            RAvntNotNULL = vntValue
        End If
    End Function

    Public Sub RAWriteDatDollar(parameterNumber As Integer, parameter As String)
        ' The returned status is discarded.
        RAWriteDatDollarEx(parameterNumber, parameter)
    End Sub

    Public Function RAWriteDatDollarEx(parameterNumber As Integer, parameter As String) As Integer
        ' An empty pool path and the current user mvarlBenutzerNr are filled in by the overloads
        ' below.
        Return RAWriteDatDollarEx(parameterNumber, parameter, String.Empty)
    End Function

    Public Function RAWriteDatDollarEx(parameterNumber As Integer, parameter As String, poolPath As String) As Integer
        Return RAWriteDatDollarEx(parameterNumber, parameter, poolPath, mvarlBenutzerNr)
    End Function

    ''' <summary>
    ''' Targets a given user while leaving the pool path empty.
    ''' </summary>
    Public Function RAWriteDatDollarEx(parameterNumber As Integer, parameter As String, userNumber As Integer) As Integer
        Return RAWriteDatDollarEx(parameterNumber, parameter, String.Empty, userNumber)
    End Function

    Public Function RAWriteDatDollarEx(parameterNumber As Integer, parameter As String, poolPath As String, userNumber As Integer) As Integer
        ' Every shorter overload ends here and is passed on with ParameterScope._Default.
        Return RAWriteDatDollarEx(parameterNumber, parameter, poolPath, userNumber, ParameterScope._Default)
    End Function
End Class

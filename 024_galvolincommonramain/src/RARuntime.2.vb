' Provides runtime helpers that pack integers into short strings and back through pinned memory,
' and that expose platform, version, RMX-status and licence information held in class fields. It
' also looks up colours, pictures, cursors and texts from the embedded resources, handles simple
' path and INI-file tasks, and finds and raises a top-level window by its title. Most getters only
' read shared state such as glRMX, the dat array, mvarlLizenz2001 and mvarlKonvertierung, so their
' results depend on those fields being filled first. Licence decisions go through
' RAb_ModulIstLizenziert and RAMakeLongFromString. Writes to read-only properties show a message
' box instead of throwing.
Imports System.Drawing
Imports System.IO
Imports System.Resources
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports galvolin.common.contracts
Imports galvolin.common.contracts.Exceptions
Imports RaInfrastructure.Utility.Extensions
Imports RaInfrastructure.Utility.Logging
Partial Public NotInheritable Class RARuntime
    ''' <summary>
    ''' Masks the low eight bits, so the result is always 0–255 and CByte cannot overflow:
    ''' &amp;H1234 gives &amp;H34 and -1 gives 255.
    ''' </summary>
    Public ReadOnly Property RALowByte(iWord As Short) As Byte
        Get
            Return CByte(iWord And &HFF)
        End Get
    End Property
    ''' <summary>
    ''' &amp;HFFFF is the positive Integer 65535 here, so the result is the unsigned low 16 bits:
    ''' &amp;H12345678 gives &amp;H5678 and -1 gives 65535.
    ''' </summary>
    Public ReadOnly Property RALowWord(lDoubleWord As Integer) As Integer
        Get
            Return lDoubleWord And &HFFFF
        End Get
    End Property
    ''' <summary>
    ''' Returns four characters whose ANSI codes are the four bytes of lWert in BitConverter order
    ''' (low byte first on little-endian machines), e.g. &amp;H44434241 gives "ABCD".
    ''' </summary>
    Public ReadOnly Property RAMakeStringFromLong(lWert As Integer) As String
        Get
            Dim result As String = String.Empty
            Try
                result = New String(ControlChars.NullChar, 4)
                Dim bytes As Byte() = BitConverter.GetBytes(lWert)
                ' The four-character buffer is pinned so its address stays fixed while
                ' Marshal.Copy writes the bytes and PtrToStringAnsi reads exactly four of them
                ' back; the explicit length keeps zero bytes as null characters instead of ending
                ' the string there.
                Dim ptr As GCHandle = GCHandle.Alloc(result, GCHandleType.Pinned)
                Dim pino As IntPtr = ptr.AddrOfPinnedObject()
                Marshal.Copy(bytes, 0, pino, 4)
                result = Marshal.PtrToStringAnsi(pino, 4)
                ptr.Free()
            Catch ex As Exception
            End Try
            ' Any exception is swallowed, so the caller gets whatever result held at that point:
            ' empty if the failure came before the buffer was created, otherwise the buffer
            ' contents.
            Return result
        End Get
    End Property
    Public ReadOnly Property RAMakeIntegerFromString(s2Bytes As String) As Short
        Get
            ' Shorter input is padded with null characters to two, e.g. "A" becomes "A" plus one
            ' null, and Nothing or "" become two nulls, so the two-byte copy below has its bytes.
            If Len(s2Bytes) < 2 Then s2Bytes = Left(s2Bytes & ControlChars.NullChar & ControlChars.NullChar, 2)
            Dim bytes As Byte() = System.Text.Encoding.Default.GetBytes(s2Bytes)
            Dim iResult As Short
            ' Alloc pins a boxed copy of iResult, not the local itself, which is why the value is
            ' read back with ReadInt16 from the pinned address instead of using the local.
            Dim ptr As GCHandle = GCHandle.Alloc(iResult, GCHandleType.Pinned)
            Dim pino As IntPtr = ptr.AddrOfPinnedObject()
            Marshal.Copy(bytes, 0, pino, 2)
            ' The first two ANSI bytes form the Short in machine byte order, e.g. "AB" (&H41,
            ' &H42) gives &H4241 = 16961; any bytes beyond two are ignored.
            iResult = Marshal.ReadInt16(pino)
            ptr.Free()
            Return iResult
        End Get
    End Property
    ''' <summary>
    ''' Reverse of RAMakeIntegerFromString, but PtrToStringAnsi runs without a length, so reading
    ''' stops at the first zero byte: &amp;H4241 gives "AB", &amp;H0041 gives "A" and 0 gives an
    ''' empty string. The rest of the buffer is still zero from the null initialisation, so at most
    ''' two characters come back.
    ''' </summary>
    Public ReadOnly Property RAMakeStringFromInteger(iValue As Short) As String
        Get
            Dim result As String = New String(ControlChars.NullChar, 2)
            Dim bytes As Byte() = BitConverter.GetBytes(iValue)
            Dim ptr As GCHandle = GCHandle.Alloc(result, GCHandleType.Pinned)
            Dim pino As IntPtr = ptr.AddrOfPinnedObject()
            Marshal.Copy(bytes, 0, pino, 2)
            Dim s As String = Marshal.PtrToStringAnsi(pino)
            ptr.Free()
            Return s
        End Get
    End Property
    Public ReadOnly Property RAPlatform As RAPlatform
        Get
            ' Both platform properties pass through values held by PLATTFORM_ERMITTELN; nothing is
            ' computed here.
            Return PLATTFORM_ERMITTELN.p_xPlatForm
        End Get
    End Property
    Public ReadOnly Property RAWindowsVersion As RAWindowsVersion
        Get
            Return PLATTFORM_ERMITTELN.p_xWindowsVersion
        End Get
    End Property
    Public ReadOnly Property RAPlatz As RAclsPlatz
        Get
            ' Created lazily on first access; every later call returns the same instance held in
            ' mvarPlatz.
            If mvarPlatz Is Nothing Then mvarPlatz = New RAclsPlatz()
            Return mvarPlatz
        End Get
    End Property
    Public ReadOnly Property RAStripExtension(sFileName As String) As String
        Get
            ' Empty or whitespace-only names give an empty string.
            If String.IsNullOrEmpty(sFileName.Trim()) Then Return String.Empty
            Dim lPos As Long
            lPos = InStrRev(sFileName, ".")
            If lPos >= 1 Then
                ' Cuts only when the last dot lies after the last backslash, so dots in folder
                ' names survive: "C:\a.b\file" is returned unchanged and "C:\a.b\x.tar.gz" becomes
                ' "C:\a.b\x.tar".
                If lPos > InStrRev(sFileName, "\") Then sFileName = Left(sFileName, CInt(lPos - 1))
            End If
            Return sFileName
        End Get
    End Property
    Public ReadOnly Property RATempPath As String
        Get
            Trace(XPtraceSysDebug.GCLTRACE_SUB_IN, "RATempPath", My.Resources.str125)
            ' Entry and exit are traced around the framework temp-path call, and the path is
            ' returned as the framework gives it.
            Dim ret = System.IO.Path.GetTempPath()
            Trace(XPtraceSysDebug.GCLTRACE_SUB_OUT Or XPtraceSysDebug.GCLTRACE_PRINTRESULT, "RATempPath", My.Resources.str125, ret)
            Return ret
        End Get
    End Property
    Public Property RAbNewsFlag As Boolean
        Get
            ' The getter always reports False and the setter only shows a system-modal message, so
            ' the flag can never be changed.
            Dim bReturn As Boolean = False
            Return bReturn
        End Get
        Set
            MsgBox("Es wurde versucht, eine schreibgeschützte Eigenschaft zu beschreiben.", vbSystemModal, "RAMainNet.RARuntime.RAbNewsFlag")
        End Set
    End Property
    Public ReadOnly Property RAVersion As Integer
        Get
            ' Defaults to 0 unless dat(248) carries "STX" at characters 1–3 and "ETX" at 8–10; the
            ' four characters between are then converted with RAMakeLongFromString. A shorter
            ' entry makes Mid return less text, so the markers fail to match and 0 stays.
            RAVersion = 0
            If Mid(dat(248), 1, 3) = "STX" And Mid(dat(248), 8, 3) = "ETX" Then
                RAVersion = RAMakeLongFromString(Mid(dat(248), 4, 4))
            End If
        End Get
    End Property
    Public ReadOnly Property RAVersionString As String
        Get
            ' The base label depends only on whether any RMX flag is set; the ElseIf chain below
            ' then overrides it group by group in the order written, so the first matching group
            ' wins and the excluded combination is tested last.
            RAVersionString = "SELVOLIO 6"
            If (glRMX = 0) Then
                RAVersionString = "SELVOLIO 6"
            Else
                RAVersionString = "SELVOLIO 7"
            End If
            If (glRMX.Contains(RARMXStatus.GCLRMXSELVOLIO_7_KM_8_KM) Or glRMX.Contains(RARMXStatus.GCLRMXSELVOLIO_7_KM_NET)) Then
                RAVersionString = "SELVOLIO 7 unter RMX"
            ElseIf (glRMX.Contains(RARMXStatus.GCLRMXSELVOLIO_6_KM_8_KM) Or glRMX.Contains(RARMXStatus.GCLRMXSELVOLIO_6_KM_NET)) Then
                RAVersionString = "SELVOLIO 6 unter RMX"
            ElseIf (glRMX.Contains(RARMXStatus.GCLRMXSELVOLIO_6_KM_7_KM)) Then
                RAVersionString = "DIESE VERSIONSKOMBINATION IST NICHT MÖGLICH"
            End If
        End Get
    End Property

    Public Property RARMXStatus As RARMXStatus
        Get
            Return glRMX
        End Get
        Set(value As RARMXStatus)
            ' Writes are accepted only while bit 0 of p_lChangeProperties is set, e.g. 3 allows
            ' the write and 2 does not; otherwise an error box is shown and glRMX keeps its value.
            If (p_lChangeProperties And 1) = 1 Then
                glRMX = value
            Else
                MessageBox.Show("Es wurde versucht, eine schreibgeschützte Eigenschaft zu beschreiben.", "RAMainNet.RARuntime.RARMXStatus", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Set
    End Property
    Public ReadOnly Property RAOddBackColor As Integer
        Get
            ' CheckBitsPerPixel runs only while m_bBitsPerPixelReaded is false; the colour then
            ' depends solely on m_b256Farben.
            If Not m_bBitsPerPixelReaded Then
                CheckBitsPerPixel()
            End If
            Dim lColor As Integer
            If m_b256Farben Then
                lColor = M_CLODDCOLOR256
            Else
                lColor = M_CLODDCOLOR
            End If
            Return lColor
        End Get
    End Property
    Public ReadOnly Property RATrue64BitOSVersion() As OSVersion
        Get
            Return OSVersion.Instance
        End Get
    End Property
    Public ReadOnly Property RAMouseIcon(IconNr As RAMouseIcons) As Image
        Get
            ' The placeholder icon is replaced in both branches: raInformationIcon gives cur101
            ' and every other value gives cur102. A new bitmap is produced on each call.
            Dim icoTemp As Icon = New Icon(SystemIcons.Exclamation, 1, 1)
            Select Case IconNr
                Case galvolin.common.contracts.RAMouseIcons.raInformationIcon
                    icoTemp = My.Resources.cur101
                Case Else
                    icoTemp = My.Resources.cur102
            End Select
            RAMouseIcon = icoTemp.ToBitmap()
        End Get
    End Property
    Public ReadOnly Property RAbUserIsAdmin As Boolean
        Get
            Return p_bUserIsAdmin
        End Get
    End Property
    Public ReadOnly Property RAGetColor(ColorEnumValue As galvolin.common.contracts.RAColor) As Integer
        Get
            Dim sTempBack As String
            ' Only two colour IDs are handled; any other value leaves the getter without a Return,
            ' so the Integer default 0 comes back.
            Select Case ColorEnumValue
                Case galvolin.common.contracts.RAColor.raBackColor
                    Return mclBACKCOLOR
                Case galvolin.common.contracts.RAColor.raInfoDeskBackColor
                    ' The InfoDesk back colour is read from the user's rainfo.ini under the pool
                    ' path's benutzer\<user number>\ folder; an empty result falls back to
                    ' mclBACKCOLOR.
                    sTempBack = RAGetProfile("InfoDesk", "BackColor", Nothing, pclsPublic.AddBackSlash(mvarsPoolPath) & "benutzer\" & mvarlBenutzerNr & "\rainfo.ini")
                    If Len(sTempBack) = 0 Then
                        Return mclBACKCOLOR
                    Else
                        ' The stored text is wrapped as mcsHEXID + text + "&" and parsed by Val,
                        ' so the INI holds only the colour digits without a prefix.
                        Return CInt(Val(mcsHEXID & sTempBack & "&"))
                    End If
            End Select
        End Get
    End Property
    Public ReadOnly Property RAGetPicture(RessouceID As RARessouceID) As Image
        Get
            ' The 1×1 24-bit bitmap is returned for IDs not listed and when loading a resource
            ' throws, so the caller always gets an image. Both mouse-info IDs share ico301.
            Dim defBit As Bitmap = New Bitmap(1, 1, Drawing.Imaging.PixelFormat.Format24bppRgb)
            Try
                Select Case RessouceID
                    Case RARessouceID.raBratatroLogo
                        defBit = My.Resources.bmp201
                    Case RARessouceID.raSelektierenSymbol
                        defBit = My.Resources.bmp202
                    Case RARessouceID.raMouseInfo1, RARessouceID.raMouseInfo2
                        defBit = My.Resources.ico301.ToBitmap()
                End Select
            Catch ex As Exception
            End Try
            Return defBit
        End Get
    End Property
    Public ReadOnly Property RAGetText(resourceId As RAResStringID) As String
        Get
            Dim sTemp As String = String.Empty
            Dim lNumber As Integer
            ' Maps the requested ID to a resource number, then loads the string named "str" plus
            ' that number; the cases below can redirect the number or build the text directly.
            Select Case resourceId
                Case RAResStringID.raKMDS_KM_8Txt
                    ' All bits of GCLRMXSELVOLIO_8_KM must be set in glRMX to switch to the
                    ' separate-text ID.
                    If (glRMX And GCLRMXSELVOLIO_8_KM) = GCLRMXSELVOLIO_8_KM Then
                        lNumber = RAResStringID.raKMDS_KM_8KM_SepTxt
                    Else
                        lNumber = resourceId
                    End If
                Case RAResStringID.raAppTitleTxt
                    lNumber = resourceId
                    If Len(mvarsSQLServerName) > 0 Then
                        ' With an SQL server name configured, the title comes from the resource
                        ' three numbers higher; an ID of 10 would load str13.
                        lNumber = lNumber + 3
                    End If
                Case RAResStringID.raAppTitleMicroWRTxt
                    ' The text is built here and survives only if raNoID is not positive, because
                    ' the resource lookup below runs only for numbers above zero.
                    lNumber = RAResStringID.raNoID
                    sTemp = "RA-"
                    If glKundenNummer = 1979 Then
                        If (glKundenNummer < 1200 Or glKundenNummer > 2999) Then
                            sTemp = sTemp & "JUNIOR"
                        Else
                            sTemp = sTemp & "MICRO Economy"
                        End If
                    Else
                        sTemp = sTemp & "MICRO"
                    End If
                Case Else
                    lNumber = resourceId
            End Select
            If lNumber > 0 Then
                ' ResourceManager.GetString returns Nothing for a name that does not exist, so an
                ' unknown number yields Nothing.
                sTemp = My.Resources.ResourceManager.GetString("str" & lNumber)
                ' Only the application title gets prefixes. Each prefix is prepended, so the one
                ' applied last ends up first: with modules 88 and 86 both licensed, the text reads
                ' DMS text, then FiBu text, then the title.
                If resourceId = RAResStringID.raAppTitleTxt Then
                    If mvarlLizenz2001 = 2 Then
                        If RAb_ModulIstLizenziert(88) Then
                            sTemp = My.Resources.ResourceManager.GetString("str" & RAResStringID.raMIKRO_FiBu) & sTemp
                        End If
                        If RAb_ModulIstLizenziert(86) Then
                            sTemp = My.Resources.ResourceManager.GetString("str" & RAResStringID.raMIKRO_DMS) & sTemp
                        End If
                        If RAb_ModulIstLizenziert(69) Then
                            If RAb_ModulIstLizenziert(67) Then
                                sTemp = My.Resources.ResourceManager.GetString("str" & RAResStringID.raBranchenname_EIG) & My.Resources.ResourceManager.GetString("str" & RAResStringID.raMIKRO_FiBu) & sTemp
                            End If
                            If RAb_ModulIstLizenziert(74) Then
                                If RAb_ModulIstLizenziert(77) Then
                                    sTemp = My.Resources.ResourceManager.GetString("str" & RAResStringID.raBranchenname_FieldService) & sTemp
                                End If
                                If Not RAb_ModulIstLizenziert(39) Then
                                    sTemp = My.Resources.ResourceManager.GetString("str" & RAResStringID.raKopfdaten_KaAuListe) & sTemp
                                End If
                                sTemp = My.Resources.ResourceManager.GetString("str" & RAResStringID.raKopfdaten_Kauflistensystem) & sTemp
                            End If
                        ElseIf RAb_ModulIstLizenziert(52) Then
                            If RAb_ModulIstLizenziert(58) Then
                                sTemp = My.Resources.ResourceManager.GetString("str" & RAResStringID.raWartezimmersystem) & sTemp
                            ElseIf Not (glKundenJahrgang = 1979) Or glKundenNummer < 3000 Then
                                ' Bit &H8000 of mvarlKonvertierung selects str152 in place of the
                                ' vehicle text.
                                If (mvarlKonvertierung And &H8000) = &H8000 Then
                                    sTemp = My.Resources.str152 & sTemp
                                Else
                                    sTemp = My.Resources.ResourceManager.GetString("str" & RAResStringID.raKFZ_Nutzfahrzeuge) & sTemp
                                End If
                            End If
                        End If
                    End If
                    ' Bit &H2000 is checked independently of the licence mode and is applied last,
                    ' so its text becomes the outermost prefix.
                    If (mvarlKonvertierung And &H2000) = &H2000 Then
                        sTemp = My.Resources.ResourceManager.GetString("str" & RAResStringID.raDerzeitigerStand_ldStrich) & sTemp
                    End If
                End If
            End If
            Return sTemp
        End Get
    End Property
    Public ReadOnly Property RAAnzahlOfficeAAP As Integer
        Get
            RAAnzahlOfficeAAP = 0
            If mvarlLizenz2001 = 2 Then
                If RAb_ModulIstLizenziert(69) Then
                    ' Characters 7–9 of dat(293) are parsed as hexadecimal and reduced by 111,
                    ' e.g. "07A" gives &H7A = 122 and a result of 11. Any case other than licence
                    ' mode 2 with module 69 returns 0.
                    RAAnzahlOfficeAAP = CInt(Val("&H000" & Mid(dat(293), 7, 3) & "&") - 111)
                End If
            End If
        End Get
    End Property
    ''' <summary>
    ''' Writes the version info of the entry, calling and executing assemblies to the trace; any
    ''' exception is swallowed.
    ''' </summary>
    Private Sub TryLogAssemblyInfo()
        Try
            Trace("TryLogAssemblyInfo", "En=" & SpecialOperationLogger.TryGetVersionInfo(System.Reflection.Assembly.GetEntryAssembly()))
            Trace("TryLogAssemblyInfo", "Ca=" & SpecialOperationLogger.TryGetVersionInfo(System.Reflection.Assembly.GetCallingAssembly()))
            Trace("TryLogAssemblyInfo", "Ex=" & SpecialOperationLogger.TryGetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly()))
            pclsPublic.TryMonitorInLogFile("RARuntime.TryLogAssemblyInfo", True)
        Catch
        End Try
    End Sub
    Private Sub TrySetGuid()
        Try
            ' A fresh GUID is stored on each call; failures are only logged.
            RaRuntimeGuid = Guid.NewGuid()
        Catch ex As Exception
            pclsPublic.TryMonitorInLogFile("RARuntime.TrySetGuid", "ERR", ex.Message)
        End Try
    End Sub
    Public Function IniExists(sFileName As String) As Boolean
        Try
            ' RAFileExist returns a number, and any non-zero value counts as existing; any error
            ' is traced and reported as False.
            Return IIf(RAFileExist(sFileName) = 0, False, True)
        Catch
            Trace(XPtraceSysDebug.GCLTRACE_TRACE_FEHLER, "IniExists", sFileName, Err.Description)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns 0, the Integer default, unless dat(636) is exactly 15 characters long, dat(199)
    ''' passes the format tests and both checks below succeed; only then is the value built from
    ''' characters 2 and 6 of dat(636) returned.
    ''' </summary>
    Public Function RAAnzahlPlaetzeRARC() As Integer
        If Len(dat(636)) <> 15 Then Exit Function
        ' Characters 2 and 6 form the returned value and characters 9 and 13 the expected check;
        ' each pair is appended to mcsHEXID and parsed with Val.
        Dim iCheck1 As Integer = CInt(Val(mcsHEXID & Mid$(dat(636), 2, 1) & Mid$(dat(636), 6, 1)))
        Dim iLizenzCheck As Integer = CInt(Val(mcsHEXID & Mid$(dat(636), 9, 1) & Mid$(dat(636), 13, 1)))
        Dim sTemp As String = dat(199)
        Dim iLen As Integer
        ' dat(199) must have at least four characters, begin with a positive number and contain a
        ' slash; otherwise 0 is returned without a message.
        If Len(sTemp) >= 4 Then
            If (Val(sTemp) > 0) Then
                If InStr(sTemp, "/") Then
                    Dim iCheck As Integer
                    Dim iZ As Integer
                    ' Right-aligns the entry to seven characters and drops the fifth, e.g.
                    ' "1234/56" becomes "123456".
                    sTemp = Right$(Space(6) & sTemp, 7)
                    sTemp = Left(sTemp, 4) & Mid(sTemp, 6)
                    iCheck = 0
                    For iZ = 1 To 6
                        iCheck = CInt(Val(Mid$(sTemp, iZ, 1)) * (iZ + 1))
                    Next
                    If iCheck <> iLizenzCheck Then
                        MsgBox("Lizenzchiffre RA-RC falsch!", vbInformation)
                        Exit Function
                    End If
                    Dim sLizenzNummer As String
                    ' Characters 5 and 11 hold the second check, which is compared against a digit
                    ' sum of the remaining thirteen characters.
                    Dim iCheck2 As Integer = CInt(mcsHEXID & Mid$(dat(636), 5, 1) & Mid$(dat(636), 11, 1))
                    Dim iCheck3 As Integer = 0
                    ' Joins characters 1–4, 6–10 and 12–15, leaving out the two check characters.
                    sLizenzNummer = Left$(dat(636), 4) & Mid(dat(636), 6, 5) & Mid(dat(636), 12)
                    iLen = Len(sLizenzNummer)
                    For iZ = 1 To iLen
                        ' Asc minus 48 turns the digits '0'–'9' into 0–9; any other character adds
                        ' its code offset the same way.
                        iCheck3 = iCheck3 + Asc(Mid(sLizenzNummer, iZ, 1)) - 48
                    Next
                    ' Repeated subtraction brings any sum above 250 into 1–250, e.g. 523 becomes
                    ' 273 and then 23; a sum of exactly 250 stays 250.
                    Do While iCheck3 > 250
                        iCheck3 = iCheck3 - 250
                    Loop
                    If iCheck3 <> iCheck2 Then
                        MsgBox("Lizenzchiffre RA-RC falsch!", vbInformation)
                        Exit Function
                    End If
                    RAAnzahlPlaetzeRARC = iCheck1
                End If
            End If
        End If
    End Function
    <Obsolete("Ini-Werte werden nicht mehr gecached.")>
    Private Function IniGetValue(sKey As String, sDefault As String) As String
        ' Returns the trimmed default regardless of sKey.
        Return Trim$(sDefault)
    End Function
    <Obsolete("Ini-Werte werden nicht mehr gecached.")>
    Private Function IniReadData(sFileName As String, sSection As String) As Boolean
        ' Walks the file line by line, tracking the current section from bracket lines and forming
        ' an upper-case file+section+key name for each key=value line; it returns True once all
        ' lines are processed.
        Trace(XPtraceSysDebug.GCLTRACE_SUB_IN, "IniReadData", sFileName, sSection)
        On Error GoTo ReadIni_Error
        Err.Clear()

        If Not RAFileExist(sFileName) Then Exit Function

        Dim aReadText As String() = ReadAllTextFromFile(sFileName)
        Dim sErrors As String
        Dim i As Integer
        Dim sKey_Section As String
        Dim sValue As String()
        Dim iTimeoutCount As Integer

        For i = 0 To aReadText.Count - 1
            Dim hsToReplace As New System.Text.RegularExpressions.Regex("(\[)(?<Section>.*)(\])(\r\n)")
            aReadText(i) = Trim(aReadText(i))

            ' Lines starting with a semicolon are comments.
            If Left$(aReadText(i), 1) = ";" Then Continue For

            ' A line without "=" and longer than one character is taken as a section header and
            ' loses its first and last character, e.g. "[Main]" gives "Main".
            If InStr(aReadText(i), "=") < 1 Then
                If Len(aReadText(i)) > 1 Then
                    sSection = Mid$(aReadText(i), 2)
                    sSection = Left$(sSection, Len(sSection) - 1)
                End If
            Else
                ' Splits at the first "=" only, so "a=b=c" yields key "a" and value "b=c".
                sValue = Split(aReadText(i), "=", 2)
                sKey_Section = UCase$(sFileName & sSection & "." & sValue(0))
            End If
        Next

        IniReadData = True
        Trace(XPtraceSysDebug.GCLTRACE_SUB_OUT Or XPtraceSysDebug.GCLTRACE_PRINTRESULT, "IniReadData", sFileName, sSection)
        Exit Function

ReadIni_Error:

        ' Error 5 is retried: Resume re-runs the failing statement after 100 ms. After more than
        ' 20 retries (about two seconds) the error is shown and the function returns False.
        If Err.Number = 5 Then
            If iTimeoutCount > 20 Then
                iTimeoutCount = 0
                MsgBox("INIReadData (2 s): " & CStr(Err.Number) & vbCrLf & Err.Description & vbCrLf & "File: " & sFileName, vbInformation, "RAMainNet.RARuntime.IniReadData")
                Trace(XPtraceSysDebug.GCLTRACE_TRACE_FEHLER, "INIReadData", sFileName, Err.Description)
                Err.Clear()
                Exit Function
            Else
                Sleep(100)
                iTimeoutCount = iTimeoutCount + 1
                Resume
            End If
        End If

        ' Any other error is shown with its number, description and file, then traced and reported
        ' as False.
        sErrors = "Fehler: " & CStr(Err.Number)
        Dim sErrorCaption = sErrors
        sErrors = sErrors & vbCr & Err.Description & vbCr & "Zeile: " & CStr(Erl()) & vbCr & "Datei: " & sFileName
        Call MsgBox(sErrors, vbExclamation, "RAMainNet.RARuntime.IniReadData")
        Trace(XPtraceSysDebug.GCLTRACE_TRACE_FEHLER, "INIReadData", sErrorCaption, Err.Description, sFileName)
        IniReadData = False
        Err.Clear()
    End Function
    Private Function ReadAllTextFromFile(sFileName As String) As String()
        Try
            ' Read failures are traced and rethrown as RAIniException, with the original exception
            ' kept as the inner exception.
            Return File.ReadAllLines(sFileName)
        Catch ex As Exception
            Trace(XPtraceSysDebug.GCLTRACE_TRACE_FEHLER, "ReadAllTextFromFile", My.Resources.str158, "Datei: " & sFileName)
            Throw New RAIniException(My.Resources.str158 & ", Datei: " & sFileName, ex)
        End Try
    End Function
    Private Function lLizenziert_2001(lNummer_des_Moduls As Integer) As Integer
        Dim lZahlenwert As Integer
        ' Modules 71 and 72 compare against the value at characters 397–400; all others compare
        ' against 393–396.
        Select Case lNummer_des_Moduls
            Case 71, 72
                lZahlenwert = RAMakeLongFromString(Mid$(mvarsLizenzstring_2001, 397, 4))
            Case Else
                lZahlenwert = RAMakeLongFromString(Mid$(mvarsLizenzstring_2001, 393, 4))
        End Select
        ' Each module owns four characters starting at (n-1)*4+1, e.g. module 3 uses characters
        ' 9–12. That value divided by n and rounded by CInt must equal base + n; with base 10,
        ' module 3 needs a value such as 39. On a match the base is returned, otherwise 0.
        If CInt(RAMakeLongFromString(Mid$(mvarsLizenzstring_2001, ((lNummer_des_Moduls - 1) * 4) + 1, 4)) / lNummer_des_Moduls) = lZahlenwert + lNummer_des_Moduls Then
            lLizenziert_2001 = lZahlenwert
        End If
    End Function
    Public Function RAAddBackSlash(sPath As String) As String
        ' Trims first, so "C:\Temp " becomes "C:\Temp\" and an empty or Nothing path becomes "\".
        sPath = Trim(sPath)
        If Right$(sPath, 1) = "\" Then
            RAAddBackSlash = sPath
        Else
            RAAddBackSlash = sPath & "\"
        End If
    End Function
    ''' <summary>
    ''' Searches the top-level windows for the first whose title starts with sFensterTitel, ignoring
    ''' case, and returns its handle or 0. When sFensterClasse is given, the class name must match
    ''' too; bWindowNichtAktivieren only reports the match without showing or focusing the window.
    ''' </summary>
    Public Function RAAktiviereFenster(sFensterTitel As String, Optional sFensterClasse As String = Nothing, Optional bHasDCNichBerücksichtigen As Boolean = True, Optional bWindowNichtAktivieren As Boolean = False) As Integer

        Trace(XPtraceSysDebug.GCLTRACE_SUB_IN, "RAAktiviereFenster")
        Try
            RAAktiviereFenster = 0
            sFensterTitel = UCase(sFensterTitel)

            Dim bActivatedWindow As Boolean
            ' Starts at the first window in Z-order (GW_HWNDFIRST) and steps through its siblings
            ' with GW_HWNDNEXT until GetWindow returns 0.
            Dim hWndNext As Integer = GetWindow(GetTopWindow(0), 0)

            Do While hWndNext <> 0
                hWndNext = GetWindow(hWndNext, 2)

                If hWndNext > 0 Then
                    Dim iClasseLen As Integer = GetWindowTextLength(hWndNext)
                    If iClasseLen > 0 Then
                        ' The buffer holds the title plus room for the terminating null;
                        ' GetWindowText returns the number of characters copied, so 0 means no
                        ' text was read.
                        Dim sWinTitel As String = New String(" "c, iClasseLen + 1)
                        bActivatedWindow = GetWindowText(hWndNext, sWinTitel, Len(sWinTitel)) > 0
                        If bActivatedWindow Then
                            ' Prefix comparison, so "EDITOR" matches a window titled "Editor -
                            ' notes.txt"; trailing buffer spaces do not matter because only
                            ' Len(sFensterTitel) characters are compared.
                            If Mid(UCase(sWinTitel), 1, Len(sFensterTitel)) = sFensterTitel Then

                                If Len(sFensterClasse) > 0 Then
                                    Dim sTmp As String = Space(255)
                                    ' GetClassName returns the copied length, which cuts the
                                    ' 255-space buffer down to the real class name.
                                    iClasseLen = GetClassName(hWndNext, sTmp, 255)
                                    sTmp = Mid(sTmp, 1, iClasseLen)
                                    ' By default a trailing "DC" is removed from both names before
                                    ' comparing, so "MyWndDC" and "MyWnd" count as equal. Unlike
                                    ' the title check, the class comparison is case-sensitive.
                                    ' sFensterClasse is passed ByVal, so trimming it does not
                                    ' affect the caller.
                                    If bHasDCNichBerücksichtigen Then
                                        If Right$(sTmp, 2) = "DC" Then
                                            sTmp = Mid$(sTmp, 1, Len(sTmp) - 2)
                                        End If
                                        If Right(sFensterClasse, 2) = "DC" Then
                                            sFensterClasse = Mid$(sFensterClasse, 1, Len(sFensterClasse) - 2)
                                        End If
                                        If sTmp = sFensterClasse Then
                                            If bWindowNichtAktivieren Then
                                                bActivatedWindow = True
                                            Else
                                                ' SW_SHOWNORMAL restores the window; whether
                                                ' SetForegroundWindow succeeds decides if the handle
                                                ' is returned.
                                                ShowWindow(hWndNext, 1)
                                                bActivatedWindow = SetForegroundWindow(hWndNext) <> 0
                                            End If
                                            If bActivatedWindow Then
                                                RAAktiviereFenster = hWndNext
                                            End If
                                        End If
                                    Else
                                        If sTmp = sFensterClasse Then
                                            If bWindowNichtAktivieren Then
                                                bActivatedWindow = True
                                            Else
                                                ShowWindow(hWndNext, 1)
                                                bActivatedWindow = SetForegroundWindow(hWndNext) <> 0
                                            End If
                                            If bActivatedWindow Then
                                                RAAktiviereFenster = hWndNext
                                            End If
                                        End If
                                    End If
                                Else
                                    If bWindowNichtAktivieren Then
                                        bActivatedWindow = True
                                    Else
                                        ' Without a class filter, the window is shown, brought to
                                        ' the foreground, made topmost (HWND_TOPMOST) and then
                                        ' non-topmost (HWND_NOTOPMOST). Flags 67 are SWP_NOSIZE,
                                        ' SWP_NOMOVE and SWP_SHOWWINDOW, so only the Z-order
                                        ' changes, and the last call's result decides the return
                                        ' value.
                                        ShowWindow(hWndNext, 5)
                                        SetForegroundWindow(hWndNext)
                                        SetWindowPos(hWndNext, -1, 0, 0, 0, 0, 67)
                                        bActivatedWindow = SetWindowPos(hWndNext, -2, 0, 0, 0, 0, 67) <> 0
                                    End If
                                    If bActivatedWindow Then
                                        RAAktiviereFenster = hWndNext
                                    End If
                                End If
                                ' The search ends at the first title match even when the class
                                ' check failed, so a later window with the right class is never
                                ' examined and 0 is returned.
                                hWndNext = 0

                            End If
                        End If
                    End If
                End If
            Loop
            Trace(XPtraceSysDebug.GCLTRACE_SUB_OUT Or XPtraceSysDebug.GCLTRACE_PRINTRESULT, "RAAktiviereFenster")
        Catch ex As Exception
            ' Errors are only traced; the function then returns the handle set so far, or 0.
            Trace(XPtraceSysDebug.GCLTRACE_TRACE_FEHLER, "RAAktiviereFenster", Err.Description)
        End Try
    End Function
End Class

' Provides RARuntime's helpers for several tasks: writing a content value to a pool and mirroring
' it in memory, saving the current paths, converting numbers between dot and comma formats,
' showing message boxes that may go to an external program, sending text to a window handle,
' testing UI flags, and encrypting or decrypting a user's rights entries. The methods share class
' and module state: mvarsPoolPath and mvarlBenutzerNr decide when a write is also mirrored into
' RADat. p_lChangeProperties is both read and briefly changed as a bit mask. mvarlHwnd32ra decides
' whether anything is sent. gbUseRACrypto is switched off while the rights entries are being
' processed and is set back afterwards.
#Region "Imports"

Imports System.Runtime.InteropServices
Imports galvolin.common.contracts
Imports galvolin.common.routines
Imports galvolin.common.ramain.modVariablen
Imports galvolin.common.disposables
#End Region

Partial Public NotInheritable Class RARuntime

#Region "Member-Variablen"

#End Region

#Region "Functions"
    '************************************ Functions ***************************************
    '* Name: 	RAWriteDatDollarEx
    '* Parameter:	(in) parameterNumber	als Integer
    '*  			(in) parameter	als String
    '*		        (in) poolPath	als String
    '*		        (in) userNumber	als Integer
    '*		        (in) scope	als ParameterScope
    '* Aufgabe:	Schreiben einer Inhaltsdatei unter Zugrundelegung einer
    '*			                           gesonderten Poolpath
    '* Rückgabe:	Erfolg 	(0)
    '*		Fehler  (-10)
    '**************************************************************************************
    Public Function RAWriteDatDollarEx(parameterNumber As Integer, parameter As String, poolPath As String, userNumber As Integer, scope As galvolin.common.contracts.ParameterScope) As Integer

        ' Holds the result: -10 when the given pool directory is absent, otherwise whatever
        ' pclsPublic.WriteDatDollar returns.
        Dim lWriteDat As Integer
        Dim poolEqual As Boolean
        Dim userEqual As Boolean = False
        'Auftrag für ChangeProperties-Manager
        Dim lTempChangeProperties As Boolean
        Dim existsDir As Boolean = False

        ' An empty path stands for the current pool, so normalising Nothing lets the Length and
        ' Equals checks below run without a null check.
        If poolPath Is Nothing Then
            poolPath = String.Empty
        End If


        ' Only user numbers 1 to 250 are accepted; 0 or 251, for example, become the current user,
        ' which also makes the later userEqual test true.
        If userNumber < 1 OrElse userNumber > 250 Then
            ' Parameterfehler -> Aktuellen Benutzer verwenden
            userNumber = mvarlBenutzerNr
        End If

        Trace(XPtraceSysDebug.SysDebug,
            "RAWriteDatDollarEx_1",
            {[parameterNumber].ToString(), parameter, poolPath, userNumber.ToString() & ", " & scope.ToString()})

        ' Existierendes ("vorhandenes") Verzeichnis ?
        If poolPath.Length > 0 Then
            ' If Exists throws, the error is traced and existsDir stays False, so the call ends
            ' with -10 exactly as for a missing directory.
            Try
                existsDir = IO.Directory.Exists(poolPath)
                Trace("RAWriteDatDollarEx_1",
                      {"Directory.Exists", poolPath, existsDir.ToString()})
            Catch ex As Exception
                Trace(XPtraceSysDebug.SysDebugError,
                      "RAWriteDatDollarEx_1",
                      {"Directory.Exists", poolPath, ex.Message})
            End Try
        End If

        ' Verzeichnis nicht vorhanden ! (Sollte eigentlich nicht passieren)
        If Not (existsDir OrElse String.IsNullOrEmpty(poolPath)) Then
            ' For example, a non-empty poolPath naming a folder that does not exist returns -10
            ' without any write; an empty poolPath never reaches this branch.
            lWriteDat = -10
        Else
            ' The persistent write is delegated first; the in-memory copy below is only updated
            ' after it and only when it did not return -1.
            lWriteDat = pclsPublic.WriteDatDollar(parameterNumber, parameter, poolPath, userNumber, scope)

            'Sollte die Inhaltsdatei global geschrieben werden ?
            poolEqual = (String.IsNullOrEmpty(poolPath) OrElse poolPath.Equals(mvarsPoolPath, System.StringComparison.OrdinalIgnoreCase))
            'Sollte die Inhaltsdatei für den 'local equal user' geschrieben werden ?
            userEqual = userNumber.Equals(mvarlBenutzerNr)
            'Wenn WriteDatDollar -1 liefert, kommt folgendes nicht zur Ausführung
            If lWriteDat <> -1 Then
                ' The value is mirrored into RADat only when the target is the current pool and
                ' the current user. The pool counts as current when it is empty or equals
                ' mvarsPoolPath ignoring case. Writes for another pool or another user leave the
                ' in-memory values untouched.
                If poolEqual Then ' Nur global

                    If userEqual Then 'ee und eeex
                        lTempChangeProperties = False
                        ' Bit 1 of p_lChangeProperties is set only around the RADat assignment and
                        ' is cleared afterwards only if this method set it, so a bit the caller
                        ' had already set survives.
                        If (p_lChangeProperties And CType(1, RAChangeProperties)) = 0 Then
                            p_lChangeProperties = p_lChangeProperties Or CType(1, RAChangeProperties)
                            lTempChangeProperties = True
                        End If

                        RADat(parameterNumber) = parameter

                        If lTempChangeProperties Then
                            p_lChangeProperties = p_lChangeProperties And (Not CType(1, RAChangeProperties))
                        End If
                    End If
                End If
            End If
        End If

        ' The return trace logs the same code the caller receives.
        Trace(XPtraceSysDebug.SysDebugClassReturn,
              "RAWriteDatDollarEx_1",
              {lWriteDat.ToString()})

        Return lWriteDat

    End Function

    '************************************ Functions ***************************************
    '* Name: 	RAWritePlatz
    '* Parameter:	-
    '* Aufgabe:	                           Schreiben der aktuellen Pfadinformationen in das Komunikationsfile
    '*
    '**************************************************************************************
    Public Sub RAWritePlatz()
        ' Writes the four path fields under "Global", with a Nothing path written as an empty
        ' string. An exception on any write abandons the remaining ones silently, so the earlier
        ' fields can be updated while the later ones keep old values.
        Dim Registry As RAclsRegistry

        Try
            Registry = New RAclsRegistry

            'INI_RA_DATAPATH
            Registry.WriteUserInformationString("Global", "DatPath", CType(IIf(mvarsDatPath Is Nothing, String.Empty, mvarsDatPath), String))

            'INI_RA_EXEPATH
            Registry.WriteUserInformationString("Global", "ExePath", CType(IIf(mvarsExePath Is Nothing, String.Empty, mvarsExePath), String))

            'INI_RA_NETRAPATH
            Registry.WriteUserInformationString("Global", "NetRAPath", CType(IIf(mvarsNetRAPath Is Nothing, String.Empty, mvarsNetRAPath), String))

            'KEY_RA_POOL 
            Registry.WriteUserInformationString("Global", "PoolPath", CType(IIf(mvarsPoolPath Is Nothing, String.Empty, mvarsPoolPath), String))
        Catch ex As Exception
            'Ignore
            Exit Sub
        End Try
    End Sub
    '************************************ Functions ***************************************
    '* Name: 	RAZahl
    '*
    '* Beschr.:	setzt bei Punkt vor den letzten 2 Stellen ein Komma und Tausenderpunkte.
    '* Returnwerte:	formatierter Text, links mit Blanks auf die ursprüngliche Länge aufgefüllt
    '*
    '*				zu übergebender Text, der ggf. die Kommastellen
    '*				enthält.
    '**************************************************************************************
    Public Function RAZahl(ByRef z As String) As String
        ' Turns a dot in front of the last two digits into a comma and groups thousands with dots.
        ' The grouped text is returned right-aligned only if it fits into the original length;
        ' otherwise the merely comma-converted text is returned.
        Trace("RAZahl")

        Dim zahl, Vorz, Anschlag As String
        Dim lz, lv, lzNeu As Integer

        'Triggern, wenn falscher Punkt als Komma vor den letzten 2 Stellen steht.
        'Angetriggert wird erst, nachdem mindestens 3 Stellen vorhanden sind.
        zahl = z
        ' The original length serves both for the trigger test and as the width of the
        ' right-aligned result.
        lz = Len(z)
        RAZahl = z

        ' Only the first dot is checked. "12.50" (length 5, dot at 3) triggers, while "1.234.50"
        ' does not, because its first dot is at 2.
        If lz >= 3 And InStr(z, ".") = Len(z) - 2 Then
            ' The Mid statement overwrites the single dot with a comma in place; this ungrouped
            ' text stays the result unless the grouped form fits.
            Mid(z, Len(z) - 2) = ","
            RAZahl = z

            z = Trim(z)
            ' The sign is removed so it is not counted while grouping; it is put back in front of
            ' the digits when padding.
            If Left(z, 1) = "-" Then
                z = Mid$(z, 2)
                Vorz = "-"
            End If
            If Left(z, 1) = "+" Then
                z = Mid$(z, 2)
                Vorz = "+"
            End If
            ' Any other dots are dropped so the digits can be regrouped from scratch.
            z = Replace(z, ".", Nothing)
            lzNeu = Len(z)
            ' Right(z, 3) is the comma plus two decimals. For example, "1234567,89" (length 10)
            ' becomes "1.234.567,89".
            If lzNeu > 12 Then
                z = Left(z, Len(z) - 12) & "." & Mid$(z, Len(z) - 11, 3) & "." & Mid$(z, Len(z) - 8, 3) & "." & Mid$(z, Len(z) - 5, 3) & Right(z, 3)
            ElseIf lzNeu > 9 Then
                z = Left(z, Len(z) - 9) & "." & Mid$(z, Len(z) - 8, 3) & "." & Mid$(z, Len(z) - 5, 3) & Right(z, 3)
            ElseIf lzNeu > 6 Then
                z = Left(z, Len(z) - 6) & "." & Mid$(z, Len(z) - 5, 3) & Right(z, 3)
            End If
        End If

        lv = Len(z) + Len(Vorz)
        ' Example: "   1234.56" (length 10) becomes "1.234,56" (length 8), which is shorter, so "
        ' 1.234,56" is returned. "1234567.89" grows to 12 characters, so "1234567,89" is returned
        ' instead.
        If lv < lz Then
            Anschlag = Space(50) + Vorz + z
            RAZahl = Right$(Anschlag, lz)
        End If

        ' The caller's ByRef argument is restored, so it is unchanged even though z was edited
        ' above.
        z = zahl
    End Function

    '************************************ Functions ***************************************
    '* Name: 	RAZahlr
    '*
    '* Beschr.:	prüft, ob vor dem Kommanstellen der Punkt als
    '*                    Tausenderzeiger gesetzt wird.
    '* Returnwerte:	Rückgabe des zu prüfenden Textes. Formatierte Werte.
    '*
    '*				zu prüfender Text, der ggf. die Kommastellen
    '*				enthält.
    '**************************************************************************************
    Public Function RAZahlr(ByRef RT As String) As String
        ' Converts a comma- or dot-formatted number into dot-decimal form without thousands
        ' separators; RT itself is not modified.
        Trace("RAZahlr")

        Dim vtp As Integer
        Dim p As Integer

        Dim ra As String
        ra = RT

        ' Text with commas but no dots is handed to RAChange for the comma-to-dot replacement.
        If InStr(ra, ",") > 0 And InStr(ra, ".") = 0 Then
            RAChange(ra, ",", ".")
        Else
            ' Mixed text is unified to dots first, then thousands dots are stripped from the left.
            ra = Replace(ra, ",", ".")
            Do While True
                vtp = 0
                p = InStr(ra, ".")
                If p = 0 Then Exit Do
                If p < Len(ra) Then vtp = InStr(p + 1, ra, ".")
                ' A dot is removed when another dot follows it or when exactly three characters
                ' follow it; the loop stops at the first dot that is neither. For example,
                ' "1.234,56" becomes "1.234.56" and then "1234.56"; "1.234" becomes "1234".
                If vtp <> 0 Or p = Len(ra) - 3 Then
                    ra = Left$(ra, p - 1) + Mid$(ra, p + 1)
                Else
                    Exit Do
                End If
            Loop
        End If

        RAZahlr = ra
    End Function

    '************************************ Functions ***************************************
    '* Name: 	RAZVal
    '*
    '* Beschr.:	prüft, ob andere Zeichen als eine Nummer gesetzt wird
    '* Returnwerte:	Rückgabe des zu prüfenden Textes
    '*               Eine mögliche Nummer
    '*
    '*				zu prüfender Text, der ggf. die Kommastellen
    '*				enthält.
    '**************************************************************************************
    Public Function RAZVal(ByVal i As String) As Double
        ' Val reads the leading number and stops at the first character it cannot use. Replacing
        ' &, %, E, D and < with x keeps Val from treating them as part of a number, such as an &H
        ' prefix or an E/D exponent. The comma becomes a dot because Val only accepts the dot as
        ' decimal separator. For example, "1,5E3" gives "1.5x3" and returns 1.5, and "&H10"
        ' returns 0.
        Trace("RAZVal")

        i = Replace(i, "&", "x")
        i = Replace(i, "%", "x")
        i = Replace(i, "E", "x")
        i = Replace(i, "e", "x")
        i = Replace(i, "D", "x")
        i = Replace(i, "d", "x")
        i = Replace(i, ",", ".")
        i = Replace(i, "<", "x")
        Return Val(i)
    End Function
    <System.Obsolete("Bitte verwenden Sie nur noch die Funktion RAMsgBoxEx.")> _
    Public Function RAMsgBox(ByVal sPrompt As String, _
                         Optional ByVal xButtons As Microsoft.VisualBasic.MsgBoxStyle = MsgBoxStyle.OkOnly, _
                         Optional ByVal sTitle As String = "", _
                         Optional ByRef sHelpfile As String = "", _
                         Optional ByRef lHelpContextID As Integer = 0) As Microsoft.VisualBasic.MsgBoxResult

        ' The help-file arguments are accepted but ignored; the call forwards to the MsgBoxStyle
        ' overload.
        Return Me.RAMsgBoxEx(sPrompt, _
                             xButtons, _
                             sTitle)

    End Function
    Public Function RAMsgBoxEx(ByVal sPrompt As String, _
                         ByVal sTitle As String, _
                         ByVal xIcon As MessageBoxIcon, _
                         Optional ByVal xButtons As MessageBoxButtons = MessageBoxButtons.OK) As DialogResult

        ' Mask 5: the external display is also chosen when all bits of 5 are set in
        ' p_lChangeProperties, whatever the Style setting says.
        Dim lChangeProperties As RAChangeProperties = CType(5, RAChangeProperties)
        Dim iStyle As Integer = 1.0R

        ' The style code becomes the first character of the parameter string: Warning or
        ' Information give 3, Error gives 2, anything else gives 1.
        Select Case xIcon
            Case MessageBoxIcon.Warning, MessageBoxIcon.Information
                iStyle = 3.0R
            Case MessageBoxIcon.Error
                iStyle = 2.0R
            Case Else
                iStyle = 1.0R
        End Select
        ' The external path is used only for the plain OK button set (0) and when RAGetOSVersion()
        ' is at least 20501; every other case shows a normal MessageBox.
        If xButtons = 0 AndAlso RAGetOSVersion() >= 20501 Then
            ' The Style entry defaults to "1", so a missing entry also selects the external
            ' display.
            If Val(Me.RAGetProfile("RAMsgBoxEx", _
                                   "Style", _
                                   "1", _
                                   "32dienst.ini")) = 1.0R _
               OrElse (p_lChangeProperties And lChangeProperties) = lChangeProperties Then

                Dim sFile As String = RAPlatz.sNETProgramDir.CombinePath("32ramsg.exe")
                ' Layout: style character, title, ChrW(5), prompt, ChrW(5), "0", ChrW(5), "0".
                Dim sParameter As String = Chr(iStyle) & _
                                               sTitle & ChrW(5) & sPrompt & ChrW(5) & "0" & ChrW(5) & "0"

                ' When the message program is not in the NET program directory, a known window
                ' handle makes the text go through RASendTo32RA. Otherwise the program is started
                ' through a launcher under the local install drive, with its quoted path passed
                ' after /XShellEx=.
                If Not IO.File.Exists(sFile) Then
                    If RAlHwnd32ra <> 0 Then
                        RASendTo32RA("", "/M:PF1512/Y:" & sParameter)

                        Return DialogResult.OK
                    Else
                        sFile = IO.Path.Combine(RAPlatz.sLocalInstallDrive, _
                                                "ra\winexe\rmx.32ra.exe")
                        sParameter = "/XShellEx=" & Chr(34) & IO.Path.Combine(RAPlatz.sNETProgramDir, _
                                                                              "32ramsg.exe") & Chr(34) & _
                                         " " & _
                                         sParameter
                    End If
                End If
                ' If the chosen file is still absent, control falls through to MessageBox.Show.
                If IO.File.Exists(sFile) Then
                    pclsPublic.TryMonitorInLogFile("RARuntime.RAMsgBoxEx", New String() {sFile, sParameter})

                    ' The process is started without waiting, and OK is returned whatever the user
                    ' does in that window, so callers get no real answer on this path.
                    System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo() _
                                                     With {.FileName = sFile, _
                                                           .Arguments = sParameter})

                    Return DialogResult.OK
                End If
            End If
        End If

        Return System.Windows.Forms.MessageBox.Show(sPrompt, sTitle, xButtons, xIcon)
    End Function
    Public Function RAMsgBoxEx(ByVal sPrompt As String, _
                               ByVal sTitle As String, _
                               Optional ByVal xButtons As MessageBoxButtons = MessageBoxButtons.OK) As DialogResult
        ' Same as the icon overload with MessageBoxIcon.None, so the style code sent is 1.
        Return Me.RAMsgBoxEx(sPrompt, sTitle, MessageBoxIcon.None, xButtons)
    End Function
    Public Function RAMsgBoxEx(ByVal sPrompt As String, _
                               Optional ByVal xButtons As MsgBoxStyle = MsgBoxStyle.OkOnly, _
                               Optional ByVal sTitle As String = "", _
                               Optional ByRef sHelpfile As String = "", _
                               Optional ByRef lHelpContextID As Integer = 0) As MsgBoxResult

        Dim lChangeProperties As RAChangeProperties = CType(5, RAChangeProperties)
        pclsPublic.TryMonitorInLogFile("RARuntime.RAMsgBoxEx (Alt)", New String() {sPrompt, sTitle})

        ' The style is tested bit by bit (OkCancel 1, AbortRetryIgnore 2, YesNo 4), so YesNoCancel
        ' and RetryCancel also fall through to MsgBox. Icon bits do not matter: Critical (16) with
        ' OK passes, while YesNo (4) does not.
        If ((xButtons And MsgBoxStyle.OkCancel) = 0 AndAlso ((xButtons And MsgBoxStyle.AbortRetryIgnore) = 0) AndAlso ((xButtons And MsgBoxStyle.YesNo) = 0) AndAlso RAGetOSVersion() >= 20501) Then
            If (Val(Me.RAGetProfile("RAMsgBoxEx", "Style", "1", "32dienst.ini")) = 1.0 OrElse _
                                    ((p_lChangeProperties And lChangeProperties) = lChangeProperties)) Then
                ' The program is looked for in the NET program directory first, then in ExePath.
                ' It is started with no arguments, and Ok is returned at once.
                Dim sFile As String = RAPlatz.sNETProgramDir.CombinePath("32ramsg.exe")

                If Not IO.File.Exists(sFile) Then
                    sFile = RAPlatz.sExePath.CombinePath("32ramsg.exe")
                End If
                If IO.File.Exists(sFile) Then
                    System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo() With {.FileName = sFile})

                    Return MsgBoxResult.Ok
                End If
            End If
        End If

        ' This fallback is the only path that returns the user's real choice; the help arguments
        ' are not used.
        Return MsgBox(sPrompt, xButtons, sTitle)
    End Function

    '************************************ Functions ***************************************
    '* Name: 	RASendTo32RA
    '*
    '* Aufgabe:	Senden einer Message von der RA++-DLL an das 32Ra
    '*		                           über SendMessage
    '*
    '* Rückgabe:   Rückgabewert von SendMessage
    '*		        0 = 32RA nicht aufgerufen
    '**************************************************************************************
    Public Function RASendTo32RA(Optional ByVal sRegistryKey As String = "", Optional ByVal sMessage As String = "Terminierung", Optional ByVal sExtendedMessage As String = "") As Int32

        ' Entry and exit are both traced and logged, so the log shows the message before and after
        ' any registry text is appended.
        Trace(Contracts.XPtraceSysDebug.SysDebug, "RASendTo32RA", {"32RA-Handle: " & mvarlHwnd32ra.ToString(),
                                "Message: " & sMessage,
                                "ExtendedMessage: " & IIf(String.IsNullOrEmpty(sExtendedMessage), "", sExtendedMessage)})
        pclsPublic.TryMonitorInLogFile("RARuntime.RASendTo32RA", New String() {"IN", "32RA-Handle: " & mvarlHwnd32ra.ToString(), "Message: " & sMessage, "ExtendedMessage: " & IIf(String.IsNullOrEmpty(sExtendedMessage), "", sExtendedMessage)})

        Dim lResult As Int32 = 0

        ' With a zero handle nothing is sent and 0 is returned.
        If mvarlHwnd32ra <> 0 Then
            ' When no extended text is given but a registry key is, the "Aufrufer" value under
            ' that key is queried into sExtendedMessage.
            If String.IsNullOrEmpty(sExtendedMessage) AndAlso
                Not String.IsNullOrEmpty(sRegistryKey) Then

                Dim oRegistry As New RAclsRegistry() With {.Company = "SELVOLIO", .ProductName = "SELVOLIO"}

                oRegistry.QueryUserInformationString(sRegistryKey, "Aufrufer", sExtendedMessage)
            End If

            ' The texts are joined with one space; for example, the default message with extended
            ' text "X" becomes "Terminierung X".
            If Not String.IsNullOrEmpty(sExtendedMessage) Then
                sMessage = sMessage & " " & sExtendedMessage
            End If
            ' Sent with message code 12, Nothing as wParam and the text as lParam; the SendMessage
            ' result is returned unchanged.
            lResult = SendMessage(mvarlHwnd32ra, 12, Nothing, sMessage)
        End If

        Trace(Contracts.XPtraceSysDebug.SysDebugClassReturn, "RASendTo32RA", {"32RA-Handle: " & mvarlHwnd32ra.ToString(),
                                "Message: " & sMessage,
                                "ExtendedMessage: " & IIf(String.IsNullOrEmpty(sExtendedMessage), "", sExtendedMessage)})
        pclsPublic.TryMonitorInLogFile("RARuntime.RASendTo32RA", New String() {"OUT", "32RA-Handle: " & mvarlHwnd32ra.ToString(), "Message: " & sMessage, "ExtendedMessage: " & IIf(String.IsNullOrEmpty(sExtendedMessage), "", sExtendedMessage)})

        Return lResult
    End Function
    '************************************ Functions ***************************************
    '* Name: 	RAIsUserInterface
    '* Parameter:	(in) UIValue	als RAUI
    '*	                           
    '* Aufgabe:	Abfrage ob angegeben Ui-Value genutzte wird
    '*	                           
    '* Rückgabe:	True
    '*	           False
    '**************************************************************************************
    Public Function RAIsUserInterface(ByVal UIValue As Contracts.RAUI) As Boolean
        ' True only when every bit of UIValue is set in p_lUIValue, so a combined value needs all
        ' its bits; a UIValue of 0 is always True.
        Return ((p_lUIValue And UIValue) = UIValue)
    End Function

    Public Sub RADecryptRechteIni(sPasswort As String)

        ' gbUseRACrypto is False while either this method or RAEncryptRechteIni processes entries,
        ' so any call that enters then returns immediately without doing anything.
        If Not gbUseRACrypto Then Return

        SyncLock RaDecryptRechteIniLock

            ' The user number, as text, is used as the profile section of 32PA.INI.
            Dim sUser As String = RABenutzer.lNummer

            pclsPublic.TryMonitorInLogFile("RARuntime.RADecryptRechteIni", New String() {"Benutzer=" & sUser})

            ' Decryption runs only with a non-empty password and when the user's RechteChiffriert
            ' entry reads True; otherwise nothing changes.
            If Len(sPasswort) > 0 AndAlso RAGetProfileBoolean(sUser, "RechteChiffriert", False, "32PA.INI") Then
                ' The switch stays off for the whole list of DecryptRecht calls and is set back to
                ' True only after the last one.
                gbUseRACrypto = False

                pclsPublic.TryMonitorInLogFile("RARuntime.RADecryptRechteIni", New String() {"Start"})

                ' Each call handles one named entry of the user's section with the same password;
                ' entries not listed here are left as they are.
                Call DecryptRecht(sUser, "Rechte", sPasswort)
                Call DecryptRecht(sUser, "RechteII", sPasswort)
                Call DecryptRecht(sUser, CStr(8), sPasswort)
                Call DecryptRecht(sUser, CStr(256), sPasswort)
                Call DecryptRecht(sUser, CStr(32), sPasswort)
                Call DecryptRecht(sUser, CStr(128), sPasswort)
                Call DecryptRecht(sUser, CStr(512), sPasswort)
                Call DecryptRecht(sUser, CStr(1024), sPasswort)
                Call DecryptRecht(sUser, CStr(2048), sPasswort)  'Termine 
                Call DecryptRecht(sUser, CStr(4096), sPasswort)
                Call DecryptRecht(sUser, CStr(16384), sPasswort)
                Call DecryptRecht(sUser, CStr(131072), sPasswort)
                Call DecryptRecht(sUser, CStr(8388608), sPasswort)
                Call DecryptRecht(sUser, CStr(33554432), sPasswort)
                Call DecryptRecht(sUser, mcsID_RECHTEII & CStr(4), sPasswort)
                Call DecryptRecht(sUser, mcsID_RECHTEII & CStr(16), sPasswort)
                Call DecryptRecht(sUser, mcsID_RECHTEII & CStr(32), sPasswort)
                Call DecryptRecht(sUser, mcsID_RECHTEII & CStr(64), sPasswort)
                Call DecryptRecht(sUser, mcsID_RECHTEII & CStr(512), sPasswort)
                Call DecryptRecht(sUser, mcsID_RECHTEII & CStr(1024), sPasswort)
                Call DecryptRecht(sUser, "RAEASBAEAR", sPasswort)
                Call DecryptRecht(sUser, "RAEAJGAEAR", sPasswort)
                Call DecryptRecht(sUser, "RAZHIIDZIIHZAR", sPasswort)
                Call DecryptRecht(sUser, "RAZHIISBIIHZAR", sPasswort)
                Call DecryptRecht(sUser, "RAEAEPAEAR", sPasswort)
                Call DecryptRecht(sUser, mcsID_RECHTEII & CStr(2048), sPasswort)
                Call DecryptRecht(sUser, "DATENEXABO", sPasswort)
                Call DecryptRecht(sUser, "DATENEXRABOX", sPasswort)
                Call DecryptRecht(sUser, "DATENEXSENDEN", sPasswort)
                Call DecryptRecht(sUser, "RAEAEFAEAR", sPasswort)
                Call DecryptRecht(sUser, "RAEAREAEAR", sPasswort)
                Call DecryptRecht(sUser, "RADPDPPDAR", sPasswort)

                pclsPublic.TryMonitorInLogFile("RARuntime.RADecryptRechteIni", New String() {"End"})

                gbUseRACrypto = True

                ' The user's RechteChiffriert entry is reset only after every entry has been
                ' processed.
                RAPutProfile(sUser, "RechteChiffriert", Nothing, "32PA.INI")
            End If

        End SyncLock

    End Sub

    Public Sub RAEncryptRechteIni(sPasswort As String)

        ' Nothing happens while the crypto switch is off or without a password.
        If Not gbUseRACrypto OrElse String.IsNullOrEmpty(sPasswort) Then Return

        SyncLock RaEncryptRechteIniLock

            Dim sUser As String = RABenutzer.lNummer

            pclsPublic.TryMonitorInLogFile("RARuntime.RAEncryptRechteIni", New String() {"Benutzer=" & sUser})

            ' A user already marked as encrypted is left alone, so the entries are never encrypted
            ' twice.
            If RAGetProfileBoolean(sUser, "RechteChiffriert", False, "32PA.INI") Then Exit Sub

            'RECHTE.ini im aktuellen Poolverzeichnis und vorhandenen  BenutzerVerzeichnis Prüfen ob da das vorhandene Benutzerverzeichnis unverschlüsselt ist. Falls JA die RECHTE.ini mit im aktuellen Benutzerverzeichnis umbenennen (RAsich) und durch Verschlussene im POOLverzeichnis überschreiben.

            Dim sBenutzerVerzeichnis As String
            ' The backup goes to <pool>\rasich\RECHTE.INI.
            Dim sPrivateRaSichPath As String = RAAddBackSlash(mvarsPoolPath) & "rasich"
            Dim sPrivateSichFile As String = RAAddBackSlash(sPrivateRaSichPath) & "RECHTE.INI"

            ' The backup step runs only when no backup exists yet, so an existing backup is never
            ' overwritten here.
            If RAFileExist(sPrivateSichFile) = 0 Then
                'im privaten Verzeichnis gibt es noch keine Sicherung
                Dim sDatVerzeichnis As String
                Dim bEncryptRechteIni As Boolean
                Dim lKennungBenutzerNr As Integer
                Dim bPoolRechteIni As String
                Dim bPrivateRechteIni As Boolean

                'ist in einemm der Benutzerverzeichnisse aber eine verschlüsselte
                sDatVerzeichnis = RAAddBackSlash(mvarsDatPath)
                lKennungBenutzerNr = 1
                bEncryptRechteIni = False


                ' Scans the user directories 1 to 250 under DatPath. For each existing directory,
                ' the directory number is used as the profile section to read RechteChiffriert,
                ' and the scan stops at the first True.
                Do While lKennungBenutzerNr <= 250 And bEncryptRechteIni = False
                    'Kennungsverzeichnis ist vorhanden? und ist es verschlüsselt?
                    sBenutzerVerzeichnis = lKennungBenutzerNr.ToString

                    If RADirExist(sDatVerzeichnis & sBenutzerVerzeichnis) <> 0 Then
                        If RAGetProfileBoolean(sBenutzerVerzeichnis, "RechteChiffriert", False, "32PA.INI") Then
                            bEncryptRechteIni = True
                        End If
                    End If

                    lKennungBenutzerNr += 1
                Loop

                ' The pool RECHTE.INI is copied to the backup only when no user is marked as
                ' encrypted yet.
                If bEncryptRechteIni = False Then
                    'es ist kein benutzerverzeichnis chiffriert ->

                    'überschreiben der Rechte.INI im Poolverzeichnis über das Private
                    bPoolRechteIni = RAAddBackSlash(mvarsPoolPath) & "RECHTE.INI"
                    bPrivateRechteIni = True

                    ' The rasich folder is created when missing; a non-zero RACreatePath result
                    ' counts as failure and skips the copy.
                    If RADirExist(sPrivateRaSichPath) = 0 Then

                        'RAS Verzeichnis auf der Festplatte anlegen
                        If RACreatePath(sPrivateRaSichPath) <> 0 Then
                            bPrivateRechteIni = False
                            Trace("RAEncryptRechteIni", New String() {"Das Verzeichnis " & sPrivateRaSichPath & "konnte nicht angelegt werden.", "", "", ""})
                        End If
                    End If

                    If bPrivateRechteIni Then
                        Try
                            ' A copy error is traced and otherwise ignored; encryption continues
                            ' either way.
                            FileSystem.FileCopy(bPoolRechteIni, sPrivateSichFile)
                        Catch ex As Exception
                            Trace(Contracts.XPtraceSysDebug.SysDebugError, "RAEncryptRechteIni", {"Fehler: " & Err.Number, ex.Message, "FileCopy " & bPoolRechteIni & ", " & sPrivateSichFile})
                        End Try
                    End If

                End If

            End If

            ' Same switch handling as in RADecryptRechteIni: off during the EncryptRecht calls,
            ' back on afterwards.
            gbUseRACrypto = False

            pclsPublic.TryMonitorInLogFile("RARuntime.RAEncryptRechteIni", New String() {"Start"})

            Call EncryptRecht(sUser, "Rechte", sPasswort)
            Call EncryptRecht(sUser, "RechteII", sPasswort)
            Call EncryptRecht(sUser, CStr(8), sPasswort)
            Call EncryptRecht(sUser, CStr(256), sPasswort)
            Call EncryptRecht(sUser, CStr(32), sPasswort)
            Call EncryptRecht(sUser, CStr(128), sPasswort)
            Call EncryptRecht(sUser, CStr(512), sPasswort)
            Call EncryptRecht(sUser, CStr(1024), sPasswort)
            Call EncryptRecht(sUser, CStr(2048), sPasswort)  'Termine 
            Call EncryptRecht(sUser, CStr(4096), sPasswort)
            Call EncryptRecht(sUser, CStr(16384), sPasswort)
            Call EncryptRecht(sUser, CStr(131072), sPasswort)
            Call EncryptRecht(sUser, CStr(8388608), sPasswort)
            Call EncryptRecht(sUser, CStr(33554432), sPasswort)
            Call EncryptRecht(sUser, mcsID_RECHTEII & CStr(4), sPasswort)
            Call EncryptRecht(sUser, mcsID_RECHTEII & CStr(16), sPasswort)
            Call EncryptRecht(sUser, mcsID_RECHTEII & CStr(32), sPasswort)
            Call EncryptRecht(sUser, mcsID_RECHTEII & CStr(64), sPasswort)
            Call EncryptRecht(sUser, mcsID_RECHTEII & CStr(512), sPasswort)
            Call EncryptRecht(sUser, "RAEASBAEAR", sPasswort)
            Call EncryptRecht(sUser, "RAEAJGAEAR", sPasswort)
            Call EncryptRecht(sUser, "RAZHIIDZIIHZAR", sPasswort)
            Call EncryptRecht(sUser, "RAZHIISBIIHZAR", sPasswort)
            Call EncryptRecht(sUser, "RAEAEPAEAR", sPasswort)
            Call EncryptRecht(sUser, mcsID_RECHTEII & CStr(2048), sPasswort)
            Call EncryptRecht(sUser, "DATENEXABO", sPasswort)
            Call EncryptRecht(sUser, "DATENEXRABOX", sPasswort)
            Call EncryptRecht(sUser, "DATENEXSENDEN", sPasswort)
            Call EncryptRecht(sUser, "RAEAEFAEAR", sPasswort)
            Call EncryptRecht(sUser, "RAEAREAEAR", sPasswort)
            Call EncryptRecht(sUser, "RADPDPPDAR", sPasswort)

            pclsPublic.TryMonitorInLogFile("RARuntime.RAEncryptRechteIni", New String() {"End"})

            gbUseRACrypto = True

            ' The user is marked as encrypted only after all entries are done, so later calls stop
            ' at the RechteChiffriert check.
            RAPutProfileBoolean(sUser, "RechteChiffriert", True, "32PA.INI")

        End SyncLock

    End Sub

#End Region
End Class

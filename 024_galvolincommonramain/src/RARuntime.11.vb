' Collects runtime helpers that read shared program state (data paths, customer data, the dat and
' RADat settings, INI and registry values, the global crypto object) and act on it. The helpers
' open a help clip, pick settings, convert icons to cursors, detect an 8-bit display and rewrite
' rights entries. Other helpers check prerequisites and close the main menu window for a restart.
' Results come back as return values, ByRef parameters, class fields such as m_b256Farben and
' msError, or rewritten INI entries. Dialogs are shown through a late-bound COM object, with a
' MessageBox fallback in one helper.
Imports galvolin.common.contracts
Imports galvolin.common.interfaces

Partial Public NotInheritable Class RARuntime

    ''' <summary>
    ''' Builds the help clip URL from the clip id, a six-character customer code and an optional
    ''' version, then launches it and returns RAExecute's result. The code is the last four
    ''' characters of ms000 followed by glKundenNummer, plus the year padded to two digits, e.g.
    ''' year 5 gives "05".
    ''' </summary>
    Public Function RAShowClip(ByVal lIDClip As Integer) As Integer
        Dim sVersion As String = String.Empty

        ' The existence check treats -1 as present. Without version.cd, sVersion stays empty and
        ' the URL gets no &v parameter.
        If RAFileExist(mvarsNetRAPath & "\version.cd") = -1 Then
            Dim iNumber As Short = FreeFile()
            FileOpen(iNumber, mvarsNetRAPath & "\version.cd", OpenMode.Input)
            Dim sZeile As String = LineInput(iNumber)
            ' Splits the first line, then splits that result again, so the version is taken from
            ' the output of a second split.
            RASplitABC(sZeile, sVersion, ",")
            sZeile = sVersion
            RASplitABC(sZeile, sVersion, ",")
            ' Dots are stripped, so a version "4.2.1" is sent as "&v=421".
            sVersion = "&v=" & Replace(sVersion, ".", "")
            FileClose(iNumber)
        End If

        Dim lResult As Integer = (New RAclsProgramStart() With {.bUseCreateProcess = False}).RAExecute(("http://www.helpclips.example/?helpid=" & lIDClip & "&kdnr=" & Right(ms000 & glKundenNummer, 4) & Right("0" & glKundenJahrgang, 2)) & sVersion, AppWinStyle.NormalFocus)
        Return lResult
    End Function

    ''' <summary>
    ''' Returns True only when dat(283) contains "Inhouse" and sValue is non-empty. Values starting
    ''' with "V" are looked up in the comma list dat(284); all others are looked up in gsProjekte.
    ''' </summary>
    Public Function RAAenderungenAnzeigen(ByVal sValue As String) As Boolean
        Dim bResult As Boolean = False

        If InStr(dat(283), "Inhouse") > 0 And Len(sValue) > 0 Then
            If Left$(sValue, 1) = "V" Then
                Dim sNoProjekte As String = dat(284)
                If Len(sNoProjekte) > 0 Then
                    ' Appends a trailing comma so the last list entry also matches the search for
                    ' value plus comma, e.g. "V1,V2" becomes "V1,V2," and "V2," is found.
                    If Right(sNoProjekte, 1) <> "," Then sNoProjekte = sNoProjekte & ","
                    If InStr(sNoProjekte, sValue & ",") > 0 Then bResult = True
                End If
            Else
                If Len(gsProjekte) > 0 Then
                    ' The search wraps the value in commas, so gsProjekte must start and end with
                    ' a comma for its first and last entries to match.
                    If InStr(gsProjekte, "," & sValue & ",") > 0 Then bResult = True
                End If
            End If
        End If

        Return bResult
    End Function

    ''' <summary>
    ''' Prüft ob ein Ersatzdruck verwendet wird
    ''' </summary>

    Public Function RAEPostVerwenden(Optional ByRef sParameter As String = "") As Boolean
        ' Returns True when RAEPost/Verwenden in the global INI equals "ja" in any case. A
        ' non-empty sParameter is used as the key to decrypt RAEPost/Chiffre, and the outcome is
        ' passed back through sParameter.
        Trace(XPtraceSysDebug.FUNCTION_CALLED, "RAEPostVerwenden", My.Resources.Resources.str135)
        Dim bEPost As Boolean = False
        Dim sChiffre As String = ""
        Dim sResult As String

        ' Cleared so callers see only an error from this call.
        msError = ""

        If LCase(RAGetProfile("RAEPost", "Verwenden", Nothing, gsGlobalINIFileName)) = "ja" Then
            bEPost = True
            If Len(sParameter) > 0 Then
                sResult = RAGetProfile("RAEPost", "Chiffre", Nothing, gsGlobalINIFileName)
                If Len(sResult) > 0 Then
                    ' Errors in decryption are trapped rather than raised. On failure, or when
                    ' gclsRACrypto is Nothing, sResult keeps the stored Chiffre text, and that
                    ' text is returned.
                    On Error Resume Next
                    Err.Clear()
                    If (gclsRACrypto Is Nothing) = False Then
                        sResult = gclsRACrypto.DecryptString(sResult, sParameter, False)
                    End If
                    If Err.Number <> 0 Then
                        msError = "Fehler: " & Err.Number & Chr(13) &
                                     Err.Description & Chr(13) &
                                     "Zeile: " & Erl() & Chr(13) &
                                     "Methode: DecryptString Klasse: RAclsCrypto"
                        Trace(XPtraceSysDebug.ERR, My.Resources.Resources.str135,
                              "Fehler: " & Err.Number, Err.Description,
                              "Zeile: " & Erl(), "Methode: DecryptString Klasse: RAclsCrypto")
                    End If
                    On Error GoTo 0
                    Err.Clear()
                    sChiffre = sResult
                End If
            End If
        End If

        ' sParameter is always overwritten. It ends up empty when E-Post is off, no key was given
        ' or no Chiffre entry exists.
        sParameter = sChiffre

        Trace(XPtraceSysDebug.FUNCTION_RETURN, "RAEPostVerwenden", My.Resources.Resources.str135, bEPost)
        Return bEPost
    End Function

    ''' <summary>
    ''' Builds the cursor from the icon handle created from the bitmap.
    ''' </summary>
    Public Function BitmapToCursor(bitmap As Bitmap) As Cursor
        Dim hIcon As System.IntPtr = bitmap.GetHicon()
        Return New System.Windows.Forms.Cursor(hIcon)
    End Function

    Public Function RAMouseIconToCursor(raIcon As RAMouseIcons) As System.Windows.Forms.Cursor
        ' The bitmap for the given icon comes from Instance.RAMouseIcon.
        Dim bitmap As Bitmap = Instance.RAMouseIcon(raIcon)
        Return BitmapToCursor(bitmap)
    End Function

    ''' <summary>
    ''' Sets m_b256Farben when the screen reports 8 bits per pixel or when the user registry value
    ''' Test256Farben is "ja". It then sets m_bBitsPerPixelReaded to show the check has run.
    ''' </summary>
    Private Sub CheckBitsPerPixel()
        Dim sValue As String = String.Empty
        Dim clsReg As New RAclsRegistry
        Dim hDC As Integer
        Dim bpp As Integer

        m_b256Farben = False

        ' A zero screen device context skips the query, so only the registry override can set the
        ' flag.
        hDC = GetDC(0)

        If hDC Then
            ' Index 12 asks for bits per pixel. The context is released right after reading it.
            bpp = GetDeviceCaps(hDC, 12)
            ReleaseDC(0, hDC)
            If bpp = 8 Then m_b256Farben = True
            ' The color count is 2 to the power bpp, e.g. 8 gives 256 and 16 gives 65536.
            Me.Trace("Farbqualität", bpp & " Bit", 2 ^ bpp & " Farben")
        End If

        clsReg.Company = "SELVOLIO"
        clsReg.ProductName = "SELVOLIO"
        ' The override is read regardless of the screen result, so it can only switch the flag on.
        clsReg.QueryUserInformationString("Software\SELVOLIO\SELVOLIO\Global", "Test256Farben", sValue)
        If LCase(sValue) = "ja" Then
            m_b256Farben = True
        End If

        m_bBitsPerPixelReaded = True
    End Sub


    ''' <summary>
    ''' Reads the user's entry from RECHTE.INI, encrypts it with the password and writes it back in
    ''' place. Empty entries, or a missing crypto object, leave the file unchanged. Each call
    ''' transforms whatever is stored, so calls must pair with DecryptRecht.
    ''' </summary>
    Private Sub EncryptRecht(ByVal sBenutzerNummer As String, ByVal sEntry As String, ByVal sPasswort As String)
        If (gclsRACrypto Is Nothing) = False Then
            Dim lsRecht As String = RAGetProfile(sBenutzerNummer, sEntry, Nothing, "RECHTE.INI")
            If String.IsNullOrEmpty(lsRecht) = False Then
                lsRecht = gclsRACrypto.EncryptString(lsRecht, sPasswort, mvarbDebugMessages)
                RAPutProfile(sBenutzerNummer, sEntry, lsRecht, "RECHTE.INI")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reverses EncryptRecht in place under the same conditions. Running it on plain text passes
    ''' that text to DecryptString.
    ''' </summary>
    Private Sub DecryptRecht(ByVal sBenutzerNummer As String, ByVal sEntry As String, ByVal sPasswort As String)
        If (gclsRACrypto Is Nothing) = False Then
            Dim lsRecht As String = RAGetProfile(sBenutzerNummer, sEntry, Nothing, "RECHTE.INI")
            If String.IsNullOrEmpty(lsRecht) = False Then
                lsRecht = gclsRACrypto.DecryptString(lsRecht, sPasswort, mvarbDebugMessages)
                RAPutProfile(sBenutzerNummer, sEntry, lsRecht, "RECHTE.INI")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the message through the COM dialog created from its ProgID. Any failure in creating or
    ''' calling it shows a MessageBox with fallbackText, not text.
    ''' </summary>
    Friend Sub ShowMessageDialog(ByVal text As String, ByVal title As String, Optional fallbackText As String = "")
        Try
            Dim rm = CreateObject("Selvolio.Central.Ui.Dialogs.RADialogsCom")
            rm.ShowMessageDialog(text, title)
        Catch ex As Exception
            MessageBox.Show(fallbackText, title)
        End Try
    End Sub

    ''' <summary>
    ''' True only when the user number matches the current user and both pool paths agree after
    ''' normalization.
    ''' </summary>
    Private Function IsCurrentContext(userNr As Integer, poolPath As String) As Boolean
        Return userNr = RABenutzer.lNummer AndAlso
              ArePathsEquivalent(RAPlatz.sPoolPath, poolPath)
    End Function

    Private Function HasCurrentUserHasAllRightsInCurrentPool() As Boolean
        Return m_hasCurrentUserHasAllRightsInCurrentPool
    End Function

    ''' <summary>
    ''' Compares ordinally and ignores case, so "c:\pool" and "C:\Pool\ " are equal.
    ''' </summary>
    Private Function ArePathsEquivalent(pathA As String, pathB As String) As Boolean
        Return String.Equals(NormalizePath(pathA), NormalizePath(pathB), StringComparison.OrdinalIgnoreCase)
    End Function

    Private Function NormalizePath(path As String)
        ' Trims leading whitespace and trailing backslashes and spaces, e.g. " C:\Pool\\ " becomes
        ' "C:\Pool". Nothing stays Nothing, and two Nothing paths compare equal.
        Return path?.TrimStart().TrimEnd(New Char() {"\"c, " "c})
    End Function

    ''' <summary>
    ''' Prüft Existenz der Datei formular.ini im Datenbestand
    ''' </summary>
    ''' <remarks>
    ''' Ohne formular.ini ist die Programmierung nicht möglich und die erste Installation
    ''' wurde nicht komplett vollzogen => Es wird das RAAppSharedManaging benötigt, mit welchem
    ''' die Installation korrekt ausgeführt werden kann.
    ''' </remarks>
    Public Function RMFormularIniExists() As Boolean
        ' Passes ShowMessageByClient False, so this class shows the dialog itself and the message
        ' text is dropped.
        Dim ShowMessageByClient As Boolean = False
        Dim Message As String = String.Empty
        Return RMFormularIniExists(ShowMessageByClient, Message)
    End Function

    ''' <summary>
    ''' Prüft Existenz der Datei formular.ini im Datenbestand
    ''' </summary>
    ''' <remarks>
    ''' Ohne formular.ini ist die Programmierung nicht möglich und die erste Installation
    ''' wurde nicht komplett vollzogen => Es wird das RAAppSharedManaging benötigt, mit welchem
    ''' die Installation korrekt ausgeführt werden kann.
    ''' </remarks>
    Public Function RMFormularIniExists(ShowMessageByClient As Boolean, ByRef Message As String) As Boolean
        Dim bResult As Boolean = False
        ' Cleared first so an existing file always returns an empty message.
        Message = String.Empty

        Try
            ' Expected location is mvarsDatPath\benutzer\formular\formular.ini.
            Dim formularIniPath As String = System.IO.Path.Combine(
                                    mvarsDatPath,
                                    "benutzer",
                                    "formular",
                                    "formular.ini")
            If IO.File.Exists(formularIniPath) Then
                bResult = True
            End If

            If Not bResult Then
                Message = "Die benötigte Datei formular.ini ist nicht im Verzeichnis " & System.IO.Path.GetDirectoryName(formularIniPath) & " vorhanden. Bitte den SELVOLIO Support kontaktieren." & Environment.NewLine & Environment.NewLine & "Das Programm wird beendet."
                ' When the caller will not show the message, an asynchronous error dialog 480 wide
                ' is shown here.
                If Not ShowMessageByClient Then
                    Dim rm = CreateObject("Selvolio.Central.Ui.Dialogs.RADialogsCom")
                    rm.SetProperty("ImageSource", "Error")
                    rm.SetProperty("ShowAsync", True)
                    rm.SetProperty("Width", 480)
                    rm.ShowMessageDialog(Message, "SELVOLIO Formulare")
                    rm = Nothing
                End If

            End If

        Catch ex As Exception
        End Try

        Return bResult
    End Function

    Public Function RMIsReadyToRun() As Boolean
        ' Readiness is whatever RAReadPlatz_Benutzerini returns for an empty argument.
        Return RAReadPlatz_Benutzerini(String.Empty)
    End Function

    ''' <summary>
    ''' Anstoßen der neu Start Funktionalität
    ''' </summary>
    Public Sub Restart(Optional usePostMessage As Boolean = False)
        ' Reads the main menu handle from the registry. When it is non-zero, the method sends
        ' "NEUSTART" to RAlHwnd32ra, finds the main menu window by class and caption, and asks it
        ' to close. Errors are logged, never rethrown.
        Dim iID As Integer
        Dim iNr As Integer
        Try
            Dim oRegistry As New RAclsRegistry
            Dim sClassName As String = String.Empty
            Dim lHwndHauptMenue As Integer
            Dim lHWnd As Integer
            Dim lHwndMainMenu As Integer
            Dim sEmpty As String = String.Empty

            pclsPublic.TryMonitorInLogFile("RARuntime.Restart",
                                           "usePostMessage=" & usePostMessage)

            oRegistry.ProductName = "SELVOLIO"
            oRegistry.QueryUserInformationLong("Hauptmenü", "HWnd", lHwndHauptMenue)

            pclsPublic.TryMonitorInLogFile("RARuntime.Restart",
                                           "lHwndHauptMenue=" & lHwndHauptMenue,
                                           "RAlHwnd32ra=" & RAlHwnd32ra.ToString)

            If lHwndHauptMenue Then
                If RAlHwnd32ra Then
                    ' Message 12 sets the window text of RAlHwnd32ra to "NEUSTART".
                    SendMessage(RAlHwnd32ra, 12, 0, "NEUSTART")
                End If

                Dim sCaptionBase As String = String.Empty
                ' Table menu variant: the caption is "RA-JUNIOR Tabellenmenü" or "RA-MICRO
                ' Tabellenmenü", derived from the customer number split.
                If RADat(286).Contains("N") OrElse RADat(287).Contains("K") Then
                    sClassName = "WindowsForms10.Window"
                    Dim sKdNr As String = RADat(199)
                    Dim sKdNrBase As String = String.Empty
                    RAErzeuge_KdNr(sKdNr, sKdNrBase, sEmpty, iID, iNr)
                    sCaptionBase = "RA-"

                    ' Only iNr 1979 with iID above 2999 selects JUNIOR, e.g. iID 3000 gives JUNIOR
                    ' and 2999 gives MICRO.
                    If iNr = 1979 AndAlso iID > 2999 Then
                        sCaptionBase &= "JUNIOR"
                    Else
                        sCaptionBase &= "MICRO"
                    End If

                    sCaptionBase &= " Tabellenmenü"
                Else
                    ' When neither this nor the table-menu condition holds, the caption stays
                    ' empty and no window is searched or closed.
                    If RADat(289).Contains("C") Then
                        If RADat(249).Contains("R") Then
                            sClassName = "Qt5QWindowIcon"
                            sCaptionBase = "SELVOLIO PD q"
                        Else
                            sClassName = "HwndWrapper[selvolio.tilemenu.exe"
                            sCaptionBase = "SELVOLIO PD |"
                        End If
                    End If
                End If

                pclsPublic.TryMonitorInLogFile("RARuntime.Restart",
                                               "WindowTitle='" & sCaptionBase & "'")

                If sCaptionBase.Length > 0 Then
                    Dim oAppIsRun = New RAclsAppIsRunning With {
                        .Activate = False,
                        .ClassName = sClassName,
                        .Caption = sCaptionBase,
                        .Handle_FirstWindow = lHwndHauptMenue
                    }

                    ' The search starts from the registry handle and returns the match in
                    ' Handle_Window, zero if none.
                    oAppIsRun.vbApp_Is_Running()

                    lHWnd = oAppIsRun.Handle_Window
                    If lHWnd Then
                        lHwndMainMenu = lHWnd
                    End If
                End If

                pclsPublic.TryMonitorInLogFile("RARuntime.Restart",
                                               "lHwndMainMenu=" & lHwndMainMenu)

                If lHwndMainMenu Then
                    ' Drops a handle that no longer names a window, so no close message goes to a
                    ' stale handle.
                    If IsWindow(lHwndMainMenu) = 0 Then
                        lHwndMainMenu = 0
                    End If
                End If

                pclsPublic.TryMonitorInLogFile("RARuntime.Restart",
                                               "lHwndMainMenu=" & lHwndMainMenu)

                If lHwndMainMenu Then
                    ' PostMessage returns at once, while SendMessage waits until the window has
                    ' handled message 16, the close request.
                    If usePostMessage Then
                        PostMessage(lHwndMainMenu, 16, 0, 0)
                    Else
                        SendMessage(lHwndMainMenu, 16, 0, 0)
                    End If
                End If
            End If

        Catch ex As Exception
            ' Logging needs pclsPublic, so a failure before it exists passes silently.
            If Not pclsPublic Is Nothing Then
                pclsPublic.TryMonitorInLogFile("RARuntime.Restart",
                                               "ERR",
                                               ex.ToString)
            End If
        End Try
    End Sub

End Class

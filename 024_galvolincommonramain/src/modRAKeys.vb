' Turns keystrokes from host forms into actions for a companion window, for the caller, or for a
' system-info tool. Legacy key-code and shift-mask pairs are turned into KeyEventArgs first, then
' dispatched by modifier combination. Selected combinations become text messages sent to the
' window handle mvarlHwnd32ra; other keys toggle debug output, start 32sysinf.exe or synthesize a
' Tab. p_sAufrufer is read once and then cleared, mvariSperrenKeys together with bit 8192 of
' mvarlKonvertierung blocks forwarding, and p_bResetKeyboard decides whether forwarded keys count
' as handled.
Option Explicit On

Imports galvolin.common.definitions
Imports galvolin.common.objects

Imports System.Windows.Forms

Imports galvolin.common.constants

Module modRAKeys

  Private Const vbKeyAE As Short = 222
  Private Const vbKeyOE As Short = 192
  Private Const vbKeyUE As Short = 186
  Private Const vbKeyKomma As Short = 188
  Private Const vbKeyPunkt As Short = 190
  Private Const vbKeyMinus As Short = 189
  Private Const vbKeyPlus As Short = 187
  Private Const vbKeyRaute As Short = 191
  Private Const raSpace As String = " "

  Private Const M_CSEMPTY As String = ""
  Private Const M_CSPREFIXPARAM As String = "/P:"

  Private Const KEYEVENTF_KEYDOWN As Integer = 1
  Private Const KEYEVENTF_KEYUP As Integer = 2
  Private Const VK_TAB As Integer = 9
  Private Const HWND_DESKTOP As Short = 0

  Private Declare Sub keybd_event Lib "user32" (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer)
  Private Declare Function MapVirtualKey Lib "user32" Alias "MapVirtualKeyA" (ByVal wCode As Integer, ByVal wMapType As Integer) As Integer

  Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hWnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
  Private Declare Function SendMessageString Lib "user32" Alias "SendMessageA" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As String) As Integer

  ''' <summary>
  ''' One-shot caller name: GetAufrufer returns it once and clears it, so each value labels a single
  ''' message or dialog.
  ''' </summary>
  Public p_sAufrufer As String
  Public mvariSperrenKeys As Short
  Private modPublicInstance As RAclsPublic = RAclsPublic.Instance
  Public p_bResetKeyboard As Boolean

  ''' <summary>
  ''' Legacy overload: when the key is handled, both ByRef codes are set to zero so the calling form
  ''' ignores the keystroke.
  ''' </summary>
  Public Function RAKeys(ByVal bSendTabs As Boolean, ByRef iKeyCode As Short, ByRef iShift As Short) As Short
    On Error Resume Next
    Err.Clear()

    Dim E As KeyEventArgs = ConvertKeyCodeToKeyEventArgs(iShift, iKeyCode)
    RAKeys = RAKeys(bSendTabs, E)

    If E.Handled Then
      iShift = 0
      iKeyCode = 0
    End If

  End Function

  ''' <summary>
  ''' Returns 0 by default, 1 for Alt+Enter and 2 for Alt+F4 or Escape; the caller decides what
  ''' those codes mean. Alt+Ctrl+Shift must be tested first, because the Alt+Ctrl branch would also
  ''' match it.
  ''' </summary>
  Public Function RAKeys(ByVal bSendTabs As Boolean, ByVal E As KeyEventArgs) As Short
    On Error Resume Next
    Err.Clear()

    RAKeys = 0

    If E.Alt And E.Control And E.Shift Then

      SendMessageWithKeyEventArgsAndCancel(E)

    ElseIf E.Alt And E.Control Then

      Select Case E.KeyCode
        Case Keys.Space
          E.Handled = True

        ' The block check runs here and again inside the send routine, so a blocked key is neither
        ' sent nor marked handled.
        Case Keys.F1 To Keys.F12, Keys.D1, Keys.D4 To Keys.D6, Keys.A To Keys.D, Keys.F To Keys.P,
             Keys.R To Keys.Z, Keys.Add, Keys.OemQuotes, Keys.Oemtilde, Keys.OemSemicolon, Keys.Oemcomma, Keys.OemPeriod,
             Keys.OemMinus, Keys.OemQuestion

          If ProceedWithKeyHandling() Then
            SendMessageWithKeyEventArgsAndCancel(E)
          End If

      End Select

    ElseIf E.Alt Then
      Select Case E.KeyCode
        Case Keys.Enter
          RAKeys = 1
        Case Keys.F1
          SendMessageWithKeyEventArgsAndCancel(E)
        Case Keys.F4
          RAKeys = 2
        Case Else

      End Select

    ElseIf E.Control Then

      Select Case E.KeyCode
        Case Keys.D
          ShowDebugMessage()
          E.Handled = True
        Case Keys.A, Keys.I, Keys.K
          SendMessageWithKeyEventArgsAndCancel(E)

        Case Keys.F12
          E.Handled = True
          ZeigeallesEx()

        Case Keys.Space
          ' Ctrl+Space sends the fixed text FOCUS instead of a key name and leaves E unhandled.
          If mvarlHwnd32ra <> 0 Then
            Call SendMessage(mvarlHwnd32ra, 12, 0, "FOCUS")
          End If

        Case Else

      End Select
    Else

      Select Case E.KeyCode
        Case Keys.Enter
          ' Plain Enter advances focus by synthesizing a Tab keystroke; the Enter itself is not
          ' marked handled.
          If bSendTabs Then
            API_SendKeysTab()
          End If

        Case Keys.Escape
          RAKeys = 2

        Case Keys.F1
          ' F1 is swallowed only when bit 128 of glRMX is set; otherwise it passes through.
          If (RMX_Definitions.glRMX And 128) = 128 Then
            E.Handled = True
            E.SuppressKeyPress = True
          End If
        Case Else
      End Select
    End If

  End Function

  ''' <summary>
  ''' Builds the prefix from the modifiers: ALTGR for Alt+Ctrl (and for Alt alone), ALTGRS with
  ''' Shift, STRG or STRGS for Ctrl without Alt. Example: Ctrl+Shift+K with caller APP gives "STRGSK
  ''' APP". Keys that GetKeyCodeString does not map give an empty code, and then nothing is sent.
  ''' </summary>
  Private Sub SendMessageWithKeyEventArgsAndCancel(ByRef E As KeyEventArgs)

    'Declaration
    Dim sKeyCode As String

    'Initialition
    sKeyCode = GetKeyCodeString(E)

    If sKeyCode.Length > 0 Then

      Dim KeyValue As String = "ALTGR"
      If E.Alt And E.Control And E.Shift Then
        KeyValue = KeyValue & "S"
      ElseIf Not E.Alt AndAlso E.Control Then
        KeyValue = "STRG"
        If E.Shift Then
          KeyValue = KeyValue & "S"
        End If
      End If

      ' GetAufrufer consumes p_sAufrufer, so only this message carries that caller name.
      KeyValue = KeyValue & sKeyCode & " " & GetAufrufer()

      If mvarlHwnd32ra <> 0 And ProceedWithKeyHandling() Then
        Call SendMessage(mvarlHwnd32ra, 12, 0, KeyValue)
        ' E is marked handled only when p_bResetKeyboard is set; otherwise the form still sees the
        ' key after forwarding.
        If p_bResetKeyboard Then
          E.Handled = True
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Digits drop the D from the enum name (D5 becomes 5), F-keys and letters keep their enum name
  ''' (F5, K), and the listed OEM keys become Chr of their key value. Any other key returns an empty
  ''' string.
  ''' </summary>
  Private Function GetKeyCodeString(ByVal E As KeyEventArgs) As String
    'Declare
    Dim sKeyCode As String

    'var
    sKeyCode = String.Empty

    Select Case E.KeyCode

      Case 48 To 57 '0 - 9
        sKeyCode = E.KeyCode.ToString.Replace("D", String.Empty)

      Case 112 To 123, 65 To 90 'F1 - F12 , A bis Z
        sKeyCode = E.KeyCode.ToString

      Case Keys.Add '+
        sKeyCode = Chr(vbKeyPlus)

      Case Keys.Subtract '-
        sKeyCode = Chr(vbKeyMinus)

      Case Keys.OemQuotes, Keys.Oemtilde, Keys.OemSemicolon, Keys.Oemcomma, Keys.OemPeriod, Keys.OemMinus,
           Keys.OemQuestion, Keys.Oemplus
        sKeyCode = Chr(E.KeyValue)

    End Select

    Return sKeyCode
  End Function

  ''' <summary>
  ''' Uses the VB shift masks (Shift 1, Ctrl 2, Alt 4), so 7 gives Alt+Ctrl+Shift and 6 gives
  ''' Alt+Ctrl. Values such as 1, 3 or 5 add no modifier at all.
  ''' </summary>
  Private Function ConvertKeyCodeToKeyEventArgs(ByVal iShift As Integer, ByVal iKeyCode As Integer) As KeyEventArgs
    'Declatration
    Dim eKeys As Keys

    'Initialisation
    eKeys = iKeyCode

    If iShift = vbCtrlMask + vbAltMask + 1 Then
      eKeys = eKeys Or Keys.Alt Or Keys.Control Or Keys.Shift
    ElseIf iShift = vbCtrlMask + vbAltMask Then
      eKeys = eKeys Or Keys.Alt Or Keys.Control
    ElseIf iShift = vbCtrlMask Then
      eKeys = eKeys Or Keys.Control
    ElseIf iShift = vbAltMask Then
      eKeys = eKeys Or Keys.Alt
    End If

    Return New KeyEventArgs(eKeys)
  End Function

  ''' <summary>
  ''' Falls back to the main application's EXEName, or to an empty string when no main application
  ''' is set.
  ''' </summary>
  Private Function GetAufrufer() As String
    'Initialisation
    GetAufrufer = String.Empty

    If Len(p_sAufrufer) > 0 Then
      GetAufrufer = p_sAufrufer
      p_sAufrufer = M_CSEMPTY
    Else
      If Not mvarMainApp Is Nothing Then
        GetAufrufer = mvarMainApp.EXEName
      End If
    End If
  End Function

  ''' <summary>
  ''' Blocks only when both conditions hold: mvariSperrenKeys is nonzero and bit 8192 of
  ''' mvarlKonvertierung is set.
  ''' </summary>
  Private Function ProceedWithKeyHandling() As Boolean
    If mvariSperrenKeys <> 0 AndAlso ((mvarlKonvertierung And 8192) = 8192) Then
      ProceedWithKeyHandling = False
    Else
      ProceedWithKeyHandling = True
    End If
  End Function

  ''' <summary>
  ''' Toggles the global flag and reports the new state; the dialog title also consumes p_sAufrufer.
  ''' </summary>
  Private Sub ShowDebugMessage()

    Dim sText As String = M_CSEMPTY

    mvarbDebugMessages = Not mvarbDebugMessages

    sText = "Anzeige der Dateiöffnungen wurde "
    If mvarbDebugMessages Then
      sText = sText & "aktiviert." & vbCr & vbCr & "Deaktivierung durch Tastenkombination Strg + D"
    Else
      sText = sText & "deaktiviert."
    End If
    MsgBox(sText, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, GetAufrufer())

  End Sub

  Public Sub Zeigealles()
    On Error Resume Next
    Err.Clear()

    Dim Path As String
    Dim lengths As Integer
    Dim ProgName As String
    Dim Param As String

    Path = modPublicInstance.AddBackSlash(mvarsExePath) & "32sysinf.exe"
    Param = M_CSEMPTY

    If Not mvarMainApp Is Nothing Then

      ProgName = StrDup(260, Chr(0))
      ' GetModuleFileName fills the 260-character buffer and returns the used length, which Left
      ' then trims to.
      lengths = GetModuleFileName(mvarMainApp.hInstance, ProgName, 260)

      If lengths > 0 Then
        ProgName = Left(ProgName, lengths)

        Param = M_CSPREFIXPARAM & ProgName
        ' When the module is 32dmenue.dll, the host process file (module handle 0) is prepended,
        ' so the argument carries two /P: entries.
        If LCase(modPublicInstance.StripPath(ProgName)) = "32dmenue.dll" Then
          ProgName = StrDup(260, Chr(0))
          lengths = GetModuleFileName(0, ProgName, 260)
          If lengths > 0 Then
            Param = M_CSPREFIXPARAM & Left(ProgName, lengths) & Param
          End If
        End If
      Else
        'Eigene EXE
        ProgName = modPublicInstance.AddBackSlash(mvarMainApp.Path) & mvarMainApp.EXEName & ".exe"

        ' Without a module name, the path is built from Path and EXEName, using .exe if that file
        ' exists and .dll otherwise.
        If Not modPublicInstance.FileExist(ProgName) Then
          ProgName = modPublicInstance.AddBackSlash(mvarMainApp.Path) & mvarMainApp.EXEName & ".dll"
        End If

        Param = M_CSPREFIXPARAM & ProgName
      End If
    End If

    ' The user number comes first, separated by Chr(27). Example: user 7 and module C:\x\app.exe
    ' give "7", Chr(27), "/P:C:\x\app.exe".
    Param = mvarlBenutzerNr & Chr(27) & Param

    Call ShellExecute(0, vbNullString, Path, Param, vbNullString, 1)

  End Sub

  ''' <summary>
  ''' Same launch as Zeigealles, but it prefers a copy in the new.net folder beside the parent of
  ''' the exe folder when that file exists.
  ''' </summary>
  Public Sub ZeigeallesEx()
    On Error Resume Next
    Err.Clear()

    Dim Path As String
    Dim lengths As Integer
    Dim ProgName As String
    Dim Param As String
    Dim sMandantenPath As String

    If IsDotNetSysInfoExist() Then
      sMandantenPath = modPublicInstance.AddBackSlash(mvarsExePath)
      ' Example: exe folder C:\prog\winexe gives C:\prog\new.net\32sysinf.exe.
      Path = modPublicInstance.AddBackSlash(CutWinexeFolderInPath(sMandantenPath)) & "new.net\" & "32sysinf.exe"
    Else
      Path = modPublicInstance.AddBackSlash(mvarsExePath) & "32sysinf.exe"
    End If

    Param = M_CSEMPTY

    If Not mvarMainApp Is Nothing Then

      ProgName = StrDup(260, Chr(0))
      lengths = GetModuleFileName(mvarMainApp, ProgName, 260)

      If lengths > 0 Then
        ProgName = Left(ProgName, lengths)

        Param = M_CSPREFIXPARAM & ProgName
        If LCase(modPublicInstance.StripPath(ProgName)) = "32dmenue.dll" Then
          ProgName = StrDup(260, Chr(0))
          lengths = GetModuleFileName(0, ProgName, 260)
          If lengths > 0 Then
            Param = M_CSPREFIXPARAM & Left(ProgName, lengths) & Param
          End If
        End If
      Else
        'Eigene EXE
        ProgName = modPublicInstance.AddBackSlash(mvarMainApp.Path) & mvarMainApp.EXEName & ".exe"

        If Not modPublicInstance.FileExist(ProgName) Then
          ProgName = modPublicInstance.AddBackSlash(mvarMainApp.Path) & mvarMainApp.EXEName & ".dll"
        End If

        Param = M_CSPREFIXPARAM & ProgName
      End If
    End If

    Param = mvarlBenutzerNr & Chr(27) & Param

    Call ShellExecute(0, vbNullString, Path, Param, vbNullString, 1)

  End Sub

  ''' <summary>
  ''' Builds the same new.net path as ZeigeallesEx, so both checks agree on which file is meant.
  ''' </summary>
  Public Function IsDotNetSysInfoExist() As Boolean

    If System.IO.File.Exists(modPublicInstance.AddBackSlash(CutWinexeFolderInPath(modPublicInstance.AddBackSlash(mvarsExePath))) & "new.net\" & "32sysinf.exe") Then
      Return True
    Else
      Return False
    End If

  End Function

  ''' <summary>
  ''' Returns the parent of the trimmed path. A trailing backslash is not a level of its own, so
  ''' C:\prog\winexe\ gives C:\prog.
  ''' </summary>
  Public Function CutWinexeFolderInPath(ByVal sPath As String) As String

    sPath = Trim(sPath)
    Dim currentDirectory As New System.IO.DirectoryInfo(sPath)

    Return currentDirectory.Parent.FullName

  End Function

  ''' <summary>
  ''' Sends a Tab press and release. Map type 0 converts the virtual key to its scan code, which is
  ''' passed along with each event.
  ''' </summary>
  Public Sub API_SendKeysTab()
    Dim bScan As Integer
    bScan = MapVirtualKey(VK_TAB, 0)
    keybd_event(VK_TAB, bScan, KEYEVENTF_KEYDOWN, 0)
    bScan = MapVirtualKey(VK_TAB, 0)
    keybd_event(VK_TAB, bScan, KEYEVENTF_KEYUP, 0)
  End Sub

  ''' <summary>
  ''' Same Tab press and release, but with scan code 0 and no flags on the key-down event.
  ''' </summary>
  Public Sub SendKeysTab()
    Call keybd_event(VK_TAB, 0, 0, 0)
    Call keybd_event(VK_TAB, 0, KEYEVENTF_KEYUP, 0)
  End Sub

End Module

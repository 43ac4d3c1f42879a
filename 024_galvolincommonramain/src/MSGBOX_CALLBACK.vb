Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Module MSGBOX_CALLBACK

    Private Const HCBT_ACTIVATE As Short = 5
    Private Const BS_DEFPUSHBUTTON As Integer = &H1

    Private Declare Function GetCursorPos Lib "user32" (ByRef lpPoint As POINTAPI) As Integer
    Const GW_CHILD As Short = 5
    Const GWL_STYLE As Short = (-16)
    Private Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer
    Private Declare Function UnhookWindowsHookEx Lib "user32" (ByVal hHook As Integer) As Integer

    ''' <summary>
    ''' CBT hook procedure. On a dialog's activation, it moves the mouse onto the default push
    ''' button, or onto the window centre if there is none. It then removes the hook, so it acts
    ''' once. p_POINT keeps the earlier cursor position.
    ''' </summary>
    Public Function CBTProc(ByVal lMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        Dim lhWndChild As Integer
        Dim lhWndParent As Integer
        Dim hWndDefPushButton As Integer
        Dim IRect As RECT
        Dim lX As Integer

        CBTProc = 0

        If lMsg = HCBT_ACTIVATE Then
            ' Zunächst den aktuellen Mauszeiger richten:
            Call GetCursorPos(p_POINT)
            ' Dann haben wir ein CBT-Ereignis für einen Dialog.
            ' Nun erfragen wir die Parent- bzw. Childhandles:
            hWndDefPushButton = 0
            lhWndParent = wParam
            lhWndChild = GetWindow(lhWndParent, GW_CHILD)
            Do Until lhWndChild = 0
                If (GetWindowLong(lhWndChild, GWL_STYLE) And BS_DEFPUSHBUTTON) = BS_DEFPUSHBUTTON Then
                    ' Dann verwenden wir den PushButton als vorbelegten Button...
                    hWndDefPushButton = lhWndChild
                    ' ...und unterbrechen die Suche:
                    Exit Do
                End If
                lhWndChild = GetWindow(lhWndChild, GW_HWNDNEXT)
            Loop
            If hWndDefPushButton Then
                ' Den Default-PushButton ermitteln:
                Call GetWindowRect(hWndDefPushButton, IRect)
                ' Three quarters across the button and centred vertically, so a button from 100 to
                ' 180 gives x = 160.
                lX = IRect.Left + ((IRect.Right - IRect.Left) * 3 \ 4)
            Else
                ' Bewegen in die horizontale Mitte des Fensters
                Call GetWindowRect(wParam, IRect)
                lX = IRect.Left + ((IRect.Right - IRect.Left) \ 2)
            End If

            ' Den Mauszeiger richten:
            Call SetCursorPos(lX, IRect.Top + (IRect.Bottom - IRect.Top) \ 2)

            ' Den Hook wieder deaktivieren:
            Call UnhookWindowsHookEx(p_lhCBTHook)
        End If

    End Function

End Module

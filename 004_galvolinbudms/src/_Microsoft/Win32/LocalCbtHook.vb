' Watches window activations on the calling thread through a WH_CBT hook. Each activation is
' reported as a WindowActivated event carrying the handle, title, class name and whether the
' window has the system dialog class. Install must run on the thread whose windows are to be
' watched, and Uninstall removes the hook. Both return at once when there is nothing to do. The
' hook procedure passes every notification on to the next hook.
Imports System.Runtime.InteropServices
Imports System.Text

Namespace _Microsoft.Win32

    ''' <summary>
    ''' A CBT hook on the current thread (user32 SetWindowsHookEx, WH_CBT): raises WindowActivated when
    ''' a window of this thread is activated. Where user32 is missing, Install leaves the hook off.
    ''' </summary>
    Public Class LocalCbtHook

        Private Delegate Function HookProc(code As Integer, wParam As IntPtr, lParam As IntPtr) As IntPtr

        ''' <summary>
        ''' Windows API values: hook type WH_CBT, and the CBT code for a window about to be
        ''' activated.
        ''' </summary>
        Private Const WH_CBT As Integer = 5
        Private Const HCBT_ACTIVATE As Integer = 5

        <DllImport("user32.dll", CharSet:=CharSet.Auto)>
        Private Shared Function SetWindowsHookEx(idHook As Integer, lpfn As HookProc, hMod As IntPtr, dwThreadId As Integer) As IntPtr
        End Function
        <DllImport("user32.dll")>
        Private Shared Function UnhookWindowsHookEx(hhk As IntPtr) As Boolean
        End Function
        <DllImport("user32.dll")>
        Private Shared Function CallNextHookEx(hhk As IntPtr, nCode As Integer, wParam As IntPtr, lParam As IntPtr) As IntPtr
        End Function
        <DllImport("user32.dll", CharSet:=CharSet.Auto)>
        Private Shared Function GetWindowText(hWnd As IntPtr, lpString As StringBuilder, nMaxCount As Integer) As Integer
        End Function
        <DllImport("user32.dll", CharSet:=CharSet.Auto)>
        Private Shared Function GetClassName(hWnd As IntPtr, lpClassName As StringBuilder, nMaxCount As Integer) As Integer
        End Function
        <DllImport("kernel32.dll")>
        Private Shared Function GetCurrentThreadId() As Integer
        End Function

        Private _hook As IntPtr = IntPtr.Zero
        ''' <summary>
        ''' Kept in a field for the object's lifetime so the garbage collector cannot reclaim the
        ''' delegate while native code still calls it.
        ''' </summary>
        Private ReadOnly _proc As HookProc

        Public Event WindowActivated As EventHandler(Of CbtEventArgs)

        Public Sub New()
            _proc = AddressOf CbtProc
        End Sub

        Public Sub Install()
            If _hook <> IntPtr.Zero Then Return
            Try
                ' A zero module handle together with the current thread id makes this a
                ' thread-local hook. On failure the result stays IntPtr.Zero, so Install may be
                ' called again.
                _hook = SetWindowsHookEx(WH_CBT, _proc, IntPtr.Zero, GetCurrentThreadId())
            Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
                _hook = IntPtr.Zero
            End Try
        End Sub

        Public Sub Uninstall()
            If _hook = IntPtr.Zero Then Return
            UnhookWindowsHookEx(_hook)
            _hook = IntPtr.Zero
        End Sub

        Private Function CbtProc(code As Integer, wParam As IntPtr, lParam As IntPtr) As IntPtr
            ' For this code, wParam is the handle of the window being activated.
            If code = HCBT_ACTIVATE Then
                Dim title As New StringBuilder(256)
                Dim cls As New StringBuilder(256)
                ' Titles and class names longer than 255 characters are cut to fit the
                ' 256-character buffers.
                GetWindowText(wParam, title, title.Capacity)
                GetClassName(wParam, cls, cls.Capacity)
                RaiseEvent WindowActivated(Me, New CbtEventArgs With {
                    .Handle = wParam, .Title = title.ToString, .ClassName = cls.ToString,
                    .IsDialogWindow = cls.ToString = "#32770"})
            End If
            ' Runs for every code, including ones this class ignores, so later hooks in the chain
            ' still see each notification.
            Return CallNextHookEx(_hook, code, wParam, lParam)
        End Function

    End Class

End Namespace

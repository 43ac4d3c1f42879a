' Declares kernel32 entry points for finding exported functions and module handles and for asking
' whether a process runs under WOW64.
Namespace Core
Friend Class NativeMethods

    Public Declare Function GetProcAddress Lib "kernel32" (ByVal hModule As Integer, ByVal lpProcName As String) As Integer
    Public Declare Function GetModuleHandle Lib "kernel32" Alias "GetModuleHandleA" (ByVal lpModuleName As String) As Integer
    Public Declare Function GetCurrentProcess Lib "kernel32" () As Integer
    Public Declare Function IsWow64Process Lib "kernel32" (ByVal hProc As Integer, ByRef bWow64Process As Boolean) As Integer
End Class
End Namespace

Imports System.Runtime.InteropServices

''' <summary>A screen point of the Win32 API (GetCursorPos, SetCursorPos).</summary>
<StructLayout(LayoutKind.Sequential)>
Public Structure POINTAPI
    Public X As Integer
    Public Y As Integer
End Structure

''' <summary>A window rectangle of the Win32 API (GetWindowRect).</summary>
<StructLayout(LayoutKind.Sequential)>
Public Structure RECT
    Public Left As Integer
    Public Top As Integer
    Public Right As Integer
    Public Bottom As Integer
End Structure

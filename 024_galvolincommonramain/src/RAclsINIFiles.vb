' Holds one INI file's name with a date and a tick count.
Option Explicit On

Friend Class RAclsINIFiles

    ' IniFiles used
    Public sFileName As String
    Public dtDateTime As Date
    Public lTickCount As Integer

End Class

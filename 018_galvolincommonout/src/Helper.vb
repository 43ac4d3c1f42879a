' Converts between UTF-8 byte arrays and strings, and declares the GDI DeleteObject call, which
' releases a GDI object handle.
Imports System.Runtime.InteropServices

''' <summary>
''' Hilfsroutinen zur Konvertierung
''' </summary>
Module Helper

    ''' <summary>
    ''' API für GDI+
    ''' </summary>
    ''' <param name="hObject">Der Handle des zu löschenden Objects</param>
    ''' <returns>success</returns>
    <DllImport("gdi32.dll")> _
    Public Function DeleteObject(ByVal hObject As IntPtr) As Boolean
    End Function

    Public Function BytesToString(ByVal b() As Byte) As String
        Dim strBuilder As System.Text.UTF8Encoding = New System.Text.UTF8Encoding
        Dim strLen As Integer = 0
        ' Counts bytes up to the first zero byte. Byte is unsigned, so the test stops only at 0.
        ' For {65, 66, 0, 67} only two bytes are decoded, giving "AB". An empty array gives an
        ' empty string.
        For intX As Integer = 0 To b.Length - 1
            If b(intX) <= 0 Then
                Exit For
            End If
            strLen += 1
        Next
        Dim s As String = strBuilder.GetString(b, 0, strLen)
        strBuilder = Nothing
        Return s
    End Function

    Public Function StringToBytes(ByVal s As String) As Byte()
        Dim strBuilder As System.Text.UTF8Encoding = New System.Text.UTF8Encoding
        Return strBuilder.GetBytes(s)
    End Function

End Module

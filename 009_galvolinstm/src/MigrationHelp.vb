' Shared helpers that pass calls through to the runtime instance and turn their failures into
' False, read a registry flag, parse integers leniently and show user notices. Each function
' stands alone; the only shared state is the public default border colour field. Notices go to an
' external message program when it exists, otherwise to the runtime's message box.
Imports Microsoft.Win32
Imports galvolin.common.ramain

Friend Module MigrationHelp

    ''' <summary>
    ''' The string is marshalled by reference in VB style through the ANSI entry point, so the
    ''' native side can write back into lParam.
    ''' </summary>
    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal uMsg As Integer, ByVal wParam As Integer, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef lParam As String) As Integer

    Public Const DefaultBorderColorHex As String = "DarkGray"
    Public DefaultBorderColor As Color = Color.DarkGray

    ''' <summary>
    ''' Die Hintergrundfarbe einer "AktenNummer" Textbox.
    ''' </summary>
    Public Function GetAktenNrBackgroundColor() As Color
        Return Color.FromArgb(255, 255, 208)

    End Function

    Public Function istLizenziert(ByVal nummer As Integer) As Boolean
        Try
            Return RARuntime.Instance.RAb_ModulIstLizenziert(nummer)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Über den Benutzer eingestellten Datenpfad bestimmen
    ''' </summary>
    ''' <returns>Vorhandensein des Datenpfads</returns>
    Public Function bSELVOLIO() As Boolean
        Try
            ' The data path is read only after the user ini has been read successfully; an empty
            ' path or a missing directory gives False.
            If RARuntime.Instance.RAReadPlatz_Benutzerini() Then
                Dim sDataPath As String = RARuntime.Instance.RAPlatz.sDatPath
                If sDataPath.Length > 0 AndAlso System.IO.Directory.Exists(sDataPath) Then Return True
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Überprüft ob die DLL im RMX Kontext aufgerufen wird
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Function isRMX() As Boolean
        Dim bRMX As Boolean = False
        Try
            ' If the key is missing, OpenSubKey returns Nothing and the resulting exception is
            ' caught, leaving False; a missing value defaults to 0.
            bRMX = CInt(Registry.CurrentUser.OpenSubKey("Software\SELVOLIO\SELVOLIO\Global").GetValue("RMX", 0)) > 0
        Catch ex As Exception

        End Try
        Return bRMX
    End Function

    Public Function iVal(ByVal sValue As String) As Integer
        Dim result As Integer = 0
        Dim negative As Boolean = False
        ' Input of 11 or more characters returns 0. Otherwise leading digits are read up to the
        ' first non-digit, so "-12ab" gives 12, then -12.
        If (Not String.IsNullOrEmpty(sValue)) AndAlso sValue.Length < 11 Then
            negative = sValue(0) = "-"
            If (negative) Then sValue = sValue.Substring(1)
            For i As Integer = 0 To sValue.Length - 1
                If sValue(i) < "0" OrElse sValue(i) > "9" Then Exit For
                result = result * 10
                result += Integer.Parse(sValue(i))
            Next i
            If negative Then result = result * -1
        End If
        Return result
    End Function

    Public Sub Bedienhinweis(ByVal text As String, ByVal title As String)
        Dim msg As String = System.IO.Path.Combine(RARuntime.Instance.RAPlatz.sNETProgramDir, "32ramsg.exe")
        If (System.IO.File.Exists(msg)) Then
            'Nachricht über 32RAMSG ausgeben
            Dim procInfo As New System.Diagnostics.ProcessStartInfo
            ' The arguments start with Chr(4), then title, text, "0" and "0", each separated by
            ' Chr(5).
            procInfo.Arguments = Chr(4) & title & Chr(5) & text & Chr(5) & "0" & Chr(5) & "0"
            procInfo.FileName() = msg
            Process.Start(procInfo)
        Else
            'Nachricht mit SELVOLIO Core ausgeben
            RARuntime.Instance.RAMsgBoxEx(text, title, MessageBoxIcon.Exclamation, MessageBoxButtons.OK)
        End If
    End Sub


End Module

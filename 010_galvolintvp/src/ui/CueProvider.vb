Imports System.ComponentModel
Imports System.Runtime.InteropServices

Namespace ui
''' <summary>
''' Component zur einfachen Verwendung von EM_SETCUEBANNER
''' </summary>
<ToolboxBitmap("D:\SELVOLIO\Main\Source\Office\Source\common\tvp\tvp.bu\Controls\CueProvider\textbox.bmp")> _
Public Class CueProvider
    Inherits Component

#Region "Constantes"

    Private Const EM_SETCUEBANNER As Int32 = &H1501

#End Region

#Region "DllImports"

    ''' <summary>
    ''' lParam is marshalled as UTF-16 because EM_SETCUEBANNER expects a wide string, whatever the
    ''' entry point's CharSet says.
    ''' </summary>
    <DllImport("user32", EntryPoint:="SendMessageA", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Private Shared Function SendMessage(ByVal hwnd As IntPtr, ByVal wMsg As Int32, ByVal wParam As Int32, <MarshalAs(UnmanagedType.LPWStr)> ByVal lParam As [String]) As Int32
    End Function

#End Region

    ''' <summary>
    ''' Initializes the Cue Banner (Placeholder) in a Textbox
    ''' </summary>
    ''' <param name="Textbox">The textbox which should use the placeholder</param>
    ''' <param name="Hinweis">The placeholder text</param>
    Public Sub SetCue(Textbox As TextBox, Hinweis As String)

        ' Null or empty hint does nothing, so an existing cue stays; use ClearCue to remove it.
        If Not String.IsNullOrEmpty(Hinweis) AndAlso Textbox IsNot Nothing Then
            ' wParam 0 hides the cue while the box has focus. Reading Handle creates the window
            ' handle if it does not exist yet.
            SendMessage(Textbox.Handle, EM_SETCUEBANNER, 0, Hinweis)
        End If

    End Sub

    ''' <summary>
    ''' Reset the Placeholder text
    ''' </summary>
    ''' <param name="Textbox">The textbox whose placeholder is removed</param>
    Public Sub ClearCue(Textbox As TextBox)

        If Textbox IsNot Nothing Then
            ' An empty string removes the cue banner.
            SendMessage(Textbox.Handle, EM_SETCUEBANNER, 0, String.Empty)
        End If

    End Sub

End Class
End Namespace

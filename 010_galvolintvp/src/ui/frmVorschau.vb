' A preview form that loads a given address into a web browser control and shows it modelessly,
' first turning a local path into a file URL when the mode chosen at construction calls for it.
Namespace ui
Public Class frmVorschau

    Public Enum Modus
        MODUS_DATEI
        MODUS_URL
        MODUS_AUTO
    End Enum

    Private iAnzeigeModus As Modus = Modus.MODUS_AUTO

    Public ReadOnly Property AnzeigeModus As Modus
        Get
            Return iAnzeigeModus
        End Get
    End Property

    ''' <summary>
    ''' These Protected redeclarations keep outside code from opening the form through these names,
    ''' so ShowContent is the public way to display it.
    ''' </summary>
    Protected Overridable Overloads Function ShowDialog() As DialogResult
        Return MyBase.ShowDialog
    End Function

    Protected Overridable Overloads Function ShowDialog(owner As IWin32Window) As DialogResult
        Return MyBase.ShowDialog(owner)
    End Function

    Protected Overridable Overloads Sub Show(owner As IWin32Window)
    End Sub

    Protected Overridable Overloads Sub Show()
    End Sub

    Public Sub New(iModus As Modus)

        InitializeComponent()
        iAnzeigeModus = iModus

    End Sub

    Public Sub ShowContent(sAnzeige As String)

        Select Case iAnzeigeModus
            Case Modus.MODUS_DATEI
                If Not sAnzeige.ToLower.StartsWith("file:///") Then
                    sAnzeige = "file:///" & sAnzeige.Replace("\", "/").Replace("//", "/")
                End If
            Case Modus.MODUS_AUTO
                ' Only an existing file path is converted; anything else, and every input in
                ' MODUS_URL, reaches Uri unchanged.
                If IO.File.Exists(sAnzeige) Then
                    If Not sAnzeige.ToLower.StartsWith("file:///") Then
                        sAnzeige = "file:///" & sAnzeige.Replace("\", "/").Replace("//", "/")
                    End If
                End If
        End Select

        WebBrowser1.Url = New System.Uri(sAnzeige)
        ' MyBase is needed because this class's own parameterless Show does nothing.
        MyBase.Show()

    End Sub

End Class
End Namespace

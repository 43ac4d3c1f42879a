Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated(),
 Global.System.Runtime.InteropServices.ComVisible(False)>
Partial Friend Class EATree
    Inherits TreeView

#Region " Component Designer generierter Code "

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu säubern.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Private ImageList1 As System.Windows.Forms.ImageList

    'Hinweis: Die folgende Prozedur ist für den Windows Form Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EATree))
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "OPEN")
        Me.ImageList1.Images.SetKeyName(1, "CLOSED")
        '
        'EATree
        '
        Me.ResumeLayout(False)
    End Sub

#End Region

End Class
End Namespace

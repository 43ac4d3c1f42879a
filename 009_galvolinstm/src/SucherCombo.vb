' Shows a drop-down search panel when this picture box is clicked. The constructor builds one
' SuchPanel, wraps it in a ToolStripControlHost and adds it to a single ToolStripDropDown, which
' every click reopens; Dispose releases that drop-down.
Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

<System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.LinkDemand, Flags:=System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)> _
Friend Class SucherCombo
    Inherits System.Windows.Forms.PictureBox

    Const WM_USER = &H400
    Const WM_REFLECT = WM_USER + &H1C00
    Const WM_COMMAND = &H111
    Const CBN_DROPDOWN = 7

    Private treeViewHost As ToolStripControlHost
    Private dropDown As ToolStripDropDown

    Private _suchpanel As SuchPanel

    Public ReadOnly Property SuchPanel() As SuchPanel
        Get
            Return _suchpanel
        End Get
    End Property

    Public Sub New()
        MyBase.New()
        _suchpanel = New SuchPanel()
        _suchpanel.BorderStyle = BorderStyle.None
        treeViewHost = New ToolStripControlHost(_suchpanel)
        dropDown = New ToolStripDropDown()
        dropDown.Items.Add(treeViewHost)
    End Sub

    ''' <summary>
    ''' Returns the same panel object as SuchPanel, read back through the host's Control.
    ''' </summary>
    Public ReadOnly Property MyPanel() As SuchPanel
        Get
            Return treeViewHost.Control
        End Get
    End Property

    Private Sub ShowDropDown()

        If Not (dropDown Is Nothing) Then
            ' Coordinates are relative to the parent, so the drop-down opens at the parent's left
            ' edge directly below its bottom; this needs the control to have a parent.
            dropDown.Show(Me.Parent, 0, Me.Parent.Height)
            _suchpanel.TextBox1.Focus()
        End If

    End Sub

    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        Me.ShowDropDown()
        MyBase.OnClick(e)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then

            If (dropDown IsNot Nothing) Then
                dropDown.Dispose()
                dropDown = Nothing
            End If


        End If
        MyBase.Dispose(disposing)
    End Sub

End Class

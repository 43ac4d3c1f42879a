' WPF dialog window that closes with OK, Cancel or Escape and holds four channel buttons. Each of
' those buttons stores a check or uncheck image resource path in its Tag, and each click swaps
' that path. Only OK yields a true DialogResult.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Automation.Provider

Imports Selvolio.Central.Global.Const
Imports Selvolio.Central.Global.Messages
Imports Selvolio.Central.Global.DialogResults
Imports Selvolio.Central.Global.MemberMaskOptions

Imports Selvolio.Central.Documents
Imports System.Windows.Input

Public Class ChannelDialog
    Implements IDisposable

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click, btnCancel.Click
        ' One handler serves both buttons, so OK gives True and Cancel gives False before the
        ' window closes.
        Me.DialogResult = sender Is Me.btnOK
        Close()
    End Sub
    Private Sub DialogWindow_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' Runs on every activation, clearing Topmost and moving focus to OK when OK can take it.
        Me.Topmost = False
        If (Me.btnOK.Focusable = True) Then
            Me.btnOK.Focus()
        End If
    End Sub

    Private Sub DialogWindow_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered

    End Sub

    Private Sub DialogWindow_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key.Equals(Key.Escape) Then
            ' Marking the key handled stops it routing further, and the window closes with
            ' DialogResult left unset.
            e.Handled = True
            Me.Close()
        End If
    End Sub

    Private Sub chkEBrief_Click(sender As Object, e As RoutedEventArgs) Handles chkEMail.Click, chkEBrief.Click, chkWebAkte.Click, chkPrinter.Click
        ' All four channel buttons share this handler and are cast to Button.
        ToggleCheckState(CType(sender, Button))
    End Sub

    Private Sub ToggleCheckState(btn As Button)
        ' Tag is set to the opposite image of the state IsChecked reports.
        If IsChecked(btn) = True Then
            btn.Tag = "/Selvolio.Central.Documents.Channels;component/Resources/navigate_uncheck.png"
        Else
            btn.Tag = "/Selvolio.Central.Documents.Channels;component/Resources/navigate_check.png"
        End If
    End Sub
End Class

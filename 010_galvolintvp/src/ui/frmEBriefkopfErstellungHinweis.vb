' Shows a hint dialog with one link that starts the letterhead designer and one that opens a web
' page. The designer link only acts when Helper.HauptmenueGestartet() is true. Otherwise it shows
' a message. On load, labels are placed after the measured text of their neighbours, and the form
' widens to fit the rightmost control.
Imports galvolin.common.ramain

Namespace ui
Public Class frmEBriefkopfErstellungHinweis

    Private Sub LinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        If Helper.HauptmenueGestartet() Then
            If Helper.TestRMXRunning("") Then
                ' The executable is looked up in the exe path that RARuntime.Instance.RAPlatz
                ' holds.
                Dim test32Filename As String = IO.Path.Combine(RARuntime.Instance.RAPlatz.sExePath, "32Kopf.exe")
                If IO.File.Exists(test32Filename) Then
                    Process.Start(test32Filename, "100000")
                Else
                    ' The send call is the fallback whenever the executable file is missing.
                    RARuntime.Instance.RASendTo32RA("", "/M:D34", "")
                End If
            Else
                RARuntime.Instance.RASendTo32RA("", "/M:D34", "")
            End If
        Else
            ' Chr(13) splits the notice into two lines.
            MsgBox("Der Briefkopfdesigner steht nur bei laufendem" & Chr(13) & "Kanzleiprogramm zur Verfügung!", vbInformation)
        End If
    End Sub
    Private Sub LinkLabel2_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        Process.Start("http://www.videos.example/clips/Video?id=3b6d9c46-9fab-47e2-993a-e3ab155d3934")
    End Sub

    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        Me.Close()
    End Sub

    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        Me.Close()
    End Sub

    Private Sub frmEBriefkopfErstellungHinweis_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Icon = Helper.GetActualIconWord(True)
        Dim newLeft As Double
        Dim newSize As SizeF
        Dim minRequiredWith As Integer

        With Me.CreateGraphics
            ' Each required width is a control's right edge plus a 24-pixel margin, and the
            ' largest is kept.
            minRequiredWith = Label1.Left + Label1.Width + 24
            newSize = .MeasureString(Me.LinkLabel1.Text, LinkLabel1.Font)
            ' For example, LinkLabel1.Left = 20 and a measured width of 150.4 give 172.4, which
            ' becomes 172 when assigned to the Integer Left.
            newLeft = Me.LinkLabel1.Left + newSize.Width + 2
            Me.Label3.Left = newLeft
            minRequiredWith = Math.Max(minRequiredWith, Me.Label3.Left + Label3.Width + 24)

            newSize = .MeasureString(Me.Label6.Text, Label6.Font)
            newLeft = Me.Label6.Left + newSize.Width + 2
            Me.LinkLabel2.Left = newLeft
            minRequiredWith = Math.Max(minRequiredWith, Me.LinkLabel2.Left + Me.LinkLabel2.Width + 24)

            ' Eight more pixels are added, so a largest requirement of 400 gives a form width of
            ' 408.
            Me.Width = minRequiredWith + 8
        End With
    End Sub
End Class
End Namespace

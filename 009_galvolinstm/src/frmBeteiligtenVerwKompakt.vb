' Dialog that offers to run the BTKonvert.exe converter, open a help PDF and open a web page. On
' load it resolves all three targets. Each control is enabled only when its target is available,
' and the converter button also requires the bVerwalter right. The click handlers then launch the
' stored targets.
Imports System.IO
Imports galvolin.common

Friend Class frmBeteiligtenVerwKompakt
    Private sConverter, sHowTo, sAdv As String
    ''' <summary>
    ''' The help PDF is found under the network path, or under an ra folder on the local install
    ''' drive when MigrationHelp.isRMX is true.
    ''' </summary>
    Private Sub frmBeteiligtenVerw_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Not MigrationHelp.isRMX Then
            sHowTo = ramain.RARuntime.Instance.RAPlatz.sNetRAPath
        Else
            sHowTo = IO.Path.Combine(ramain.RARuntime.Instance.RAPlatz.sLocalInstallDrive, "ra")
        End If
        sHowTo = IO.Path.Combine(sHowTo, "winexe\hilfe\EBV_BESCHREIBUNG_VORTEILE_KONVERTIERUNG.PDF")
        sConverter = IO.Path.Combine(ramain.RARuntime.Instance.RAPlatz.sExePath, "BTKonvert.exe")
        ' The converter is looked for next to the running executable first, then in winexe on the
        ' network path.
        If Not File.Exists(sConverter) Then
            sConverter = IO.Path.Combine(ramain.RARuntime.Instance.RAPlatz.sNetRAPath, "winexe\BTKonvert.exe")
        End If
        btnConvert.Enabled = File.Exists(sConverter) AndAlso ramain.RARuntime.Instance.RAIsRecht(galvolin.common.contracts.Rechtvariable.bVerwalter)

        If Not btnConvert.Enabled Then
            If Not ramain.RARuntime.Instance.RAIsRecht(galvolin.common.contracts.Rechtvariable.bVerwalter) Then
                lbState.Text = "Sie benötigen Verwalter-Rechte, um die Aktualisierung zu starten."
            End If

            ' This is checked after the rights test, so when both checks fail, the
            ' missing-converter text replaces the rights message.
            If Not File.Exists(sConverter) Then
                lbState.Text = "Konverter '" & sConverter & "' nicht gefunden."
            End If
        End If

        lbHowTo.Enabled = File.Exists(sHowTo)
        sAdv = "http://www.doku.example/etv/clip.pl?id=323"
        lbAdv.Enabled = Not String.IsNullOrEmpty(sAdv)
    End Sub

    Private Sub lbHowTo_Click(sender As Object, e As EventArgs) Handles lbHowTo.Click
        Process.Start(sHowTo)
    End Sub

    Private Sub lbAdv_Click(sender As Object, e As EventArgs) Handles lbAdv.Click
        Process.Start(sAdv)
    End Sub

    Private Sub btnConvert_Click(sender As Object, e As EventArgs) Handles btnConvert.Click
        If File.Exists(sConverter) Then
            ' Waits for the converter to exit before closing, so that Info re-reads the conversion
            ' level only after the conversion has run.
            Shell(sConverter, AppWinStyle.NormalFocus, True)
        End If
        Close()
    End Sub

    Private Sub frmBeteiligtenVerwKompakt_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Close()
        End If
    End Sub
End Class

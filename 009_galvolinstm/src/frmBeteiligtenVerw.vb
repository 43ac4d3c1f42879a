' Shows a dialog that lets the user start an external converter program, then reports whether a
' conversion state has been reached. Info reloads the workstation settings and shows
' frmBeteiligtenVerw modally only while RAbWelcherKonvertierungsStand for BEREICH_BTKANZLEIEN
' returns False. It then reloads the settings and returns a fresh check. The form's Load handler
' resolves the converter path, the help document path and the link into fields that the click
' handlers use later, so Load must run before any click.
#Region "General Options"

Option Strict On
Option Explicit On
Option Infer Off

#End Region

#Region "Imports"

Imports System.IO
Imports System.Windows.Forms
Imports galvolin.common.contracts
Imports galvolin.common.ramain

#End Region

Friend Class frmBeteiligtenVerw

    Friend sModule As String
    Dim sConverter As String
    Dim sHowTo As String
    Dim sAdv As String

#Region "Form-Ereignisse"

    Private Sub frmBeteiligtenVerw_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' This branch picks which program list and picture are visible, fills the $NR$ placeholder
        ' with 6 or 7, and sets the base folder for the help document.
        If MigrationHelp.isRMX = False Then
            pbSELVOLIO6.Visible = True
            lbProgListRM6.Visible = True
            pbGALVOLIN.Visible = False
            lbProgListRM7.Visible = False
            lbText.Text = lbText.Text.Replace("$NR$", "6")
            sHowTo = RARuntime.Instance.RAPlatz.sNetRAPath
        Else
            lbText.Text = lbText.Text.Replace("$NR$", "7")
            sHowTo = Path.Combine(RARuntime.Instance.RAPlatz.sLocalInstallDrive, "ra")
        End If
        lbProgListRM7.Text = "1. Notarkostenrechnung (GNotKG)" & vbCrLf & "2. Neuer Kalender" & vbCrLf & "3. E-Brief" & vbCrLf & "4. A-Postfach" & vbCrLf & "5. Telefonnotiz" & vbCrLf & "6. Kurzbriefprogramm"

        sHowTo = Path.Combine(sHowTo, "winexe\hilfe\EBV_BESCHREIBUNG_VORTEILE_KONVERTIERUNG.PDF")

        ' The converter is looked for next to the executable first and then in the network path.
        ' The fallback path is kept even if it is also missing, so the status message names it.
        sConverter = Path.Combine(RARuntime.Instance.RAPlatz.sExePath, "BTKonvert.exe")
        If File.Exists(sConverter) = False Then
            sConverter = Path.Combine(RARuntime.Instance.RAPlatz.sNetRAPath, "winexe\BTKonvert.exe")
        End If
        btnConvert.Enabled = File.Exists(sConverter) AndAlso
                             RARuntime.Instance.RAIsRecht(Rechtvariable.VERWALTER)
        ' When both conditions fail, the missing-converter message is written second and replaces
        ' the rights message.
        If btnConvert.Enabled = False Then
            If RARuntime.Instance.RAIsRecht(Rechtvariable.VERWALTER) = False Then
                lbState.Text = "Sie benötigen Verwalter-Rechte, um die Aktualisierung zu starten."
            End If
            If File.Exists(sConverter) = False Then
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


#End Region

    Private Sub btnConvert_Click(sender As Object, e As EventArgs) Handles btnConvert.Click
        ' Shell waits for the converter to exit because its Wait argument is True, so the form
        ' closes only after the converter finishes.
        If File.Exists(sConverter) Then
            Shell(sConverter, AppWinStyle.NormalFocus, True)
        End If
        Me.Close()
    End Sub

    Private Sub frmBeteiligtenVerw_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub
End Class

Public Module BeteiligtenVerwaltung
    Public Function Info(ModulName As String) As Boolean

        ' Settings are refreshed before the check so the state is current, and again after the
        ' dialog so the returned value reflects a conversion that was just run.
        RARuntime.Instance.RAReadPlatz_Benutzerini()
        RARuntime.Instance.RARefresh()

        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.BEREICH_BTKANZLEIEN) = False Then
            Dim beteiligtenVerwaltung As New frmBeteiligtenVerw With {
                .sModule = ModulName
            }
            beteiligtenVerwaltung.ShowDialog()
        End If
        RARuntime.Instance.RAReadPlatz_Benutzerini()
        RARuntime.Instance.RARefresh()
        Return RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.BEREICH_BTKANZLEIEN)
    End Function
End Module

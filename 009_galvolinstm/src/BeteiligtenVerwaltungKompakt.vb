''' <summary>
''' Reloads the workstation's user settings and refreshes the runtime, then shows
''' frmBeteiligtenVerwKompakt modally only if conversion level rakonvEbV130ProziSp is not yet
''' reached. It reloads and refreshes a second time, so the returned flag reflects any conversion
''' the dialog ran.
''' </summary>
Public Module BeteiligtenVerwaltungKompakt
    Public Function Info() As Boolean
        galvolin.common.ramain.RARuntime.Instance.RAReadPlatz_Benutzerini()
        galvolin.common.ramain.RARuntime.Instance.RARefresh()
        If Not galvolin.common.ramain.RARuntime.Instance.RAbWelcherKonvertierungsStand(galvolin.common.contracts.Konvertierungsstand.rakonvEbV130ProziSp) Then
            Dim fInfo As frmBeteiligtenVerwKompakt
            fInfo = New frmBeteiligtenVerwKompakt
            fInfo.ShowDialog()
        End If
        galvolin.common.ramain.RARuntime.Instance.RAReadPlatz_Benutzerini()
        galvolin.common.ramain.RARuntime.Instance.RARefresh()
        Return galvolin.common.ramain.RARuntime.Instance.RAbWelcherKonvertierungsStand(galvolin.common.contracts.Konvertierungsstand.rakonvEbV130ProziSp)
    End Function
End Module

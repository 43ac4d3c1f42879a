Namespace kosten
''' <summary> Kosten
'''
''' Wrapper der alten Kostenberechnung für Mandantenkosten (COM)
'''
''' </summary>
<Obsolete("ungetesteter Wrapper, bitte stattdessen clsKostenDaten der Finanzbuchhaltung verwenden")>
Public Class clsKosten

    Private oWrapper As clsKostenWrapper

    Public Sub New()
        ' Every instance creates its own wrapper, and calls are passed straight to it.
        oWrapper = New clsKostenWrapper
    End Sub

    ''' <summary>
    ''' Kostenbeträge zum "aktuellen" KostenSatz hinzufügen.
    ''' </summary>
    ''' <param name="sKostenSatz">Array von zu setzenden Kostenarten, KostenNr = Array-Index, Einträge: inkl. MwSt, netto, MwSt</param>
    ''' <param name="bAutoWährung">Wenn true: Automatisch gewählte Währung als Fremdwährung zuordnen</param>
    ''' <returns>Nullbasierter Index zum KostenSatz, aktueller = Anzahl KostenSätze - 1</returns>
    ''' <remarks>verhält sich insoweit wie eine KostenWährung. Zur Zeit können nur Beträge EINER Fremdwährung gewechselt werden. Dies ist vorerst ausreichend.</remarks>
    Public Function SetKosten(ByVal sKostenSatz() As String, Optional ByVal bAutoWährung As Boolean = False) As Integer
        ' The array and flag are forwarded unchanged. The returned index is zero-based, so the
        ' current cost set is the count minus one.
        SetKosten = oWrapper.SetKosten(sKostenSatz, bAutoWährung)
    End Function
End Class

End Namespace

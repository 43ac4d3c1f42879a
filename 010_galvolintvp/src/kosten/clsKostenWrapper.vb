Namespace kosten
''' <summary> Kosten
'''
''' Wrapper der alten Kostenberechnung für Mandantenkosten (COM)
'''
''' </summary>
Friend Class clsKostenWrapper
    Inherits COMReflection

    Public Sub New()
        ' These names select the legacy COM class for the base class to call. It is not the public
        ' clsKosten type.
        MyBase.New("Kosten", "clsKosten")
    End Sub

    ''' <summary>
    ''' Kostenbeträge zum "aktuellen" KostenSatz hinzufügen.
    ''' </summary>
    ''' <param name="sKostenSatz">Array von zu setzenden Kostenarten, KostenNr = Array-Index, Einträge: inkl. MwSt, netto, MwSt</param>
    ''' <param name="bAutoWährung">Wenn true: Automatisch gewählte Währung als Fremdwährung zuordnen</param>
    ''' <returns>Nullbasierter Index zum KostenSatz, aktueller = Anzahl KostenSätze - 1</returns>
    ''' <remarks>verhält sich insoweit wie eine KostenWährung. Zur Zeit können nur Beträge EINER Fremdwährung gewechselt werden. Dies ist vorerst ausreichend.</remarks>
    Public Function SetKosten(ByVal sKostenSatz() As String, Optional ByVal bAutoWährung As Boolean = False) As Integer
        ' CInt turns a Nothing result into 0 and throws InvalidCastException for a non-numeric
        ' one.
        SetKosten = CInt(ExecuteMethod("SetKosten", sKostenSatz, bAutoWährung))
    End Function

End Class
End Namespace

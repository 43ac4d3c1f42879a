' Stands in for the court lookup without consulting any address data. The constructor captures
' seven fixed nullable numbers, and both interface methods package those stored values into fresh
' result objects. CreateBerlinCube supplies one preset set, so callers get predictable numbers
' without the COM component the real wrapper needs.
Namespace Gericht
   Friend Class GerichtsortesucheDummy
      Implements IGerichtsortesuche

      Private ReadOnly _ersteInstanz As Integer?
      Private ReadOnly _zweiteInstanz As Integer?
      Private ReadOnly _landgericht As Integer?
      Private ReadOnly _amtsgericht As Integer?
      Private ReadOnly _mahngericht As Integer?
      Private ReadOnly _arbeitsgericht As Integer?
      Private ReadOnly _gvzVerteilerstele As Integer?

      Public Sub New(ersteInstanz As Integer?, zweiteInstanz As Integer?, landgericht As Integer?, amtsgericht As Integer?, mahngericht As Integer?, arbeitsgericht As Integer?, gvzVerteilerstele As Integer?)
         Me._ersteInstanz = ersteInstanz
         Me._zweiteInstanz = zweiteInstanz
         Me._landgericht = landgericht
         Me._amtsgericht = amtsgericht
         Me._mahngericht = mahngericht
         Me._arbeitsgericht = arbeitsgericht
         Me._gvzVerteilerstele = gvzVerteilerstele
      End Sub

      ''' <summary>
      ''' Ignores all five arguments, so every address and every Streitwert yield the same stored
      ''' first- and second-instance pair.
      ''' </summary>
      Public Function ErmittleInstanzgerichtsadressnummernAusAdressdatenUndStreitwert(plz As String, ortsname As String, strasse As String, streitwert As Double, fenstertitel As String) As Instanzgerichtsadressnummern Implements IGerichtsortesuche.ErmittleInstanzgerichtsadressnummernAusAdressdatenUndStreitwert
         Return New Instanzgerichtsadressnummern(_ersteInstanz, _zweiteInstanz)
      End Function

      ''' <summary>
      ''' The address and the special-jurisdiction flag are ignored, and any number passed to the
      ''' constructor as Nothing comes back as Nothing.
      ''' </summary>
      Public Function ErmittleGerichtsadressnummernAusAdressdaten(plz As String, ortsname As String, strasse As String, besondereGerichtbarkeit As Boolean, fenstertitel As String) As Gerichtsadressnummern Implements IGerichtsortesuche.ErmittleGerichtsadressnummernAusAdressdaten
         Return New Gerichtsadressnummern(_landgericht, _amtsgericht, _mahngericht, _arbeitsgericht, _gvzVerteilerstele)
      End Function

      Public Shared Function CreateBerlinCube() As GerichtsortesucheDummy
         ' The preset uses the same number for the first instance and the Amtsgericht, so both
         ' methods report that court consistently.
         Return New GerichtsortesucheDummy(ersteInstanz:=90206, zweiteInstanz:=91102, landgericht:=91026, amtsgericht:=90206, mahngericht:=91065, arbeitsgericht:=90590, gvzVerteilerstele:=90012)
      End Function
   End Class
End Namespace

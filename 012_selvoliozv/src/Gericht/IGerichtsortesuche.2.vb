' Looks up court address numbers from postal code, place and street; one variant also weighs the
' claim value, the other a special-jurisdiction flag.
Namespace Gericht
Public Interface IGerichtsortesuche

    Function ErmittleInstanzgerichtsadressnummernAusAdressdatenUndStreitwert(plz As String, ortsname As String, _
              strasse As String, streitwert As Double, fenstertitel As String) As Instanzgerichtsadressnummern

    Function ErmittleGerichtsadressnummernAusAdressdaten(plz As String, ortsname As String, strasse As _
              String, besondereGerichtbarkeit As Boolean, fenstertitel As String) As Gerichtsadressnummern

End Interface
End Namespace

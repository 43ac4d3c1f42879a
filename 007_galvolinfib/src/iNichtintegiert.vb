''' <summary>
''' Reads all non-integrated file bookings as a list, and writes a single one, reporting success.
''' </summary>
Public Interface iNichtintegiert

    Function Lese_nicht_integriert() As List(Of Aktenbuchung_Nichtintegriert)
    Function Schreibe_nicht_integriert(clsNichtintegriert As Aktenbuchung_Nichtintegriert) As Boolean


End Interface

''' <summary>
''' Posting contract: Buchen posts one clsHauptbuchung or a list of them and returns success.
''' StarteProgress sends the maximum count, then Progress and BeendeProgress follow. Buchungsmeldung
''' and Rechnungsnummer expose the results.
''' </summary>
Public Interface IBuchen

    Event StarteProgress(ByVal maxBuchungen As Integer)
    Event Progress(ByVal Value As Integer)
    Event BeendeProgress()

    Function Buchen(ByVal lstBuchungen As List(Of clsHauptbuchung)) As Boolean
    Function Buchen(ByVal clsBuchung As clsHauptbuchung) As Boolean

    ReadOnly Property Buchungsmeldung() As String
    ReadOnly Property Rechnungsnummer() As String

End Interface

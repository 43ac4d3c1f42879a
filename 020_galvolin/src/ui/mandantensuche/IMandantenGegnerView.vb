' Read-write view state for a search: four Boolean options, the search string and VonJahrgang.
Namespace ui.mandantensuche
Public Interface IMandantenGegnerView

    Property MitAbgelegtenAkten As Boolean
    Property SpaltenbreiteAutomatisch As Boolean
    Property SuchString As String
    Property VonJahrgang As Integer
    Property MandantenChecked As Boolean
    Property GegnerChecked As Boolean

End Interface
End Namespace

' Adds no members and behaves exactly like the inherited ctrlDKSBeteiligter control.
Namespace ui
Public Class AbsenderEmpfaengerV2
    Inherits ctrlDKSBeteiligter

End Class
End Namespace

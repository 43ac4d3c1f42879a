' elitxml.x10 wrappers. Two classes derive from x10 participant and lawyer types, and
' selvolioBirth's constructor fills FormatDate and FormatPlace with new instances. The remaining
' classes are empty.
Namespace elitxml.x10
Public Class selvolioParticipant
    Inherits x10.PDVParticipant

    Sub New()
        MyBase.New()
    End Sub


End Class

Public Class selvolioPersonallawyer
    Inherits x10.PersonalLawyer

End Class

Partial Public Class selvolioBirth

    Sub New()
        FormatDate = New x10.xjustiz2.types.GregorianCalendarDate()
        FormatPlace = New x10.xjustiz2.types.BirthLocation()
    End Sub

End Class

Public Class selvolioCourt

End Class

Public Class selvolioNatuerliche_Person

End Class

Public Class selvolioBetroffener_Rechtstraeger
End Class
End Namespace

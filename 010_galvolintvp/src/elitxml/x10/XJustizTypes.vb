Namespace elitxml.x10
    ''' <summary>A participant of an XJustiz 1.0 message.</summary>
    Public Class PDVParticipant
    End Class

    ''' <summary>The lawyer of a participant.</summary>
    Public Class PersonalLawyer
    End Class

    ''' <summary>Date and place of birth.</summary>
    Partial Public Class selvolioBirth
        Public Property FormatDate As xjustiz2.types.GregorianCalendarDate
        Public Property FormatPlace As xjustiz2.types.BirthLocation
    End Class
End Namespace

Namespace elitxml.x10.xjustiz2.types
    Public Class GregorianCalendarDate
    End Class

    Public Class BirthLocation
    End Class
End Namespace

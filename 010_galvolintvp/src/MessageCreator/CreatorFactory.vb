' Chooses the IMessageCreator implementation for a requested MessageLayout and passes the same
' seven recipient, subject, reference, free-text and pool arguments unchanged to its constructor.
Imports log4net

Namespace MessageCreator
Public Class CreatorFactory

    Public Shared Function GetMessageCreator(ByVal layout As MessageLayout, ByVal empfaengername As String,
                                             ByVal empfaengerkennung As String, ByVal betreff As String,
                                             ByVal azEmpfaenger As String, ByVal azAbsender As String,
                                             ByVal freitext As String, ByVal pool As String) As IMessageCreator
        ' Handelsregister gets its own layout, while EGVP and any other enum value fall through to
        ' the EGVP layout.
        Select Case layout
            Case MessageLayout.Handelsregister
                Return New McHandelsregisterLayout(empfaengername, empfaengerkennung, betreff, azEmpfaenger, azAbsender, freitext, pool)
            Case MessageLayout.EGVP
                Return New McEgvpLayout(empfaengername, empfaengerkennung, betreff, azEmpfaenger, azAbsender, freitext, pool)
            Case Else
                Return New McEgvpLayout(empfaengername, empfaengerkennung, betreff, azEmpfaenger, azAbsender, freitext, pool)
        End Select
    End Function

End Class
End Namespace

''' <summary>
''' Sender of a beA message, as chosen in the print dialog.
''' </summary>
Public Class Absender
End Class

''' <summary>
''' Recipient of a beA message; EEB asks for an electronic acknowledgement of receipt.
''' </summary>
Public Class Empfaenger
    Public Property EEB As Boolean
End Class

''' <summary>
''' Attachment of a beA message, a file on disk.
''' </summary>
Public Class Anlage
    Public Property Dateipfad As String
End Class

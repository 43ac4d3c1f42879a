''' <summary>
''' Holds letter data fields such as salutation, e-mail, fax and contact index, with no logic of its
''' own.
''' </summary>
Public Class xBriefData

    Public sDINPlatzhalter As String

    Public sAnredeName As String

    Public sBriefanrede As String

    Public sEMail As String

    Public sFax As String

    Public lIndexAnsprechpartner As Integer

    Public lReserve As Integer

    Public sReserve As String

    Public sDollar4 As String

    Public sDollar4a As String

    Public sDollar4b As String

End Class

Namespace Fibu
Public Class clsBetriebsergebnis
    ''' <summary>
    ''' Lists start empty rather than Nothing, so callers can add entries directly.
    ''' </summary>
    Public Property lstSB As New List(Of String)
    Public Property lstAKTKZ As New List(Of String)
    Public Property lstFiko As New List(Of String)

    Public Property lstAufwand As New List(Of String)
    Public Property lstErloes As New List(Of String)
    ' Which of the two lists the operating result reads; set by the dialog that fills the lists.
    Public Property bAufwand As Boolean
    Public Property bErloes As Boolean
End Class
End Namespace

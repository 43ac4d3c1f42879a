' Parameter class in model.nachricht.versand holding only MandantID and VerzPath. It is separate
' from the root-level ProofOfCreationParams, which has these two and more.
Namespace model.nachricht.versand
Public Class proofOfCreationParams
    Private _sMandantID As String
    Public Property MandantID() As String
        Get
            Return _sMandantID
        End Get
        Set(ByVal Value As String)
            _sMandantID = Value
        End Set
    End Property

    Private _strVerzPath As String
    Public Property VerzPath() As String
        Get
            Return _strVerzPath
        End Get
        Set(ByVal Value As String)
            _strVerzPath = Value
        End Set
    End Property
End Class
End Namespace

' Holds one open-item code and its display text. The constructor sets both to empty strings, so a
' new instance never starts with Nothing.
Option Explicit On

Namespace OPliste

Public Class OPKennzeichen

    Private _OPKZ As String
    Private _OPKZText As String

    Public Sub New()
        OPKZ = ""
        OPKZText = ""
    End Sub

    Public Property OPKZ As String
        Get
            Return _OPKZ
        End Get
        Set(value As String)
            _OPKZ = value
        End Set
    End Property

    Public Property OPKZText As String
        Get
            Return _OPKZText
        End Get
        Set(value As String)
            _OPKZText = value
        End Set
    End Property

End Class
End Namespace

' Gives licence failures their own exception type, passing the message and optional inner
' exception unchanged to Exception.
Option Compare Binary
Option Explicit On
Option Strict On

''' <summary>
''' Allgemeine Exception für Lizenzfehler
''' </summary>
Public Class LizenzException
    Inherits Exception

#Region "Constructors"

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

#End Region

End Class

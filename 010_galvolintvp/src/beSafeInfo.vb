Imports System.Security.Cryptography
Imports System.Math
Imports siCrypt
Imports crypt_key_tv

''' <summary>
''' Holds one string, orginalhash, stored and returned as given with no format check. No hashing
''' happens in this class.
''' </summary>
Public Class beSafeInfo

#Region "Private Konstanten"
    Private Const SIGNIF_BYTE_PUFFER As Integer = 40
#End Region

#Region "Enumerators"
#End Region

#Region "Variablen und Konstanten"

#End Region

#Region "Eigenschaften"

    Private _orginalhash As String
    ''' <summary>
    ''' Der Hash der Ursprungsdatei (beSignierte Datei)
    ''' </summary>
    Public Property orginalhash() As String
        Get
            Return _orginalhash
        End Get
        Set(ByVal Value As String)
            _orginalhash = Value
        End Set
    End Property
#End Region

#Region "öffentliche Routinen"

#End Region

End Class

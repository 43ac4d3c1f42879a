' Hands every caller the same DMSDocumentCryptorCollection, created once with the class's shared
' state, as the default IDMSDocumentCryption.
Namespace Data
''' <summary>
''' Fabrik für Ver- bzw. Entschlüsseler
''' </summary>
Public Class DMSDocumentCryptionFactory

#Region "Variables"
    Private Shared _DefaultCryptor As IDMSDocumentCryption = New DMSDocumentCryptorCollection()
#End Region

#Region "Methods"
    Public Shared Function GetDefaultCryptor() As IDMSDocumentCryption
        Return _DefaultCryptor
    End Function
#End Region
End Class
End Namespace

' Header-based cryptor that plugs fixed choices into CryptWithHeaderBase. These are the '.enc'
' extension, the encryption password from GoContainerFile, and a nested header class with a fixed
' identifier and header password.
Imports galvolin.bu.dms.Data.GoZips

Namespace Data
Friend Class GoDMSDocumentCryptor
    Inherits CryptWithHeaderBase

    ''' <summary>
    ''' Deriving from the outer EncryptionHeader through Global avoids the clash with this nested
    ''' class's own name.
    ''' </summary>
    Private Class EncryptionHeader
        Inherits Global.galvolin.bu.dms.Data.EncryptionHeader

        Protected Overrides Function GetHeaderPassword() As String
            Return GoContainerFile.DefaultDecryptionPwd
        End Function

        Protected Overrides Function GetCryptIdentifier() As String
            Return "encrypted by selvolio_Go_V1"
        End Function

    End Class

    Protected Overrides Function GetEncryptedFileExtension() As String
        Return ".enc"
    End Function

    Protected Overrides Function GetEncryptionPassword() As String
        Return GoContainerFile.GetEncryptionPassword
    End Function

    Protected Overrides Function CreateHeaderInstance() As IEncryptionFileHeader
        Return New EncryptionHeader
    End Function
End Class
End Namespace

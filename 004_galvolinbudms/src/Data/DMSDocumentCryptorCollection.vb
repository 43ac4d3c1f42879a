' Puts several document cryptors behind the same interface and tries them in list order, stopping
' at the first success. The constructor adds GoDMSDocumentCryptor only when the runtime data entry
' contains its marker text. It then always adds SimpleDMSDocumentCryptorEx, so the list is never
' empty. Decrypt stops at the first info that is not Nothing, and Encrypt and IsEncrypted stop at
' the first True.
Imports galvolin.bu.dms.Data
Imports galvolin.common.ramain

Namespace Data
Friend Class DMSDocumentCryptorCollection
    Implements IDMSDocumentCryption

    Private _col As List(Of IDMSDocumentCryption)

    Public Sub New()
        _col = New List(Of IDMSDocumentCryption)
        ' Insertion order is the order of trial, so when enabled the Go cryptor is asked before
        ' the simple one.
        If RARuntime.Instance.RADat(RARuntime.RADATConstant.Cl11701).Contains("#11701#") Then
            _col.Add(New GoDMSDocumentCryptor)
        End If
        _col.Add(New SimpleDMSDocumentCryptorEx)
    End Sub

    Public Function Decrypt(ds As DataSources.DMSDocumentDataSourceBase, sFileName As String) As DMSCryptFileInfo Implements IDMSDocumentCryption.Decrypt
        Dim cfi As DMSCryptFileInfo = Nothing
        For Each cryptor In _col
            cfi = cryptor.Decrypt(ds, sFileName)
            If cfi IsNot Nothing Then
                Return cfi
            End If
        Next
        ' Only reached when every cryptor returned Nothing, so the result is Nothing.
        Return cfi
    End Function

    Public Function Encrypt(ds As galvolin.bu.dms.Data.DataSources.DMSDocumentDataSourceBase, sFileName As String, Info As DMSCryptFileInfo) As Boolean Implements IDMSDocumentCryption.Encrypt
        For Each cryptor In _col
            If cryptor.Encrypt(ds, sFileName, Info) Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Function IsEncrypted(ds As galvolin.bu.dms.Data.DataSources.DMSDocumentDataSourceBase, sFileName As String) As Boolean Implements IDMSDocumentCryption.IsEncrypted
        For Each cryptor In _col
            If cryptor.IsEncrypted(ds, sFileName) Then
                Return True
            End If
        Next
        Return False
    End Function
End Class
End Namespace

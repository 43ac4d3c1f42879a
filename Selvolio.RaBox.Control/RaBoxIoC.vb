' Selvolio.RaBox.Control (no part holds it): encrypts an LXB archive in place with the suite's
' Cryptor (003); the key comes already derived through PasswordHelper.GetNewKey.
Imports System.IO
Imports talrevik.business.datenexport.crypt

Public NotInheritable Class RaBoxIoC

    Public Shared Function EncryptLxbArchive(lxbFile As String, key As String) As Boolean
        Dim encrypted = lxbFile & ".tmp"
        Dim err As Exception = Nothing
        Dim ok As Boolean

        Using input = File.OpenRead(lxbFile), output = File.Create(encrypted)
            ok = New Cryptor().EncryptUnclosedStream(input, output, key, err)
        End Using

        If ok Then
            File.Copy(encrypted, lxbFile, True)
        End If
        File.Delete(encrypted)
        Return ok
    End Function

End Class

Imports System.IO
Imports talrevik.business.datenexport.crypt

Namespace GoApp
''' <summary>
''' Both methods build the key from the given password through PasswordHelper, so a stream encrypted
''' with one password decrypts only with the same password.
''' </summary>
Class RMDESyncCryptor


    ''' <summary>Entschlüsselt einen RMDESync-Verschlüsselten Stream  </summary>
    ''' <param name="inputStream">Verschlüsselter Stream</param>
    ''' <param name="outputStream">Ausgabestream</param>
    ''' <param name="decryptionPassword">Kundennummer + Kundennummer ohne Punkt und Strich</param>
    ''' <param name="exception">Exception im Fehlerfall</param>
    ''' <returns>True bei Erfolg, False bei Fehler.</returns>
    Public Shared Function DESyncDecrypt(
        ByVal inputStream As Stream,
        ByVal outputStream As Stream,
        ByVal decryptionPassword As String,
        ByRef exception As Exception) As Boolean

        Dim cryptor = New Cryptor

        Dim pwGenerice = PasswordHelper.GetNewKey(decryptionPassword)

        ' Reads from the stream's current position; unlike encryption the input is not rewound, so
        ' callers must position it first.
        Return cryptor.DecryptUnclosedStream(inputStream, outputStream, pwGenerice, exception)
    End Function

    ''' <summary>Verschlüsselt einen Stream mittels RMDESync </summary>
    ''' <param name="inputStream">Eingabestream</param>
    ''' <param name="outputStream">Ausgabestream</param>
    ''' <param name="encryptionPassword">Kundennummer + Kundennummer ohne Punkt und Strich</param>
    ''' <param name="exception">Exception im Fehlerfall</param>
    ''' <returns>True bei Erfolg, False bei Fehler.</returns>
    Public Shared Function DESyncEncrypt(
        ByVal inputStream As Stream,
        ByVal outputStream As Stream,
        ByVal encryptionPassword As String,
        ByRef exception As Exception) As Boolean

        Dim cryptor = New Cryptor

        Dim pwGenerice = PasswordHelper.GetNewKey(encryptionPassword)

        ' Rewinds so the whole input is encrypted even after earlier reads; a null stream is
        ' passed on unchanged.
        If inputStream IsNot Nothing Then
            inputStream.Position = 0
        End If

        Return cryptor.EncryptUnclosedStream(inputStream, outputStream, pwGenerice, exception)
    End Function

End Class
End Namespace

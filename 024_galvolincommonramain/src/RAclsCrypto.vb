Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' The suite's text encryption: AES (CBC, PKCS7) with key and IV derived from a password
''' (PBKDF2), the cipher text as Base64. One encryptor or decryptor from GetEncryptor/GetDecryptor
''' serves many strings of one password (rechte.ini sections).
''' </summary>
Public Class RAclsCrypto

    Private Shared ReadOnly Salt As Byte() = Encoding.ASCII.GetBytes("galvolin.common.ramain")
    Private Const Iterations As Integer = 1000

    Public Function GetEncryptor(password As String) As ICryptoTransform
        Return CreateAes(password).CreateEncryptor()
    End Function

    Public Function GetDecryptor(password As String) As ICryptoTransform
        Return CreateAes(password).CreateDecryptor()
    End Function

    Public Function EncryptString(text As String, password As String, debug As Boolean) As String
        Using encryptor = GetEncryptor(password)
            Return EncryptString(text, encryptor, debug)
        End Using
    End Function

    Public Function EncryptString(text As String, encryptor As ICryptoTransform, debug As Boolean) As String
        Dim data = Encoding.UTF8.GetBytes(If(text, String.Empty))
        Dim result = Convert.ToBase64String(encryptor.TransformFinalBlock(data, 0, data.Length))
        If debug Then Trace.WriteLine("RAclsCrypto.EncryptString: " & data.Length & " bytes")
        Return result
    End Function

    ''' <summary>Throws a CryptographicException or FormatException when the text is no cipher text of the password.</summary>
    Public Function DecryptString(text As String, password As String, debug As Boolean) As String
        Using decryptor = GetDecryptor(password)
            Return DecryptString(text, decryptor, debug)
        End Using
    End Function

    Public Function DecryptString(text As String, decryptor As ICryptoTransform, debug As Boolean) As String
        If String.IsNullOrEmpty(text) Then Return String.Empty
        Try
            Dim data = Convert.FromBase64String(text)
            Return Encoding.UTF8.GetString(decryptor.TransformFinalBlock(data, 0, data.Length))
        Catch ex As Exception When debug
            Trace.WriteLine("RAclsCrypto.DecryptString: " & ex.Message)
            Throw
        End Try
    End Function

    Private Shared Function CreateAes(password As String) As Aes
        Using derive As New Rfc2898DeriveBytes(If(password, String.Empty), Salt, Iterations)
            Dim aes As Aes = Aes.Create()
            aes.Key = derive.GetBytes(32)
            aes.IV = derive.GetBytes(16)
            Return aes
        End Using
    End Function
End Class

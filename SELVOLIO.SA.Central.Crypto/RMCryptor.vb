' SELVOLIO.SA.Central.Crypto (no part holds it): encrypts a mail attachment into a file of its own
' (AES-256, key from the password through PBKDF2; the file holds salt, IV and cipher text). The
' default password is derived from the sender's and the recipient's mail address, which both sides know.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Public Class RMCryptor

    Public Const RMCRYPTED_EXTENSION As String = ".rmcrypted"

    Private Const ITERATIONS As Integer = 10000

    ''' <summary>Password of the given scheme version from the two addresses (case and blanks ignored).</summary>
    Public Shared Function CreateDefaultPassword(senderAddress As String, recipientAddress As String, version As Integer) As String
        Dim seed = $"{version}:{If(senderAddress, "").Trim.ToLowerInvariant}:{If(recipientAddress, "").Trim.ToLowerInvariant}"
        Using sha = SHA256.Create()
            Return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(seed))).Replace("-", "").Substring(0, 16)
        End Using
    End Function

    ''' <summary>Writes the encrypted content of sourceFile to targetFile.</summary>
    Public Shared Sub Encrypt(sourceFile As String, targetFile As String, password As String)
        Dim salt(15) As Byte
        Using rng = RandomNumberGenerator.Create()
            rng.GetBytes(salt)
        End Using

        Using kdf = New Rfc2898DeriveBytes(If(password, ""), salt, ITERATIONS), cipher = Aes.Create()
            cipher.Key = kdf.GetBytes(32)
            cipher.GenerateIV()
            Using output = File.Create(targetFile)
                output.Write(salt, 0, salt.Length)
                output.Write(cipher.IV, 0, cipher.IV.Length)
                Using crypto = New CryptoStream(output, cipher.CreateEncryptor(), CryptoStreamMode.Write), input = File.OpenRead(sourceFile)
                    input.CopyTo(crypto)
                End Using
            End Using
        End Using
    End Sub

End Class

' SELVOLIO.SA.Central.Crypto (no part holds it): encrypts a mail attachment into a file of its own
' (AES-256, key from the password through PBKDF2; the file holds salt, IV and cipher text). The
' default password is derived from the sender's and the recipient's mail address, which both sides know.
' The file starts with a header: "RMC", the header version, flags and, for default encryption, the mail
' envelope (sender and recipient), from which the reader derives the password.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Public Class RMCryptor

    Public Const RMCRYPTED_EXTENSION As String = ".rmcrypted"

    Public Const HEADER_VERSION As Byte = 4
    Public Const FLAG_DEFAULT As Byte = 1
    ''' <summary>The password is the default one of the attachment's file name (CreateDefaultPasswordForEncryption; E-Versand 028).</summary>
    Public Const FLAG_AP As Byte = 2

    Private Const ITERATIONS As Integer = 10000
    Private Shared ReadOnly MAGIC As Byte() = Encoding.ASCII.GetBytes("RMC")

    ''' <summary>Password of the given scheme version from the two addresses (case and blanks ignored).</summary>
    Public Shared Function CreateDefaultPassword(senderAddress As String, recipientAddress As String, version As Integer) As String
        Dim seed = $"{version}:{If(senderAddress, "").Trim.ToLowerInvariant}:{If(recipientAddress, "").Trim.ToLowerInvariant}"
        Using sha = SHA256.Create()
            Return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(seed))).Replace("-", "").Substring(0, 16)
        End Using
    End Function

    ''' <summary>Writes the encrypted content of sourceFile to targetFile. With FLAG_DEFAULT the envelope
    ''' (sender, recipient) goes into the header and the password is the default one of the two.</summary>
    Public Shared Sub Encrypt(sourceFile As String, targetFile As String, password As String, Optional flags As Byte = 0, Optional sender As String = "", Optional recipient As String = "")
        If (flags And FLAG_DEFAULT) <> 0 Then password = CreateDefaultPassword(sender, recipient, 1)
        Dim salt(15) As Byte
        Using rng = RandomNumberGenerator.Create()
            rng.GetBytes(salt)
        End Using

        Using kdf = New Rfc2898DeriveBytes(If(password, ""), salt, ITERATIONS), cipher = Aes.Create()
            cipher.Key = kdf.GetBytes(32)
            cipher.GenerateIV()
            Using output = File.Create(targetFile)
                Dim header = New BinaryWriter(output, Encoding.UTF8, True)
                header.Write(MAGIC)
                header.Write(HEADER_VERSION)
                header.Write(flags)
                If (flags And FLAG_DEFAULT) <> 0 Then
                    header.Write(If(sender, ""))
                    header.Write(If(recipient, ""))
                End If
                output.Write(salt, 0, salt.Length)
                output.Write(cipher.IV, 0, cipher.IV.Length)
                Using crypto = New CryptoStream(output, cipher.CreateEncryptor(), CryptoStreamMode.Write), input = File.OpenRead(sourceFile)
                    input.CopyTo(crypto)
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>Writes the decrypted content of sourceFile to targetFile; a wrong password throws a CryptographicException.</summary>
    Public Shared Sub Decrypt(sourceFile As String, targetFile As String, password As String)
        Using input = File.OpenRead(sourceFile)
            ReadHeader(input)
            Dim salt(15) As Byte, iv(15) As Byte
            If input.Read(salt, 0, 16) <> 16 OrElse input.Read(iv, 0, 16) <> 16 Then Throw New InvalidDataException(sourceFile)
            Using kdf = New Rfc2898DeriveBytes(If(password, ""), salt, ITERATIONS), cipher = Aes.Create()
                cipher.Key = kdf.GetBytes(32)
                cipher.IV = iv
                Using crypto = New CryptoStream(input, cipher.CreateDecryptor(), CryptoStreamMode.Read), output = File.Create(targetFile)
                    crypto.CopyTo(output)
                End Using
            End Using
        End Using
    End Sub

    Public Shared Function GetRMCHeaderVersion(file As String) As Integer
        Return ReadHeader(file).Item1
    End Function

    Public Shared Function IsDefaultEncryptionUsed(file As String) As Boolean
        Return (ReadHeader(file).Item2 And (FLAG_DEFAULT Or FLAG_AP)) <> 0
    End Function

    ''' <summary>The default password of an attachment, from its file name, which the recipient knows too
    ''' (the encrypted copy is the name plus ".rmc").</summary>
    Public Shared Function CreateDefaultPasswordForEncryption(file As String) As String
        Return CreateDefaultPassword(IO.Path.GetFileName(file), "", 2)
    End Function

    ''' <summary>The default password from the envelope in the file's header.</summary>
    Public Shared Function CreateDefaultPasswordForDecryption(file As String) As String
        Dim header = ReadHeader(file)
        If (header.Item2 And FLAG_AP) <> 0 Then Return CreateDefaultPasswordForEncryption(IO.Path.ChangeExtension(file, Nothing))
        Return CreateDefaultPassword(header.Item3, header.Item4, 1)
    End Function

    Private Shared Function ReadHeader(file As String) As Tuple(Of Integer, Byte, String, String)
        Using input = IO.File.OpenRead(file)
            Return ReadHeader(input)
        End Using
    End Function

    ''' <summary>Version, flags, sender, recipient; leaves the stream after the header.</summary>
    Private Shared Function ReadHeader(input As Stream) As Tuple(Of Integer, Byte, String, String)
        Dim reader = New BinaryReader(input, Encoding.UTF8, True)
        If Not reader.ReadBytes(3).SequenceEqual(MAGIC) Then Throw New InvalidDataException("no RMC file")
        Dim version = reader.ReadByte()
        Dim flags = reader.ReadByte()
        If (flags And FLAG_DEFAULT) <> 0 Then Return Tuple.Create(CInt(version), flags, reader.ReadString(), reader.ReadString())
        Return Tuple.Create(CInt(version), flags, "", "")
    End Function

End Class

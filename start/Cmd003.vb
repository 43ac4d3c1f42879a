' Console commands around Cryptor, CryptorHelper and CryptorXmlSerializerExtension. Each derives
' its key from the password argument with PasswordHelper.GetNewKey before use, so giving the same
' password on both sides is what makes encrypt and decrypt, or save and load, match. File
' encryption and decryption share Run, which differs only in the Cryptor method it calls.
Imports System.IO
Imports talrevik.business.datenexport.crypt

''' <summary>Commands of 003_talrevikbusinessdatenexportcrypt: AES file, text and XML encryption.</summary>
Public Module Cmd003

    <Command("crypt-encrypt", "<in-file> <out-file> <password>  encrypt a file (key from PasswordHelper.GetNewKey)")>
    Public Function Encrypt(args As String()) As Integer
        Need(args, 3, "crypt-encrypt <in-file> <out-file> <password>")
        Return Run(True, args)
    End Function

    <Command("crypt-decrypt", "<in-file> <out-file> <password>  decrypt a file; a wrong password is reported")>
    Public Function Decrypt(args As String()) As Integer
        Need(args, 3, "crypt-decrypt <in-file> <out-file> <password>")
        Return Run(False, args)
    End Function

    Private Function Run(encrypt As Boolean, args As String()) As Integer
        ' In every command of this module the third argument is the password, turned into the key
        ' here.
        Dim key = PasswordHelper.GetNewKey(args(2))
        Dim ex As Exception = Nothing
        Dim ok As Boolean
        ' Both streams are disposed when the Using block ends, before the output length is read
        ' below, so the size printed is that of the closed file.
        Using input = File.OpenRead(args(0)), output = File.Create(args(1))
            Dim cryptor As New Cryptor()
            ok = If(encrypt, cryptor.Encrypt(input, output, key, ex), cryptor.Decrypt(input, output, key, ex))
        End Using
        If Not ok Then
            Console.WriteLine("Failed: " & ex.GetType().Name)
            Return 1
        End If
        Console.WriteLine(If(encrypt, "Encrypted ", "Decrypted ") & args(0) & " -> " & args(1) & " (" & New FileInfo(args(1)).Length & " bytes)")
        Return 0
    End Function

    <Command("crypt-text", "<encrypt|decrypt> <text> <password>  Base64 text encryption (CryptorHelper)")>
    Public Function Text(args As String()) As Integer
        Need(args, 3, "crypt-text <encrypt|decrypt> <text> <password>")
        Dim helper As ICryptorHelper = New CryptorHelper()
        Dim key = PasswordHelper.GetNewKey(args(2))
        ' Any first argument other than 'decrypt' encrypts.
        Console.WriteLine(If(args(0) = "decrypt", helper.DecryptFromBase64(args(1), key), helper.EncryptToBase64(args(1), key)))
        Return 0
    End Function

    <Command("crypt-xml", "<save|load> <file> <password> [text...]  encrypted XML save/load of a list of texts")>
    Public Function Xml(args As String()) As Integer
        Need(args, 3, "crypt-xml <save|load> <file> <password> [text...]")
        Dim key = PasswordHelper.GetNewKey(args(2))
        If args(0) = "save" Then
            ' All arguments from the fourth on are the texts. With exactly three arguments an
            ' empty list is saved and "Saved 0 texts" is printed.
            CryptorXmlSerializerExtension.EncryptAndSerialize(args.Skip(3).ToList(), args(1), key)
            Console.WriteLine("Saved " & (args.Length - 3) & " texts to " & args(1))
        Else
            ' Any first argument other than 'save' loads. The file must hold a List(Of String)
            ' encrypted with the key from the same password.
            For Each s In CryptorXmlSerializerExtension.DecryptAndDeserialize(Of List(Of String))(args(1), key)
                Console.WriteLine(s)
            Next
        End If
        Return 0
    End Function
End Module

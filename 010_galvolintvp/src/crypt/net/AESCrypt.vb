' Encrypts and decrypts strings with Rijndael, taking key and IV from slices of one pass phrase.
' There are two pairs of methods. Encrypt and Decrypt share one static Rijndael instance, and
' Decrypt reads its input as hex digit pairs through GetBytesFromString. EncryptStringAES and
' DecryptStringAES each build a fresh instance and pass text through ASCII. LoadPassPhrase wraps
' DecryptStringAES, and GeneratePassPhrase produces a random key as text.
Imports System.Text
Imports siCrypt
Imports talrevik.business.documentmanager.interfaces

Namespace crypt.net
Public Class AESCrypt
    ''' <summary>
    ''' One ASCII encoder, one Rijndael instance used by Encrypt and Decrypt, and the encoding that
    ''' GetBytesFromString applies. The shared constructor sets them once, before the class is first
    ''' used.
    ''' </summary>
    Public Shared asc As ASCIIEncoding
    Public Shared aes As System.Security.Cryptography.RijndaelManaged
    Public Shared enctype As encodingType


    Shared Sub New()
        enctype = encodingType.UTF8
        asc = New System.Text.ASCIIEncoding
        aes = New System.Security.Cryptography.RijndaelManaged
    End Sub

#Region "AES Methoden"
    Public Shared Function Encrypt(ByVal instr As String, ByVal PassPhrase As String) As String
        ' The key is the last 16 characters and the IV the first 16. For the 20-character phrase
        ' ABCDEFGHIJKLMNOPQRST, the key is EFGHIJKLMNOPQRST and the IV is ABCDEFGHIJKLMNOP. With
        ' fewer than 16 characters the arrays are too short and the setter throws a
        ' CryptographicException. Both are set on every call because the shared instance keeps the
        ' previous call's values.
        aes.Key = asc.GetBytes(Left(Right(PassPhrase, 16), 16))
        aes.IV = asc.GetBytes(Left(PassPhrase, 16))
        Dim sc As System.Security.Cryptography.ICryptoTransform = aes.CreateEncryptor()
        Dim bytIn As Byte() = System.Text.ASCIIEncoding.ASCII.GetBytes(instr)
        ' RijndaelManaged defaults to CBC mode with PKCS7 padding and 16-byte blocks. The output
        ' therefore grows to the next multiple of 16: 20 input bytes give 32, and exactly 16 also
        ' give 32 because a full padding block is added.
        Dim bytOut As Byte() = sc.TransformFinalBlock(bytIn, 0, bytIn.Length)

        Dim strOut As String = StrExtension.GetStringFromBytes(bytOut)
        Return strOut
    End Function

    Public Shared Function Decrypt(ByVal instr As String, ByVal PassPhrase As String) As String
        aes.Key = asc.GetBytes(Left(Right(PassPhrase, 16), 16))
        aes.IV = asc.GetBytes(Left(PassPhrase, 16))
        Dim sc As System.Security.Cryptography.ICryptoTransform = aes.CreateDecryptor()
        ' The input must be hex digit pairs, as parsed by GetBytesFromString, not raw text.
        Dim bytIn As Byte() = GetBytesFromString(instr)
        ' A wrong key or altered input normally fails here with a padding CryptographicException.
        Dim bytOut As Byte() = sc.TransformFinalBlock(bytIn, 0, bytIn.Length)
        Dim strOut As String = System.Text.ASCIIEncoding.ASCII.GetString(bytOut)

        Return strOut
    End Function

#End Region

#Region "Schlüsselpaar PassPhrase Datei"
    ''' <summary>
    ''' Schlüsselpaar üer die ganze Verschlüsselungsinformation generieren (Urheber, Berechtigte, Dateiinhalt und etwaige Berechtigte)
    ''' </summary>
    ''' <param name="sPassPhrase">Der Hauptkey, mit dem das Datei-Encryption-Key verschlüsselt wird.</param>
    Public Shared Sub GeneratePassPhrase(ByRef sPassPhrase As String)
        Dim aes As System.Security.Cryptography.RijndaelManaged = New System.Security.Cryptography.RijndaelManaged
        ' A new RijndaelManaged creates a random key at its default 256-bit size, so each call
        ' yields a different 32-byte key, turned into text by StrExtension.GetStringFromBytes.
        sPassPhrase = StrExtension.GetStringFromBytes(aes.Key)
    End Sub

    ''' <summary>
    ''' Liest aus einem verschlüsselten PassPhrase das enthaltene Datei-Encryption-Key 
    ''' </summary>
    ''' <param name="sPassPhrase">Zu Entschlüsselnde PassPhrase</param>
    ''' <param name="sPassKey">Key, mit dem das PassPhrase verschlüsselt wurde und entschlüsselt werden soll</param>
    Public Shared Function LoadPassPhrase(ByVal sPassPhrase As String, ByVal sPassKey As String) As String
        LoadPassPhrase = ""
        Try
            'PassPhrase ist etwas über Rijndael verschlüsselt. 
            Dim st As String = DecryptStringAES(sPassPhrase, sPassKey)
            LoadPassPhrase = st
        Catch
            ' Any failure inside, such as a short key or bad padding, becomes one Exception with a
            ' fixed message and no inner exception. The empty initial return value is never seen
            ' on that path.
            Throw New Exception("Schlüssel enthält ungültige Information")
        End Try
    End Function

    ''' <summary>
    ''' Verschlüsselt einen String  Verwendet Rijndael
    ''' </summary>
    ''' <param name="sInput">Der zu verschlüsselnde String</param>
    ''' <param name="sPassKey">Schlüssel zum Verschlüsseln</param>
    ''' <returns>Zu entschlüsselnder TExt</returns>
    Public Shared Function EncryptStringAES(ByVal sInput As String, ByVal sPassKey As String) As String
        ' Uses its own Rijndael instance rather than the shared one, with the same key and IV
        ' slices as Encrypt. Input and output both pass through ASCII.
        Dim aes As System.Security.Cryptography.RijndaelManaged = New System.Security.Cryptography.RijndaelManaged
        aes.Key = System.Text.ASCIIEncoding.ASCII.GetBytes(Left(Right(sPassKey, 16), 16))
        aes.IV = System.Text.ASCIIEncoding.ASCII.GetBytes(Left(sPassKey, 16))
        Dim sc As System.Security.Cryptography.ICryptoTransform = aes.CreateEncryptor()
        Dim bytIn As Byte() = System.Text.ASCIIEncoding.ASCII.GetBytes(sInput)
        Dim bytOut As Byte() = sc.TransformFinalBlock(bytIn, 0, bytIn.Length)
        Return System.Text.ASCIIEncoding.ASCII.GetString(bytOut)
    End Function

    Public Shared Function DecryptStringAES(ByVal sInput As String, ByVal sPassKey As String) As String
        'Erstell Rijndael
        Dim aes As System.Security.Cryptography.RijndaelManaged = New System.Security.Cryptography.RijndaelManaged
        'Passwort exportieren einen Crypto Transormation Decryptor erstellen
        aes.Key = System.Text.ASCIIEncoding.ASCII.GetBytes(Left(Right(sPassKey, 16), 16))
        ' The same slicing rule applies here, so decryption needs exactly the pass phrase used for
        ' encryption.
        aes.IV = System.Text.ASCIIEncoding.ASCII.GetBytes(Left(sPassKey, 16))
        Dim sc As System.Security.Cryptography.ICryptoTransform = aes.CreateDecryptor()
        'Text in Byte Array konvertieren
        Dim bytIn As Byte() = System.Text.ASCIIEncoding.ASCII.GetBytes(sInput)
        'Entschlüsseln
        Dim bytOut As Byte() = sc.TransformFinalBlock(bytIn, 0, bytIn.Length)
        'Byte Array in String konvertieren
        Return System.Text.ASCIIEncoding.ASCII.GetString(bytOut)
    End Function

#End Region
    ''' <summary>
    ''' Removes spaces and dashes, then turns each two-digit hex pair into one character. For
    ''' example, "41-42 43" becomes "414243", then "ABC", which enctype encodes to bytes. Nothing,
    ''' or a single remaining character, yields an empty string. An odd count above one makes the
    ''' last Substring(i, 2) throw, and a non-hex pair gives 0 through Val.
    ''' </summary>
    Public Shared Function GetBytesFromString(hex1 As String) As Byte()
        With New StringBuilder
            If hex1 IsNot Nothing Then
                hex1 = hex1.Replace(" ", "").Replace("-", "")
                If hex1.Length > 1 Then
                    For i = 0 To hex1.Length - 1 Step 2
                        .Append(Chr(Val("&H" & hex1.Substring(i, 2))))
                    Next
                End If
            End If
            Return enctype.GetBytes(.ToString)
        End With
    End Function

End Class

End Namespace
